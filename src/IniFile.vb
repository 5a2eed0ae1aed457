''' <summary>
''' Reads and writes an ini file of [section] lines and key=value lines. Sections and keys match
''' without regard to case. Writing creates the file, the section and the key where they are absent.
''' </summary>
Public Class IniFile
    Private strFilePath As String

    Public Sub New(ByVal strPath As String)
        strFilePath = strPath
    End Sub

    Public Function GetString(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As String
        Dim strLines As List(Of String) = ReadLines()
        Dim intLine As Integer = FindKey(strLines, strSection, strKey, Nothing)
        If intLine < 0 Then Return strDefault
        Return strLines(intLine).Substring(strLines(intLine).IndexOf("=") + 1).Trim()
    End Function

    ''' <summary>
    ''' An absent key or a value that is not a number gives the default.
    ''' </summary>
    Public Function GetInteger(ByVal strSection As String, ByVal strKey As String, ByVal intDefault As Integer) As Integer
        Dim strValue As String = GetString(strSection, strKey, "")
        If IsNumeric(strValue) Then Return CInt(strValue)
        Return intDefault
    End Function

    Public Sub WriteString(ByVal strSection As String, ByVal strKey As String, ByVal strValue As String)
        Dim strLines As List(Of String) = ReadLines()
        Dim intSectionEnd As Integer
        Dim intLine As Integer = FindKey(strLines, strSection, strKey, intSectionEnd)
        If intLine >= 0 Then
            strLines(intLine) = strKey & "=" & strValue
        ElseIf intSectionEnd >= 0 Then
            strLines.Insert(intSectionEnd, strKey & "=" & strValue)
        Else
            strLines.Add("[" & strSection & "]")
            strLines.Add(strKey & "=" & strValue)
        End If
        System.IO.File.WriteAllLines(strFilePath, strLines)
    End Sub

    Public Sub WriteInteger(ByVal strSection As String, ByVal strKey As String, ByVal intValue As Integer)
        WriteString(strSection, strKey, CStr(intValue))
    End Sub

    Private Function ReadLines() As List(Of String)
        If System.IO.File.Exists(strFilePath) Then Return New List(Of String)(System.IO.File.ReadAllLines(strFilePath))
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Returns the line of the key in the section, or -1. intSectionEnd is the line after the last
    ''' entry of the section, or -1 when there is no such section.
    ''' </summary>
    Private Function FindKey(ByVal strLines As List(Of String), ByVal strSection As String, ByVal strKey As String, _
                             ByRef intSectionEnd As Integer) As Integer
        Dim blnInSection As Boolean = False
        intSectionEnd = -1
        For i As Integer = 0 To strLines.Count - 1
            Dim strLine As String = strLines(i).Trim()
            If strLine.StartsWith("[") And strLine.EndsWith("]") Then
                blnInSection = String.Equals(strLine.Substring(1, strLine.Length - 2).Trim(), strSection, StringComparison.OrdinalIgnoreCase)
                If blnInSection Then intSectionEnd = i + 1
            ElseIf blnInSection And strLine <> "" Then
                intSectionEnd = i + 1
                Dim intPos As Integer = strLine.IndexOf("=")
                If intPos > 0 AndAlso String.Equals(strLine.Substring(0, intPos).Trim(), strKey, StringComparison.OrdinalIgnoreCase) Then Return i
            End If
        Next
        Return -1
    End Function

End Class
