' Runs the systems listed in the block's table over a data pack, turns each one's signals into a
' track and hands the tracks to its CBlockVoting, which casts the block's vote. The table lives in
' mdtSystems. ReadSettings loads it from the strategy database, or makes an empty one when none is
' stored. AddSystem and the dialog in EditSettingsEx change it and set mbDirty, and WriteSettings
' replaces the stored table with it. Analyze reads it row by row, so settings must be read or
' systems added before analysis yields any tracks.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80

''' <summary>
''' The classic signals block of a strategy: it runs the systems listed in its table
''' "&lt;UniqueID&gt;_Systems" of the strategy file (Name, System, Enabled; System is the name the
''' plug-in loader registered the system under) over the data pack, adds each one's signals as a
''' track and votes the tracks into its vote line (its own voting settings, under the same
''' UniqueID). The advisor cut-off is the score the advisor of its orders needs. Its systems are
''' edited in its own dialog (frmBlockSystems).
''' </summary>
Public Class CBlockClassicOTVoting
    Inherits CVotingBlockBase

    ''' <summary>
    ''' Gets the block's UniqueID just before its own settings are read or written, so its voting
    ''' settings sit under the same key as the block's.
    ''' </summary>
    Private moVote As New CBlockVoting
    Private mnAdvisorCutOff As Integer
    ''' <summary>
    ''' Stays Nothing until settings are read, a system is added or the dialog is accepted.
    ''' NumSystems and Analyze treat Nothing as having no systems.
    ''' </summary>
    Private mdtSystems As DataTable

    Public Overrides Function Name() As String
        Return "ClassicOTVoting"
    End Function

    Public Overrides Function Description() As String
        Return TL("%1 systems, %2", CStr(NumSystems), moVote.Description())
    End Function

    Public Overrides Function LongDescription() As String
        Return TL("Runs the strategy's systems and votes their signals.")
    End Function

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Property AdvisorCutOff() As Integer
        Get
            Return mnAdvisorCutOff
        End Get
        Set(ByVal nValue As Integer)
            ' Only a real change marks the block dirty. Setting the same value leaves mbDirty as
            ' it was.
            If nValue <> mnAdvisorCutOff Then mbDirty = True
            mnAdvisorCutOff = nValue
        End Set
    End Property

    Public ReadOnly Property Voting() As CBlockVoting
        Get
            Return moVote
        End Get
    End Property

    Public ReadOnly Property NumSystems() As Integer
        Get
            If mdtSystems Is Nothing Then Return 0
            Return mdtSystems.Rows.Count
        End Get
    End Property

    ''' <summary>Adds a system (by its registered name) to the block's list.</summary>
    Public Sub AddSystem(ByVal sName As String, ByVal sSystem As String, ByVal bEnabled As Boolean)
        If mdtSystems Is Nothing Then mdtSystems = NewSystemsTable()
        mdtSystems.Rows.Add(sName, sSystem, bEnabled)
        mbDirty = True
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, delAddBlock)
    End Function

    ''' <summary>
    ''' The block's systems dialog (frmBlockSystems) on a copy of its table, which the block takes
    ''' back when OK changed it (True); the strategy then saves it.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        ' The dialog edits a copy, so a cancel leaves mdtSystems untouched. AcceptChanges clears
        ' the copy's row states, so GetChanges below reports only what the dialog changed.
        Dim dtSystems As DataTable = If(mdtSystems, NewSystemsTable()).Copy()
        dtSystems.AcceptChanges()
        Using frm As New frmBlockSystems
            frm.Initialize(dtSystems, mcolTimeframes, BlockReadOnly)
            ' Cancel, or OK with no edits, returns False and keeps the old table.
            If frm.ShowDialog() <> DialogResult.OK OrElse dtSystems.GetChanges() Is Nothing Then Return False
        End Using
        dtSystems.AcceptChanges()
        mdtSystems = dtSystems
        mbDirty = True
        Return True
    End Function

    Private Shared Function NewSystemsTable() As DataTable
        Dim dt As New DataTable("Systems")
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("System", GetType(String))
        dt.Columns.Add("Enabled", GetType(Boolean))
        Return dt
    End Function

    Private Function SystemsTable() As String
        Return msUniqueID & "_Systems"
    End Function

    Private Function Connect(ByVal sPath As String) As CADOConnection
        Return New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath, "")
    End Function

    Protected Friend Overrides Sub ReadSettings(ByVal oIni As CIni)
        Dim oConn As CADOConnection

        mnAdvisorCutOff = oIni.LoadData("General", "AdvisorCutOff", 0)
        moVote.UniqueID = msUniqueID
        moVote.ReadSettings(oIni)

        oConn = Connect(msSettingsPath)
        oConn.Open()
        If oConn.TableExists(SystemsTable()) Then
            ' Rows come back sorted by Name, so systems become tracks in name order, not in the
            ' order they were added.
            mdtSystems = oConn.GetDataTable("SELECT [Name], System, Enabled FROM [" & SystemsTable() & "] ORDER BY Name ASC", "Systems")
        Else
            mdtSystems = NewSystemsTable()
        End If
        oConn.Close()
    End Sub

    Protected Friend Overrides Sub WriteSettings(ByVal oIni As CIni)
        Dim oConn As CADOConnection

        oIni.SaveData("General", "AdvisorCutOff", mnAdvisorCutOff)
        moVote.UniqueID = msUniqueID
        moVote.WriteSettings(oIni)

        ' A block that was never read or edited still writes an empty table, so the stored table
        ' exists after every save.
        If mdtSystems Is Nothing Then mdtSystems = NewSystemsTable()
        oConn = Connect(oIni.DatabasePath)
        oConn.Open()
        ' Dropping and recreating the table replaces the stored rows wholesale, so each save
        ' rebuilds them from mdtSystems.
        If oConn.TableExists(SystemsTable()) Then oConn.ExecuteNonQuery("DROP TABLE [" & SystemsTable() & "]")
        oConn.ExecuteNonQuery("CREATE TABLE [" & SystemsTable() & "] ([Name] TEXT(255), System TEXT(255), Enabled BIT)")
        oConn.Close()
        oConn.Update(CADOConnection.CopyAdd(mdtSystems), "SELECT [Name], System, Enabled FROM [" & SystemsTable() & "]")
    End Sub

    ' The signals of a system as a track: 1 long, 2 short, 4 exit, at their records.
    Private Shared Function TrackOf(ByVal oSignals As CSignals, ByRef anSig() As Integer, ByRef anRec() As Integer) As Integer
        Dim anRecords() As Integer = oSignals.ArrRecordNumbers
        Dim anSignals() As enuSignals = oSignals.ArrSignals
        Dim colSig As New List(Of Integer), colRec As New List(Of Integer)
        ' Indices are ordered by record number. OrderBy is stable, so signals on the same record
        ' keep their original order.
        Dim anOrder() As Integer = Enumerable.Range(0, anRecords.Length).OrderBy(Function(n) anRecords(n)).ToArray()
        For Each n As Integer In anOrder
            ' All other bits are masked off, and a signal with none of long, short or exit is
            ' dropped.
            Dim nSig As Integer = anSignals(n) And (enuSignals.enuSignalsLong Or enuSignals.enuSignalsShort Or enuSignals.enuSignalsExit)
            If nSig = 0 Then Continue For
            ' Signals on the same record merge into one track entry by Or. For example, records 7,
            ' 3, 7 holding short, long, exit give a track of record 3 long and record 7 short Or
            ' exit.
            If colRec.Count > 0 AndAlso colRec(colRec.Count - 1) = anRecords(n) Then
                colSig(colSig.Count - 1) = colSig(colSig.Count - 1) Or nSig
            Else
                colSig.Add(nSig)
                colRec.Add(anRecords(n))
            End If
        Next
        anSig = colSig.ToArray()
        anRec = colRec.ToArray()
        Return anSig.Length
    End Function

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase)
        Dim sNativeStack As String = String.Empty
        Try
            ' With no table or no registry of loaded systems, the block adds no tracks and casts
            ' no vote. Tracks from an earlier run are not cleared either.
            If mdtSystems Is Nothing OrElse gcolAllSystems Is Nothing Then Exit Sub

            oSignals.ClearTracks(nPeriodicity, nCompression)
            For Each oRow As DataRow In mdtSystems.Rows
                Dim sSystem As String = CStr(oRow("System"))
                ' Disabled rows, and systems not registered by the plug-in loader, are skipped
                ' without any message.
                If Not CBool(oRow("Enabled")) OrElse Not gcolAllSystems.ContainsKey(sSystem) Then Continue For

                Dim sProgID As String = CStr(gcolAllSystems(sSystem))
                ' The registry maps the system name to a ProgID, and gcolAllSystemsPath maps that
                ' ProgID to the path the object is created from.
                Dim oSystem As CPlottableBase = CVotingEngineLib.CreatePlottableObject(CStr(gcolAllSystemsPath(sProgID)), sProgID)
                ' Only objects that implement IOTSystem can produce signals. Any other object is
                ' passed over.
                If Not TypeOf oSystem Is IOTSystem Then Continue For

                Dim oSystemSignals As New CSignals
                Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing
                ' The end record is inclusive. For example, lStartRec 100 and lNumRec 50 ask for
                ' records 100 to 149.
                CType(oSystem, IOTSystem).CreateSignals(lStartRec, lStartRec + lNumRec - 1, oDP, oSystemSignals, goIndiLib)
                Dim nNum As Integer = TrackOf(oSystemSignals, anSig, anRec)
                ' The track is named by the row's Name, not its System, so two rows may run the
                ' same system under different names.
                oSignals.AddSystem(nPeriodicity, nCompression, CStr(oRow("Name")), True, False, 0, nNum, anSig, anRec)
                oSystem.Dispose()
            Next

            ' Set before every vote, so reinforced signals are ignored for this block's tracks
            ' whatever the vote's own settings hold.
            moVote.IgnoreReinforcedSignals = True
            moVote.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

End Class
