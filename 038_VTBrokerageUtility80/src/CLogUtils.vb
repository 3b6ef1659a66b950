Imports System.IO
Imports VTBase80

''' <summary>
''' The brokerage log: a text file in the Brokerage folder that the engine and the broker clients
''' append to. Its detail level and archive interval come from the brokerage settings
''' ([Brokerage Log] Log Level and Archive Days). Until Initialize runs, nothing is written.
''' </summary>
Public Class CLogUtils

    ''' <summary>
    ''' How routine a message is. A message is written when its frequency is at or below the
    ''' configured level, so critical information is always written.
    ''' </summary>
    Public Enum enuLogFrequency
        CriticalInfo = 0
        enuMedium = 1
        enuHigh = 2
    End Enum

    Private Const INI_SECTION_LOG As String = "Brokerage Log"
    Private Const INI_ITEM_LEVEL As String = "Log Level"
    Private Const INI_ITEM_ARCHIVE_DAYS As String = "Archive Days"
    Private Const LOG_FILE As String = "\Brokerage\Brokerage.log"

    Private Shared msLogPath As String
    Private Shared mnLevel As enuLogFrequency = enuLogFrequency.enuMedium
    Private Shared mnArchiveDays As Integer = 7
    Private Shared ReadOnly moLock As New Object

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reads the level and archive interval and opens the log for writing.
    ''' </summary>
    Public Shared Sub Initialize(ByVal oIni As VCheck.CIni)
        SyncLock moLock
            mnLevel = CType(oIni.LoadData(INI_SECTION_LOG, INI_ITEM_LEVEL, CInt(enuLogFrequency.enuMedium)), enuLogFrequency)
            mnArchiveDays = oIni.LoadData(INI_SECTION_LOG, INI_ITEM_ARCHIVE_DAYS, 7)
            msLogPath = VTUtility80.modAppUtils.AppPath & LOG_FILE
            Directory.CreateDirectory(Path.GetDirectoryName(msLogPath))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Moves the log aside as Brokerage_yyyyMMdd.log (the date of its first line) once that
    ''' line is older than the archive interval; a new log starts with the next line. An interval
    ''' of 0 or less keeps one log.
    ''' </summary>
    Public Shared Sub ArchiveLog()
        Dim sFirstLine As String
        Dim dStarted As Date
        Dim sArchive As String

        SyncLock moLock
            If msLogPath Is Nothing OrElse mnArchiveDays <= 0 OrElse Not File.Exists(msLogPath) Then Exit Sub

            Using oReader As New StreamReader(msLogPath)
                sFirstLine = oReader.ReadLine()
            End Using
            If sFirstLine Is Nothing OrElse sFirstLine.Length < 10 Then Exit Sub
            If Not Date.TryParseExact(sFirstLine.Substring(0, 10), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dStarted) Then Exit Sub
            If (Now.Date - dStarted).TotalDays < mnArchiveDays Then Exit Sub

            sArchive = Path.Combine(Path.GetDirectoryName(msLogPath), Path.GetFileNameWithoutExtension(msLogPath) & "_" & dStarted.ToString("yyyyMMdd") & Path.GetExtension(msLogPath))
            If File.Exists(sArchive) Then File.Delete(sArchive)
            File.Move(msLogPath, sArchive)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Appends a time-stamped line, if the level lets it through.
    ''' </summary>
    Public Shared Sub LogIt(ByVal sMessage As String, Optional ByVal nFrequency As enuLogFrequency = enuLogFrequency.enuMedium)
        Dim sNativeErrInfo As String = String.Empty

        Try
            SyncLock moLock
                If msLogPath Is Nothing OrElse nFrequency > mnLevel Then Exit Sub
                File.AppendAllText(msLogPath, Now.ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture) & vbTab & sMessage & vbCrLf)
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stops logging until the next Initialize.
    ''' </summary>
    Public Shared Sub Terminate()
        SyncLock moLock
            msLogPath = Nothing
        End SyncLock
    End Sub

End Class
