Imports System.Diagnostics
Imports VTBase80

''' <summary>
''' Formatting and program helpers that the parts call as VTUtility80.CUtility.
''' </summary>
Public Class CUtility

    ''' <summary>
    ''' True when another copy of this program is already running.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Function PrevInstance() As Boolean
        Dim sProgram As String = IO.Path.GetFileNameWithoutExtension(Reflection.Assembly.GetCallingAssembly().Location)
        Dim oCurrent As Process = Process.GetCurrentProcess()
        For Each oProcess As Process In Process.GetProcesses()
            If oProcess.Id <> oCurrent.Id AndAlso RunsProgram(oProcess, sProgram) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Windows names a process after its program; Mono names it after the runtime, and the
    ''' process's command line names the program.
    ''' </summary>
    Private Shared Function RunsProgram(ByVal oProcess As Process, ByVal sProgram As String) As Boolean
        Try
            If String.Equals(oProcess.ProcessName, sProgram, StringComparison.OrdinalIgnoreCase) Then Return True
            Dim sCommandLine As String = "/proc/" & oProcess.Id & "/cmdline"
            If Not IO.File.Exists(sCommandLine) Then Return False
            ' The program is the process's own name, or the first argument after the runtime's options.
            Dim asArguments() As String = IO.File.ReadAllText(sCommandLine).Split(ChrW(0))
            Dim sRun As String = asArguments(0)
            If IO.Path.GetFileName(sRun).StartsWith("mono", StringComparison.OrdinalIgnoreCase) Then
                sRun = asArguments.Skip(1).FirstOrDefault(Function(s) Not s.StartsWith("-"))
            End If
            If sRun IsNot Nothing AndAlso sRun.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(IO.Path.GetFileNameWithoutExtension(sRun), sProgram, StringComparison.OrdinalIgnoreCase) Then Return True
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is InvalidOperationException
            ' the process ended while it was read
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Plays a .wav file without waiting for it; a missing file plays nothing.
    ''' </summary>
    Public Shared Sub PlaySound(ByVal sPath As String)
        If String.IsNullOrEmpty(sPath) OrElse Not IO.File.Exists(sPath) Then Exit Sub
        Try
            Dim oPlayer As New System.Media.SoundPlayer(sPath)
            oPlayer.Play()
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is IO.IOException
            ' not a playable wave file, or no sound device
        End Try
    End Sub

    ''' <summary>
    ''' A price with at least two and at most four decimals: 12.5 gives "12.50", 0.12345 gives
    ''' "0.1235".
    ''' </summary>
    Public Shared Function FormatPrice(ByVal fPrice As Single) As String
        Return CDbl(fPrice).ToString("0.00##")
    End Function

    Public Shared Function FormatVolume(ByVal fVolume As Single) As String
        Return CDbl(fVolume).ToString("#,##0")
    End Function

    Public Shared Function FormatNumberEx(ByVal fValue As Single) As String
        Return CDbl(fValue).ToString("#,##0.00")
    End Function

    ''' <summary>
    ''' A bar's date as its periodicity shows it: the time for minute bars, seconds too for ticks,
    ''' the date only for daily and longer bars.
    ''' </summary>
    Public Shared Function FormatDate(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        Select Case nPeriodicity
            Case enuPeriodicity.Tick, enuPeriodicity.Shares, enuPeriodicity.Range
                Return dDate.ToString("MM/dd/yyyy HH:mm:ss")
            Case enuPeriodicity.Minute
                Return dDate.ToString("MM/dd/yyyy HH:mm")
            Case Else
                Return dDate.ToString("MM/dd/yyyy")
        End Select
    End Function

    ''' <summary>
    ''' The change of bar nRec's close from the bar before (nRec -1 means the last bar), in price
    ''' and in percent of the earlier close. Both are 0 without two bars.
    ''' </summary>
    Public Shared Sub CalculateNetChange(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByRef fNet As Single, ByRef fNetPct As Single)
        fNet = 0
        fNetPct = 0
        If oDP Is Nothing Then Exit Sub
        If nRec < 0 Then nRec = oDP.NumRec - 1
        If nRec < 1 OrElse nRec >= oDP.NumRec Then Exit Sub
        fNet = oDP.Close(nRec) - oDP.Close(nRec - 1)
        If oDP.Close(nRec - 1) <> 0 Then
            fNetPct = fNet / oDP.Close(nRec - 1) * 100
        End If
    End Sub

    ''' <summary>
    ''' The periodicities and compressions of the timeframes the strategy manager (goVote) holds,
    ''' in its order. False, and the arrays untouched, when it holds none.
    ''' </summary>
    Public Function LoadPCs(ByRef ePCs() As enuPeriodicity, ByRef nPCs() As Short) As Boolean
        If goVote Is Nothing OrElse goVote.NumPeriods = 0 Then Return False
        ReDim ePCs(goVote.NumPeriods - 1)
        ReDim nPCs(goVote.NumPeriods - 1)
        For i As Integer = 0 To goVote.NumPeriods - 1
            ePCs(i) = goVote.Period(i).Periodicity
            nPCs(i) = goVote.Period(i).Compression
        Next
        Return True
    End Function

End Class
