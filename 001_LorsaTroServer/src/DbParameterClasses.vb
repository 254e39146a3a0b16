' Supplies the parameter and parameter-collection types the ADO.NET base classes require, keeping
' everything in memory. DbParameterService holds each property in its own field, and its Value
' setter stores enums as integers. DbParameterCollectionService wraps a List(Of DbParameter), so
' positions are list positions. The name-based members scan that list for the first parameter
' whose non-null name equals the one given, so with duplicate names only the first is found or
' removed.
Imports System.Data.Common
Imports System.ComponentModel

Public Class DbParameterService
    Inherits DbParameter

    Private parameterNameValue As String

    Private valueVal As Object

    Private dbTypeValue As DbType

    Private sizeValue As Integer

    ''' <summary>
    ''' New parameters report InputOutput until Direction is set.
    ''' </summary>
    Private directionValue As ParameterDirection = ParameterDirection.InputOutput

    ''' <summary>
    ''' Held as Object, so the getter converts it back with CBool; the setter only ever stores
    ''' Boolean values.
    ''' </summary>
    Private isNullableValue As Object = False

    Public Overrides Property DbType() As DbType
        Get
            Return Me.dbTypeValue
        End Get
        Set(ByVal value As DbType)
            Me.dbTypeValue = value
        End Set
    End Property

    Public Overrides Property Direction As ParameterDirection
        Get
            Return Me.directionValue
        End Get

        Set(ByVal value As ParameterDirection)
            Me.directionValue = value
        End Set
    End Property

    Public Overrides Property IsNullable() As Boolean
        Get
            Return CBool(Me.isNullableValue)
        End Get
        Set(ByVal value As Boolean)
            Me.isNullableValue = value
        End Set
    End Property

    Public Overrides Property ParameterName() As String
        Get
            Return Me.parameterNameValue
        End Get
        Set(ByVal value As String)
            Me.parameterNameValue = value
        End Set
    End Property

    Public Overrides Sub ResetDbType()
    End Sub

    Public Overrides Property Size As Integer
        Get
            Return Me.sizeValue
        End Get
        Set(ByVal value As Integer)
            Me.sizeValue = value
        End Set
    End Property

    Public Overrides Property SourceColumn() As String
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overrides Property SourceColumnNullMapping() As Boolean
        Get
            Return Nothing
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Overrides Property SourceVersion() As DataRowVersion
        Get
            Return Nothing
        End Get
        Set(ByVal value As DataRowVersion)

        End Set
    End Property

    Public Overrides Property Value() As Object
        Get
            Return Me.valueVal
        End Get
        Set(ByVal value As Object)
            ' An enum is replaced by its GetHashCode, and the enum type is not kept. For an enum
            ' backed by Integer that hash is the member's numeric value, so a member equal to 4 is
            ' stored as the Integer 4.
            If TypeOf value Is [Enum] Then
                Me.valueVal = value.GetHashCode
            Else
                Me.valueVal = value
            End If

        End Set
    End Property

End Class

Public Class DbParameterCollectionService
    Inherits DbParameterCollection

    Private parametersList As New List(Of DbParameter)

    ''' <summary>
    ''' Returns the new item's position, the count minus one, so the third Add returns 2. A value
    ''' that is not a DbParameter makes CType throw InvalidCastException, and nothing is added.
    ''' </summary>
    Public Overrides Function Add(value As Object) As Integer
        Me.parametersList.Add(CType(value, DbParameter))
        Return Me.parametersList.Count - 1
    End Function

    Public Overrides Sub AddRange(values As Array)
        ' DirectCast succeeds only when the array's element type is DbParameter or derived from
        ' it, such as a DbParameterService array; other arrays throw InvalidCastException.
        Me.parametersList.AddRange(DirectCast(values, IEnumerable(Of DbParameter)))
    End Sub

    Public Overrides Sub Clear()
        Me.parametersList.Clear()
    End Sub

    Public Overrides Function Contains(value As Object) As Boolean
        ' Uses the list's Equals check; DbParameterService does not override Equals, so for it
        ' this means the same instance.
        Return Me.parametersList.Contains(value)
    End Function

    Public Overrides Function Contains(value As String) As Boolean
        ' This matches the parameter names, as IndexOf(parameterName) does.
        Return Me.IndexOf(value) <> -1
    End Function

    Public Overrides Sub CopyTo(array As Array, index As Integer)
    End Sub

    Public Overrides ReadOnly Property Count As Integer
        Get
            Return Me.parametersList.Count
        End Get
    End Property

    Public Overrides Function GetEnumerator() As IEnumerator
        Return Me.parametersList.GetEnumerator()
    End Function

    ''' <summary>
    ''' Backs the base class's integer indexer; an index outside 0 to Count-1 throws
    ''' ArgumentOutOfRangeException from the list.
    ''' </summary>
    Protected Overrides Function GetParameter(index As Integer) As DbParameter
        Return Me.parametersList(index)
    End Function

    Protected Overrides Function GetParameter(parameterName As String) As DbParameter
        ' Returns Nothing when no name matches. Names are compared with VB's = operator, so case
        ' handling follows the project's Option Compare setting.
        Return Me.parametersList.FirstOrDefault(Function(p) p.ParameterName IsNot Nothing AndAlso p.ParameterName = parameterName)
    End Function

    Public Overrides Function IndexOf(value As Object) As Integer
        ' This looks for the parameter object itself.
        Dim result As DbParameter = Me.parametersList.FirstOrDefault(Function(p) p Is value)

        ' Returns that object's list position, or -1 when it was never added.
        Return If(result IsNot Nothing, Me.parametersList.IndexOf(result), -1)
    End Function

    Public Overrides Function IndexOf(parameterName As String) As Integer
        Dim result As DbParameter = Me.parametersList.FirstOrDefault(Function(p) p.ParameterName IsNot Nothing AndAlso p.ParameterName = parameterName)

        ' With names @a, @b, @a, IndexOf("@a") returns 0, the first match.
        Return If(result IsNot Nothing, Me.parametersList.IndexOf(result), -1)
    End Function

    Public Overrides Sub Insert(index As Integer, value As Object)
        ' Shifts later items up one place; index may equal Count to append, and anything outside 0
        ' to Count throws.
        Me.parametersList.Insert(index, CType(value, DbParameter))
    End Sub

    Public Overrides ReadOnly Property IsFixedSize As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsSynchronized As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub Remove(value As Object)
        Me.parametersList.Remove(CType(value, DbParameter))
    End Sub

    Public Overrides Sub RemoveAt(index As Integer)
        Me.parametersList.RemoveAt(index)
    End Sub

    Public Overrides Sub RemoveAt(parameterName As String)
        ' Only the first parameter with that name is removed; an unknown name leaves the list
        ' unchanged.
        Dim parameter As DbParameter = Me.parametersList.FirstOrDefault(Function(p) p.ParameterName IsNot Nothing AndAlso p.ParameterName = parameterName)

        If parameter IsNot Nothing Then
            Me.parametersList.Remove(parameter)
        End If
    End Sub

    Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
        ' Replaces the item in place and cannot append, so index must already exist.
        Me.parametersList(index) = value
    End Sub

    Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
        Dim parameter = Me.parametersList.FirstOrDefault(Function(p) p.ParameterName IsNot Nothing AndAlso p.ParameterName = parameterName)
    End Sub

    Public Overrides ReadOnly Property SyncRoot As Object
        Get
            Return Nothing
        End Get
    End Property
End Class
