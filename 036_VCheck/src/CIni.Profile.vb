Imports System.IO
Imports System.Text

''' <summary>
''' kernel32's GetPrivateProfileString, WritePrivateProfileString and WritePrivateProfileSection,
''' which Mono lacks, done in managed code with the same results: sections and keys match without
''' case, values are trimmed and lose one pair of enclosing quotes, a missing key gives the
''' default, a value cut to the buffer returns nSize - 1 (a list nSize - 2), writing keeps the
''' rest of the file. The files are read and written in the system code page.
''' </summary>
Partial Public Class CIni

    Private Shared ReadOnly moProfileLock As New Object

    Private Shared Function ReadProfile(ByVal sPath As String) As List(Of String)
        If Not File.Exists(sPath) Then
            Return New List(Of String)
        End If
        Return New List(Of String)(File.ReadAllLines(sPath, Encoding.Default))
    End Function

    Private Shared Sub WriteProfile(ByVal sPath As String, ByVal asLines As List(Of String))
        File.WriteAllText(sPath, String.Join(vbCrLf, asLines.ToArray()) & vbCrLf, Encoding.Default)
    End Sub

    ''' <summary>
    ''' The name of a "[Section]" line, or Nothing for any other line.
    ''' </summary>
    Private Shared Function ProfileSectionName(ByVal sLine As String) As String
        Dim sText As String = sLine.Trim()
        Dim nEnd As Integer
        If sText.StartsWith("[") Then
            nEnd = sText.IndexOf("]"c)
            If nEnd > 0 Then
                Return sText.Substring(1, nEnd - 1).Trim()
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The key of a "Key=Value" line, or Nothing for blank lines, comments and section lines.
    ''' </summary>
    Private Shared Function ProfileKey(ByVal sLine As String) As String
        Dim sText As String = sLine.Trim()
        Dim nEqual As Integer
        If sText.Length = 0 OrElse sText.StartsWith(";") OrElse Not (ProfileSectionName(sText) Is Nothing) Then
            Return Nothing
        End If
        nEqual = sText.IndexOf("="c)
        If nEqual < 0 Then
            Return sText
        End If
        Return sText.Substring(0, nEqual).Trim()
    End Function

    ''' <summary>
    ''' The first and past-the-last line of sSection's body; the first is -1 when the file has no
    ''' such section.
    ''' </summary>
    Private Shared Sub FindProfileSection(ByVal asLines As List(Of String), ByVal sSection As String, ByRef nFirst As Integer, ByRef nEnd As Integer)
        Dim nIt As Integer
        Dim sName As String
        nFirst = -1
        nEnd = asLines.Count
        For nIt = 0 To asLines.Count - 1
            sName = ProfileSectionName(asLines(nIt))
            If Not (sName Is Nothing) Then
                If nFirst >= 0 Then
                    nEnd = nIt
                    Exit Sub
                End If
                If String.Compare(sName, sSection.Trim(), StringComparison.OrdinalIgnoreCase) = 0 Then
                    nFirst = nIt + 1
                End If
            End If
        Next nIt
    End Sub

    Private Shared Function FindProfileKey(ByVal asLines As List(Of String), ByVal nFirst As Integer, ByVal nEnd As Integer, ByVal sItem As String) As Integer
        Dim nIt As Integer
        For nIt = nFirst To nEnd - 1
            If String.Compare(ProfileKey(asLines(nIt)), sItem.Trim(), StringComparison.OrdinalIgnoreCase) = 0 Then
                Return nIt
            End If
        Next nIt
        Return -1
    End Function

    ''' <summary>
    ''' GetPrivateProfileString: sSection Nothing lists the section names, sItem Nothing lists the
    ''' keys of sSection (each name ends with a null, the list with two).
    ''' </summary>
    Private Shared Function GPPS(ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String, ByRef lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
        Dim asLines As List(Of String)
        Dim asNames As New List(Of String)
        Dim sResult As String
        Dim nFirst As Integer
        Dim nEnd As Integer
        Dim nLine As Integer
        Dim nIt As Integer
        Dim nReturn As Integer

        SyncLock moProfileLock
            asLines = ReadProfile(lpFileName)
        End SyncLock

        If sSection Is Nothing OrElse sItem Is Nothing Then
            If sSection Is Nothing Then
                For nIt = 0 To asLines.Count - 1
                    If Not (ProfileSectionName(asLines(nIt)) Is Nothing) Then
                        asNames.Add(ProfileSectionName(asLines(nIt)))
                    End If
                Next nIt
            Else
                FindProfileSection(asLines, sSection, nFirst, nEnd)
                If nFirst >= 0 Then
                    For nIt = nFirst To nEnd - 1
                        If Not (ProfileKey(asLines(nIt)) Is Nothing) Then
                            asNames.Add(ProfileKey(asLines(nIt)))
                        End If
                    Next nIt
                End If
            End If
            sResult = ""
            For nIt = 0 To asNames.Count - 1
                sResult &= asNames(nIt) & vbNullChar
            Next nIt
            nReturn = sResult.Length
            If nSize < 2 Then
                sResult = ""
                nReturn = 0
            ElseIf sResult.Length > nSize - 1 Then
                sResult = sResult.Substring(0, nSize - 2) & vbNullChar
                nReturn = nSize - 2
            End If
        Else
            sResult = Nothing
            FindProfileSection(asLines, sSection, nFirst, nEnd)
            If nFirst >= 0 Then
                nLine = FindProfileKey(asLines, nFirst, nEnd, sItem)
                If nLine >= 0 Then
                    sResult = asLines(nLine).Trim()
                    If sResult.IndexOf("="c) < 0 Then
                        sResult = ""
                    Else
                        sResult = sResult.Substring(sResult.IndexOf("="c) + 1).Trim()
                    End If
                    If sResult.Length >= 2 AndAlso (sResult.StartsWith("""") OrElse sResult.StartsWith("'")) AndAlso sResult.EndsWith(sResult.Substring(0, 1)) Then
                        sResult = sResult.Substring(1, sResult.Length - 2)
                    End If
                End If
            End If
            If sResult Is Nothing Then
                sResult = If(sDefault, "").TrimEnd(" "c)
            End If
            If nSize < 1 Then
                sResult = ""
            ElseIf sResult.Length > nSize - 1 Then
                sResult = sResult.Substring(0, nSize - 1)
            End If
            nReturn = sResult.Length
        End If

        lpReturnedString = (sResult & vbNullChar).PadRight(Math.Max(nSize, sResult.Length + 1), Chr(0))
        Return nReturn
    End Function

    ''' <summary>
    ''' WritePrivateProfileString: sItem Nothing deletes the section, sNewValue Nothing deletes the
    ''' key. Returns 0 when the file cannot be written.
    ''' </summary>
    Private Shared Function WPPS(ByVal sSection As String, ByVal sItem As String, ByVal sNewValue As String, ByVal lpFileName As String) As Int32
        Dim asLines As List(Of String)
        Dim nFirst As Integer
        Dim nEnd As Integer
        Dim nLine As Integer

        If sSection Is Nothing Then
            Return 1
        End If
        Try
            SyncLock moProfileLock
                asLines = ReadProfile(lpFileName)
                FindProfileSection(asLines, sSection, nFirst, nEnd)
                If sItem Is Nothing Then
                    If nFirst >= 0 Then
                        asLines.RemoveRange(nFirst - 1, nEnd - nFirst + 1)
                    End If
                Else
                    If nFirst < 0 Then
                        If sNewValue Is Nothing Then
                            Return 1
                        End If
                        asLines.Add("[" & sSection & "]")
                        nFirst = asLines.Count
                        nEnd = nFirst
                    End If
                    nLine = FindProfileKey(asLines, nFirst, nEnd, sItem)
                    If sNewValue Is Nothing Then
                        If nLine >= 0 Then
                            asLines.RemoveAt(nLine)
                        End If
                    ElseIf nLine >= 0 Then
                        asLines(nLine) = sItem & "=" & sNewValue
                    Else
                        ' After the section's last non-blank line.
                        nLine = nEnd
                        Do While nLine > nFirst AndAlso asLines(nLine - 1).Trim().Length = 0
                            nLine -= 1
                        Loop
                        asLines.Insert(nLine, sItem & "=" & sNewValue)
                    End If
                End If
                WriteProfile(lpFileName, asLines)
            End SyncLock
            Return 1
        Catch ex As IOException
            Return 0
        Catch ex As UnauthorizedAccessException
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' WritePrivateProfileSection: lpString holds "Key=Value" entries, each ending with a null,
    ''' and replaces the whole body of the section.
    ''' </summary>
    Private Shared Function WritePrivateProfileSection(ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Long
        Dim asLines As List(Of String)
        Dim asEntries As New List(Of String)
        Dim nFirst As Integer
        Dim nEnd As Integer

        For Each sEntry As String In If(lpString, "").Split(Chr(0))
            If sEntry.Length > 0 Then
                asEntries.Add(sEntry)
            End If
        Next
        Try
            SyncLock moProfileLock
                asLines = ReadProfile(lpFileName)
                FindProfileSection(asLines, lpAppName, nFirst, nEnd)
                If nFirst < 0 Then
                    asLines.Add("[" & lpAppName & "]")
                    nFirst = asLines.Count
                    nEnd = nFirst
                End If
                asLines.RemoveRange(nFirst, nEnd - nFirst)
                asLines.InsertRange(nFirst, asEntries)
                WriteProfile(lpFileName, asLines)
            End SyncLock
            Return 1
        Catch ex As IOException
            Return 0
        Catch ex As UnauthorizedAccessException
            Return 0
        End Try
    End Function

End Class
