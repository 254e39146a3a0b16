Imports System.IO

''' <summary>
''' Settings of an ini-style file such as a .pkgdef: "[section]" lines, each followed by key=value
''' lines. Sections and keys are matched as written, quotes included, ignoring case.
''' </summary>
Friend Class IniFileReaderWriter

    Private ReadOnly lines As String()

    Public Sub New(path As String)
        lines = File.ReadAllLines(path)
    End Sub

    ''' <summary>The value as written after "=", Nothing when the section has no such key.</summary>
    Public Function GetSetting(section As String, key As String) As String
        Dim currentSection As String = Nothing
        For Each line As String In lines.Select(Function(l) l.Trim())
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                currentSection = line.Substring(1, line.Length - 2)
            ElseIf String.Equals(currentSection, section, StringComparison.OrdinalIgnoreCase) Then
                Dim i As Integer = line.IndexOf("="c)
                If i > 0 AndAlso String.Equals(line.Substring(0, i).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    Return line.Substring(i + 1).Trim()
                End If
            End If
        Next
        Return Nothing
    End Function
End Class
