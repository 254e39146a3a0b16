Imports QDV_Macro

' Runs the macro the way the host does (QdvHost's macro verb on an estimate file), drives the dialog
' by its buttons and reads and closes every message box it shows.
Public Class MacroTests
    Implements IDisposable

    Private ReadOnly File As String = Path.Combine(Path.GetTempPath(), "est" & Guid.NewGuid().ToString("N") & ".xml")

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(File)
    End Sub

    ' Branch 0001 (with child 0002) and item 0003; each row holds its LineColor.
    Private Sub WriteEstimate(lang As String)
        Dim estimate = <Estimate>
                           <GlobalVariables><Field Name="SYS_Lang_UI"><%= lang %></Field></GlobalVariables>
                           <Item HexID="0001">
                               <Minute><%= Rows(1, 2, 3, 0) %></Minute>
                               <Item HexID="0002"><Minute><%= Rows(3, 7, 1) %></Minute></Item>
                           </Item>
                           <Item HexID="0003"><Minute><%= Rows(1, 3) %></Minute></Item>
                       </Estimate>
        estimate.Save(File)
    End Sub

    Private Shared Function Rows(ParamArray colours As Integer()) As IEnumerable(Of XElement)
        Return colours.Select(Function(c) <Row><Field Name="LineColor" Type="Int32"><%= c %></Field></Row>)
    End Function

    ' The LineColor values of an item's rows in the saved estimate, e.g. "0 2 0 0".
    Private Function Colours(hexID As String) As String
        Return String.Join(" ", QdvHost.Estimate.Load(File).FindItem(hexID).MinuteRows.Select(Function(r) r.GetValue("LineColor")))
    End Function

    ' Runs the host's macro verb with the given selection; act gets the dialog once it is shown.
    Private Function RunMacro(selection As String, act As Action(Of sup_color), shown As List(Of String)) As Integer
        Dim acted = False
        Dim waited = 0
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                    Dim dialog = TryCast(f, sup_color)
                    If dialog Is Nothing Then
                        ' Mono's message box draws its text itself and keeps it in a private field.
                        shown.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)))
                        f.Close()
                    ElseIf Not acted AndAlso dialog.Visible Then
                        acted = True
                        dialog.BeginInvoke(Sub() act(dialog))
                    ElseIf acted Then
                        ' A dialog still open 5 s after its buttons were used: close it, so the test fails instead of hanging.
                        waited += 1
                        If waited > 25 Then dialog.Close()
                    End If
                Next
            End Sub
        timer.Start()
        Try
            Dim host = GetType(QDVUserAPI.QDVEstimate).Assembly.EntryPoint
            Return CInt(host.Invoke(Nothing, New Object() {New String() {"macro", GetType(Startup).Assembly.Location, File, selection}}))
        Finally
            timer.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub EraseClearsTheTickedColoursInScopeOnly()
        WriteEstimate("EN")
        Dim shown As New List(Of String)
        Dim result = RunMacro("0001",
            Sub(d)
                d.checkBoxJaune.Checked = True
                d.checkBoxBleu.Checked = True
                d.buttonEffacer.PerformClick()
            End Sub, shown)
        Assert.Equal(0, result)
        Assert.Equal({"4 rows where adapted!"}, shown)
        Assert.Equal("0 2 0 0", Colours("0001"))
        Assert.Equal("0 7 0", Colours("0002"))
        Assert.Equal("1 3", Colours("0003"))
    End Sub

    <Fact>
    Public Sub FrenchLabelsAndMessage()
        WriteEstimate("FR")
        Dim shown As New List(Of String)
        Dim labels = ""
        RunMacro("",
            Sub(d)
                labels = String.Join(",", d.Text, d.checkBoxJaune.Text, d.checkBoxRouge.Text, d.buttonEffacer.Text, d.buttonAnnuler.Text)
                d.checkBoxRouge.Checked = True
                d.buttonEffacer.PerformClick()
            End Sub, shown)
        Assert.Equal("Surlignements des minutes...,Jaune,Rouge,&Effacer,&Annuler", labels)
        Assert.Equal({"1 lignes ont été prises en compte!"}, shown)
        Assert.Equal("3 0 1", Colours("0002"))
    End Sub

    <Fact>
    Public Sub EraseNeedsATickedColourAndCancelChangesNothing()
        WriteEstimate("EN")
        Dim shown As New List(Of String)
        Dim enabled As New List(Of Boolean)
        RunMacro("",
            Sub(d)
                enabled.Add(d.buttonEffacer.Enabled)
                d.checkBoxVert.Checked = True
                enabled.Add(d.buttonEffacer.Enabled)
                d.checkBoxVert.Checked = False
                enabled.Add(d.buttonEffacer.Enabled)
                d.buttonEffacer.PerformClick()
                d.checkBoxJaune.Checked = True
                d.buttonAnnuler.PerformClick()
            End Sub, shown)
        Assert.Equal({False, True, False}, enabled)
        Assert.Empty(shown)
        Assert.Equal("1 2 3 0", Colours("0001"))
        Assert.Equal("1 3", Colours("0003"))
    End Sub

End Class
