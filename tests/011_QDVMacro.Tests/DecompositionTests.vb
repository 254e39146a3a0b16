Imports ClosedXML.Excel
Imports QDV_Macro
Imports SpreadsheetGear.Windows.Forms

' Runs the macro the way the host does (QdvHost's macro verb on a copy of the sample estimate):
' a timer answers the file dialogs in turn, presses OK (or Yes) on every message box and keeps its
' text, and runs the test's steps once the form is shown; the form is closed after them.
Public Class DecompositionTests

    ' A folder that stays: Mono's file dialog opens where the last one was left.
    Private Shared ReadOnly Here As String = Path.GetDirectoryName(GetType(DecompositionTests).Assembly.Location)
    Private ReadOnly Folder As String = Path.Combine(Here, "work")
    Private ReadOnly Estimate As String = Path.Combine(Folder, "decomposition.xml")
    Private ReadOnly Template As String = Path.Combine(Folder, "decomposition-template.xlsx")
    Private ReadOnly Params As String = Path.Combine(Folder, "decomposition-param.xlsx")
    ' What each file dialog is answered with: a path, or Nothing for Cancel.
    Private ReadOnly Answers As New Queue(Of String)
    Private ReadOnly Shown As New List(Of String)
    Private ReadOnly Saved As String = Path.Combine(Folder, "genere.xlsx")
    ' The items selected in the host's view (HexIDs), "" for none.
    Private Selection As String = ""
    Private Form As frmSources

    Public Sub New()
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Directory.CreateDirectory(Folder)
        For Each f In Directory.GetFiles(Path.Combine(Here, "sample"))
            File.Copy(f, Path.Combine(Folder, Path.GetFileName(f)))
        Next
    End Sub

    Private Function Run(steps As Action) As Integer
        Dim acted = False
        Dim browsed As Form = Nothing
        Dim failure As Exception = Nothing
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                    Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text IsNot Nothing Then
                        Shown.Add(CStr(text.GetValue(f)))
                        All(f).OfType(Of Button)().First(Function(b) b.Text = "OK" OrElse b.Text = "Yes").PerformClick()
                    ElseIf TypeOf f Is frmSources Then
                        If acted OrElse Not f.Visible Then Continue For
                        acted = True
                        Form = CType(f, frmSources)
                        f.BeginInvoke(Sub()
                                          Try
                                              steps()
                                          Catch ex As Exception
                                              failure = ex
                                          End Try
                                          If Form.Visible Then Form.Close()
                                      End Sub)
                    Else
                        ' Mono's open dialog takes the typed folder first, then the file's name in it; a save
                        ' dialog takes the whole path.
                        Dim answer = If(Answers.Count > 0, Answers.Peek(), Nothing)
                        Dim typed As String
                        If answer Is Nothing OrElse f Is browsed OrElse All(f).Any(Function(b) b.Text = "Save") Then
                            If Answers.Count > 0 Then Answers.Dequeue()
                            typed = If(answer Is Nothing OrElse f IsNot browsed, answer, Path.GetFileName(answer))
                        Else
                            browsed = f
                            typed = Path.GetDirectoryName(answer)
                        End If
                        If typed IsNot Nothing Then All(f).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = typed
                        Dim button = All(f).OfType(Of Button)().First(Function(b) If(typed Is Nothing, {"Cancel"}, {"Open", "Save"}).Contains(b.Text))
                        f.BeginInvoke(New Action(AddressOf button.PerformClick))
                    End If
                Next
            End Sub
        timer.Start()
        Try
            Dim host = GetType(QDVUserAPI.QDVEstimate).Assembly.EntryPoint
            Dim result = CInt(host.Invoke(Nothing, New Object() {New String() {"macro", GetType(Startup).Assembly.Location, Estimate, Selection}}))
            If failure IsNot Nothing Then Throw New Exception("A step failed", failure)
            Return result
        Finally
            timer.Dispose()
        End Try
    End Function

    Private Function Open(steps As Action) As Integer
        Answers.Enqueue(Template)
        Return Run(steps)
    End Function

    Private Shared Function All(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

    Private Function Find(Of T As Control)(name As String) As T
        Return CType(All(Form).First(Function(c) c.Name = name), T)
    End Function

    ' Raises a control's event as the user's mouse or keyboard does, through its On<event> method.
    Private Shared Sub Raise(c As Control, method As String, e As EventArgs)
        c.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ' Clicks a button, check box or radio button as the user does.
    Private Sub Click(name As String)
        Raise(Find(Of Control)(name), "OnClick", EventArgs.Empty)
    End Sub

    ' In Edition, clicks each mapping cell, then the template cell it links to ("mapping template").
    Private Sub Link(ParamArray pairs As String())
        For Each pair In pairs
            View(2).ActiveWorksheet.Cells(pair.Split(" "c)(0)).Select()
            View(1).ActiveWorksheet.Cells(pair.Split(" "c)(1)).Select()
        Next
    End Sub

    Private Sub Menu(strip As ContextMenuStrip, text As String)
        strip.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = text).PerformClick()
    End Sub

    Private Function List() As String()
        Return Find(Of ListView)("ListView1").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    ' Selects the items with these texts in the list, then picks the menu entry of the right click.
    Private Sub Assign(category As String, ParamArray items As String())
        Dim view = Find(Of ListView)("ListView1")
        For Each item As ListViewItem In view.Items
            item.Selected = items.Contains(item.Text)
        Next
        Menu(view.ContextMenuStrip, category)
    End Sub

    Private Function View(number As Integer) As WorkbookView
        Return Find(Of WorkbookView)("WorkbookView" & number)
    End Function

    Private Function Mapping(cell As String) As String
        Return View(2).ActiveWorksheet.Cells(cell).Text
    End Function

    ' Types an entry into a cell of the mapping sheet through its grid.
    Private Sub Type(row As Integer, column As Integer, entry As String)
        Dim grid = All(View(2)).OfType(Of DataGridView)().First()
        grid.CurrentCell = grid(column, row - 1)
        grid.BeginEdit(False)
        If grid.IsCurrentCellInEditMode Then
            grid.EditingControl.Text = entry
            grid.EndEdit()
        End If
    End Sub

    ' Maps the sample template in Edition as a user does (row 11 to duplicate, the task's item,
    ' description, unit, unit price and quantity, the minute columns A to D, E marked X and F to
    ' break down, the total in H), then sorts the labour items into E and the materials into F.
    Private Sub Prepare()
        Click("chkEdit")
        Link("C3 $11:$11", "C5 C2", "C6 C3", "C7 C5", "C8 C6", "C13 C4", "C15 $H:$H", "C17 $A:$A", "C18 $B:$B", "C19 $D:$D", "C24 $C:$C", "C26 $E:$E", "C27 $F:$F")
        Type(26, 3, "")
        ' The form refills the category filter when it reads the labels, so the filter starts
        ' empty: the user picks "Non attribué" to see the items left.
        Find(Of Elegant.Ui.ComboBox)("ComboBox1").SelectedIndex = 0
        Assign("1ère colonne à décomposer", List().Where(Function(i) i.StartsWith("MO")).ToArray())
        Assign("2ème colonne à décomposer", List().Where(Function(i) i.StartsWith("MAT")).ToArray())
    End Sub

    ' Generates and saves as the user does (the dialog answered with Saved, Yes to open the file), then
    ' reads the saved sheet back; more steps may change the mapping first.
    Private Function Generate(sheet As String, Optional more As Action = Nothing) As IXLWorksheet
        Open(Sub()
                 Prepare()
                 more?.Invoke()
                 Answers.Enqueue(Saved)
                 Click("btnRun")
             End Sub)
        Return New XLWorkbook(Saved).Worksheet(sheet)
    End Function

    Private Shared Function Numbers(sheet As IXLWorksheet, range As String) As Double()
        Return sheet.Range(range).Cells().Select(Function(c) Math.Round(c.Value.GetNumber(), 6)).ToArray()
    End Function

    <Fact>
    Public Sub CancelInTheFileDialogOpensNothing()
        Answers.Enqueue(Nothing)
        Dim opened = False
        Assert.Equal(0, Run(Sub() opened = True))
        Assert.False(opened)
    End Sub

    <Fact>
    Public Sub OpeningListsTheMinuteItemsOfBothKindsAndFillsTheMapping()
        Dim items As String() = Nothing, cells As String() = Nothing, shapes = 0, title = ""
        Open(Sub()
                 title = Form.Text
                 items = List()
                 shapes = View(2).ActiveWorksheet.Shapes.Count
                 cells = {"C2", "D5", "D6", "D7", "D8", "D9", "D13", "D17", "D18", "D19", "D20", "D24", "D34", "B51", "C55", "D51", "I51"}.Select(AddressOf Mapping).ToArray()
             End Sub)
        Assert.Equal("Décomposition - V3.14", title)
        Assert.Equal({"MAT non spécifiés", "MAT-01", "MAT-02", "MAT-03", "MAT-04", "MAT-05", "MO non spécifiés", "MO-01", "MO-02"}, items)
        Assert.Equal(21, shapes)
        ' The sheet's name; each combo's field as its position in the list (1 = none).
        Assert.Equal({"Modele", "2", "3", "4", "6", "1", "5", "2", "3", "5", "1", "4", "1", "WBS_Item", "MO_KindID", "Client", "Description"}, cells)
    End Sub

    <Fact>
    Public Sub ItemsGoToCategoriesAndTheSourceCanBeTheOverhead()
        Dim second As String() = Nothing, unassigned As String() = Nothing, overhead As String() = Nothing, back As String() = Nothing
        Open(Sub()
                 Assign("2ème colonne à décomposer", "MAT-01", "MAT-02")
                 Find(Of Elegant.Ui.ComboBox)("ComboBox1").SelectedIndex = 2
                 second = List()
                 Assign("Non attribué", "MAT-02")
                 Find(Of Elegant.Ui.ComboBox)("ComboBox1").SelectedIndex = 0
                 unassigned = List()
                 Click("rbtEnvironnement")
                 overhead = List()
                 Click("rbtMinutes")
                 back = List()
             End Sub)
        Assert.Equal({"MAT-01", "MAT-02"}, second)
        Assert.Contains("MAT-02", unassigned)
        Assert.DoesNotContain("MAT-01", unassigned)
        ' Rows kept from the MATERIAL and WORKFORCE sheets, not their group rows nor the template sheet.
        Assert.Equal({"EQ-01", "EQ-02", "MAT non spécifiés", "MO non spécifiés", "MO-03", "MO-04"}, overhead)
        Assert.Contains("MAT-01", back)
    End Sub

    <Fact>
    Public Sub ScopeSelectsTasksByTheMenuAndSaysHowManyWereKept()
        ' One chapter over 300 tasks.
        Dim tasks = Enumerable.Range(1, 300).Select(Function(i) <Item HexID=<%= i.ToString("X4") %>><Field Name="WBS_Item"><%= i %></Field></Item>)
        Dim wbs = <Estimate><Item HexID="F000"><Field Name="WBS_Item">C</Field><%= tasks %></Item></Estimate>
        wbs.Save(Estimate)
        Dim counts As New List(Of Integer), labels As New List(Of String)
        Open(Sub()
                 Dim view = Find(Of ListView)("ListView1")
                 Click("btnSelection")
                 counts.Add(view.SelectedIndices.Count)
                 Menu(view.ContextMenuStrip, "Valider la sélection")
                 labels.Add(Find(Of Label)("lblPortee").Text)
                 Click("btnSelection")
                 Menu(view.ContextMenuStrip, "Ne rien sélectionner")
                 Menu(view.ContextMenuStrip, "Valider la sélection")
                 labels.Add(Find(Of Label)("lblPortee").Text)
                 view.Items(100).Selected = True
                 Menu(view.ContextMenuStrip, "Sélectionner les 250 postes suivants")
                 counts.Add(view.SelectedIndices.Count)
                 counts.Add(view.SelectedIndices(0))
                 Click("btnSelection")
                 labels.Add(Find(Of Label)("lblPortee").Text)
             End Sub)
        ' All selects the tasks among the first 251 rows; the next 250 run from the picked row on.
        Assert.Equal({250, 201, 100}, counts)
        Assert.Equal({"Un ou plusieurs postes", "Aucun poste de sélectionné", "Un ou plusieurs postes"}, labels)
    End Sub

    <Fact>
    Public Sub ACtrlClickInTheScopeAddsTheClickedTaskToTheOthers()
        Dim counts As New List(Of Integer)
        Open(Sub()
                 Dim view = Find(Of ListView)("ListView1")
                 Click("btnSelection")
                 Menu(view.ContextMenuStrip, "Ne rien sélectionner")
                 ' A click on 1.1, then a Ctrl+click on 2, which leaves 1.1 selected.
                 For Each row In {1, 3}
                     view.Items(row).Selected = True
                     view.FocusedItem = view.Items(row)
                     Raise(view, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                     counts.Add(view.SelectedIndices.Count)
                 Next
             End Sub)
        Assert.Equal({1, 2}, counts)
    End Sub

    <Fact>
    Public Sub EditionLinksTemplateCellsAndTheMappingSheetTakesItsEntries()
        Dim links As New List(Of String), menus As String() = Nothing, marks As New List(Of String), fill = ""
        Open(Sub()
                 Click("chkEdit")
                 Link("C5 C2", "C3 $11:$11", "C17 $A:$A", "A5 C4", "C2 C4")
                 links.AddRange({"C5", "C3", "C17", "A5", "C2"}.Select(AddressOf Mapping))
                 All(View(1)).OfType(Of TabControl)().First().SelectedIndex = 0
                 links.Add(Mapping("SheetName"))
                 View(2).ActiveWorksheet.Cells("C5").Select()
                 Raise(View(2), "OnKeyDown", New KeyEventArgs(Keys.Delete))
                 links.Add(Mapping("C5"))
                 Type(26, 0, "Main d'oeuvre")
                 menus = {Find(Of ListView)("ListView1").ContextMenuStrip.Items(2).Text, CStr(Find(Of Elegant.Ui.ComboBox)("ComboBox1").Items(1))}
                 For Each entry In {"", "", "150", "12"}
                     Type(If(entry = "", 26, 39), 3, entry)
                     marks.Add(Mapping(If(entry = "", "D26", "D39")))
                 Next
                 Click("CheckBox2")
                 fill = View(2).ActiveWorksheet.Shapes(16).ControlFormat.ListFillRange
             End Sub)
        Assert.Equal({"$C$2", "$11:$11", "$A:$A", "Item (nom de la feuille)", "Modele", "Garde", ""}, links)
        Assert.Equal({"Main d'oeuvre", "Main d'oeuvre"}, menus)
        ' A mark cell cycles X, XX; a coefficient outside -100..100 is refused.
        Assert.Equal({"X", "XX", "0", "12"}, marks)
        Assert.Equal(2, Shown.Count)
        Assert.StartsWith("L'emploi du double 'X'", Shown(0))
        Assert.StartsWith("Vous pouvez entrer une valeur décimale", Shown(1))
        Assert.StartsWith("I50:I", fill)
    End Sub

    <Fact>
    Public Sub AReferenceWithASingleDollarFailsItsCheck()
        Dim checks As New List(Of Boolean)
        Open(Sub()
                 Dim cell = "$B7", row = "$B7"
                 checks.AddRange({Form.CellIsCorrect(cell), Form.RowIsCorrect(row)})
             End Sub)
        Assert.Equal({False, False}, checks)
    End Sub

    <Fact>
    Public Sub SavedParametersAreReadBackWithTheirCategories()
        Dim afterCancel = 0, restored As String() = Nothing
        Open(Sub()
                 Assign("3ème colonne à décomposer", "MO-01")
                 Answers.Enqueue(Nothing)
                 Click("btnSave")
                 afterCancel = Shown.Count + Directory.GetFiles(Folder).Length + Directory.GetFiles(Environment.CurrentDirectory, "decomposition-param*").Length
                 Answers.Enqueue(Params)
                 Click("btnSave")
                 Click("rbtMinutes")
                 Answers.Enqueue(Params)
                 Click("btnLoad")
                 Find(Of Elegant.Ui.ComboBox)("ComboBox1").SelectedIndex = 3
                 restored = List()
             End Sub)
        ' A cancelled save writes nothing, here or in the current folder.
        Assert.Equal(3, afterCancel)
        Assert.Equal({"MO-01"}, restored)
        Assert.Single(Shown)
        Assert.StartsWith("Le fichier " & Params & " a été lu correctement", Shown(0))
    End Sub

    <Fact>
    Public Sub ReadTakesItemsWithoutCategoryInTheFileAsNotAssigned()
        Dim unassigned As String() = Nothing
        Open(Sub()
                 Assign("3ème colonne à décomposer", "MO-01")
                 Answers.Enqueue(Params)
                 Click("btnSave")
                 ' The categories are erased from the file by hand.
                 Using book As New XLWorkbook(Params)
                     book.Worksheet("Mapping").Range("G51:G70").Clear()
                     book.Save()
                 End Using
                 Answers.Enqueue(Params)
                 Click("btnLoad")
                 Find(Of Elegant.Ui.ComboBox)("ComboBox1").SelectedIndex = 0
                 unassigned = List()
             End Sub)
        Assert.StartsWith("Le fichier " & Params & " a été lu correctement", Assert.Single(Shown))
        Assert.Contains("MO-01", unassigned)
    End Sub

    <Fact>
    Public Sub ReadRefusesAWorkbookWithoutParametersAndOpenReplacesTheTemplate()
        Dim other = Path.Combine(Folder, "autre.xlsx")
        Using book As New XLWorkbook()
            book.AddWorksheet("Autre")
            book.SaveAs(other)
        End Using
        Dim names As New List(Of String)
        Open(Sub()
                 Answers.Enqueue(Template)
                 Click("btnLoad")
                 names.Add(Mapping("SheetName"))
                 Answers.Enqueue(other)
                 Click("btnOpen")
                 names.Add(View(1).ActiveSheet.Name)
                 names.Add(Mapping("SheetName"))
             End Sub)
        Assert.Equal({"Le fichier " & Template & " n'est pas un fichier de paramètres." & vbCrLf & vbCrLf & "Vérifiez svp."}, Shown)
        Assert.Equal({"Modele", "Autre", "Autre"}, names)
    End Sub

    <Fact>
    Public Sub HoversShowTheirTextsAndCloseAsksBeforeDroppingChanges()
        Dim visible As New List(Of Boolean)
        Dim result = Open(Sub()
                              For Each pair In {"btnInfo lblText", "btnApropos lblApropos"}
                                  Dim button = Find(Of Control)(pair.Split(" "c)(0))
                                  For Each hover In {"OnMouseHover", "OnMouseLeave"}
                                      Raise(button, hover, EventArgs.Empty)
                                      visible.Add(Find(Of Label)(pair.Split(" "c)(1)).Visible)
                                  Next
                              Next
                              Click("chkEdit")
                              Link("C6 C3")
                              Click("btnClose")
                          End Sub)
        Assert.Equal({True, False, True, False}, visible)
        Assert.Equal({"Vous n'avez pas enregistré vos dernières modifications." & vbCrLf & vbCrLf & "Etes-vous sûr de vouloir quitter ?"}, Shown)
        ' Fermer cancels the macro: the host keeps the estimate as it was.
        Assert.Equal(1, result)
    End Sub

    <Fact>
    Public Sub GenerateBreaksEachTaskDownOnItsSheetAndOpensTheFile()
        Dim console As New StringWriter, out = System.Console.Out
        System.Console.SetOut(console)
        Dim sheet As IXLWorksheet
        Try
            sheet = Generate("1.2")
        Finally
            System.Console.SetOut(out)
        End Try
        Assert.Equal({"Le fichier " & Saved & " a été enregistré correctement" & vbCrLf & "Voulez vous l'ouvrir ?"}, Shown)
        Assert.Contains("Excel stand-in: opened " & Saved & ", sheets Garde, Modele, 1.1, 1.2, 2", console.ToString())
        Assert.Equal({"1.2", "Murs", "40", "m2", "Parpaings", "Pose", "Mortier"}, {"C2", "C3", "C4", "C5", "A11", "A12", "A13"}.Select(Function(c) sheet.Cell(c).GetFormattedString()))
        ' Labour in E, materials in F, each row's total H on its minute price D: Pose's forced 36 for
        ' 0.75 h at 45 is reached on E (48); the sheet's total is the task's unit price.
        Assert.Equal({0, 2.5, 48, 0, 0, 50}, Numbers(sheet, "E11:F13"))
        Assert.Equal(Numbers(sheet, "D11:D13"), Numbers(sheet, "H11:H13"))
        Assert.Equal("Total", sheet.Cell("A17").GetString())
        Assert.Equal({62.25}, Numbers(sheet, "H17"))
    End Sub

    <Fact>
    Public Sub EachFailingCheckStopsTheGenerationWithItsMessage()
        Open(Sub()
                 Prepare()
                 Type(39, 3, "12")
                 Click("btnRun")
                 Click("chkEdit")
                 Type(39, 3, "0")
                 View(2).ActiveWorksheet.Shapes(17).ControlFormat.ListIndex = 1
                 Click("btnRun")
                 View(2).ActiveWorksheet.Shapes(17).ControlFormat.ListIndex = 0
                 Find(Of Elegant.Ui.ComboBox)("ComboBox1").SelectedIndex = 1
                 Assign("Non attribué", "MO-02")
                 Click("btnRun")
             End Sub)
        Assert.Equal({"La cellule de destination du 1er coefficient n'est pas renseignée", "Le 1er paramètre général n'est pas renseigné",
                      "Il reste des Items non attribués à une liste"}.Select(Function(m) m & vbCrLf & vbCrLf & "Vérifier s'il vous plait"), Shown)
        Assert.False(File.Exists(Saved))
    End Sub

    <Fact>
    Public Sub ATaskPricedByTotalShowsItsRowsPerUnitOfTheTask()
        Selection = "0002"
        Dim sheet = Generate("1.1")
        ' 12 m3 priced for the whole quantity: the quantities are divided by 12, so are the totals.
        Assert.Equal({Math.Round(10 / 12, 6), 1, Math.Round(100 / 12, 6)}, Numbers(sheet, "C11:C13"))
        Assert.Equal(Numbers(sheet, "D11:D13").Select(Function(d) Math.Round(d / 12, 6)), Numbers(sheet, "H11:H13"))
        Assert.Equal({150.0}, Numbers(sheet, "H17"))
    End Sub

    <Theory, InlineData("1"), InlineData("0")>
    Public Sub GroupedMinuteRowsCollapseIntoTheirHeader(quantity As String)
        File.WriteAllText(Estimate, File.ReadAllText(Estimate).Replace("Double"">1</Field><Field Name=""IsGroupHeader"" Type=""Int32"">1", "Double"">" & quantity & "</Field><Field Name=""IsGroupHeader"" Type=""Int32"">1"))
        Selection = "0004"
        Dim sheet = Generate("2")
        ' The header, one unit even without quantity, sums its detail rows' columns, the main one (E)
        ' goal-seeked so that its total is theirs (25); the balancing row follows it.
        Assert.Equal({"Enduit projeté", "Ens", ""}, {"A11", "B11", "A12"}.Select(Function(c) sheet.Cell(c).GetFormattedString()))
        Assert.Equal({1, 25, 15, 10}, Numbers(sheet, "C11:F11"))
        Assert.Equal({25.0}, Numbers(sheet, "H11"))
        Assert.DoesNotContain(sheet.CellsUsed(), Function(c) {"Enduit", "Application"}.Contains(c.GetFormattedString()))
    End Sub

    <Fact>
    Public Sub ABreakdownColumnLeftEmptyBeforeTheMainOneKeepsTheOthersInStep()
        Selection = "0004"
        ' The second column is left empty; F, the main one, is the third.
        Dim sheet = Generate("2", Sub()
                                      Link("C28 $F:$F")
                                      View(2).ActiveWorksheet.Cells("C27").Select()
                                      Raise(View(2), "OnKeyDown", New KeyEventArgs(Keys.Delete))
                                      Type(28, 3, "")
                                      Find(Of Elegant.Ui.ComboBox)("ComboBox1").SelectedIndex = 2
                                      Assign("3ème colonne à décomposer", List())
                                  End Sub)
        Assert.Equal({15, 10}, Numbers(sheet, "E11:F11"))
    End Sub

    <Fact>
    Public Sub AnItemInAColumnTheTemplateLacksIsBrokenDownOnTheMainOne()
        Selection = "0003"
        ' Mortier goes to the third column, which the mapping leaves empty.
        Dim sheet = Generate("1.2", Sub()
                                        Find(Of Elegant.Ui.ComboBox)("ComboBox1").SelectedIndex = 2
                                        Assign("3ème colonne à décomposer", "MAT-04")
                                    End Sub)
        Assert.Equal({50, 0}, Numbers(sheet, "E13:F13"))
        Assert.Equal({62.25}, Numbers(sheet, "H17"))
    End Sub

    <Fact>
    Public Sub SheetNamesDropWhatASheetCannotHoldAndStayWithin31Characters()
        ' Two task items with a slash, past 31 characters, the same but for the letter case.
        File.WriteAllText(Estimate, File.ReadAllText(Estimate).Replace(">1.1<", ">Lot A/1 - gros oeuvre et murs porteurs<").Replace(">1.2<", ">LOT A/1 - GROS OEUVRE ET MURS PORTEURS<"))
        Generate("2")
        Assert.Equal({"Garde", "Modele", "Lot A1 - gros oeuvre et murs po", "LOT A1 - GROS OEUVRE ET MURS(2)", "2"}, New XLWorkbook(Saved).Worksheets.Select(Function(s) s.Name))
    End Sub

    <Fact>
    Public Sub ACancelledSaveLeavesTheWorkbookToBeSavedAgain()
        Selection = "0004"
        Dim caption = ""
        Open(Sub()
                 Prepare()
                 Answers.Enqueue(Nothing)
                 Click("btnRun")
                 caption = Find(Of Control)("btnRun").Text
                 Answers.Enqueue(Saved)
                 Click("btnRun")
             End Sub)
        Assert.Equal("Enregistrer fichier sous ...", caption)
        ' Saved as it stands, not generated again.
        Assert.Equal({"Le fichier " & Saved & " a été enregistré correctement"}, Shown)
        Assert.Equal({"Garde", "Modele", "2"}, New XLWorkbook(Saved).Worksheets.Select(Function(s) s.Name))
    End Sub
End Class
