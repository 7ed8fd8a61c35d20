Imports System.IO

''' <summary>
''' Reads the .INI file that holds the field mapping. Section and key names compare without regard
''' to case, as in Windows INI files; blank lines and ; comments are skipped.
''' </summary>
Public Class ComINI

    ''' <summary>
    ''' The rows of each section, in file order, keyed by section name.
    ''' </summary>
    Private Function _readSections(ByVal path As String) As Dictionary(Of String, List(Of String))
        Dim sections As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        Dim current As List(Of String) = Nothing
        For Each rawLine As String In File.ReadAllLines(path)
            Dim line As String = rawLine.Trim()
            If line.Length = 0 OrElse line.StartsWith(";") Then
                Continue For
            End If
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                Dim name As String = line.Substring(1, line.Length - 2).Trim()
                If Not sections.ContainsKey(name) Then
                    sections.Add(name, New List(Of String))
                End If
                current = sections(name)
            ElseIf current IsNot Nothing Then
                current.Add(line)
            End If
        Next
        Return sections
    End Function

    Public Function ExisteSection(ByVal path As String, ByVal section As String) As Boolean
        Return _readSections(path).ContainsKey(section)
    End Function

    ''' <summary>
    ''' The value of the key, or Nothing when the section or the key is absent.
    ''' </summary>
    Public Function GetCle(ByVal path As String, ByVal section As String, ByVal key As String) As String
        For Each row As String In GetSectionCles(path, section)
            Dim eq As Integer = row.IndexOf("="c)
            If eq > 0 AndAlso String.Equals(row.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                Return row.Substring(eq + 1).Trim()
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The section's rows as "key=value" strings, in file order; none when the section is absent.
    ''' </summary>
    Public Function GetSectionCles(ByVal path As String, ByVal section As String) As List(Of String)
        Dim sections = _readSections(path)
        If sections.ContainsKey(section) Then
            Return sections(section)
        End If
        Return New List(Of String)
    End Function

End Class
