Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports BC3_Converter
Imports ClosedXML.Excel

Public Class ConverterTests
    Implements IDisposable

    ' Two chapters: the first holds a plain item, the second a partida with two items. Prices are
    ' written with "." and with ",".
    Private Const Budget As String =
        "~V|DEMO S.A.|FIEBDC-3/2020|Presupuestos 1.0||ANSI|" & vbCrLf &
        "~C|01#||Demoliciones|0|150124|0|" & vbCrLf &
        "~C|02#||Albañilería|0|150124|0|" & vbCrLf &
        "~C|D01|m2|Demolición de tabique|12.5|150124|0|" & vbCrLf &
        "~C|P01|m2|Tabique de ladrillo|0|150124|0|" & vbCrLf &
        "~C|MO01|h|Oficial de primera|20,5|150124|1|" & vbCrLf &
        "~C|MT01|ud|Ladrillo hueco doble|0.25|150124|3|" & vbCrLf &
        "~D|OBRA##|01#\1\1\02#\1\1\|" & vbCrLf &
        "~D|01#|D01\1\10\|" & vbCrLf &
        "~D|02#|P01\1\8\|" & vbCrLf &
        "~D|P01|MO01\1\0.4\MT01\1\33\|" & vbCrLf

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "bc3" & Guid.NewGuid().ToString("N"))
    ' The program opens its template from its own folder, which in a test run is the runner's.
    Private ReadOnly Template As String = Path.Combine(Application.StartupPath, "FIEBDC.xlsx")
    Private ReadOnly Culture As CultureInfo = Thread.CurrentThread.CurrentCulture
    Private ReadOnly Shown As New List(Of String)
    Private Form As StartupForm

    Public Sub New()
        Directory.CreateDirectory(Folder)
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(ConverterTests).Assembly.Location), "FIEBDC.xlsx"), Template, True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form?.Dispose()
        Thread.CurrentThread.CurrentCulture = Culture
        File.Delete(Template)
        Directory.Delete(Folder, True)
    End Sub

    Private Function Start(culture As String, budget As String) As String
        Thread.CurrentThread.CurrentCulture = New CultureInfo(culture)
        Form = New StartupForm()
        Form.Show()
        Dim bc3 As String = Path.Combine(Folder, "obra.bc3")
        File.WriteAllText(bc3, budget, Text.Encoding.GetEncoding(1252))
        Return bc3
    End Function

    ' Clicks a menu item as a user does; a timer answers the file dialog with fileName (after the
    ' tick, so that a message box on the way is closed by the next; at the third try it cancels, so
    ' that a dialog refusing the name fails the test instead of hanging it), and reads and closes
    ' the message boxes (Mono's keeps its text in a private field).
    Private Sub Click(menu As String, item As String, fileName As String)
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}, tries As Integer = 0
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If f Is Form Then Continue For
                    Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text IsNot Nothing Then
                        Shown.Add(f.Text & ": " & CStr(text.GetValue(f)))
                        f.Close()
                    Else
                        tries += 1
                        Dim controls As List(Of Control) = AllControls(f)
                        controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                        f.BeginInvoke(New Action(AddressOf controls.OfType(Of Button)().First(Function(b) If(tries < 3, b.Text = "Open" OrElse b.Text = "Save", b.Text = "Cancel")).PerformClick))
                    End If
                Next
            End Sub
        timer.Start()
        Try
            Dim top As ToolStripMenuItem = Form.Controls.OfType(Of MenuStrip)().First().Items.Cast(Of ToolStripMenuItem)().First(Function(i) i.Text = menu)
            top.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = item).PerformClick()
        Finally
            timer.Dispose()
        End Try
    End Sub

    Private Shared Function AllControls(parent As Control) As List(Of Control)
        Dim found As New List(Of Control)
        For Each c As Control In parent.Controls
            found.Add(c)
            found.AddRange(AllControls(c))
        Next
        Return found
    End Function

    Private Shared Function Paths(nodes As TreeNodeCollection) As IEnumerable(Of String)
        Return nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n.FullPath}.Concat(Paths(n.Nodes)))
    End Function

    <Theory>
    <InlineData("en-US")>
    <InlineData("es-ES")>
    Public Sub ImportBuildsTreeAndTotalsAndSaveWritesTheirValues(culture As String)
        Dim bc3 As String = Start(culture, Budget)
        Dim xlsx As String = Path.Combine(Folder, "obra.xlsx")
        Click("File", "Open FIEBDC file...", bc3)
        Click("QDV", "Create  file for Converter...", xlsx)

        Assert.Equal({"Main Node", "Main Node\1#", "Main Node\1#\D01", "Main Node\2#", "Main Node\2#\P01",
                      "Main Node\2#\P01\MO01", "Main Node\2#\P01\MT01"}, Paths(AllControls(Form).OfType(Of TreeView)().First().Nodes))
        Assert.Equal(11, AllControls(Form).OfType(Of ListBox)().First().Items.Count)
        Assert.Equal({"BC3Converter: File has been saved!"}, Shown)
        Using book As New XLWorkbook(xlsx)
            Assert.Equal("DEMO S.A.", book.Worksheet("Propiedad y versión").Cell("C1001").GetText())
            Dim sheet As IXLWorksheet = book.Worksheet("Descomposición")
            ' Rows 5-7: chapter 1, its item (12.5 x 10) and its total.
            Assert.Equal("Demolición de tabique", sheet.Cell("AC6").GetText())
            Assert.Equal(125.0, sheet.Cell("AH6").GetDouble())
            Assert.Equal("Total: 1", sheet.Cell("AC7").GetText())
            Assert.Equal(125.0, sheet.Cell("AH7").GetDouble())
            ' Rows 8-13: chapter 2, its partida (efficiency 8) with 20.5 x 0.4 and 0.25 x 33, the
            ' partida's total, then the last chapter's total; the headers keep no amount.
            Assert.True(sheet.Cell("AH9").IsEmpty())
            Assert.Equal(8.2, sheet.Cell("AH10").GetDouble())
            Assert.Equal(16.45, sheet.Cell("AG12").GetDouble())
            Assert.Equal(131.6, sheet.Cell("AH12").GetDouble())
            Assert.Equal("Total: 2", sheet.Cell("AC13").GetText())
            Assert.Equal(131.6, sheet.Cell("AH13").GetDouble())
            Assert.True(sheet.Cell("A14").IsEmpty())
        End Using
    End Sub

    <Fact>
    Public Sub DuplicateArticleCodeEndsInTheErrorMessage()
        Click("File", "Open FIEBDC file...", Start("en-US", Budget & "~C|D01|m2|Otra|1|150124|0|" & vbCrLf))

        Assert.Single(Shown)
        Assert.StartsWith("Cannot read from file!: An error occured: ", Shown(0))
    End Sub
End Class
