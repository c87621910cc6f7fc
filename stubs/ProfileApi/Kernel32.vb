' Stand-in for the profile functions of Windows' KERNEL32.DLL (GetPrivateProfileInt,
' GetPrivateProfileString, WritePrivateProfileString), which Mono does not have: it reads and writes
' the ini file itself. [section] and key=value lines; section and key names match without regard to case.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Public Module Kernel32

    Public Function GetPrivateProfileInt(ByVal lpAppName As String, ByVal lpKeyName As String,
                                         ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
        Dim value As String = ReadKey(lpAppName, lpKeyName, lpFileName)
        If value Is Nothing Then Return nDefault
        Return CInt(Fix(Microsoft.VisualBasic.Val(value)))
    End Function

    Public Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String,
                                            ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer,
                                            ByVal lpFileName As String) As Integer
        Dim value As String = If(ReadKey(lpAppName, lpKeyName, lpFileName), If(lpDefault, ""))
        If value.Length > nSize - 1 Then value = value.Substring(0, Math.Max(nSize - 1, 0))
        lpReturnedString.Length = 0
        lpReturnedString.Append(value)
        Return value.Length
    End Function

    ''' <summary>Replaces the key's value, or adds the key (and its section, and the file); every other line stays.</summary>
    Public Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String,
                                              ByVal lpString As String, ByVal lpFileName As String) As Integer
        Dim lines As List(Of String) = ReadLines(lpFileName)
        Dim sectionEnd As Integer
        Dim keyLine As Integer = FindKey(lines, lpAppName, lpKeyName, sectionEnd)
        If keyLine >= 0 Then
            lines(keyLine) = lpKeyName & "=" & lpString
        ElseIf sectionEnd >= 0 Then
            lines.Insert(sectionEnd, lpKeyName & "=" & lpString)
        Else
            lines.Add("[" & lpAppName & "]")
            lines.Add(lpKeyName & "=" & lpString)
        End If
        File.WriteAllLines(lpFileName, lines)
        Return 1
    End Function

    Private Function ReadLines(ByVal fileName As String) As List(Of String)
        If Not File.Exists(fileName) Then Return New List(Of String)
        Return New List(Of String)(File.ReadAllLines(fileName))
    End Function

    Private Function ReadKey(ByVal section As String, ByVal key As String, ByVal fileName As String) As String
        Dim lines As List(Of String) = ReadLines(fileName)
        Dim keyLine As Integer = FindKey(lines, section, key, 0)
        If keyLine < 0 Then Return Nothing
        Return lines(keyLine).Substring(lines(keyLine).IndexOf("="c) + 1).Trim()
    End Function

    ''' <summary>The index of the key's line in the section, or -1. sectionEnd is the index after the
    ''' section's last key line, or -1 when there is no such section.</summary>
    Private Function FindKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String,
                             ByRef sectionEnd As Integer) As Integer
        Dim inSection As Boolean = False
        sectionEnd = -1
        For n As Integer = 0 To lines.Count - 1
            Dim line As String = lines(n).Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
                If inSection Then sectionEnd = n + 1
            ElseIf inSection AndAlso line <> "" Then
                sectionEnd = n + 1
                Dim equals As Integer = line.IndexOf("="c)
                If equals > 0 AndAlso String.Equals(line.Substring(0, equals).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return n
            End If
        Next
        Return -1
    End Function

End Module
