' Stand-in for the host's newer macro API Qdv.UserApi: the estimate's overhead workbook, the .xlsx
' file the estimate names (OverheadFile), opened through the spreadsheet engine; a blank workbook
' when it names none.
Imports System.Globalization
Imports SpreadsheetGear

Namespace Qdv.UserApi

    Public Interface IOverhead
        Sub GetLockOnWorkbook()
        Function GetWorkbook() As IWorkbook
        Sub ReleaseLockOnWorkbook()
    End Interface

    Friend Class Overhead
        Implements IOverhead

        Private ReadOnly File As String
        Private Workbook As IWorkbook

        Friend Sub New(estimate As QdvHost.Estimate, folder As String)
            If estimate.OverheadFile <> "" Then File = Path.Combine(folder, estimate.OverheadFile)
        End Sub

        ''' <summary>The stand-in runs macros on one thread, so there is nothing to lock.</summary>
        Public Sub GetLockOnWorkbook() Implements IOverhead.GetLockOnWorkbook
        End Sub

        Public Function GetWorkbook() As IWorkbook Implements IOverhead.GetWorkbook
            If Workbook Is Nothing Then Workbook = If(File Is Nothing, Factory.GetWorkbook(), Factory.GetWorkbook(File, CultureInfo.InvariantCulture))
            Return Workbook
        End Function

        Public Sub ReleaseLockOnWorkbook() Implements IOverhead.ReleaseLockOnWorkbook
        End Sub
    End Class

End Namespace
