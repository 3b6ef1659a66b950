''' <summary>
''' The update of the scripts installed with the program.
''' </summary>
Partial Public Class CUtility

    ''' <summary>
    ''' Installs the new versions of installed files that an update left in sPath &amp; sUpdateFolder
    ''' (the files of sExtension there replace those of the same name in sPath), once for each
    ''' version of the update: the newest time among its files, recorded under sVersionKey (section
    ''' "Updates") of the settings sIniPath, table sTable. The user is told which files were replaced
    ''' (sMessage, then their names; sTitle as the caption). True when files were replaced.
    ''' </summary>
    Public Function ReplaceFiles(ByVal sPath As String, ByVal sUpdateFolder As String, ByVal sExtension As String, ByVal sIniPath As String, ByVal sTable As String, ByVal sVersionKey As String, ByVal sMessage As String, ByVal sTitle As String) As Boolean
        Dim sUpdatePath As String = IO.Path.Combine(sPath, sUpdateFolder)
        If Not IO.Directory.Exists(sUpdatePath) Then Return False
        Dim asFiles() As String = IO.Directory.GetFiles(sUpdatePath, "*" & sExtension)
        If asFiles.Length = 0 Then Return False

        Dim sVersion As String = asFiles.Max(Function(sFile) IO.File.GetLastWriteTimeUtc(sFile)).Ticks.ToString
        Dim oIni As New CIni(sIniPath, sTable)
        Try
            If oIni.LoadData("Updates", sVersionKey, "") = sVersion Then Return False

            Dim sReplaced As String = ""
            For Each sFile As String In asFiles
                IO.File.Copy(sFile, IO.Path.Combine(sPath, IO.Path.GetFileName(sFile)), True)
                sReplaced = sReplaced & vbCrLf & IO.Path.GetFileNameWithoutExtension(sFile)
            Next
            oIni.SaveData("Updates", sVersionKey, sVersion)
            MsgBox(sMessage & vbCrLf & sReplaced, MsgBoxStyle.Information, sTitle)
            Return True
        Finally
            oIni.Dispose()
        End Try
    End Function

End Class
