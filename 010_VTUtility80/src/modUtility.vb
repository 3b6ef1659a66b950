''' <summary>
''' General helpers that the parts call as VTUtility80.modUtility.
''' </summary>
Public Module modUtility

    ''' <summary>
    ''' True while the program runs with its debug output (CGDIPlus shows its render time then).
    ''' </summary>
    Public gbDebug As Boolean

    ''' <summary>
    ''' A typed IIf: tTrue when bCondition holds, else tFalse (both are evaluated, as with IIf).
    ''' </summary>
    Public Function TIIf(Of T)(ByVal bCondition As Boolean, ByVal tTrue As T, ByVal tFalse As T) As T
        If bCondition Then
            Return tTrue
        End If
        Return tFalse
    End Function

    ''' <summary>
    ''' True when sFileName can name a file (no character the file system refuses, not empty); else
    ''' False with the reason in sReason. sPath is the full path the name came from, for the message.
    ''' </summary>
    Public Function ValidFileName(ByVal sFileName As String, ByVal sPath As String, ByRef sReason As String) As Boolean
        If String.IsNullOrEmpty(sFileName) OrElse sFileName.Trim.Length = 0 Then
            sReason = VCheck.modLocalize.TL("The file name of '%1' is empty.", sPath)
            Return False
        End If
        Dim nBad As Integer = sFileName.IndexOfAny(IO.Path.GetInvalidFileNameChars())
        If nBad >= 0 Then
            sReason = VCheck.modLocalize.TL("The file name of '%1' holds the character '%2', which a file name can't hold.", sPath, sFileName.Substring(nBad, 1))
            Return False
        End If
        sReason = ""
        Return True
    End Function

    ''' <summary>
    ''' The folder an installed product (sProduct.exe) was installed in, from its App Paths key in the
    ''' registry; "" when it isn't installed.
    ''' </summary>
    Public Function InstallPath(ByVal sProduct As String) As String
        Using oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(VCheck.modConstants.REG_APP_PATH & sProduct & ".exe")
            If oKey Is Nothing Then Return ""
            Return CStr(oKey.GetValue("Path", ""))
        End Using
    End Function

End Module
