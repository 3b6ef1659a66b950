' Base for the voting engine's voting and ranking blocks, which keep their own values in an ini
' table named by the block's UniqueID. LoadSettings opens that table, lets the subclass fill
' itself through ReadSettings, reads the ConfigDate and clears mbDirty. SaveSettings calls
' WriteSettings and stamps ConfigDate with the save time. msSettingsPath links the two: a save
' with no path goes back to the file last loaded or saved. A save to that same file is skipped
' while nothing has changed.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports VTBase80

''' <summary>
''' What the voting engine's own voting and ranking blocks share: their settings are a few values
''' kept in an ini table under the block's UniqueID (in the profile or the strategy file), they are
''' bound to no symbol, time frame or script, and they draw nothing of their own.
''' </summary>
Public MustInherit Class CVotingBlockBase
    Inherits CStrategyBlockBase

    ''' <summary>
    ''' The file last loaded from or saved to. SaveSettings uses it when given an empty path, and
    ''' compares against it to decide whether an unchanged block may skip writing.
    ''' </summary>
    Protected msSettingsPath As String = ""

    ''' <summary>Reads the block's values from its section of the ini table.</summary>
    Protected Friend MustOverride Sub ReadSettings(ByVal oIni As CIni)
    ''' <summary>Writes the block's values to its section of the ini table.</summary>
    Protected Friend MustOverride Sub WriteSettings(ByVal oIni As CIni)

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        ' With no open database, the ini table is opened from the path alone.
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection)
        Dim sNativeStack As String = String.Empty
        Try
            Dim oIni As CIni

            msSettingsPath = sStrategyPath
            ' The open DAO database is reused only when its Name matches sStrategyPath, compared
            ' without case. The profile and results paths play no part in loading.
            If oDB IsNot Nothing AndAlso StrComp(oDB.Name, sStrategyPath, CompareMethod.Text) = 0 Then
                oIni = New CIni(sStrategyPath, msUniqueID, sStrategyPassWord, oDB)
            Else
                oIni = New CIni(sStrategyPath, msUniqueID, sStrategyPassWord)
            End If
            ReadSettings(oIni)
            ' A block whose table has no General/ConfigDate gets 1/1/1970 as its settings date.
            mdSettingsDate = oIni.LoadData("General", "ConfigDate", #1/1/1970#)
            oIni.Dispose()
            ' Cleared after reading, so a following SaveSettings to the same path with bReSave
            ' False writes nothing.
            mbDirty = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sNativeStack As String = String.Empty
        Try
            Dim oIni As CIni

            ' An empty path means the file the settings came from or were last saved to.
            If Len(sPath) = 0 Then sPath = msSettingsPath
            ' Unchanged settings are written only when asked to save again.
            If Not mbDirty AndAlso Not bReSave AndAlso StrComp(sPath, msSettingsPath, CompareMethod.Text) = 0 Then Exit Sub
            oIni = New CIni(sPath, msUniqueID)
            WriteSettings(oIni)
            ' Now becomes the settings date both in memory and in General/ConfigDate, which
            ' LoadSettings reads back.
            mdSettingsDate = Now
            oIni.SaveData("General", "ConfigDate", mdSettingsDate)
            oIni.Dispose()
            ' The new file becomes the default, so a later save with an empty path goes there.
            msSettingsPath = sPath
            mbDirty = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim oIni As New CIni(sPath, msUniqueID)
        ' Drops the block's whole table in sPath, the General date included, not only the
        ' subclass's values.
        oIni.DropTable()
        oIni.Dispose()
    End Sub

    ''' <summary>These blocks are edited on the strategy manager's form, not on their own.</summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Return False
    End Function

    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Return False
    End Function

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        ' Rebuilt from scratch on each call, from the first nNumPCs entries of both arrays, which
        ' must be at least that long. A periodicity/compression pair already in the list is kept
        ' once. For example, (daily,1), (daily,1), (weekly,1) gives two entries.
        mcolTimeframes = New SortedList
        For i As Integer = 0 To nNumPCs - 1
            Dim oPeriod As New VTUtility80.CPeriod(anPeriodicity(i), anCompression(i))
            If Not mcolTimeframes.ContainsKey(oPeriod) Then mcolTimeframes.Add(oPeriod, oPeriod)
        Next i
    End Sub

    ''' <summary>
    ''' Left empty: these blocks add no parameters to colList and ignore those set.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
    End Sub

    Public Overrides Sub SetParameters(ByVal colList As SortedList)
    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
    End Sub

    ''' <summary>
    ''' Left empty: these blocks draw nothing.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    End Sub

    ''' <summary>
    ''' A probe of the block's vote (a right or shift click on its vote line): the systems that vote
    ''' on the bar clicked, with their side.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        ' The probe opens for button 1 with shift 1, or for button 2 with any shift, since And
        ' binds before Or. lRec must also be a record of oDP, 0 to NumRec - 1.
        If Not (nButton = 1 And nShift = 1 Or nButton = 2) OrElse oSignals Is Nothing OrElse lRec < 0 OrElse lRec >= oDP.NumRec Then Exit Sub
        Using oForm As New Form, oProbe As New ctlBlockSystemTestingProbe
            oForm.Text = TL("Systems Probe")
            oForm.StartPosition = FormStartPosition.CenterParent
            ' The dialog's client area takes the probe's size before the probe is docked to fill
            ' it.
            oForm.ClientSize = oProbe.Size
            oProbe.Dock = DockStyle.Fill
            oForm.Controls.Add(oProbe)
            oProbe.SetupVoteProbe(oSignals, Date.MaxValue, oDP, lRec, 0)
            ' Modal. The Using block disposes both the form and the probe once it closes.
            oForm.ShowDialog()
        End Using
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
    End Sub

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            ' Script notifications name the block by its Name.
            Return Name()
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Return enumNotifyPriority.enuMedium
        End Get
    End Property

    ''' <summary>
    ''' These three calls are left empty, so script deletions and changes leave these blocks as they
    ''' are.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
    End Sub

    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
    End Sub

    Public Overrides Sub VBAScriptChangedFinalCall()
    End Sub

End Class
