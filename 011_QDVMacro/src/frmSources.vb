' Declares the controls and shared state of a Windows Forms window. The state covers an estimate,
' a calling context, a WBS and global variables, plus many paired Cell and Val strings. Integer
' and string constants fix the rows and columns that the form's sheet logic relies on. Dispose
' frees the designer's component container, then always passes disposal on to the base form.
Imports System
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports Qdv.UserApi

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSources
    Inherits System.Windows.Forms.Form

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers bind to these controls through Handles clauses, so dropping the
    ''' keyword breaks any such binding at compile time.
    ''' </summary>
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents Identifiant As System.Windows.Forms.ColumnHeader
    Friend WithEvents Description As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' ComboBox1 and the two info buttons are Elegant.Ui controls rather than System.Windows.Forms
    ''' ones, so their members follow that library's API.
    ''' </summary>
    Friend WithEvents ComboBox1 As Elegant.Ui.ComboBox
    Friend WithEvents lblPortee As System.Windows.Forms.Label
    Friend WithEvents btnSelection As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip

    ''' <summary>
    ''' These menu items are plain fields and are not tied to a strip here, so which context menu
    ''' shows them is set wherever the strip's items are filled.
    ''' </summary>
    Friend WithEvents NonAttribuéToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Salairesetindemnitésdupersonnel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MatériauxEtDeMatièresConsommablesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SousTraitanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MatérielToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RetirerSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToutSelectionner As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RienSelectionner As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ValiderLaSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRun As System.Windows.Forms.Button
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents btnInfo As Elegant.Ui.Button
    ''' <summary>
    ''' Two separate SpreadsheetGear views, each able to show its own workbook.
    ''' </summary>
    Friend WithEvents WorkbookView1 As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents WorkbookView2 As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents chkEdit As System.Windows.Forms.CheckBox
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents Col5aDecomposer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Col6aDecomposer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents PostesSuivants As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rbtEnvironnement As System.Windows.Forms.RadioButton
    Friend WithEvents rbtMinutes As System.Windows.Forms.RadioButton
    Friend WithEvents btnApropos As Elegant.Ui.Button
    Friend WithEvents lblApropos As System.Windows.Forms.Label

    ''' <summary>
    ''' Held as fields so every method of the form works on the same estimate and calling context
    ''' instead of passing them around.
    ''' </summary>
    Dim es As IEstimate

    Dim context As ICallingContext
    Friend WBS As Qdv.UserApi.IWbs
    Dim GlobalVariable As Qdv.UserApi.IGlobalVariables
    Friend PathUsed As String
    Friend NameUsed As String

    Public version As String
    ''' <summary>
    ''' Declared without New, so the list is Nothing until something assigns it; callers must not
    ''' add to it first.
    ''' </summary>
    Friend MinutesList As List(Of IColumnMapping)
    ''' <summary>
    ''' The six coefficient values start at 0.0, while their matching cell strings start as Nothing.
    ''' </summary>
    Private Coeff1Val, Coeff2Val, Coeff3Val, Coeff4Val, Coeff5Val, Coeff6Val As Double
    Private Coeff1Cell, Coeff2Cell, Coeff3Cell, Coeff4Cell, Coeff5Cell, Coeff6Cell As String
    Private Param1Cell, Param1Val, Param2Cell, Param2Val, Param3Cell, Param3Val, Param4Cell, Param4Val As String
    Private DuplicateRow As String
    Private ColDescription, ColDescriptionVal, ColUnity, ColUnityVal, ColQuantity, ColQuantityVal As String
    Private IdxColdecomp As Integer
    Private SheetName, EraseArea As String
    Private WBSItem As String
    Private WBSItemVal As String
    Private WBSUnity As String
    Private WBSUnityVal As String
    Private WBSDescription As String
    Private WBSDescriptionVal As String
    Private WBSQuantity As String
    Private WBSQuantityVal As String
    Private WBSPV As String
    Private WBSPVVal As String
    Private Donnee1Cell, Donnee1Val, Donnee2Cell, Donnee2Val, Donnee3Cell, Donnee3Val, Donnee4Cell, Donnee4Val As String
    Private ColComp As String
    Private MinutesCol1Sup As String
    Private MinutesCol1SupVal As String
    Private MinutesCol2Sup As String
    Private MinutesCol2SupVal As String
    Private MinutesCol3Sup As String
    Private MinutesCol3SupVal As String
    Private MinutesCol4Sup As String
    Private MinutesCol4SupVal As String
    Private MinutePV As String
    Private MinutePVVal As String
    Private ColTotal As String
    ''' <summary>
    ''' Both ranges are Nothing until assigned and must be checked before use.
    ''' </summary>
    Private range1, range2 As IRange
    ''' <summary>
    ''' Like MinutesList, this list is Nothing until created.
    ''' </summary>
    Private Listvariables As List(Of String)

    'Variables de feuille nommées en dur dans les macros
    Private Const WBScomboRow As Integer = 5
    ''' <summary>
    ''' These rows are fixed, so moving content on the sheet means these numbers must change with
    ''' it.
    ''' </summary>
    Private Const MinutesComboRow As Integer = 17
    Private Const GLVComboRow As Integer = 34
    Private Const CoeffValueRow As Integer = 39
    Private Const CompensationTagRow As Integer = 26
    Private Const parametersRow As Integer = 51
    ''' <summary>
    ''' Column letters are kept as strings, not numeric indexes.
    ''' </summary>
    Private Const ParametersColWBS As String = "B"
    Private Const ParametersColMinutes As String = "C"
    Private Const ParametersColGLV As String = "D"
    Private Const ParametersWlist1 As String = "E"
    Private Const ParametersWlist2 As String = "F"
    Private Const ParametersWlist3 As String = "G"
    'Ajout du 12/11/2020 pour filtrer sur les termes "libellé"
    Private Const ParametersColWBSDescrip As String = "H"
    'Ajout du 23/11/2020 pour filtrer sur les termes "libellé" (colonne I)
    Private Const ParametersColMinutesDescrip As String = "I"
    ''' <summary>
    ''' As a constant, raising this cap requires rebuilding the form.
    ''' </summary>
    Private Const MaxRow As Integer = 550 'pas plus de 550 noms sinon ca ralentit trop.

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base form is disposed even if disposing the components
        ' throws.
        Try
            ' When disposing is False the call comes from finalization, where managed objects must
            ' not be touched. components is Nothing when the designer created none.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Always reached, so the form's own window and child controls are released whatever
            ' happened above.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
