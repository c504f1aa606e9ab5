' Stand-in for the script hook's settings: a plain INI file, read on each call and written at once.

Public Class SettingsFile

    Private ReadOnly path As String

    Friend Sub New(ByVal file As String)
        path = file
    End Sub

    Public Function GetValueString(ByVal category As String, ByVal name As String, ByVal defaultValue As String) As String
        Dim lines As List(Of String) = ReadLines()
        Dim i As Integer = IndexOf(lines, category, name)
        If i < 0 Then Return defaultValue
        Return lines(i).Substring(lines(i).IndexOf("="c) + 1).Trim()
    End Function

    ''' <summary>
    ''' Writes name=value into [category], adding the entry, and the section, where missing.
    ''' </summary>
    Public Sub SetValue(ByVal category As String, ByVal name As String, ByVal value As Object)
        Dim lines As List(Of String) = ReadLines()
        Dim entry As String = name & "=" & value.ToString()
        Dim i As Integer = IndexOf(lines, category, name)
        If i >= 0 Then
            lines(i) = entry
        Else
            Dim header As Integer = lines.FindIndex(Function(l) IsHeader(l, category))
            If header < 0 Then
                lines.Add("[" & category & "]")
                lines.Add(entry)
            Else
                lines.Insert(header + 1, entry)
            End If
        End If
        ' Written to disk at once here; the script hook's SettingsFile keeps changes until its
        ' Save is called.
        IO.File.WriteAllLines(path, lines)
    End Sub

    ''' <summary>
    ''' The entry read as a key name, else the default.
    ''' </summary>
    Public Function GetValueKey(ByVal category As String, ByVal name As String, ByVal defaultValue As Keys) As Keys
        Dim text As String = GetValueString(category, name, "")
        If [Enum].IsDefined(GetType(Keys), text) Then Return CType([Enum].Parse(GetType(Keys), text), Keys)
        Return defaultValue
    End Function

    Private Function ReadLines() As List(Of String)
        If Not IO.File.Exists(path) Then Return New List(Of String)
        Return New List(Of String)(IO.File.ReadAllLines(path))
    End Function

    Private Shared Function IsHeader(ByVal line As String, ByVal category As String) As Boolean
        Return String.Equals(line.Trim(), "[" & category & "]", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The line of name=... in [category], or -1.
    ''' </summary>
    Private Shared Function IndexOf(ByVal lines As List(Of String), ByVal category As String, ByVal name As String) As Integer
        Dim inCategory As Boolean = False
        For i As Integer = 0 To lines.Count - 1
            If lines(i).Trim().StartsWith("[") Then
                inCategory = IsHeader(lines(i), category)
            ElseIf inCategory AndAlso lines(i).Contains("=") AndAlso
                    String.Equals(lines(i).Split("="c)(0).Trim(), name, StringComparison.OrdinalIgnoreCase) Then
                Return i
            End If
        Next
        Return -1
    End Function

End Class
