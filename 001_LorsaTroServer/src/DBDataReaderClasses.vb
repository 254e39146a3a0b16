' Presents an in-memory list of rows, each a dictionary from column name to value, through the
' ADO.NET DbDataReader API so code written against a reader can walk it. Read moves a shared row
' index forward. The typed getters, the indexers and GetValues all read the row that index points
' at, turning an ordinal into a key by its position in that row's key enumeration. Column names,
' count, ordinal lookup and field type come from the first row instead, so every row needs the
' same keys in the same order. The two enums use the numbers System.Data uses for its enums of the
' same names.
Imports System.Data.Common

Public Class DBDataReaderService
    Inherits DbDataReader

    ''' <summary>
    ''' False from construction until Close is called; IsClosed reports it.
    ''' </summary>
    Dim isClosedValue As Boolean = True
    ''' <summary>
    ''' Position of the current row; -1 means Read has not yet been called, so the first Read lands
    ''' on row 0.
    ''' </summary>
    Private index = -1

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            ' True when the list holds any row at all, whatever Read has done so far.
            Return dict.Count > 0
        End Get
    End Property
    ''' <summary>
    ''' The constructor replaces this initial empty list with the caller's list, held by reference.
    ''' </summary>
    Public dict As New List(Of Dictionary(Of String, Object))

    Sub New(dict As List(Of Dictionary(Of String, Object)))

        Me.dict = dict

        isClosedValue = False

    End Sub

    ''' <summary>
    ''' Each call that gets past the guards moves one row on and reports whether that row exists.
    ''' With 2 rows the calls give index 0 True, 1 True, 2 False, 3 False. After that 2 &lt; 3, so
    ''' the guard returns False without moving.
    ''' </summary>
    Public Overrides Function Read() As Boolean
        If dict.Count = 0 Then
            Return False
        ElseIf dict.Count < index Then
            Return False
        Else
            index += 1
            Return dict.Count > index
        End If

    End Function

    ''' <summary>
    ''' Matches case-insensitively against the first row's keys by lowercasing both sides. With keys
    ''' Id and Name, GetOrdinal("NAME") gives 1, an unknown name gives -1, and an empty list gives
    ''' 0.
    ''' </summary>
    Public Overrides Function GetOrdinal(name As String) As Integer
        If dict.Count = 0 Then
            Return 0
        Else
            Dim cols = dict(0).Keys.Select(Function(key) key.ToLower).ToList
            Dim pos = cols.IndexOf(name.ToLower)
            If pos = -1 Then
                Return -1
            Else
                Return pos
            End If
        End If

    End Function

    Public Overrides Function GetValue(ordinal As Integer) As Object
        If dict.Count = 0 Then
            Return Nothing
        ElseIf dict.Count < index Then
            Return Nothing
        Else
            ' The ordinal is a position in this row's key enumeration, turned back into a key to
            ' fetch the value; with keys Id and Name, ordinal 1 returns the Name value.
            Dim cols = dict(index).Keys.ToList

            Return dict(index).Item(cols(ordinal))
        End If

    End Function
    Public Overrides Function GetInt32(ordinal As Integer) As Integer
        If dict.Count = 0 Then
            Return 0
        ElseIf dict.Count < index Then
            Return 0
        Else
            Dim cols = dict(index).Keys.ToList

            ' Convert.ToInt32 accepts any convertible value, such as a Long or a numeric string,
            ' and throws on values it cannot convert or that overflow Int32.
            Return Convert.ToInt32(dict(index).Item(cols(ordinal)))
        End If

    End Function

    Public Overrides Function GetInt64(ordinal As Integer) As Long
        If dict.Count = 0 Then
            Return 0
        ElseIf dict.Count < index Then
            Return 0
        Else
            Dim cols = dict(index).Keys.ToList

            Return Convert.ToInt64(dict(index).Item(cols(ordinal)))
        End If

    End Function

    Public Overrides Function GetDouble(ordinal As Integer) As Double
        If dict.Count = 0 Then
            Return 0
        ElseIf dict.Count < index Then
            Return 0
        Else
            Dim cols = dict(index).Keys.ToList

            Return Convert.ToDouble(dict(index).Item(cols(ordinal)))
        End If

    End Function

    Public Overrides Function GetString(ordinal As Integer) As String
        If dict.Count = 0 Then
            Return Nothing
        ElseIf dict.Count < index Then
            Return Nothing
        Else
            Dim cols = dict(index).Keys.ToList

            ' Any stored type is accepted and returned as its ToString text, so a number 5 comes
            ' back as "5".
            Return dict(index).Item(cols(ordinal)).ToString
        End If

    End Function

    Public Overrides Function GetByte(ordinal As Integer) As Byte
        If dict.Count = 0 Then
            Return 0
        ElseIf dict.Count < index Then
            Return 0
        Else
            Dim cols = dict(index).Keys.ToList

            ' CByte rounds fractional values and throws OverflowException for anything outside 0
            ' to 255.
            Return CByte(dict(index).Item(cols(ordinal)))
        End If

    End Function

    ''' <summary>
    ''' Default indexer by position; the overriding Item(ordinal) below forwards here, so both
    ''' return the same current-row value.
    ''' </summary>
    Default Public ReadOnly Property ReadProp(ordinal As Integer) As Object
        Get
            If dict.Count = 0 Then
                Return Nothing
            ElseIf dict.Count < index Then
                Return Nothing
            Else
                Dim cols = dict(index).Keys.ToList

                Return dict(index).Item(cols(ordinal))
            End If
        End Get
    End Property


    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            If dict.Count = 0 Then
                Return 0
            Else
                ' Counts the first row's keys, taking later rows to have the same columns.
                Return dict(0).Count
            End If

        End Get
    End Property

    Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
        Return False
    End Function

    Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
        Return 0
    End Function

    Public Overrides Function GetChar(ordinal As Integer) As Char
        Return Nothing
    End Function

    Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
        Return 0
    End Function

    Public Overrides Function GetDataTypeName(ordinal As Integer) As String
        Return Nothing
    End Function

    Public Overrides Function GetDateTime(ordinal As Integer) As Date
        Return Nothing
    End Function

    Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
        Return Nothing
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return Nothing
    End Function

    Public Overrides Function GetFieldType(ordinal As Integer) As Type
        If dict.Count = 0 Then
            Return Nothing
        Else
            ' The type comes from the first row's value, not from the current row; a null there
            ' gives Object.
            Return If(dict(0).Values(ordinal)?.GetType, GetType(Object))
        End If

    End Function

    Public Overrides Function GetFloat(ordinal As Integer) As Single
        Return 0
    End Function

    Public Overrides Function GetGuid(ordinal As Integer) As Guid
        Return Nothing
    End Function

    Public Overrides Function GetInt16(ordinal As Integer) As Short
        Return 0
    End Function

    Public Overrides Function GetName(ordinal As Integer) As String
        If dict.Count = 0 Then
            Return Nothing
        Else
            Dim cols = dict(0).Keys
            ' Names come from the first row's keys in their enumeration order, the same positions
            ' GetOrdinal returns.
            Return cols(ordinal)
        End If

    End Function

    Public Overrides Function GetSchemaTable() As DataTable
        Return Nothing
    End Function

    Public Overrides Function GetValues(values() As Object) As Integer
        If dict.Count = 0 Then
            Return 0
        Else
            ' This fills the slots that both the array and the current row have, in key order,
            ' and returns how many.
            Dim rowValues = dict(index).Values.ToList
            Dim count = Math.Min(values.Count, rowValues.Count)

            For i = 0 To count - 1
                values(i) = rowValues.ElementAt(i)
            Next

            Return count
        End If
    End Function

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return isClosedValue
        End Get
    End Property

    Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
        Return False
    End Function

    Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
        Get
            Return ReadProp(ordinal)
        End Get
    End Property

    Public Overrides ReadOnly Property Item(name As String) As Object
        Get
            ' Looks the name up directly in the current row's dictionary, using that dictionary's
            ' own key comparer rather than GetOrdinal's lowercase matching. A missing name throws
            ' KeyNotFoundException.
            Return dict(index).Item(name)
        End Get
    End Property

    Public Overrides Function NextResult() As Boolean
        If dict.Count = 0 Then
            Return False
        ElseIf index < dict.Count Then
            ' The rows are one result set: the rows left are passed over, and there is no next set.
            index = dict.Count
            Return False
        Else
            Return False
        End If
    End Function

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides Sub Close()
        isClosedValue = True
    End Sub

End Class

''' <summary>
''' Same members and numbers as System.Data.CommandType, so a cast between the two keeps the
''' meaning.
''' </summary>
Public Enum CommandType
    Text = 1
    StoredProcedure = 4
    TableDirect = 512
End Enum

''' <summary>
''' Same members and numbers as System.Data.ConnectionState.
''' </summary>
Public Enum ConnectionState
    Closed = 0
    Open = 1
    Connecting = 2
    Executing = 4
    Fetching = 8
    Broken = 16
End Enum
