Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Math
Imports VTBase80
Imports VCheck.modLocalize
Imports VTEditor80
Imports VTNeuralNetworkSolver80
Imports VTReportingEngine80
Imports VTStops80
Imports VTSystems80
Imports VTUtility80
<Serializable()> _
Partial Public Class CBlockStops
    Inherits VTBase80.CStrategyBlockBase
    Implements IDisposable, System.Runtime.Serialization.ISerializable


#Region " Serialization "

    ''' <summary>
    ''' Deserialization constructor. It calls Me.New() first so every field has its default before
    ''' the four tables and the ini snapshot are restored. The keys read here must match those
    ''' written in GetObjectData.
    ''' </summary>
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        Me.New()

        mdtStops = CType(oData.GetValue("mdtStops", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtParameters = CType(oData.GetValue("mdtParameters", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtEntryParameters = CType(oData.GetValue("mdtEntryParameters", GetType(System.Data.DataTable)), System.Data.DataTable)
        mdtReEntryParameters = CType(oData.GetValue("mdtReEntryParameters", GetType(System.Data.DataTable)), System.Data.DataTable)

        ' The dataset is not serialized. It is rebuilt here from the two restored tables, which
        ' are related on their "Stop" columns, so it must come after both tables are read.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtStops, "Stop", mdtParameters, "Stop")

        Dim oIni As CIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oIni)
        ' A deserialized copy is marked dirty so the next save writes it, and its settings date is
        ' reset to Now. This must follow ApplySettings, which loads the date from the ini and
        ' would otherwise overwrite it.
        mbDirty = True
        mdSettingsDate = Now

    End Sub
    'This is the interface function for serialization
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

        ' The execution settings travel as an in-memory CIni under the key "oIni", which the
        ' constructor passes back to ApplySettings.
        Dim oIni As New CIni

        oData.AddValue("mdtStops", mdtStops, GetType(System.Data.DataTable))
        oData.AddValue("mdtParameters", mdtParameters, GetType(System.Data.DataTable))
        oData.AddValue("mdtEntryParameters", mdtEntryParameters, GetType(System.Data.DataTable))
        oData.AddValue("mdtReEntryParameters", mdtReEntryParameters, GetType(System.Data.DataTable))

        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))

    End Sub


    Private msLastSymbol As String

#End Region

    Private matExits() As tCachedExits
    Private mnNumCachedExits As Integer
    Private mbCacheExits As Boolean
    ''' <summary>
    ''' When False, entries skip the intraday time boundary and the range data loading.
    ''' </summary>
    Private mbUseEntries As Boolean
    Private mcolStops As SortedList
    Private mbReversingSignals As Boolean
    Private mtEntryExecution As TypeEntryExecution
    Private mtExitExecution As TypeExitExecution
    Private mtReEntryExecution As TypeReEntryExecution
    ''' <summary>
    ''' mdtStops and mdtParameters are related through mdsData on their "Stop" columns. Whenever
    ''' either table is replaced, mdsData has to be rebuilt.
    ''' </summary>
    Private mdtStops As DataTable
    Private mdtParameters As DataTable
    Private mdtEntryParameters As DataTable
    Private mdtReEntryParameters As DataTable
    Private mdsData As DataSet
    Private moVote As CBlockVoting
    Private msStrategyPath As String
    Private msStrategyDisplayName As String
    Private msStrategyPassWord As String
    Private mbMechanicalExits As Boolean

    Public Overrides Function Name() As String
        Dim sName As String = String.Empty

        Try
            Name = "Orders"

        Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try

    End Function

    Public Overrides Function Description() As String
        Dim sName As String = String.Empty

        Try
            Dim dr As DataRow
            Dim sDescription As String = TL("%1 Stops", "0")
            Dim sEntryExecution As String = ""

            Select Case mtEntryExecution.mnExecution
                Case enumEntryExecution.enuLimitRange
                    sEntryExecution = TL("Limit Range")
                Case enumEntryExecution.enuMarketOnClose
                    sEntryExecution = TL("Market on Close")
                Case enumEntryExecution.enuMarketOnOpen
                    sEntryExecution = TL("Market on Open")
                Case enumEntryExecution.enuMarketRange
                    sEntryExecution = TL("Market Range")
                Case enumEntryExecution.enuSWLevel
                    sEntryExecution = TL("Signal Watch Level")
            End Select

            ' " (R)" is appended only for the re-enter mode.
            Select Case mtReEntryExecution.mnExecution
                Case enumReEntryExecution.enuReEnter
                    sEntryExecution = sEntryExecution & TL(" (R)")
            End Select

            ' With Market Reversal exits, the description ends here and the stops are not counted.
            If mtExitExecution.mnExecution = enumExitExecution.enuMarketReversal Then
                Description = sEntryExecution & vbCrLf & TL("Market Reversal")
                Exit Function
            End If

            Dim nValue As Integer = 0
            If Not mdtStops Is Nothing Then
                For Each dr In mdtStops.Rows
                    ' Deleted rows are skipped because reading a field of a deleted DataRow
                    ' throws.
                    If dr.RowState <> DataRowState.Deleted Then
                        If CType(dr("Enabled"), Boolean) = True Then
                            nValue = nValue + 1
                        End If
                    End If
                Next dr
            End If

            ' With no enabled stops, the default "0 Stops" text is returned without the entry
            ' execution text. For example, three enabled stops with Market on Open give "Market on
            ' Open", a line break, then "3 Stops". Exactly one enabled stop shows its details
            ' instead of a count.
            If nValue = 0 Then
                Description = sDescription
                Exit Function
            ElseIf nValue > 1 Then
                sDescription = sEntryExecution & vbCrLf & TL("%1 Stops", nValue.ToString)
            Else
                sDescription = sEntryExecution & vbCrLf & GetStopDetails(mdtStops)
            End If


            Description = sDescription


        Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try

    End Function


    Public Overrides Function LongDescription() As String
        Dim sName As String = String.Empty

        Try
            LongDescription = "Evaluates signals and executes orders"
        Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try

    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sName As String = String.Empty
            Try
                Symbol = ""
            Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sName As String = String.Empty
            Try
                Timeframe = 0
            Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sName As String = String.Empty
            Try
                AcceptsMultipleConnections = True
            Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sName As String = String.Empty
            Try
                HasTracks = False
            Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sName As String = String.Empty
            Try
                HasVote = True
            Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sName As String = String.Empty
            Try
                HasFilters = False
            Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Dim sName As String = String.Empty
            Try
                AllowedAsLastBlock = True
            Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property


    Public Overloads Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sName As String = String.Empty

        Try
            ' Passing Nothing for both connections makes the full overload open its own connection
            ' on sStrategyPath.
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)


        Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try


    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection)
        Dim sName As String = String.Empty

        Try
            ' Both an open DAO database and an OleDb connection are needed to reuse the caller's
            ' database. If either is Nothing, the block opens its own Jet connection on
            ' sStrategyPath. When both are given, the path comes from oDB.Name so it names the
            ' database actually open.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                msStrategyPath = sStrategyPath
            Else
                msStrategyPath = oDB.Name
            End If
            msStrategyDisplayName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)
            msStrategyPassWord = sStrategyPassWord

            Dim oINI As New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)
            Dim oConn As CADOConnection
            If oDB Is Nothing Or oADOConn Is Nothing Then
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, msStrategyPassWord)
            Else
                oConn = New CADOConnection(oADOConn)
            End If

            'Make sure all the tables exist
            If oConn.State = ConnectionState.Closed Then
                oConn.Open()
            End If

            ' CreateAllTables must run before CheckVersion, ValidateTables and UpdateStops,
            ' because they work on these tables. bNewTables is True only when the Stops table was
            ' just created, and UpdateStops receives it for migrating.
            Dim bNewTables As Boolean
            bNewTables = CreateAllTables(oConn)
            CheckVersion(oINI, oConn, sResultsPath)
            ValidateTables(oConn)
            ' When UpdateStops reports a change, the settings date is stamped in the ini.
            ' ApplySettings below then reads that date back.
            If UpdateStops(oConn, bNewTables) Then
                oINI.SaveData("General", "SettingsDate", Now)
            End If

            ' Stops are loaded only after the migration and validation above, so the tables in
            ' memory reflect the updated database.
            LoadStops(oConn)


            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

            ' ApplySettings reloads mdSettingsDate from the ini, so the 1/1/1970 check below must
            ' come after it.
            ApplySettings(oINI)
            'Set the settings date if it doesn't exist
            If mdSettingsDate = CDate("1/1/1970") Then
                mdSettingsDate = Now
                oINI.SaveData("General", "SettingsDate", mdSettingsDate)
            End If

            oINI.Dispose()
            mbDirty = False

        Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the Stops table is created. Creating any of the other three tables
    ''' leaves the result False.
    ''' </summary>
    Private Function CreateAllTables(ByVal oConn As CADOConnection) As Boolean
        '********************************************************************************
        'Description:  Create the tables if they are not in the access database.  Returns
        '   True if new stops table was created for migrating
        '********************************************************************************

        If oConn.TableExists(msUniqueID & "_Stops") = False Then
            CreateStopsTable(oConn)
            CreateAllTables = True
        End If

        If oConn.TableExists(msUniqueID & "_Parameters") = False Then
            CreateParametersTable(oConn)
        End If

        If oConn.TableExists(msUniqueID & "_EntryParameters") = False Then
            CreateEntryParametersTable(oConn)
        End If

        If oConn.TableExists(msUniqueID & "_ReEntryParameters") = False Then
            CreateReEntryParametersTable(oConn)
        End If

    End Function

    Private Sub ApplySettings(ByVal oIni As CIni)

        InitEntryExecution(oIni)
        InitExitExecution(oIni)
        InitReEntryExecution(oIni)
        InitStops()
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", CDate("1/1/1970"))

    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sName As String = String.Empty

        Try

            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            Dim oIni As New CIni(sPath, msUniqueID)
            goProcess.ProcessMajor = TL("Saving: %1: %2", System.IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)


            ' The settings date is moved to Now before the tables and ini are written, so a
            ' changed block saves with a fresh date.
            If mbDirty = True Then
                mdSettingsDate = Now
            End If

            If bReSave = True Then

                ' The target file may not yet hold this block's tables, so they are created before
                ' the updates below.
                oConn.Open()
                CreateAllTables(oConn)
                oConn.Close()

                Dim sSQL As String

                ' The table name is bracketed because it starts with msUniqueID. Every save
                ' statement selects all columns of one of the block's tables.
                sSQL = "SELECT * FROM [" & msUniqueID & "_Stops] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtStops), sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtParameters), sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_EntryParameters] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtEntryParameters), sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_ReEntryParameters] ORDER BY Name ASC"
                oConn.Update(CADOConnection.CopyAdd(mdtReEntryParameters), sSQL)

                SaveINISettings(oIni)
            Else

                Dim sSQL As String


                sSQL = "SELECT * FROM [" & msUniqueID & "_Stops] ORDER BY Name ASC"
                oConn.Update(mdtStops, sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Name ASC"
                oConn.Update(mdtParameters, sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_EntryParameters] ORDER BY Name ASC"
                oConn.Update(mdtEntryParameters, sSQL)

                sSQL = "SELECT * FROM [" & msUniqueID & "_ReEntryParameters] ORDER BY Name ASC"
                oConn.Update(mdtReEntryParameters, sSQL)

                SaveINISettings(oIni)
                ' After saving in place, the settings just written are reapplied, which also
                ' reloads the settings date from the ini.
                ApplySettings(oIni)
            End If

            oIni.Dispose()

            ' Both branches leave the block clean.
            mbDirty = False

            'release the connection
            oConn.Dispose()

        Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try

    End Sub


    ''' <summary>
    ''' Edits without a parameter callback.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As VTBase80.CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        '************************************************************************************
        'Description:  Opens the form to edit block settings, and returns TRUE when OK button
        '   is pressed.
        '***************************************************************************
        Dim sName As String = String.Empty

        Try
            Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, delAddBlock)

        Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try

    End Function

    ''' <summary>
    ''' The dialog edits copies of the four tables. The block's own tables are replaced only when OK
    ''' is pressed, so Cancel discards every edit. The function returns False if an exception is
    ''' logged.
    ''' </summary>
    Public Overrides Function EditSettingsEx  _
           (ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        '************************************************************************************
        'Description:  Opens the form to edit block settings, and returns TRUE when OK button
        '   is pressed.
        '***************************************************************************
        Dim sName As String = String.Empty

        Try

            Dim bChanged As Boolean
            Dim dsTemp As DataSet
            Dim dtStopsTemp As DataTable
            Dim dtParametersTemp As DataTable
            Dim dtEntryParametersTemp As DataTable
            Dim dtReEntryParametersTemp As DataTable
            Dim frm As New frmBlockStops
            Dim oInitialIni As New CIni
            Dim oFinalIni As New CIni
            ' This is assigned even when Nothing, clearing any callback from an earlier edit.
            mdelAddParam = delAddParam

            'Grab copies of the parameter tables
            dtStopsTemp = mdtStops.Copy
            dtParametersTemp = mdtParameters.Copy
            dtEntryParametersTemp = mdtEntryParameters.Copy
            dtReEntryParametersTemp = mdtReEntryParameters.Copy
            ' dsTemp relates the copied Stops and Parameters tables, so edits made through the
            ' dialog stay on the copies.
            dsTemp = CADOConnection.ConnectTables("Parameters", dtStopsTemp, "Stop", dtParametersTemp, "Stop")

            frm.BlockReadOnly = BlockReadOnly

            'Turn on this callback function if available
            Dim DelegateAddStrategyFinderParameterTemp As CStrategyBlockBase.DelegateAddStrategyFinderParameter = Nothing
            ' The form gets a parameter callback only when the caller supplied one. Otherwise it
            ' receives Nothing.
            If mdelAddParam Is Nothing = False Then
                DelegateAddStrategyFinderParameterTemp = New CStrategyBlockBase.DelegateAddStrategyFinderParameter(AddressOf AddStrategyFinderParameters)
            End If

            'Make a temporary copy of the current settings
            SaveINISettings(oInitialIni)

            'Initialize the form to edit the settings
            frm.Initialize(sPath, msUniqueID, mtEntryExecution.mnEnterTrades, mtEntryExecution.mnExecution, mtEntryExecution.mnOptimizeBy, mtExitExecution.mnExecution, mtExitExecution.mnOptimizeBy, mtReEntryExecution.mnExecution, mtReEntryExecution.mnOptimizeBy, dtStopsTemp, dtParametersTemp, dtEntryParametersTemp, dtReEntryParametersTemp, DelegateAddStrategyFinderParameterTemp)
            'Show the form
            bChanged = frm.ShowDialog() = Windows.Forms.DialogResult.OK

            If bChanged = True Then

                'Pull the values back
                frm.GetValues(mtEntryExecution.mnEnterTrades, mtEntryExecution.mnExecution, mtEntryExecution.mnOptimizeBy, mtExitExecution.mnExecution, mtExitExecution.mnOptimizeBy, mtReEntryExecution.mnExecution, mtReEntryExecution.mnOptimizeBy)


                'Check to see if anything has changed
                If mbDirty = False Then
                    ' The ini snapshot taken before the dialog is compared with one taken after
                    ' GetValues. A nonzero result means the execution settings changed.
                    SaveINISettings(oFinalIni)
                    mbDirty = (oInitialIni.CompareTo(oFinalIni) <> 0)
                End If

                ' GetChanges returns Nothing when a table has no added, modified or deleted rows.
                ' The checks stop at the first change found.
                If mbDirty = False Then mbDirty = dtStopsTemp.GetChanges Is Nothing = False
                If mbDirty = False Then mbDirty = dtParametersTemp.GetChanges Is Nothing = False
                If mbDirty = False Then mbDirty = dtEntryParametersTemp.GetChanges Is Nothing = False
                If mbDirty = False Then mbDirty = dtReEntryParametersTemp.GetChanges Is Nothing = False
                If mbDirty = False Then mbDirty = dsTemp.GetChanges Is Nothing = False

                'Get settings from form
                mdtStops = dtStopsTemp
                ' All four tables and dsTemp are swapped in together so mdsData keeps relating the
                ' live Stops and Parameters tables. Their pending row changes are not accepted
                ' here.
                mdtParameters = dtParametersTemp
                mdtEntryParameters = dtEntryParametersTemp
                mdtReEntryParameters = dtReEntryParametersTemp
                mdsData = dsTemp

                'Reset the cached stops and rebuild
                ResetCachedStops()


            End If

            'Release the form
            frm.Dispose()


            Return bChanged


        Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try

    End Function


    ''' <summary>
    ''' Missing tables are skipped, so calling this again on the same file does nothing. The table
    ''' named only msUniqueID is dropped as well as the four suffixed tables.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        '********************************************************************************
        'Description: Deletes all settings for this block
        '********************************************************************************
        Dim sName As String = String.Empty

        Try
            Dim oConn As CADOConnection
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            oConn.Open()
            If oConn.TableExists(msUniqueID & "_Stops") Then oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Stops]")
            If oConn.TableExists(msUniqueID & "_Parameters") Then oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Parameters]")
            If oConn.TableExists(msUniqueID & "_EntryParameters") Then oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_EntryParameters]")
            If oConn.TableExists(msUniqueID & "_ReEntryParameters") Then oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_ReEntryParameters]")
            If oConn.TableExists(msUniqueID) Then oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
            oConn.Close()
            oConn.Dispose()

        Catch Exc As Exception When FilterNativeException(IntPtr.Zero, sName)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try

    End Sub

End Class
