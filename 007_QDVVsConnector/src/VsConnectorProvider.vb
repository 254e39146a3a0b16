' Hands out one cached connector per owner, macro name and macro id, and creates it on first
' request. All connectors are built from a single shared parameters object; because that object
' can be set only once, its devenv path is fixed at first use.
Imports Qdv.Macro
Imports QDVUserAPI

Public Class VsConnectorProvider
    Private Shared _Parameters As VsConnectorParameters
    Private Shared connectors As New Dictionary(Of String, IVsConnector)()

    ''' <summary>
    ''' The key joins the owner's full name, the macro name and the id with "@", e.g.
    ''' "Book@Calc@42".
    ''' </summary>
    Private Shared Function CreateUniqueKey(macroOwner As IMacroOwner, macroName As String, macroID As String) As String
        Return String.Format("{0}@{1}@{2}", macroOwner.FullName, macroName, macroID)
    End Function

    Public Shared Function GetConnector(macroOwner As IMacroOwner, macroName As String, macroID As String) As IVsConnector
        Dim connector As IVsConnector
        Dim key As String = CreateUniqueKey(macroOwner, macroName, macroID)
        If connectors.ContainsKey(key) Then
            connector = connectors(key)
        Else
            Dim params As New VsConnectorParameters()
            params.DevenvPath = macroOwner.QdvApi.CommonSettings.DevenvPathForMacros
            ' The devenv path from the settings is adopted only when nothing has fixed the shared
            ' parameters yet, so later changes to that setting do not reach new connectors.
            If _Parameters Is Nothing Then
                Parameters = params
            End If
            Dim newConnector As IVsConnector = New VsConnector(macroOwner, macroName, macroID, Parameters)
            connectors.Add(key, newConnector)
            connector = newConnector
        End If
        Return connector
    End Function

    ''' <summary>
    ''' The getter creates defaults, with an empty devenv path, on first read; after any read or set
    ''' the setter throws, so it must run first.
    ''' </summary>
    Public Shared Property Parameters As VsConnectorParameters
        Get
            If _Parameters Is Nothing Then
                _Parameters = New VsConnectorParameters()
            End If
            Return _Parameters
        End Get
        Set(value As VsConnectorParameters)
            If value Is Nothing Then
                Throw New ArgumentNullException()
            End If
            If _Parameters IsNot Nothing Then
                Throw New InvalidOperationException("The property cannot be changed after it was retrieved.")
            End If
            _Parameters = value
        End Set
    End Property
End Class
