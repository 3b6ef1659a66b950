' Builds a strategy block that votes long and short from rules found by a genetic algorithm. Its
' settings live in a CIni store plus two per-block tables in the strategy's Jet database: genes
' and system parameters. LoadSettings upgrades, creates and validates those tables, reads them,
' applies settings and rebuilds the rule arrays through GetRules; SaveSettings writes them back,
' either in place or into another file. Analyze is called once per pass: the influential pass
' resets the counters, the data pass collects training rows, the train pass marks collection done,
' the rerun pass trains, and the none pass matches discretized inputs against the rules to set the
' vote line. Most database steps go through moGeneticAlgorithm, whose Path and Name must point at
' the right file and block ID before any rule, grid or sample call.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Security.Permissions

Imports VTBase80
Imports VTDataStoreAPI80
Imports VTEditor80
Imports VTGeneticAlgorithmSolver80
Imports VTLanguage80
Imports VTReportingEngine80
Imports VTStops80
Imports VTSystems80
Imports VTUtility80
Imports VTVBA80

<Serializable()> _
Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase
    Implements ISerializable
    Implements IDisposable

    ''' <summary>
    ''' Suffix added to msUniqueID to name this block's gene table, so several blocks in one
    ''' strategy file each get their own table. Every SQL statement, validation check and DROP in
    ''' this file builds the name the same way.
    ''' </summary>
    Private Const GENES_TABLE As String = "_GAGenes"
    ''' <summary>
    ''' Suffix for this block's system-parameter table. Its rows are keyed on Number plus Parameter,
    ''' and Number links each row back to a gene row through the relation in mdsData.
    ''' </summary>
    Private Const SYSTEMPARAMS_TABLE As String = "_SystemParams"

    ''' <summary>
    ''' Full path of the strategy database this block was loaded from. LoadSettings sets it,
    ''' SetBlocks swaps it for a while, and CIni stores, compaction and CountSamples all open this
    ''' file.
    ''' </summary>
    Private msStrategyPath As String
    ''' <summary>
    ''' Script-name prefix built from the strategy base name and block ID through
    ''' CIDE.ScriptNameFix. Gene and input script names add Gene or Input to it, and
    ''' DeleteScriptsOfThisBlock uses it to find old scripts.
    ''' </summary>
    Private msVBARootName As String

    ''' <summary>
    ''' Configured inputs as a 1-based Collection of TypeInput, rebuilt by InitInputs from the two
    ''' tables. Its Count is the gene count. Each item's nSignal puts the gene on the long side, the
    ''' short side or both, and that choice drives the per-side positions used in rules and probes.
    ''' </summary>
    Private mcolGenes As Collection

    ''' <summary>
    ''' Stops and trade plans filled by InitStops. GetTargetOrders uses them to size the
    ''' hypothetical trade on each training bar. mbTradePlan chooses trade-plan targets and also
    ''' feeds Description.
    ''' </summary>
    Private moStops As CBlockStops
    Private moTradePlans As CBlockTradePlans
    Private mbTradePlan As Boolean

    ''' <summary>
    ''' Names of the long and short VBA target scripts. They are stored in the Settings section,
    ''' handed to the edit dialog and to SaveInputScripts, and matter for scoring only when the
    ''' fitness type is the VBA-target one.
    ''' </summary>
    Private msVBATargetLong As String
    Private msVBATargetShort As String

    ''' <summary>
    ''' Training statistics. The data pass builds them up across symbols, a rerun that produced
    ''' rules persists them, and a fresh collection resets them: bar count, earliest and latest
    ''' sample date, and the long and short sample totals.
    ''' </summary>
    Private mnTrainBarsCount As Integer
    Private mdTrainDateStart As Date
    Private mdTrainDateEnd As Date
    Private mnLongSamples As Integer
    Private mnShortSamples As Integer

    ''' <summary>
    ''' Picks which of the four canned filter sets in matCannedSettings SetFilterValues copies onto
    ''' the GA. It is stored as an integer under General/CannedSetting.
    ''' </summary>
    Private mnCannedSetting As enuCannedAccuracy
    ''' <summary>
    ''' Four filter sets, indexed by enuCannedAccuracy from Custom 0 to High 3. Each is loaded and
    ''' saved under its own CIni section. The array must have four entries before InitGA or
    ''' SaveINISettings runs.
    ''' </summary>
    Private matCannedSettings() As CGeneticAlgorithm.TypeGALookup
    ''' <summary>
    ''' Chooses the symbols that take part in training and signals. SymbolFilter evaluates it in the
    ''' data pass and the signal pass, and EditSettingsEx lets the dialog change it.
    ''' </summary>
    Private mtSymbolFilter As TypeSymbolFilter

    ''' <summary>
    ''' In-memory copies of the gene and parameter tables. LoadInputs fills them from the file,
    ''' UpdateAIDataTables rewrites them from mcolGenes after the dialog, and SaveSettings copies
    ''' their rows back into the file.
    ''' </summary>
    Private mdtSystemParams As DataTable
    Private mdtGAGenes As DataTable

    ''' <summary>
    ''' Dataset that relates the two tables on Number. It is never stored, so it is rebuilt whenever
    ''' the tables are replaced, and its GetChanges is the last dirty check in EditSettingsEx.
    ''' </summary>
    Private mdsData As DataSet

    'PO Benefits section
    Private mdtGridL As DataTable   'grid table
    Private mdtGridS As DataTable   'grid table
    ''' <summary>
    ''' The long and short rule, info and grid tables come from the GA through GetDataTables. They
    ''' are serialized with the block, and when the block is re-saved into another file,
    ''' SaveSettings passes them to CopyKBs.
    ''' </summary>
    Private mdtInfoL As DataTable   'rule information
    Private mdtInfoS As DataTable   'rule information
    Private mdtRulesL As DataTable  'rule tables
    Private mdtRulesS As DataTable
    ''' <summary>
    ''' Set in the train pass only when the GA reports its sample table, and persisted as
    ''' Samples/Collected. A fresh collection, some format upgrades and the edit dialog's check
    ''' clear it. Trainable needs it True to report TrainCompleted.
    ''' </summary>
    Private mbDataCollectionComplete As Boolean

    ''' <summary>
    ''' The N-Bar and next-pivot-point stops. Their Enabled flags decide the stop line in
    ''' Description, and SaveINISettings writes both through SaveStop.
    ''' </summary>
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase

    ''' <summary>
    ''' The block's GA engine. Its Path and Name select the database and table prefix for rules,
    ''' grids and samples, and InitGA loads every training and filter setting into it.
    ''' </summary>
    Private moGeneticAlgorithm As CGeneticAlgorithm
    ''' <summary>
    ''' Rules per side, built by GetRules and Nothing when that side has none. SearchMatches tests
    ''' them in array order, and the first rule that matches a bar decides that bar's signal and
    ''' score.
    ''' </summary>
    Private matLongRules() As CChromosome
    Private matShortRules() As CChromosome

    ''' <summary>
    ''' Rebuilds the block from what GetObjectData stored. Settings come back through the stored
    ''' CIni.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        ' MyClass.New runs this class's own parameterless constructor before any field is restored
        ' from the stream.
        MyClass.New()

        ' These locals are declared but not read in this constructor.
        Dim bHasLong As Boolean
        Dim bHasShort As Boolean
        Dim oIni As CIni

        ' A deserialized block counts as changed and gets a fresh settings date, so the next save
        ' writes it out in full.
        mbDirty = True
        mdSettingsDate = Now

        ' Both tables must be restored before ConnectTables can relate them on Number.
        mdtSystemParams = CType(oData.GetValue("mdtSystemParams", GetType(DataTable)), DataTable)
        mdtGAGenes = CType(oData.GetValue("mdtGAGenes", GetType(DataTable)), DataTable)
        ' mdsData is not stored, so the relation between genes and parameters on Number is
        ' rebuilt here.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtGAGenes, "Number", mdtSystemParams, "Number")
        ' The GA object must be back before ApplySettings runs, because InitGA and
        ' InitMiscSettings write their settings into moGeneticAlgorithm.
        moGeneticAlgorithm = CType(oData.GetValue("moGeneticAlgorithm", GetType(CGeneticAlgorithm)), CGeneticAlgorithm)

        ' A side that had no rules when stored comes back as Nothing, because GetObjectData writes
        ' Nothing for it.
        mdtGridL = CType(oData.GetValue("mdtGridL", GetType(DataTable)), DataTable)
        mdtGridS = CType(oData.GetValue("mdtGridS", GetType(DataTable)), DataTable)
        mdtInfoL = CType(oData.GetValue("mdtInfoL", GetType(DataTable)), DataTable)
        mdtInfoS = CType(oData.GetValue("mdtInfoS", GetType(DataTable)), DataTable)
        mdtRulesL = CType(oData.GetValue("mdtRulesL", GetType(DataTable)), DataTable)
        mdtRulesS = CType(oData.GetValue("mdtRulesS", GetType(DataTable)), DataTable)

        ' The settings snapshot is applied last. ApplySettings rebuilds mcolGenes from the
        ' restored tables, and it passes False on to InitStops as its final argument, unlike
        ' SaveSettings, which passes True.
        oIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oIni, False)

    End Sub

    ''' <summary>
    ''' Writes the tables, the GA and a CIni snapshot of every setting under fixed keys. The key
    ''' names must match what the serialization constructor reads. The attribute requires
    ''' serialization-formatter permission from any caller.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData

        ' Only bHasLong and bHasShort are used below; the other flags are declared but not read.
        Dim bHasLong As Boolean
        Dim bHasRL As Boolean
        Dim bHasVTL As Boolean
        Dim bHasShort As Boolean
        Dim bHasRS As Boolean
        Dim bHasVTS As Boolean
        Dim oIni As CIni = New CIni

        ' The gene and parameter tables are written as they are held in memory. mdsData is left
        ' out, and the constructor rebuilds it.
        oData.AddValue("mdtGAGenes", mdtGAGenes, GetType(DataTable))
        oData.AddValue("mdtSystemParams", mdtSystemParams, GetType(DataTable))
        oData.AddValue("moGeneticAlgorithm", moGeneticAlgorithm, GetType(CGeneticAlgorithm))

        ' Rule tables are refreshed from the GA before writing, and a side without rules is
        ' stored as Nothing.
        moGeneticAlgorithm.CheckKBs(bHasLong, bHasShort, False)
        moGeneticAlgorithm.GetDataTables(mdtRulesL, mdtRulesS, mdtInfoL, mdtInfoS, mdtGridL, mdtGridS)

        'PO Benefits section
        oData.AddValue("mdtGridL", IIf(bHasLong, mdtGridL, Nothing), GetType(DataTable))
        oData.AddValue("mdtGridS", IIf(bHasShort, mdtGridS, Nothing), GetType(DataTable))
        oData.AddValue("mdtRulesL", IIf(bHasLong, mdtRulesL, Nothing), GetType(DataTable))
        oData.AddValue("mdtInfoL", IIf(bHasLong, mdtInfoL, Nothing), GetType(DataTable))
        oData.AddValue("mdtRulesS", IIf(bHasShort, mdtRulesS, Nothing), GetType(DataTable))
        oData.AddValue("mdtInfoS", IIf(bHasShort, mdtInfoS, Nothing), GetType(DataTable))

        ' Settings are stored as one in-memory CIni instead of separate values, so the constructor
        ' can restore them with the same ApplySettings used by a load.
        MyClass.SaveINISettings(oIni)

        oData.AddValue("oIni", oIni, GetType(CIni))

    End Sub

    ''' <summary>
    ''' Fixed display name. VBAScriptNotifyName returns the same text.
    ''' </summary>
    Public Overrides Function Name() As String

        Const sPROC As String = "CBlockGASignals.Name"

        Dim sETxt As String = String.Empty
        Dim sName As String

        Try

            sName = "GA Signals"

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ' The When filter calls FilterNativeException first, and it fills sETxt with native
            ' details that are added to the logged stack trace. Once logged, the exception is
            ' handled here, so the method goes on to its return statement.
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

        Return sName

    End Function

    ''' <summary>
    ''' Builds the short status text shown for the block: trained or not, then the gene count and
    ''' the active stop or order mode.
    ''' </summary>
    Public Overrides Function Description() As String

        Const sPROC As String = "CBlockGASignals.Description"

        Dim sETxt As String = String.Empty
        Dim sDesc As String
        Dim bHasLong As Boolean
        Dim bHasShort As Boolean

        Try

            ' Without a path the GA is not queried and both flags stay False, so the text
            ' reads Not Trained.
            If moGeneticAlgorithm.Path IsNot Nothing Then
                moGeneticAlgorithm.CheckKBs(bHasLong, bHasShort, False)
            End If

            ' Either side having rules is enough. For example, long rules with no short rules
            ' still read Trained.
            sDesc = CType(IIf(bHasLong Or bHasShort, "", "Not "), String) & "Trained" & vbCrLf
            ' With no genes the text ends after Not Configured, and the stop line is left out.
            If mcolGenes Is Nothing OrElse mcolGenes.Count = 0 Then
                sDesc &= "Not Configured"
            Else
                ' The plural follows the count. One gene gives 1 Gene, and four give 4 Genes.
                sDesc &= mcolGenes.Count & " Gene" & CType(IIf(mcolGenes.Count > 1, "s", ""), String) & vbCrLf
                ' Stops take precedence in this order: N-Bar, next pivot point, trade plan,
                ' then plain orders. Example output over three lines: Trained, 3 Genes, N-Bar.
                If moStopNBar.Enabled Then
                    sDesc = sDesc & "N-Bar"
                ElseIf moStopNPP.Enabled Then
                    sDesc = sDesc & "Next Pivot Point"
                ElseIf mbTradePlan Then
                    sDesc = sDesc & "Trade Plan"
                Else
                    sDesc = sDesc & "Orders"
                End If
            End If

            ' The whole assembled text is passed through TL at once before it is returned.
            Return TL(sDesc)

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Function

    Public Overrides Function LongDescription() As String

        Const sPROC As String = "CBlockGASignals.LongDescription"

        Dim sETxt As String = String.Empty
        Dim sDesc As String

        Try

            ' Fixed longer description, returned without translation.
            sDesc = "Generates signals using Genetic Algorithm technology"

            Return sDesc

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get

            Const sPROC As String = "CBlockGASignals.Symbol"

            Dim sETxt As String = String.Empty
            Dim s As String

            Try

                ' The block is tied to no single symbol, so the symbol is empty.
                s = ""

                Return s

            Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
                ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get

            Const sPROC As String = "CBlockGASignals.Timeframe"

            Dim sETxt As String = String.Empty
            Dim nValue As Integer

            Try

                ' The timeframe is 0. The periods actually used come from mcolTimeframes, set by
                ' SetTimeFrames.
                nValue = 0

                Return nValue

            Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
                ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get

            Const sPROC As String = "CBlockGASignals.AcceptsMultipleConnections"

            Dim sETxt As String = String.Empty
            Dim bValue As Boolean

            Try

                ' Only one incoming connection is accepted.
                bValue = False

                Return bValue

            Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
                ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get

            Const sPROC As String = "CBlockGASignals.HasTracks"

            Dim sETxt As String = String.Empty
            Dim bValue As Boolean

            Try

                ' No tracks are produced, which matches the empty ClickTrack handler.
                bValue = False

                Return bValue

            Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
                ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get

            Const sPROC As String = "CBlockGASignals.HasVote"

            Dim sETxt As String = String.Empty
            Dim bValue As Boolean

            Try

                ' The block contributes a vote line, which GenerateSignals writes through
                ' SetVoteLine.
                bValue = True

                Return bValue

            Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
                ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get

            Const sPROC As String = "CBlockGASignals.HasFilters"

            Dim sETxt As String = String.Empty
            Dim bValue As Boolean

            Try

                ' The block offers no filters.
                bValue = False

                Return bValue

            Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
                ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Reports the training state to the caller that schedules passes, and Analyze checks it too
    ''' before resetting, collecting or finishing a collection.
    ''' </summary>
    Public Overrides ReadOnly Property Trainable() As enuAITrain
        Get

            Const sPROC As String = "CBlockGASignals.Trainable"

            Dim sETxt As String = String.Empty
            Dim bHasLong As Boolean
            Dim bHasShort As Boolean
            Dim bHasVTL As Boolean
            Dim bHasVTS As Boolean

            Try
                ' ReRun False gives TrainNotCompleted. With ReRun set, the state is
                ' TrainCompleted only when the third CheckKBs flag is set and collection was
                ' marked complete; anything else is TrainPending.
                If moGeneticAlgorithm.ReRun = False Then
                    Return enuAITrain.TrainNotCompleted
                Else
                    ' The flags are bound by position. The second CheckKBs output lands in bHasVTS
                    ' and the third in bHasVTL, and only the third is tested here.
                    moGeneticAlgorithm.CheckKBs(bHasLong, bHasVTS, bHasVTL)
                    If bHasVTL And mbDataCollectionComplete Then
                        Return enuAITrain.TrainCompleted
                    Else
                        Return enuAITrain.TrainPending
                    End If
                End If

            Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
                ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Overload without an open database. It forwards Nothing for both handles, so the other
    ''' overload opens its own Jet connection on sStrategyPath.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)

        Const sPROC As String = "CBlockGASignals.LoadSettings"

        Dim sETxt As String = String.Empty

        Try

            MyClass.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Main load path. It resolves the file, names the scripts and the GA, upgrades, creates and
    ''' validates the tables, reads them, applies settings, rewrites the input scripts, checks the
    ''' GA tables against the gene counts, loads rules and settles the settings date. An error at
    ''' any step is logged and leaves mbDirty as it was.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection)

        Const sPROC As String = "CBlockGASignals.LoadSettings"

        Dim sETxt As String = String.Empty
        Dim sTableGenes As String
        Dim oConn As CADOConnection
        Dim oIni As CIni
        Dim sBaseName As String

        Try

            ' Without both a DAO database and an ADO connection, the given path is used.
            ' Otherwise the path comes from the open database.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                ' Or rather than OrElse evaluates both tests, and either handle being Nothing is
                ' enough to use the given path.
                msStrategyPath = sStrategyPath
            Else
                ' With both handles present, the path is taken from the open DAO database, so the
                ' GA and the CIni work on the file the caller already has open.
                msStrategyPath = oDB.Name
            End If

            ' Example: a path ending in Trend.ots gives the base name Trend, so the script root
            ' becomes ScriptNameFix of Trend_ plus the ID plus an underscore.
            sBaseName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

            msVBARootName = CIDE.ScriptNameFix(sBaseName & "_" & msUniqueID & "_")

            ' Name handed to SaveInputScripts for the gene script of this block.
            sTableGenes = msVBARootName & "Gene"

            ' The GA needs the file and block ID before ValidateGATables and GetRules read its
            ' tables further down.
            moGeneticAlgorithm.Path = msStrategyPath
            moGeneticAlgorithm.Name = msUniqueID

            ' Progress text shows the strategy name and block ID while the load runs.
            goProcess.ProcessMajor = TL("Loading: %1: %2", System.IO.Path.GetFileNameWithoutExtension(msStrategyPath), msUniqueID)

            ' The settings store is opened on the same file, with the strategy password and, when
            ' given, the open DAO database.
            oIni = New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)

            If oDB Is Nothing Or oADOConn Is Nothing Then
                ' A Jet OLE DB 4.0 connection to the strategy file in shared mode (Share Deny
                ' None), using the strategy password.
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, sStrategyPassWord)
            Else
                ' Wraps the caller's open OLE DB connection instead of opening a second one on the
                ' same file.
                oConn = New CADOConnection(oADOConn)
            End If

            ' A wrapped caller connection may already be open, so Open is called only when the
            ' state is Closed.
            If oConn.State = ConnectionState.Closed Then
                oConn.Open()
            End If

            ' Order matters here. Old layouts are upgraded first, then missing tables are
            ' created, and only then is the schema validated, which raises and aborts the load
            ' on a mismatch.
            CheckVersion(oIni, oConn)
            ' CreateAllTables runs after CheckVersion, so a table an upgrade step created already
            ' is not created again.
            CreateAllTables(oConn, oIni)
            ValidateTables(oConn)

            ' Passed the neural-network AI type, the same type this block passes to InitInputs,
            ' UploadData and SaveInputScripts.
            UpdateMeasurements(oConn, msUniqueID, enuAIType.aiBPNeuralNetwork)

            ' The tables are read only after validation, so the code that builds mcolGenes from
            ' them gets the expected columns.
            LoadInputs(oConn)

            ' Old scripts of this block are removed before SaveInputScripts writes them again.
            CStrategyManager.DeleteScriptsOfThisBlock(sBaseName, msVBARootName)

            ' ApplySettings has to follow LoadInputs, because InitInputs inside it builds
            ' mcolGenes from the tables just read.
            MyClass.ApplySettings(oIni, False)

            ' Written after ApplySettings, so the VBA target names loaded from the settings store
            ' are the ones used for the scripts.
            SaveInputScripts(mdtGAGenes, msVBATargetLong, msVBATargetShort, msVBARootName, sTableGenes, sBaseName, enuAIType.aiBPNeuralNetwork)

            ' The connection is closed and released before the GA runs its own table checks on the
            ' file.
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

            ' This needs mcolGenes, which ApplySettings fills above.
            moGeneticAlgorithm.ValidateGATables(mcolGenes.Count, CountInputs(mcolGenes, True), CountInputs(mcolGenes, False))

            ' Rules are rebuilt last, once the GA has its path, name and RunFor setting and
            ' mcolGenes gives the per-side input counts.
            MyClass.GetRules()

            ' 1/1/1970 marks a missing date. It is replaced by now and saved, so later loads
            ' keep it.
            mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

            ' Date comparison against the marker value, so an explicitly stored 1/1/1970 is also
            ' replaced.
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", mdSettingsDate)
            End If

            ' The settings store is released only after the date is written back.
            oIni.Dispose()

            ' A completed load leaves the block unchanged, so no save is forced.
            mbDirty = False

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Two modes. Without bReSave, the rows of both tables in the file are replaced from memory,
    ''' then settings are saved, reapplied and rules reloaded. With bReSave, the tables are created
    ''' if needed in the file at sPath, rows are added, and the rule tables are copied across
    ''' through the GA.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)

        Const sPROC As String = "CBlockGASignals.SaveSettings"

        Dim sETxt As String = String.Empty
        Dim dtUpdate As DataTable
        Dim sSQL As String
        Dim nInputsL As Integer
        Dim nInputsS As Integer
        Dim oConn As CADOConnection
        Dim bHasLong As Boolean
        Dim bHasShort As Boolean
        Dim bHasVTL As Boolean
        Dim oIni As CIni

        Try

            ' The store is opened on sPath without a password, unlike the load path.
            oIni = New CIni(sPath, msUniqueID)
            'This is extremely important code to save PO Benefits neural network data directly into a strategy
            'First, connect to the database
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            ' Progress text shows the target file name and block ID.
            goProcess.ProcessMajor = TL("Saving: %1: %2", System.IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)
            ' Only a changed block gets a new settings date.
            If mbDirty Then mdSettingsDate = Now
            ' With bReSave, missing tables are created and rows are added from copies, then
            ' the rule tables are copied to sPath.
            If bReSave Then
                ' The connection is open only around table creation. The Update calls below
                ' receive the closed connection object.
                oConn.Open()
                CreateAllTables(oConn, oIni)
                ' The file is stamped with the 2006 R1 layout, so the next load runs the
                ' CheckVersion steps from 2006 R1 onward on it.
                oIni.SaveData("General", "StrategyVersion", "2006 R1")
                oConn.Close()

                ' The SELECT tells Update which table to write and in what order. The ordering
                ' matches the one LoadInputs uses.
                sSQL = "SELECT * FROM [" & msUniqueID & GENES_TABLE & "] ORDER BY Number ASC"
                dtUpdate = CADOConnection.CopyAdd(mdtGAGenes)
                oConn.Update(dtUpdate, sSQL)
                dtUpdate.Dispose()
                dtUpdate = Nothing

                ' Parameter rows are ordered by Number, then Parameter, matching the table's
                ' composite key.
                sSQL = "SELECT * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "] ORDER BY Number ASC, Parameter ASC"
                dtUpdate = CADOConnection.CopyAdd(mdtSystemParams)
                oConn.Update(dtUpdate, sSQL)
                dtUpdate.Dispose()
                dtUpdate = Nothing

                'Here's the second part.
                'PO Benefits section
                If Not msStrategyPath Is Nothing AndAlso msStrategyPath.Length > 0 Then
                    ' Rule tables are read from the current file only when neither info table is
                    ' held. Tables that are already filled, such as those SetBlocks fetched, are
                    ' kept.
                    If mdtInfoL Is Nothing AndAlso mdtInfoS Is Nothing Then
                        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                        oConn.Open()

                        moGeneticAlgorithm.CheckKBs(bHasLong, bHasShort, bHasVTL)
                        ' GetDataTables is called only when either side has rules, so both info
                        ' tables stay Nothing for an untrained block.
                        If bHasLong Or bHasShort Then moGeneticAlgorithm.GetDataTables(mdtRulesL, mdtRulesS, mdtInfoL, mdtInfoS, mdtGridL, mdtGridS)

                        oConn.Close()
                        oConn.Dispose()
                    End If
                End If

                ' From here on the GA reads and writes the file at sPath.
                moGeneticAlgorithm.Path = sPath
                ' The GA's name stays the block ID, and only its file changes.
                moGeneticAlgorithm.Name = msUniqueID

                ' Settings are written after the GA has been repointed to sPath.
                MyClass.SaveINISettings(oIni)

                ' The input counts per side go to CopyKBs along with the six rule tables.
                nInputsL = modAIUtils.CountInputs(mcolGenes, True)
                nInputsS = modAIUtils.CountInputs(mcolGenes, False)

                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
                ' CopyKBs writes the held rule, info and grid tables into the file the GA now
                ' points at.
                moGeneticAlgorithm.CopyKBs(mdtRulesL, mdtRulesS, mdtInfoL, mdtInfoS, mdtGridL, mdtGridS, nInputsL, nInputsS)
                oConn.Dispose()
            Else
                ' Deleting every row first makes the file's table equal the in-memory table, so
                ' genes removed in the dialog disappear from the file.
                sSQL = "DELETE * FROM [" & msUniqueID & GENES_TABLE & "]"
                oConn.Open()
                oConn.ExecuteNonQuery(sSQL)
                oConn.Close()

                sSQL = "SELECT * FROM [" & msUniqueID & GENES_TABLE & "] ORDER BY Number ASC"
                dtUpdate = CADOConnection.CopyAdd(mdtGAGenes)
                oConn.Update(dtUpdate, sSQL)
                dtUpdate.Dispose()
                dtUpdate = Nothing

                ' The parameter table is emptied the same way before its rows are written again.
                sSQL = "DELETE * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "]"
                oConn.Open()
                oConn.ExecuteNonQuery(sSQL)
                oConn.Close()

                sSQL = "SELECT * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "] ORDER BY Number ASC, Parameter ASC"
                dtUpdate = CADOConnection.CopyAdd(mdtSystemParams)
                oConn.Update(dtUpdate, sSQL)
                dtUpdate.Dispose()
                dtUpdate = Nothing

                ' Settings are saved, then read straight back, so the live fields match what the
                ' file now holds.
                MyClass.SaveINISettings(oIni)
                ' True is passed on to InitStops here, unlike in the load and deserialization
                ' paths.
                MyClass.ApplySettings(oIni, True)
                ' Rules are reloaded because the gene layout, and with it the per-side input
                ' counts, may have changed.
                MyClass.GetRules()
            End If
            ' Both modes end by releasing the connection and marking the block unchanged.
            oConn.Dispose()
            oConn = Nothing
            mbDirty = False
            oIni.Dispose()

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the same dialog as EditSettingsEx with no parameter callback. delAddBlock is not
    ''' passed on.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        Const sPROC As String = "CBlockGASignals.EditSettings"

        Dim sETxt As String = String.Empty
        Dim bReturn As Boolean

        Try

            ' Both delegates are passed as Nothing, so the parameter-refusal branch in
            ' EditSettingsEx is not taken.
            bReturn = MyClass.EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Edits settings in a dialog that works on a separate GA copy. After OK, the values are copied
    ''' back, the data tables are rebuilt and the dirty state is worked out. The block's input
    ''' scripts are deleted before the dialog and written again afterwards, whichever button closes
    ''' it.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        Const sPROC As String = "CBlockGASignals.EditSettingsEx"

        Dim sETxt As String = String.Empty
        Dim frmEdit As frmBlockGA
        Dim oGA As CGeneticAlgorithm
        Dim bReturn As Boolean
        Dim tFilter() As CGeneticAlgorithm.TypeGALookup
        Dim oIniAfter As CIni
        Dim oIniBefore As CIni
        Dim bHasL As Boolean
        Dim bHasS As Boolean
        Dim bHasVTL As Boolean
        Dim bHasVTS As Boolean
        Dim sBaseName As String

        Try

            ' The two extra CIni objects are used only in memory, to compare settings before and
            ' after the dialog.
            frmEdit = New frmBlockGA
            oIniBefore = New CIni
            oIniAfter = New CIni

            ' A user with none of the three ARM3 authorizations cannot open the editor.
            If goSecurity.AuthorizedARM3Stocks() = False And goSecurity.AuthorizedARM3Futures() = False And goSecurity.AuthorizedARM3Funds() = False Then
                ' The user is told and the dialog does not open, so the function returns False.
                MsgBox(TL("You're not authorized to use ARM3."), MsgBoxStyle.Exclamation, TL("Not Authorized"))
                Return False
            End If

            ' A Strategy Wizard caller is refused, which matches GetParameterList adding no
            ' parameters.
            If delAddParam IsNot Nothing Then
                MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))
                Return False
            End If

            ' The dialog follows this block's read-only flag.
            frmEdit.BlockReadOnly = Me.BlockReadOnly
            ' A snapshot is taken before the dialog opens, so changed settings can be detected
            ' by comparing the CIni contents.
            SaveINISettings(oIniBefore)

            ' The dialog works on its own GA object, not on moGeneticAlgorithm.
            oGA = New CGeneticAlgorithm(msUniqueID, moGeneticAlgorithm.Genes, msStrategyPath)

            ' InitGA fills the copy from the snapshot. It also reloads matCannedSettings and the
            ' VBA target fields of this block from that snapshot.
            InitGA(oIniBefore, oGA)

            ' The dialog gets a separate array, so matCannedSettings changes only through
            ' GetValues after OK.
            ReDim tFilter(matCannedSettings.Length - 1)
            ' After the copy, the dialog's edits to tFilter leave matCannedSettings as it was
            ' until GetValues.
            matCannedSettings.CopyTo(tFilter, 0)

            ' The base name comes from sPath, which may not be the path the block was loaded from.
            sBaseName = System.IO.Path.GetFileNameWithoutExtension(sPath)

            ' The script root is recomputed from that name, so deleting and rewriting the scripts
            ' use the same root.
            msVBARootName = CIDE.ScriptNameFix(sBaseName & "_" & msUniqueID & "_")

            CStrategyManager.DeleteScriptsOfThisBlock(sBaseName, msVBARootName)

            ' The dialog gets the live gene collection and stop objects, but the GA copy oGA
            ' rather than moGeneticAlgorithm.
            frmEdit.Initialize(sPath, msUniqueID, mnCannedSetting, tFilter, mtSymbolFilter, mcolGenes, moStopNBar, moStopNPP, oGA, msVBARootName, msVBATargetLong, msVBATargetShort)

            ' Only OK counts as accepted. Any other result skips the copy-back and returns False.
            bReturn = (frmEdit.ShowDialog = Windows.Forms.DialogResult.OK)
            If bReturn Then

                ' GetValues writes into the live fields, including moGeneticAlgorithm, not into
                ' the copy the dialog was shown.
                frmEdit.GetValues(mnCannedSetting, matCannedSettings, mtSymbolFilter, mcolGenes, moStopNBar, moStopNPP, moGeneticAlgorithm, msVBATargetLong, msVBATargetShort)

                ' The tables are rebuilt from the edited collection, so the GetChanges checks
                ' below can see added, changed or deleted rows.
                UpdateAIDataTables(mcolGenes, enuAIType.aiBPNeuralNetwork, mdtGAGenes, mdtSystemParams)

                ' Dirty checks run in order and stop at the first change: INI settings, then
                ' gene rows, then parameter rows, then the dataset. With nothing changed, the
                ' rules are reloaded.
                If mbDirty = False Then
                    SaveINISettings(oIniAfter)
                    ' CompareTo returns 0 when both stores hold the same contents, so any setting
                    ' changed in the dialog marks the block dirty.
                    mbDirty = (oIniBefore.CompareTo(oIniAfter) <> 0)
                End If

                If mbDirty = False Then mbDirty = (Not mdtGAGenes.GetChanges() Is Nothing)
                If mbDirty = False Then mbDirty = (Not mdtSystemParams.GetChanges() Is Nothing)
                If mbDirty = False Then mbDirty = (Not mdsData.GetChanges() Is Nothing)
                ' An OK with no detected change still reloads the rules, so the rule arrays follow
                ' the current GA state.
                If mbDirty = False Then GetRules()

            End If

            'this is really important
            If mbDataCollectionComplete Then
                ' The check asks the dialog copy oGA, and its third flag decides whether the
                ' collected state is kept.
                oGA.CheckKBs(bHasL, bHasS, bHasVTS)
                If bHasVTS = False Then mbDataCollectionComplete = False
            End If

            ' Scripts are rewritten even after Cancel, since they were deleted above.
            SaveInputScripts(mdtGAGenes, msVBATargetLong, msVBATargetShort, msVBARootName, msVBARootName & "Gene", sBaseName, enuAIType.aiBPNeuralNetwork)

            ' The form is disposed only on the normal path.
            frmEdit.Dispose()

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Drops this block's gene and parameter tables and the table named by the bare block ID, each
    ''' only if it exists. It then deletes rules and samples through the GA, compacts the file and
    ''' removes the block's scripts.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)

        Const sPROC As String = "CBlockGASignals.DeleteSettings"

        Dim sETxt As String = String.Empty
        Dim sSQL As String
        Dim oConn As CADOConnection
        Dim sBaseName As String

        Try

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

            oConn.Open()
            ' Every DROP is guarded by TableExists, so a file missing any of these tables does not
            ' raise here.
            If oConn.TableExists(msUniqueID & GENES_TABLE) Then
                sSQL = "DROP TABLE [" & msUniqueID & GENES_TABLE & "]"
                oConn.ExecuteNonQuery(sSQL)
            End If

            If oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
                sSQL = "DROP TABLE [" & msUniqueID & SYSTEMPARAMS_TABLE & "]"
                oConn.ExecuteNonQuery(sSQL)
            End If

            ' A table named by the bare block ID is dropped too, when present.
            If oConn.TableExists(msUniqueID) Then
                sSQL = "DROP TABLE [" & msUniqueID & "]"
                oConn.ExecuteNonQuery(sSQL)
            End If
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

            ' DeleteResults acts on the GA's path and name, so they are set first.
            moGeneticAlgorithm.Path = sPath
            moGeneticAlgorithm.Name = msUniqueID

            ' DeleteResults also compacts the file when msStrategyPath is set.
            DeleteResults()

            sBaseName = System.IO.Path.GetFileNameWithoutExtension(sPath)

            ' The script root is rebuilt from the deleted file's name, so the right scripts are
            ' found.
            msVBARootName = CIDE.ScriptNameFix(sBaseName & "_" & msUniqueID & "_")

            CStrategyManager.DeleteScriptsOfThisBlock(sBaseName, msVBARootName)

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds mcolTimeframes from two parallel arrays of periodicity and compression.
    ''' GenerateSignals and CollectData pass the list on to UploadData.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

        Const sPROC As String = "CBlockGASignals.SetTimeFrames"

        Dim sETxt As String = String.Empty
        Dim p As Integer
        Dim oPeriod As CPeriod

        Try

            ' Periods are keyed and ordered by CPeriod. A repeated period makes Add throw, and
            ' the handler logs it.
            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
            ' Example: nNumPCs 2 reads entries 0 and 1 of each array. An array shorter than
            ' nNumPCs makes GetValue throw, and the handler logs it.
            For p = 0 To nNumPCs - 1
                oPeriod = New CPeriod(CType(anPeriodicity.GetValue(p), enuPeriodicity), CType(anCompression.GetValue(p), Short))
                mcolTimeframes.Add(oPeriod, oPeriod)
            Next p

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Adds nothing to the list, so the block exposes no parameters for optimization.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)

        Const sPROC As String = "CBlockGASignals.GetParameterList"

        Dim sETxt As String = String.Empty

        Try


        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' The list is ignored, because the block has no parameters to set.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList)

        Const sPROC As String = "CBlockGASignals.SetParameters"

        Dim sETxt As String = String.Empty

        Try


        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Loads inputs, settings and rules from another strategy's block by swapping in its ID and
    ''' path, then restores this block's ID and path. With bSaveSettings the result replaces
    ''' this block's tables in the base strategy.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)

        ' Reads another block's inputs, settings and rules into this one while that block's ID and
        ' path are swapped in.
        Const sPROC As String = "CBlockGASignals.SetBlocks"
        Dim sETxt As String = String.Empty
        Dim sStrategy As String
        Dim sStrategyPath As String
        Dim sUniqueID As String
        Dim sStrategyPathBak As String
        Dim oConn As CADOConnection
        Dim sOriginalUniqueID As String
        Dim bHasVTL As Boolean
        Dim bHasLong As Boolean
        Dim bHasShort As Boolean
        Dim oIni As CIni
        Dim sInput As String
        Dim sInputTable As String
        Dim sInputScript As String
        Dim sMessage As String

        Try

            ' With no strategy list, the block comes from the base strategy under the base ID
            ' at nIndex.
            If asStrategy Is Nothing Then
                ' With no strategy list, the source is another block in the base strategy itself.
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If

            ' Source files are looked up in the Strategies folder under the application path with
            ' an .ots extension. Example: strategy Trend maps to Strategies\Trend.ots.
            sStrategyPath = AppPath() & "\Strategies\" & sStrategy & ".ots"

            ' This block's ID and path are kept, so they can be put back after reading the source.
            sOriginalUniqueID = msUniqueID

            sStrategyPathBak = msStrategyPath

            ' LoadInputs, the CIni store and GetRules all key on msUniqueID and msStrategyPath, so
            ' swapping them makes these calls read the source block.
            msUniqueID = sUniqueID
            msStrategyPath = sStrategyPath

            ' The GA is repointed too, so GetRules and CheckKBs read the source block's rules.
            moGeneticAlgorithm.Name = sUniqueID
            moGeneticAlgorithm.Path = sStrategyPath

            ' The source file is opened with an empty password.
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyPath, "")

            oConn.Open()

            LoadInputs(oConn)

            oConn.Close()
            oConn.Dispose()

            ' Old scripts are deleted under the source strategy's name, while msVBARootName still
            ' holds this block's root.
            CStrategyManager.DeleteScriptsOfThisBlock(sStrategy, msVBARootName)

            ' Settings are read from the source block's section of the source file.
            oIni = New CIni(sStrategyPath, msUniqueID, "", Nothing)

            ApplySettings(oIni, False)

            oIni.Dispose()

            sInputScript = msVBARootName & "Input"

            ' The input script is written under the base strategy name, with no VBA target names
            ' passed.
            SaveInputScripts(mdtGAGenes, Nothing, Nothing, msVBARootName, sInputScript, sBaseStrategy, enuAIType.aiBPNeuralNetwork)

            ' Rules come from the source block, because the GA still points at it.
            GetRules()

            If bSaveSettings Then

                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
                oConn.Open()

                ' Rule tables are read while the GA still points at the source strategy.
                ' SaveSettings below then copies them instead of fetching its own, because it
                ' fetches only when both info tables are Nothing.
                moGeneticAlgorithm.CheckKBs(bHasLong, bHasShort, bHasVTL)
                ' Both info tables end up filled when the source has rules for either side.
                If bHasLong Or bHasShort Then moGeneticAlgorithm.GetDataTables(mdtRulesL, mdtRulesS, mdtInfoL, mdtInfoS, mdtGridL, mdtGridS)

                oConn.Close()
                oConn.Dispose()

            End If

            ' The original ID and path are restored before saving, so DeleteSettings and
            ' SaveSettings work on this block's own tables.
            msUniqueID = sOriginalUniqueID
            ' The path is restored along with the ID, so later saves go to this block's own file.
            msStrategyPath = sStrategyPathBak
            moGeneticAlgorithm.Name = msUniqueID
            moGeneticAlgorithm.Path = msStrategyPath

            If bSaveSettings Then
                ' The base strategy path is built the same way as the source path.
                sStrategyPath = AppPath() & "\Strategies\" & sBaseStrategy & ".ots"

                ' Deleting first removes the old tables, so SaveSettings with bReSave creates
                ' fresh ones and adds the copied rows without key clashes.
                DeleteSettings(sStrategyPath)
                SaveSettings(sStrategyPath, True)
            End If

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Left empty, so this block draws nothing extra.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)

        Const sPROC As String = "CBlockGASignals.Plot"

        Dim sETxt As String = String.Empty
        'Note: Cerebellum's diagram editor automatically does plotting of signals.
        'Any additional plotting would be done here.

        Try


        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Dispatches a click on the vote line by mouse button and shift state.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)

        Const sPROC As String = "CBlockGASignals.ClickVote"

        Dim sETxt As String = String.Empty

        Try

            ' A plain left click opens the assistant, and a shift-left click opens the probe
            ' for the clicked bar.
            If nButton = vbLeftButton And nShift = 0 Then
                ' The assistant opens for this strategy file and block ID.
                DoAssistant(oDP, oResult)
            ElseIf nButton = vbLeftButton And nShift = vbShiftMask Then
                ' Other button and shift combinations do nothing.
                DoVoteProbe(oDP, oSignals, lRec, nPeriodicity, nCompression, oSymbol)
            End If

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Empty, which matches HasTracks being False.
    ''' </summary>
    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

        Const sPROC As String = "CBlockGASignals.ClickTrack"

        Dim sETxt As String = String.Empty

        Try


        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Disposes only the gene table, the parameter table and their dataset. The GA, the rule arrays
    ''' and the rule tables are not touched here.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose

        Const sPROC As String = "CBlockGASignals.Dispose"

        Dim sETxt As String = String.Empty
        Dim bHasVTL As Boolean
        Dim bHasVTS As Boolean
        Dim bHasLong As Boolean
        Dim bHasShort As Boolean

        Try

            ' Each one is checked for Nothing, so Dispose works on a block that never loaded.
            If Not mdtGAGenes Is Nothing Then mdtGAGenes.Dispose()
            If Not mdtSystemParams Is Nothing Then mdtSystemParams.Dispose()
            If Not mdsData Is Nothing Then mdsData.Dispose()

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Runs one pass of the training or signal cycle. Influential resets the sample counters,
    ''' data collects training rows, train marks collection done, rerun trains the GA and
    ''' reloads rules, and none generates signals.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase)

        ' Constant used only as a procedure label and not read below.
        Const sPROC As String = "CBlockGASignals.Analyze"

        Dim sETxt As String = String.Empty
        Dim nPass As enuNeuralNetworkPass
        Dim nStart As Long
        Dim nNumSamples As Integer
        Dim nBar As Integer
        Dim bHasLong As Boolean
        Dim bRuleFound As Boolean
        Dim bHasVTL As Boolean
        Dim bDone As Boolean
        Dim bHasVTS As Boolean
        Dim nRule As Integer
        Dim nGene As Integer
        Dim anSignalType() As Integer
        Dim nSignalTypeTmp As Integer
        Dim oIni As CIni
        ' Static keeps dStart between calls, so the train pass can log how long collection took
        ' since the influential pass.
        Static dStart As Date
        Dim nMASig As Integer
        Dim nMARec As Integer
        Dim nGARec As Integer
        Dim nSignalIndex As Integer

        Try

            ' nPass is a local copy, so rewriting it below leaves tSettings.nPass as it was.
            nPass = tSettings.nPass

            ' Once training is no longer requested, a data pass generates signals instead of
            ' collecting samples.
            If moGeneticAlgorithm.ReRun = False And nPass = enuNeuralNetworkPass.nnPassData Then
                ' With ReRun False, data passes are handled as signal passes.
                nPass = enuNeuralNetworkPass.nnPassNone
            End If

            ' Fewer than two genes means nothing to train or match. When training is not
            ' requested, only the signal pass goes on.
            If mcolGenes.Count < 2 Or (moGeneticAlgorithm.ReRun = False And nPass <> enuNeuralNetworkPass.nnPassNone) Then
                ' Example: with one gene configured, every pass returns here, including the signal
                ' pass.
                Exit Sub
            End If

            ' The flags are bound by position: the second CheckKBs output goes to bHasVTS and the
            ' third to bHasVTL. Later cases test bHasVTL as the sample-table check.
            moGeneticAlgorithm.CheckKBs(bHasLong, bHasVTS, bHasVTL)
            Select Case nPass

                Case enuNeuralNetworkPass.nnPassInfluential
                    ' Stops are reinitialized from the saved settings at the start of each run, so
                    ' the target calculation in the data pass uses current stop settings.
                    oIni = New CIni(msStrategyPath, msUniqueID)
                    InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, True)
                    oIni.Dispose()

                    ' A fresh collection starts here. Old samples are dropped, and the date
                    ' range is inverted (start today, end 1/1/1970) so the first bar seen
                    ' widens it in both directions.
                    If Trainable = enuAITrain.TrainPending Then
                        ' The collection clock starts here, and the train pass logs against it.
                        dStart = Now
                        moGeneticAlgorithm.DeleteSamples()
                        ' The sample table is created again after the old samples are deleted,
                        ' sized to the current gene count.
                        moGeneticAlgorithm.CreateDataTable(mcolGenes.Count)
                        ' Collection restarts, so Trainable reports TrainPending until the train
                        ' pass sets this flag again.
                        mbDataCollectionComplete = False
                        mnTrainBarsCount = 0
                        mdTrainDateStart = Today
                        mdTrainDateEnd = #1/1/1970#
                        mnLongSamples = 0
                        mnShortSamples = 0
                    End If

                Case enuNeuralNetworkPass.nnPassData

                    ' Symbol types without authorization add no samples.
                    If goSecurity.AuthorizedARM3(oDP.SymbolType) = False Then Exit Sub
                    ' Symbols rejected by the symbol filter add no samples either.
                    If SymbolFilter(oSymbol, mtSymbolFilter) Then
                        ' Rows are collected only while training is pending.
                        If Trainable = enuAITrain.TrainPending Then

                            ' The sample table is created only when the third CheckKBs flag is
                            ' not set.
                            If bHasVTL = False Then moGeneticAlgorithm.CreateDataTable(mcolGenes.Count)

                            ' CollectData appends this symbol's rows to the GA sample table. The
                            ' counters below read totals back from the GA afterwards.
                            CollectData(oDP, oSymbol, lStartRec, lNumRec, tSettings, oSignals, nPeriodicity, oResult)

                            ' The same span CollectData works out is found again here to get its
                            ' start index and length. The returned bar count adds up across
                            ' symbols.
                            mnTrainBarsCount += GetTrainingPeriod(True, moGeneticAlgorithm, Nothing, Nothing, oDP, lStartRec, lNumRec, tSettings, 0, nSignalIndex, nNumSamples)

                            ' Example: a symbol whose span starts before the earliest date seen so
                            ' far moves the start back. Since the start is set to today at reset,
                            ' any older data moves it.
                            If oDP.Date(nSignalIndex) < mdTrainDateStart Then
                                mdTrainDateStart = oDP.Date(nSignalIndex)
                            End If
                            ' The end date is read only when this symbol yielded samples.
                            If nNumSamples > 0 AndAlso oDP.Date(nSignalIndex + nNumSamples) > mdTrainDateEnd Then
                                mdTrainDateEnd = oDP.Date(nSignalIndex + nNumSamples)
                            End If

                            ' GetDataSetSize gives totals for the whole sample table, not this
                            ' symbol's share, so the counts are assigned rather than added.
                            nStart = moGeneticAlgorithm.GetDataSetSize(CGeneticAlgorithm.enuRunFor.rfLong)
                            mnLongSamples = CType(nStart, Integer)

                            nStart = moGeneticAlgorithm.GetDataSetSize(CGeneticAlgorithm.enuRunFor.rfShort)
                            mnShortSamples = CType(nStart, Integer)

                        End If

                    End If

                Case enuNeuralNetworkPass.nnPassTrain

                    ' Marks collection complete only while training is pending.
                    If Trainable = enuAITrain.TrainPending Then

                        ' The Collected flag is persisted, so a later load still knows
                        ' collection finished.
                        If bHasVTL Then
                            ' The flag is set only when the GA reports its sample table.
                            mbDataCollectionComplete = True
                            oIni = New CIni(msStrategyPath, msUniqueID)
                            oIni.SaveData("Samples", "Collected", True)
                            oIni.Dispose()
                        End If

                        ' The elapsed time is logged even when no sample table existed.
                        Log(TL("Data collection complete: %1 sec.", (Now.Subtract(dStart)).Seconds))

                    End If

                Case enuNeuralNetworkPass.nnPassConfirm
                    ' The confirm pass does nothing for this block.
                    Exit Sub

                Case enuNeuralNetworkPass.nnPassRerun
                    ' Training needs at least one of the stock, futures or fund authorizations
                    ' checked through goSecurity.
                    If goSecurity.AuthorizedARM3Stocks() = False And goSecurity.AuthorizedARM3Funds() = False And goSecurity.AuthorizedARM3Futures() = False Then
                        Exit Sub
                    End If

                    'Have to do this again or the user can change the inputs / change it then cancel out
                    'the scripts can be out of sync.
                    SetGeneTypes()

                    ' The run window is shown modeless, while Run trains moGeneticAlgorithm.
                    Dim orun As New frmGARun(moGeneticAlgorithm)
                    orun.Show()

                    ' The signal types tell Run which side each gene belongs to. The last argument
                    ' is True when rules already exist for either side.
                    Call orun.Run(moGeneticAlgorithm, GetSignalTypes(mcolGenes), bHasLong Or bHasVTS)
                    orun.Dispose()
                    ' The flags are read again after training to see whether rules exist now.
                    moGeneticAlgorithm.CheckKBs(bHasLong, bHasVTS, bHasVTL)

                    ' Only a run that produced rules clears ReRun and persists the sample
                    ' statistics. A run without rules leaves training requested.
                    If bHasLong Or bHasVTS Then

                        ' ReRun False also makes later data passes behave as signal passes.
                        moGeneticAlgorithm.ReRun = False
                        oIni = New CIni(msStrategyPath, msUniqueID)
                        oIni.SaveData("Rerun", "Value", moGeneticAlgorithm.ReRun)
                        ' The statistics gathered during collection are persisted only here,
                        ' alongside the cleared ReRun.
                        oIni.SaveData("TrainBarsCount", "Value", mnTrainBarsCount)
                        oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
                        oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)
                        oIni.SaveData("Samples", "NumLong", mnLongSamples)
                        oIni.SaveData("Samples", "NumShort", mnShortSamples)
                        oIni.Dispose()

                        ' Rules are reloaded first. Then the inputs are re-read, the empty
                        ' sample table is dropped and the file is compacted.
                        GetRules()

                        'Load the inputs
                        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & moGeneticAlgorithm.Path)
                        ' The connection is opened on the GA's path, which at this point is the
                        ' block's strategy file.
                        oConn.Open()

                        LoadInputs(oConn)

                        oConn.Close()
                        ' InitInputs rebuilds mcolGenes from the inputs just read.
                        InitInputs(mdtGAGenes, mdtSystemParams, enuAIType.aiBPNeuralNetwork, mcolGenes)

                        ' RemoveEmptyTables opens and closes oConn itself, so the connection
                        ' must be closed here.
                        RemoveEmptyTables(oConn)

                        ' The file is compacted after the empty sample table may have been
                        ' dropped.
                        DBCompact(msStrategyPath)

                        oConn.Dispose()
                        oConn = Nothing
                    End If

                Case enuNeuralNetworkPass.nnPassNone
                    Dim lStartSig As Integer
                    Dim lNumSig As Integer

                    ' A blocked or filtered symbol still gets an empty vote line, so no
                    ' earlier signals stay on it.
                    If goSecurity.AuthorizedARM3(oDP.SymbolType) = False Then
                        ' A zero-count vote line on all oDP.NumRec records replaces whatever the
                        ' block voted before.
                        oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing)
                        Exit Sub
                    End If
                    If SymbolFilter(oSymbol, mtSymbolFilter) = False Then
                        oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing)
                        Exit Sub
                    End If

                    ' Signals for the whole window are generated without a probe.
                    GenerateSignals(oDP, lStartRec, lNumRec, tSettings, oSignals, nPeriodicity, nCompression, oSymbol, Nothing)

            End Select

        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get

            Const sPROC As String = "CBlockGASignals.VBAScriptNotifyName"

            Dim sETxt As String = String.Empty
            Dim sName As String

            Try

                ' Notifications use the display name.
                sName = Me.Name

                Return sName

            Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
                ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get

            Const sPROC As String = "CBlockGASignals.VBAScriptNotifyPriority"

            Dim sETxt As String = String.Empty
            Dim nPriority As enumNotifyPriority

            Try

                ' The block asks for no script notification priority.
                nPriority = enumNotifyPriority.NotifyPriorityNone

                Return nPriority

            Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
                ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Script deletions are ignored.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)

        Const sPROC As String = "CBlockGASignals.VBAScriptDeleted"

        Dim sETxt As String = String.Empty

        Try


        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Script changes are ignored.
    ''' </summary>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)

        Const sPROC As String = "CBlockGASignals.VBAScriptChanged"

        Dim sETxt As String = String.Empty

        Try


        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' The final change call is ignored.
    ''' </summary>
    Public Overrides Sub VBAScriptChangedFinalCall()

        Const sPROC As String = "CBlockGASignals.VBAScriptChangedFinalCall"

        Dim sETxt As String = String.Empty

        Try


        Catch ex As Exception When ModOTError.FilterNativeException(IntPtr.Zero, sETxt)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sETxt, False)
        End Try

    End Sub

    ''' <summary>
    ''' Order matters here. InitGA reads Rerun with a default of False, then InitMiscSettings
    ''' reads it again with a default of True, so a missing key ends as True.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni, ByVal bInitStops As Boolean)

        ' Stops are set up first and inputs second. The later steps use mcolGenes, which
        ' InitInputs builds.
        InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, bInitStops)
        InitInputs(mdtGAGenes, mdtSystemParams, enuAIType.aiBPNeuralNetwork, mcolGenes)
        InitGA(oIni, moGeneticAlgorithm)
        ' Load reads the symbol list and sorts it, so SymbolFilter can search it right away.
        mtSymbolFilter.Load(oIni, "SymbolFilter")
        InitMiscSettings(oIni)

    End Sub

    ''' <summary>
    ''' Reads ReRun, the collection state, training statistics, fitness type and VBA targets. The
    ''' defaults describe an untrained block: ReRun True, not collected, zero bars, start today and
    ''' end 1/1/1970.
    ''' </summary>
    Private Sub InitMiscSettings(ByVal oIni As CIni)

        ' Default True, so a block with no stored value asks to be trained.
        moGeneticAlgorithm.ReRun = oIni.LoadData("Rerun", "Value", True)
        mbDataCollectionComplete = oIni.LoadData("Samples", "Collected", False)
        mnTrainBarsCount = oIni.LoadData("TrainBarsCount", "Value", 0)
        mdTrainDateStart = oIni.LoadData("Samples", "StartDate", Today())
        mdTrainDateEnd = oIni.LoadData("Samples", "EndDate", #1/1/1970#)
        ' Fitness is read again here with default 0, after InitGA read it with the GA's previous
        ' fitness as its fallback.
        moGeneticAlgorithm.FitnessType = CType(oIni.LoadData("FitnessType", "Value", 0), CGeneticAlgorithm.enuFitnessType)

        msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
        msVBATargetShort = oIni.LoadData("Settings", "VBATargetShort", "")

    End Sub

    ''' <summary>
    ''' Loads every GA setting from oIni into oGA. The defaults include 8 bins, 100 survivors, a
    ''' population of 1000, a mutation rate of 20 and 1000 iterations. It then loads the four canned
    ''' filter sets and applies the selected one to oGA.
    ''' </summary>
    Private Sub InitGA(ByVal oIni As CIni, ByVal oGA As CGeneticAlgorithm)

        oGA.Automatic = oIni.LoadData("GASettings", "Automatic", True)
        ' Values go through Short, so a stored number above 32767 fails the conversion and the
        ' error ends InitGA.
        oGA.Genes = CType(oIni.LoadData("GASettings", "NoOfGenes", 0), Short)
        oGA.RunFor = CType(oIni.LoadData("GASettings", "RunFor", 0), CGeneticAlgorithm.enuRunFor)
        oGA.DataPeriod = oIni.LoadData("GASettings", "DataPeriod", False)
        oGA.BarsPriorTo = oIni.LoadData("GASettings", "BarsPriorTo", 0)
        oGA.LastDate = oIni.LoadData("GASettings", "LastDate", Today())
        oGA.DontCare = oIni.LoadData("GASettings", "DontCare", False)
        ' The bin count. The 2005 R1 to 2005 R2 upgrade reads the same key to work out how many
        ' bound columns the grid has.
        oGA.Discretization = CType(oIni.LoadData("GASettings", "Discretization", 8), Short)
        ' The survivors count becomes the GA's NoOfRules. SaveINISettings writes NoOfRules back
        ' under the same key.
        oGA.NoOfRules = CType(oIni.LoadData("GASettings", "NoOfSurvivors", 100), Short)
        oGA.PopulationSize = CType(oIni.LoadData("GASettings", "PopulationSize", 1000), Short)
        oGA.MutationRate = CType(oIni.LoadData("GASettings", "MutationRate", 20), Short)
        oGA.Manual = oIni.LoadData("GASettings", "Manual", False)
        oGA.Iterations = oIni.LoadData("GASettings", "MaxIter", 1000)
        oGA.Reinitialize = oIni.LoadData("GASettings", "Reinitialize", 100)

        oGA.ReRun = oIni.LoadData("Rerun", "Value", False)

        ' The fallback is the current fitness of moGeneticAlgorithm, even when oGA is the
        ' dialog copy.
        oGA.FitnessType = CType(oIni.LoadData("FitnessType", "Value", CInt(moGeneticAlgorithm.FitnessType)), CGeneticAlgorithm.enuFitnessType)
        oGA.ConstraintMinProfit = CType(oIni.LoadData("Constraints", "Profit", 0.0), Single)
        oGA.ConstraintMinAPR = CType(oIni.LoadData("Constraints", "APR", 0.0), Single)
        ' Hits defaults to 1, and its enable flag is the only constraint switched on by default.
        oGA.ConstraintMinHits = oIni.LoadData("Constraints", "Hits", 1)
        oGA.ConstraintMinHitRate = CType(oIni.LoadData("Constraints", "HitRate", 0.0), Single)
        oGA.ConstraintMaxExcursion = CType(oIni.LoadData("Constraints", "MaxExcursion", 0.0), Single)
        oGA.ConstraintMinNumActiveGenes = oIni.LoadData("Constraints", "NumActiveGenes", 0)
        oGA.ConstraintMinRewardRisk = CType(oIni.LoadData("Constraints", "RewardRisk", 0.0), Single)
        oGA.ConstraintMinHRProfit = CType(oIni.LoadData("Constraints", "HRProfit", 0.0), Single)

        oGA.ConstraintMinProfitEnabled = oIni.LoadData("Constraints", "EnableProfit", False)
        oGA.ConstraintMinAPREnabled = oIni.LoadData("Constraints", "EnableAPR", False)
        oGA.ConstraintMinHitsEnabled = oIni.LoadData("Constraints", "EnableHits", True)
        oGA.ConstraintMinHitRateEnabled = oIni.LoadData("Constraints", "EnableHitRate", False)
        oGA.ConstraintMaxExcursionEnabled = oIni.LoadData("Constraints", "EnableMaxExcursion", False)

        ' These fields are set here too, even when oGA is only the dialog copy.
        msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
        msVBATargetShort = oIni.LoadData("Settings", "VBATargetShort", "")

        ' Example: a stored CannedSetting of 0 selects the Custom set from the Filters section.
        mnCannedSetting = CType(oIni.LoadData("General", "CannedSetting", 0), enuCannedAccuracy)
        ' matCannedSettings needs four entries, one per enuCannedAccuracy value from Custom 0
        ' to High 3, and mnCannedSetting picks the one that drives the GA filters.
        LoadFilter(matCannedSettings(0), oIni, "Filters")
        LoadFilter(matCannedSettings(1), oIni, "Filters_Low")
        LoadFilter(matCannedSettings(2), oIni, "Filters_Medium")
        LoadFilter(matCannedSettings(3), oIni, "Filters_High")
        ' Example: CannedSetting 2 copies the Filters_Medium set onto oGA. The stored value must
        ' lie in 0 to 3 to index the array.
        SetFilterValues(oGA, matCannedSettings(mnCannedSetting))

    End Sub

    ''' <summary>
    ''' Writes one canned filter level under sSection. Each level has its own section.
    ''' </summary>
    Private Sub SaveFilter(ByVal tFilter As CGeneticAlgorithm.TypeGALookup, ByVal oIni As CIni, ByVal sSection As String)

        ' Thresholds are written first, then their enable flags. MinPPT is stored as Profit and
        ' MaxDeviation as Deviation; the other keys keep their field names.
        oIni.SaveData(sSection, "Profit", tFilter.MinPPT)
        oIni.SaveData(sSection, "APR", tFilter.MinAPR)
        oIni.SaveData(sSection, "Hits", tFilter.MinHits)
        oIni.SaveData(sSection, "HitRate", tFilter.MinHitRate)
        oIni.SaveData(sSection, "Deviation", tFilter.MaxDeviation)
        oIni.SaveData(sSection, "MinSNR", tFilter.MinSNR)
        oIni.SaveData(sSection, "MinWildersRisk", tFilter.MinWildersRisk)
        oIni.SaveData(sSection, "MinExcursion", tFilter.MinExcursion)
        oIni.SaveData(sSection, "MaxBarsInTrade", tFilter.MaxBarsInTrade)
        oIni.SaveData(sSection, "MinNumActiveGenes", tFilter.MinNumActiveGenes)

        oIni.SaveData(sSection, "EnableProfit", tFilter.EnableMinPPT)
        oIni.SaveData(sSection, "EnableAPR", tFilter.EnableMinAPR)
        oIni.SaveData(sSection, "EnableHits", tFilter.EnableMinHits)
        oIni.SaveData(sSection, "EnableHitRate", tFilter.EnableMinHitRate)
        oIni.SaveData(sSection, "EnableDeviation", tFilter.EnableMaxDeviation)
        oIni.SaveData(sSection, "EnableMinSNR", tFilter.EnableMinSNR)
        oIni.SaveData(sSection, "EnableMinWildersRisk", tFilter.EnableMinWildersRisk)
        oIni.SaveData(sSection, "EnableMinExcursion", tFilter.EnableMinExcursion)
        oIni.SaveData(sSection, "EnableMaxBarsInTrade", tFilter.EnableMaxBarsInTrade)
        oIni.SaveData(sSection, "EnableMinNumActiveGenes", tFilter.EnableMinNumActiveGenes)

    End Sub

    ''' <summary>
    ''' Copies one filter set onto the GA's Filter properties. MinPPT becomes FilterProfit and
    ''' MaxDeviation becomes FilterStdDev; the rest map by name.
    ''' </summary>
    Private Sub SetFilterValues(ByVal oGA As CGeneticAlgorithm, ByVal tFilter As CGeneticAlgorithm.TypeGALookup)

        oGA.FilterProfit = tFilter.MinPPT
        oGA.FilterAPR = tFilter.MinAPR
        oGA.FilterHits = tFilter.MinHits
        oGA.FilterHitRate = tFilter.MinHitRate
        oGA.FilterStdDev = tFilter.MaxDeviation
        oGA.FilterMinNumActiveGenes = tFilter.MinNumActiveGenes
        oGA.FilterMinExcursion = tFilter.MinExcursion
        oGA.FilterMinWildersRisk = tFilter.MinWildersRisk
        oGA.FilterMinSNR = tFilter.MinSNR
        oGA.FilterMaxBarsInTrade = tFilter.MaxBarsInTrade

        oGA.FilterProfitEnabled = tFilter.EnableMinPPT
        oGA.FilterAPREnabled = tFilter.EnableMinAPR
        oGA.FilterHitsEnabled = tFilter.EnableMinHits
        oGA.FilterHitRateEnabled = tFilter.EnableMinHitRate
        oGA.FilterStdDevEnabled = tFilter.EnableMaxDeviation
        oGA.FilterMinNumActiveGenesEnabled = tFilter.EnableMinNumActiveGenes
        oGA.FilterMinExcursionEnabled = tFilter.EnableMinExcursion
        oGA.FilterMinWildersRiskEnabled = tFilter.EnableMinWildersRisk
        oGA.FilterMinSNREnabled = tFilter.EnableMinSNR
        oGA.FilterMaxBarsInTradeEnabled = tFilter.EnableMaxBarsInTrade

    End Sub

    ''' <summary>
    ''' Checks the name, type, size and nullability of each column, the primary keys and the column
    ''' counts of both block tables. Any mismatch raises.
    ''' </summary>
    Private Sub ValidateTables(ByVal oConn As CADOConnection)

        Const sPROC As String = "CBlockGASignals.ValidateTables"
        Dim bErr As Boolean

        ' bErr stays True while every check passes, and any failed check turns it False for
        ' good.
        bErr = oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Number", OleDbType.Integer, 0, True, False, Nothing)
        ' Text columns are checked at size 255, and numeric ones with size 0.
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Measurement", OleDbType.WChar, 255, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Symbol", OleDbType.WChar, 255, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Timeframe", OleDbType.Integer, 0, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Dynamic", OleDbType.Boolean, 0, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Tolerance", OleDbType.Integer, 0, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Signal", OleDbType.Integer, 0, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Type", OleDbType.Integer, 0, True, False, Nothing)
        'PO Benefits section
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DisabledLong", OleDbType.Boolean, 0, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DisabledShort", OleDbType.Boolean, 0, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "IterationsLong", OleDbType.Integer, 0, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "IterationsShort", OleDbType.Integer, 0, True, False, Nothing)
        ' The gene table is keyed on Number alone, so each gene number appears once.
        bErr = bErr And oConn.PrimaryKeyCheck(msUniqueID & GENES_TABLE, "Number")
        ' The counts 12 and 4 must match the columns in CreateGAGenesTable and
        ' CreateSystemParamsTable.
        bErr = bErr And oConn.NumFieldCheck(msUniqueID & GENES_TABLE, 12)

        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Number", OleDbType.Integer, 0, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Parameter", OleDbType.Integer, 0, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "ParameterName", OleDbType.WChar, 255, True, False, Nothing)
        bErr = bErr And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Value", OleDbType.Single, 0, True, False, Nothing)
        ' The parameter table uses a composite key, so one gene number can carry several parameter
        ' rows.
        bErr = bErr And oConn.PrimaryKeyCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Number", "Parameter")
        bErr = bErr And oConn.NumFieldCheck(msUniqueID & SYSTEMPARAMS_TABLE, 4)

        ' Raising here stops LoadSettings before inputs are loaded.
        If Not bErr Then
            ' Err.Raise goes to the caller. In LoadSettings it ends up in that method's handler
            ' before any inputs are read.
            Err.Raise(-1, "CBlockGASignals.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If

    End Sub

    ''' <summary>
    ''' Creates only the tables that are missing. Existing tables keep their rows and layout, and
    ''' ValidateTables checks them next.
    ''' </summary>
    Private Sub CreateAllTables(ByVal oConn As CADOConnection, ByVal oIni As CIni)

        If Not oConn.TableExists(msUniqueID & GENES_TABLE) Then CreateGAGenesTable(oConn)
        If Not oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then CreateSystemParamsTable(oConn)

    End Sub

    ''' <summary>
    ''' Columns and types must stay in step with ValidateTables.
    ''' </summary>
    Private Sub CreateGAGenesTable(ByVal oConn As CADOConnection)

        Dim sSQL As String

        ' Twelve columns, all NOT NULL, keyed on Number. The suffix is written out literally here
        ' and equals GENES_TABLE.
        sSQL = "CREATE TABLE [" & msUniqueID & "_GAGenes] (" & _
            "[Number]             INT NOT NULL, " & _
            "[Measurement]         TEXT(255) NOT NULL, " & _
            "[Symbol]              TEXT(255) NOT NULL, " & _
            "[Timeframe]           INT NOT NULL, " & _
            "[Dynamic]             BIT NOT NULL, " & _
            "[Tolerance]           INT NOT NULL, " & _
            "[Signal]              INT NOT NULL, " & _
            "[Type]                INT NOT NULL, " & _
            "[DisabledLong]        BIT NOT NULL, " & _
            "[DisabledShort]       BIT NOT NULL, " & _
            "[IterationsLong]      INT NOT NULL, " & _
            "[IterationsShort]     INT NOT NULL, " & _
            "Primary Key ([Number]))"

        oConn.ExecuteNonQuery(sSQL)

    End Sub

    Private Sub CreateSystemParamsTable(ByVal oConn As CADOConnection)

        Dim sSQL As String

        ' Four columns, all NOT NULL, with a composite key on Number and Parameter. The suffix
        ' equals SYSTEMPARAMS_TABLE.
        sSQL = "CREATE TABLE [" & msUniqueID & "_SystemParams] (" & _
            "[Number]             INT NOT NULL, " & _
            "[Parameter]           INT NOT NULL, " & _
            "[ParameterName]       TEXT(255) NOT NULL, " & _
            "[Value]               SINGLE NOT NULL, " & _
            "Primary Key ([Number], [Parameter]))"

        oConn.ExecuteNonQuery(sSQL)

    End Sub

    ''' <summary>
    ''' Writes one row per indicator parameter into this block's _Parameters table, which is a
    ''' different table from SYSTEMPARAMS_TABLE. Rows are keyed by input name and parameter index.
    ''' </summary>
    Private Sub AddInputParameter(ByVal oConnection As CADOConnection, ByVal oIndicator As CIndicatorBase, ByVal sName As String)

        Dim fValue As Single
        Dim nParam As Integer
        Dim sSQL As String

        ' Old rows for this name are removed first, so repeated calls do not duplicate
        ' parameters.
        sSQL = "DELETE FROM [" & msUniqueID & "_Parameters] WHERE [Name]='" & SQLFixup(sName) & "'"
        ' The delete runs even when the indicator has no parameters, which leaves the name with no
        ' rows.
        oConnection.ExecuteNonQuery(sSQL)

        ' Example: an indicator with three parameters gives rows with Parameter 0, 1 and 2.
        For nParam = 0 To oIndicator.NumParameters - 1
            fValue = oIndicator.ParameterValue(nParam)
            ' Names pass through SQLFixup before quoting, and the value passes through NumericToUS
            ' before it goes into the SQL text.
            sSQL = "INSERT INTO [" & msUniqueID & "_Parameters] ([Name], [Parameter], [ParameterName], [Value]) VALUES ('" & SQLFixup(sName) & "', " & nParam & ", '" & SQLFixup(oIndicator.ParameterName(nParam)) & "', " & NumericToUS(fValue) & ")"
            oConnection.ExecuteNonQuery(sSQL)
        Next nParam

    End Sub

    ''' <summary>
    ''' Replaces the in-memory gene and parameter tables with the file's rows and rebuilds the
    ''' dataset relation. It needs an open connection, and callers validate the schema first.
    ''' </summary>
    Private Sub LoadInputs(ByVal oConnection As CADOConnection)

        Dim sSQL As String

        ' Previous tables are disposed before they are replaced.
        If Not mdtGAGenes Is Nothing Then mdtGAGenes.Dispose()
        If Not mdtSystemParams Is Nothing Then mdtSystemParams.Dispose()
        If Not mdsData Is Nothing Then mdsData.Dispose()

        sSQL = "SELECT * FROM [" & msUniqueID & GENES_TABLE & "] ORDER BY Number ASC"
        ' The table name given here names the DataTable as well.
        mdtGAGenes = oConnection.GetDataTable(sSQL, msUniqueID & GENES_TABLE)

        sSQL = "SELECT * FROM [" & msUniqueID & SYSTEMPARAMS_TABLE & "] ORDER BY Number ASC, Parameter ASC"
        mdtSystemParams = oConnection.GetDataTable(sSQL, msUniqueID & SYSTEMPARAMS_TABLE)

        ' Both tables are ordered by Number, and the dataset relates them on Number.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtGAGenes, "Number", mdtSystemParams, "Number")

    End Sub

    ''' <summary>
    ''' Keys must match those read in InitGA and InitMiscSettings, or settings fall back to
    ''' defaults on load.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)

        ' Both stops are written through SaveStop before the GA settings.
        SaveStop(oIni, moStopNBar)
        SaveStop(oIni, moStopNPP)

        ' Enum and Short values are stored as integers, and InitGA converts them back.
        oIni.SaveData("FitnessType", "Value", CInt(moGeneticAlgorithm.FitnessType))
        oIni.SaveData("Rerun", "Value", moGeneticAlgorithm.ReRun)
        oIni.SaveData("Samples", "Collected", mbDataCollectionComplete)
        oIni.SaveData("TrainBarsCount", "Value", mnTrainBarsCount)
        oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
        oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        oIni.SaveData("GASettings", "Automatic", moGeneticAlgorithm.Automatic)
        oIni.SaveData("GASettings", "NoOfGenes", CInt(moGeneticAlgorithm.Genes))
        oIni.SaveData("GASettings", "RunFor", CInt(moGeneticAlgorithm.RunFor))
        oIni.SaveData("GASettings", "DataPeriod", moGeneticAlgorithm.DataPeriod)
        oIni.SaveData("GASettings", "BarsPriorTo", moGeneticAlgorithm.BarsPriorTo)
        oIni.SaveData("GASettings", "LastDate", moGeneticAlgorithm.LastDate)
        oIni.SaveData("GASettings", "DontCare", moGeneticAlgorithm.DontCare)
        oIni.SaveData("GASettings", "Discretization", CInt(moGeneticAlgorithm.Discretization))
        oIni.SaveData("GASettings", "NoOfSurvivors", CInt(moGeneticAlgorithm.NoOfRules))
        oIni.SaveData("GASettings", "PopulationSize", CInt(moGeneticAlgorithm.PopulationSize))
        oIni.SaveData("GASettings", "MutationRate", CInt(moGeneticAlgorithm.MutationRate))
        oIni.SaveData("GASettings", "Manual", moGeneticAlgorithm.Manual)
        oIni.SaveData("GASettings", "MaxIter", moGeneticAlgorithm.Iterations)
        oIni.SaveData("GASettings", "Reinitialize", moGeneticAlgorithm.Reinitialize)

        oIni.SaveData("Constraints", "Profit", moGeneticAlgorithm.ConstraintMinProfit)
        oIni.SaveData("Constraints", "APR", moGeneticAlgorithm.ConstraintMinAPR)
        oIni.SaveData("Constraints", "Hits", moGeneticAlgorithm.ConstraintMinHits)
        oIni.SaveData("Constraints", "HitRate", moGeneticAlgorithm.ConstraintMinHitRate)
        oIni.SaveData("Constraints", "MaxExcursion", moGeneticAlgorithm.ConstraintMaxExcursion)
        oIni.SaveData("Constraints", "NumActiveGenes", moGeneticAlgorithm.ConstraintMinNumActiveGenes)
        oIni.SaveData("Constraints", "RewardRisk", moGeneticAlgorithm.ConstraintMinRewardRisk)
        oIni.SaveData("Constraints", "HRProfit", moGeneticAlgorithm.ConstraintMinHRProfit)

        oIni.SaveData("Constraints", "EnableProfit", moGeneticAlgorithm.ConstraintMinProfitEnabled)
        oIni.SaveData("Constraints", "EnableAPR", moGeneticAlgorithm.ConstraintMinAPREnabled)
        oIni.SaveData("Constraints", "EnableHits", moGeneticAlgorithm.ConstraintMinHitsEnabled)
        oIni.SaveData("Constraints", "EnableHitRate", moGeneticAlgorithm.ConstraintMinHitRateEnabled)
        oIni.SaveData("Constraints", "EnableMaxExcursion", moGeneticAlgorithm.ConstraintMaxExcursionEnabled)

        oIni.SaveData("Settings", "VBATargetLong", msVBATargetLong)
        oIni.SaveData("Settings", "VBATargetShort", msVBATargetShort)

        oIni.SaveData("General", "CannedSetting", CInt(mnCannedSetting))
        SaveFilter(matCannedSettings(0), oIni, "Filters")
        SaveFilter(matCannedSettings(1), oIni, "Filters_Low")
        SaveFilter(matCannedSettings(2), oIni, "Filters_Medium")
        SaveFilter(matCannedSettings(3), oIni, "Filters_High")

        ' The symbol filter goes into its own SymbolFilter section, written by
        ' TypeSymbolFilter.Save.
        mtSymbolFilter.Save(oIni, "SymbolFilter")

        ' Rule-number filter settings are written to the Filters section next to the Custom canned
        ' set.
        oIni.SaveData("Filters", "EnableRuleNumberFilter", moGeneticAlgorithm.FilterRuleNumberEnabled)
        oIni.SaveData("Filters", "RuleNumberFilter", moGeneticAlgorithm.FilterRuleNumber)

    End Sub

    ''' <summary>
    ''' Removes rules and samples for the GA's current path and name, then compacts the file.
    ''' </summary>
    Private Sub DeleteResults()

        moGeneticAlgorithm.DeleteKBs()
        moGeneticAlgorithm.DeleteSamples()

        ' Compaction needs a path, and a block that was never loaded has none.
        If msStrategyPath IsNot Nothing Then
            DBCompact(msStrategyPath)
        End If

    End Sub

    ''' <summary>
    ''' Counts sample rows by loading the whole _Data table through a separate connection to
    ''' msStrategyPath.
    ''' </summary>
    Private Function CountSamples() As Integer

        Dim oConn As CADOConnection
        Dim sSQL As String
        Dim dtTmp As DataTable
        Dim nCount As Integer

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

        oConn.Open()

        Dim sDataTable As String

        sDataTable = msUniqueID & "_Data"
        sSQL = "SELECT * FROM [" & sDataTable & "]"
        ' The whole table is read just to take its row count.
        dtTmp = oConn.GetDataTable(sSQL, sDataTable)

        ' A missing result counts as 0 samples.
        If Not dtTmp Is Nothing Then
            nCount = dtTmp.Rows.Count
            dtTmp.Dispose()
            dtTmp = Nothing
        End If

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing

        ' Returns 0 when no table came back.
        Return nCount

    End Function

    ''' <summary>
    ''' Drops this block's _Data sample table when it exists and has no rows. The connection is
    ''' opened and closed inside, so it is closed again on return.
    ''' </summary>
    Private Sub RemoveEmptyTables(ByVal oConn As CADOConnection)

        Dim sDataTable As String
        Dim bExistsData As Boolean

        sDataTable = msUniqueID & "_Data"
        oConn.Open()
        bExistsData = oConn.TableExists(sDataTable)

        ' The connection is closed before CountSamples opens its own connection to the same
        ' file.
        oConn.Close()

        If bExistsData Then
            ' A sample table with no rows is dropped.
            If CountSamples() <= 0 Then
                oConn.Open()
                oConn.ExecuteNonQuery("DROP TABLE [" & sDataTable & "]")
                oConn.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Index into matCannedSettings. Values 0 to 3 line up with the sections Filters, Filters_Low,
    ''' Filters_Medium and Filters_High.
    ''' </summary>
    Friend Enum enuCannedAccuracy
        enuCustom = 0
        enuLow = 1
        enuMedium = 2
        enuHigh = 3
    End Enum

    ''' <summary>
    ''' Moving-average variants. The 2005 R1 upgrade stores their numbers as a Type parameter, and
    ''' the 2005 R2E upgrade reads that number back as an index into its name list.
    ''' </summary>
    Private Enum enuMAType
        enuExponential = 0
        enuSimple = 1
        enuTriangular = 2
        enuWeighted = 3
    End Enum

    ''' <summary>
    ''' How SymbolFilter chooses symbols: all of them, by commodity group, or by a listed symbol or
    ''' commodity root.
    ''' </summary>
    Public Enum enuSymbolFilter
        enuSymbolFilterAll
        enuSymbolFilterCommodityGroup
        enuSymbolFilterSymbolList
    End Enum

    ''' <summary>
    ''' Symbol selection settings. After Load, asCommodities holds nNumCommodities names, trimmed,
    ''' upper-cased and sorted.
    ''' </summary>
    Public Structure TypeSymbolFilter
        Public nFilter As enuSymbolFilter
        Public sCommodityGroup As String
        Public asCommodities() As String
        Public nNumCommodities As Integer

        Friend Sub Load(ByVal oIni As CIni, ByVal sSection As String)
            Dim n As Integer

            ' The default 0 is enuSymbolFilterAll, so a block with no stored filter accepts every
            ' symbol.
            nFilter = CType(oIni.LoadData(sSection, "SymbolFilter", 0), enuSymbolFilter)
            sCommodityGroup = oIni.LoadData(sSection, "CommodityGroup", "")
            nNumCommodities = oIni.LoadData(sSection, "NumCommodities", 0)

            ' With zero commodities this yields an empty array.
            ReDim asCommodities(nNumCommodities - 1)
            ' Keys are numbered from 0 with the prefix Commoditiy_, so a count of 3 reads
            ' Commoditiy_0 to Commoditiy_2.
            For n = 0 To nNumCommodities - 1
                ' Names are trimmed and upper-cased, and the array is sorted, because
                ' SymbolFilter looks them up with Array.BinarySearch. The key spelling must
                ' stay as Save writes it.
                asCommodities(n) = oIni.LoadData(sSection, "Commoditiy_" & n.ToString, "").Trim.ToUpper
            Next n

            Array.Sort(asCommodities)

        End Sub

        ''' <summary>
        ''' Writes the mode, group, count and each name in the array's current order.
        ''' nNumCommodities must not exceed the array length.
        ''' </summary>
        Friend Sub Save(ByVal oIni As CIni, ByVal sSection As String)
            Dim n As Integer

            oIni.SaveData(sSection, "SymbolFilter", CInt(nFilter))
            oIni.SaveData(sSection, "CommodityGroup", sCommodityGroup)
            oIni.SaveData(sSection, "NumCommodities", nNumCommodities)

            For n = 0 To nNumCommodities - 1
                oIni.SaveData(sSection, "Commoditiy_" & n.ToString, asCommodities(n))
            Next n
        End Sub
    End Structure


    ''' <summary>
    ''' Returns True when the symbol passes the block's symbol filter. The data and signal passes
    ''' skip or clear a symbol that fails.
    ''' </summary>
    Private Function SymbolFilter(ByVal oSymbol As INSSymbol, ByVal tSymbolFilter As TypeSymbolFilter) As Boolean

        Dim bIsCommodity As Boolean
        Dim n As Integer

        ' Commodities and indices can also match by commodity group or commodity root.
        bIsCommodity = (oSymbol.SymbolType = enuSymbolType.stCommodity) Or (oSymbol.SymbolType = enuSymbolType.stIndex)

        ' A filter value outside the three enum cases leaves the Select, and the function returns
        ' False.
        Select Case tSymbolFilter.nFilter
            Case enuSymbolFilter.enuSymbolFilterAll
                ' The All mode accepts every symbol, whatever its type.
                Return True

            Case enuSymbolFilter.enuSymbolFilterCommodityGroup
                ' The group comparison ignores case and trims the symbol's group.
                Return bIsCommodity AndAlso (StrComp(oSymbol.GetString("comgroup").Trim, tSymbolFilter.sCommodityGroup, CompareMethod.Text) = 0)

            Case enuSymbolFilter.enuSymbolFilterSymbolList
                ' BinarySearch needs asCommodities in sorted order, which Load provides.
                n = Array.BinarySearch(tSymbolFilter.asCommodities, oSymbol.Symbol)
                ' The symbol is searched exactly as given, with no trimming or upper-casing, while
                ' Load trimmed and upper-cased the stored names.
                If n >= 0 Then Return True

                If bIsCommodity Then
                    ' Example: a commodity whose root is listed passes even when its full contract
                    ' symbol is not.
                    n = Array.BinarySearch(tSymbolFilter.asCommodities, oSymbol.Commodity.Trim)
                    Return n >= 0
                Else
                    ' Non-commodity symbols match only by their own symbol.
                    Return False
                End If

        End Select

    End Function

    ''' <summary>
    ''' Fills per-bar long and short targets for the span from nStartBT to nStartBT + nNumBT -
    ''' 1. Arrays are sized to the end of the analysis window so they can be indexed by absolute
    ''' record, and bars outside the span stay 0.
    ''' </summary>
    Private Sub CalculateTarget(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nStartBT As Integer, ByVal nNumBT As Integer, ByRef anBarsInTradeLong() As Integer, ByRef anBarsInTradeShort() As Integer, ByRef afConstraintsLong(,) As Single, ByRef afConstraintsShort(,) As Single, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

        ' Bars per year come from the trade period of the data and are passed to every per-record
        ' calculation.
        Dim nBarsPerYear As Integer
        Dim r As Integer

        ' oDP must be a COTDPBase, because DirectCast throws otherwise.
        nBarsPerYear = DirectCast(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear

        'PO Benefits section
        ReDim afConstraintsLong(6, nStartRec + nNumRec - 1)
        ReDim afConstraintsShort(6, nStartRec + nNumRec - 1)
        ' Bars-in-trade arrays follow the same absolute-record indexing as the constraint arrays.
        ReDim anBarsInTradeLong(nStartRec + nNumRec - 1)
        ReDim anBarsInTradeShort(nStartRec + nNumRec - 1)

        ' Each bar is scored for a long entry and a short entry independently, into separate
        ' arrays.
        For r = nStartBT To nStartBT + nNumBT - 1
            CalculateTargetPerRecord(True, oDP, oSymbol, r, nBarsPerYear, afConstraintsLong, anBarsInTradeLong, tSettings, oResult, anLongScore, anShortScore)
            CalculateTargetPerRecord(False, oDP, oSymbol, r, nBarsPerYear, afConstraintsShort, anBarsInTradeShort, tSettings, oResult, anLongScore, anShortScore)
        Next r

    End Sub

    ''' <summary>
    ''' Scores one hypothetical entry at nRec for one side and stores its outcome in column nRec of
    ''' afConstraints. Rows 0 to 6 hold bars in trade, gross profit percent, APR, signal-to-noise,
    ''' excursion, Wilder's risk and the VBA target.
    ''' </summary>
    Private Sub CalculateTargetPerRecord(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal nRec As Integer, ByVal nNumBarsPerYear As Integer, ByRef afConstraints(,) As Single, ByRef anBarsInTrade() As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

        Dim anBarsOutOfTrade() As Integer
        Dim nBarsInTrade As Integer
        Dim oOrder As COrderStrategy
        Dim sStrategy As String

        ReDim anBarsOutOfTrade(oDP.NumRec - 1)

        ' The strategy name is handed to GetTargetOrders together with the block ID.
        sStrategy = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

        ' When no target order is found, the bar keeps its zeros.
        If Not GetTargetOrders(bLong, nRec, DirectCast(oDP, COTDPBase), oSymbol, mbTradePlan, moTradePlans, moStops, tSettings, oResult, anLongScore, anShortScore, msUniqueID, sStrategy, nBarsInTrade, oOrder) Then
            Exit Sub
        End If

        'Update the analysis results
        anBarsInTrade(nRec) = nBarsInTrade
        'PO Benefits section
        afConstraints(0, nRec) = nBarsInTrade
        ' Profit and APR come from the order GetTargetOrders returned for this bar.
        afConstraints(1, nRec) = oOrder.fProfitPctGross
        afConstraints(2, nRec) = oOrder.fAPR
        ' Every measure uses the bar count from GetTargetOrders, so all of them describe the same
        ' trade.
        afConstraints(3, nRec) = SignalToNoiseRatio(bLong, nRec, nBarsInTrade, DirectCast(oDP, COTDPBase))
        afConstraints(4, nRec) = Excursion(bLong, nRec, nBarsInTrade, oOrder.fProfitPctGross, DirectCast(oDP, COTDPBase))
        afConstraints(5, nRec) = WildersRisk(bLong, nRec, nBarsInTrade, DirectCast(oDP, COTDPBase))
        ' Row 6 is computed only for the VBA-target fitness type. For any other fitness it
        ' stays 0.
        If moGeneticAlgorithm.FitnessType <> CGeneticAlgorithm.enuFitnessType.nnVBATarget Then Exit Sub
        ' The VBA target script is found through this block's script root.
        afConstraints(6, nRec) = VBATarget(bLong, nRec, nBarsInTrade, DirectCast(oDP, COTDPBase), msVBARootName)

    End Sub

    ''' <summary>
    ''' Assigns each gene a type code per side: boolean 1, range 2, value and zone 3. Long and
    ''' short get separate 0-based positions counted only over genes on that side. Example:
    ''' genes marked both, long and short give long positions 0 and 1, short positions 0 and 1,
    ''' and two inputs per side.
    ''' </summary>
    Private Sub SetGeneTypes()

        Dim lInput As Integer
        Dim lInputL As Integer
        Dim lInputS As Integer
        Dim nInputsL As Integer
        Dim nInputsS As Integer
        Dim tInput As TypeInput
        Dim bLong() As Boolean
        Dim bShort() As Boolean
        Dim nTypeTmp As Integer
        Dim nType As Integer

        ' The first pass counts inputs per side, because SetGeneType needs the totals.
        For lInput = 1 To mcolGenes.Count
            ' Items are 1-based, so the loop runs from 1 to Count.
            tInput = CType(mcolGenes.Item(lInput), TypeInput)
            ' A gene counts for long unless it is short only, and for short unless it is long
            ' only, so a gene marked for both sides counts on each.
            If tInput.nSignal <> enuAISignalType.aiShort Then nInputsL += 1
            If tInput.nSignal <> enuAISignalType.aiLong Then nInputsS += 1
        Next lInput

        ' The second pass gives each gene its type code and its position within each side.
        For lInput = 1 To mcolGenes.Count
            tInput = CType(mcolGenes.Item(lInput), TypeInput)

            Select Case tInput.nType
                Case enuAIMeasurementType.aiBoolean
                    nType = 1
                Case enuAIMeasurementType.aiRange
                    nType = 2
                Case enuAIMeasurementType.aiValue
                    nType = 3
                Case enuAIMeasurementType.aiZone
                    nType = 3
            End Select

            ' A gene marked for both sides is registered twice, once in each side's list, each
            ' time with that side's total.
            If tInput.nSignal <> enuAISignalType.aiShort Then
                moGeneticAlgorithm.SetGeneType(lInputL, nType, nInputsL, True)
                lInputL += 1
            End If
            If tInput.nSignal <> enuAISignalType.aiLong Then
                moGeneticAlgorithm.SetGeneType(lInputS, nType, nInputsS, False)
                lInputS += 1
            End If
        Next lInput

    End Sub

    ''' <summary>
    ''' Tests each candidate bar in the window against one side's rules. The first rule that matches
    ''' adds a signal through AddSignal and sets the bar's score. With a probe, the matching rule's
    ''' details are copied when it fires on the probed bar. Returns True when any signal was added.
    ''' </summary>
    Private Function SearchMatches(ByVal oDP As INSDP, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef oSignals As INSVotingSignals, ByVal afData(,) As Single, ByVal anDiscreteData(,) As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bLong As Boolean, ByVal nGenes As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anScore() As Short, ByRef oGAProbe As CAIProbe) As Boolean

        Dim bInTrade As Boolean
        Dim bVoted() As Boolean
        Dim anVoteNowRec() As Integer
        Dim anVoteNowSig() As Integer
        Dim nVoteLine As Integer
        Dim anDataSig() As Integer
        Dim bVoteNow As Boolean
        Dim bDataMissing As Boolean
        Dim bGeneMatch As Boolean
        Dim r As Integer
        Dim nGene As Integer
        Dim anSignalType() As Integer
        Dim matRules() As CChromosome
        Dim n As Integer
        Dim nRule As Integer
        Dim bRuleFound As Boolean
        Dim nNumSig As Integer
        Dim nMatchSig As Integer
        Dim nMatchRec As Integer
        Dim bFound As Boolean
        Dim nMatchRecOld As Integer
        Dim afProfiles(,) As Single
        Dim nGARec As Integer

        ' These are the rules for the requested side. They are Nothing when GetRules loaded
        ' none, which leaves nRule at 0 and skips matching.
        matRules = CType(IIf(bLong, matLongRules, matShortRules), CChromosome())
        ' nRule is the number of rules to test on each bar.
        If Not matRules Is Nothing Then nRule = matRules.Length
        ' Without uploaded data there is nothing to compare, so no rule is tested.
        If afData Is Nothing Then nRule = 0

        ' With no child signals every bar is a candidate. Otherwise only bars with a voted
        ' signal on this side are tested.
        bInTrade = oSignals.NumChildSignals <= 0
        ' VotedSignals returns the records and signals voted earlier. They are used only when
        ' child signals exist.
        oSignals.VotedSignals(nPeriodicity, CType(oDP, CNSDPBase).Compression, anVoteNowRec, anVoteNowSig, Nothing, Nothing)

        'PO Benefits section
        '    'machine learning section
        anSignalType = GetSignalTypes(mcolGenes)
        ' Scores are indexed by absolute record, so the array spans from record 0 to the end
        ' of the window.
        ReDim anScore(nStartRec + nNumRec - 1)
        ' nNumSig counts signals as AddSignal appends them to anSig and anRec.
        nNumSig = 0
        For r = nStartRec To nStartRec + nNumRec - 1
            ' OrElse skips IsVotedRec when every bar is a candidate.
            If bInTrade OrElse IsVotedRec(r, anVoteNowRec, anVoteNowSig, bLong) Then

                ' Reset for each bar, so missing data on one bar does not affect the next.
                bDataMissing = False
                For n = 0 To nRule - 1
                    ' A rule whose Genes array is Nothing is skipped.
                    If matRules(n).Genes Is Nothing = False Then
                        bGeneMatch = True
                        nGene = 0
                        ' Walks every gene by its 1-based number, the row layout of afData.
                        For nMatchRec = 1 To moGeneticAlgorithm.Genes
                            ' Signal type 0 applies to both sides, 1 only to long and 2 only
                            ' to short. anSignalType is 1-based by gene, while nGene counts
                            ' only this side's genes from 0, so the two indexes part once a
                            ' gene is skipped.
                            If anSignalType(nMatchRec) = 0 Or CBool(IIf(bLong, anSignalType(nMatchRec) = 1, anSignalType(nMatchRec) = 2)) Then
                                ' A value at either Single limit, or NaN, counts as missing.
                                ' The negated comparisons catch NaN because every comparison
                                ' with NaN is False.
                                If Not (afData(nMatchRec, r) > Single.MinValue) Or Not (afData(nMatchRec, r) < Single.MaxValue) Then
                                    bGeneMatch = False
                                    bDataMissing = True
                                    Exit For
                                Else
                                    ' A rule gene of -1 accepts any bin.
                                    If matRules(n).Genes(nGene) <> -1 Then
                                        ' anDiscreteData is indexed by bar first, then by position
                                        ' on this side. Example: the second long gene of bar 40 is
                                        ' at (40, 1).
                                        If anDiscreteData(r, nGene) <> matRules(n).Genes(nGene) Then
                                            bGeneMatch = False
                                            Exit For
                                        End If
                                    End If
                                    nGene = nGene + 1
                                End If
                            End If
                        Next nMatchRec
                        ' Missing data on this bar ends the rule search for it, so no later
                        ' rule can signal on the bar.
                        If bDataMissing Then
                            Exit For
                        End If
                        ' The first matching rule wins, so rule order decides which hit rate
                        ' becomes the bar's score.
                        If bGeneMatch Then
                            ' AddSignal appends this bar and side to the output arrays and raises
                            ' nNumSig.
                            AddSignal(r, bLong, anSig, anRec, nNumSig)
                            ' The rule's hit rate becomes the bar's score, converted to Short.
                            anScore(r) = CType(matRules(n).HitRate, Short)
                            ' Without a probe, the search for this bar stops at the first match.
                            If oGAProbe Is Nothing Then

                                Exit For

                            ElseIf r = oGAProbe.Rec Then
                                oGAProbe.Rule = matRules(n).RuleNumber
                                oGAProbe.HitRate = matRules(n).HitRate
                                oGAProbe.Fitness = CType(matRules(n).Fitness, Single)
                                oGAProbe.StdDev = CType(matRules(n).StandardDeviation, Single)
                                oGAProbe.ProfitPerTrade = CType(matRules(n).Profit, Single)
                                oGAProbe.Hits = matRules(n).Hits
                                oGAProbe.APR = CType(matRules(n).APR, Single)
                                oGAProbe.LongSig = bLong
                                ' RuleReqBin gets one entry per gene on this side, each either the
                                ' rule's required bin or -1.
                                ReDim oGAProbe.RuleReqBin(nGenes - 1)
                                For nGARec = 0 To nGenes - 1
                                    oGAProbe.RuleReqBin(nGARec) = matRules(n).Genes(nGARec)
                                Next nGARec
                            End If
                            Exit For
                        End If
                    End If
                Next n

            End If
        Next r

        ' The side signalled when at least one bar matched.
        Return nNumSig > 0

    End Function

    ''' <summary>
    ''' Compacts per-bar inputs and constraints into training rows. A row is kept only if its
    ''' record is inside the window, a voted trade closes before the window ends, and no value
    ''' is at a Single limit or NaN. Returns False and leaves afData unchanged when no row
    ''' survives.
    ''' </summary>
    Private Function FormatData(ByVal oDP As INSDP, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anVotedSig() As Integer, ByVal anVotedRec() As Integer, ByVal anBarsInTradeLong() As Integer, ByVal anBarsInTradeShort() As Integer, ByRef afData(,) As Single, ByRef asInfo(,) As String, ByRef afConstraintsLong(,) As Single, ByRef afConstraintsShort(,) As Single, ByRef anSignalType() As Integer) As Boolean

        Dim afTmp(,) As Single
        Dim bValidRecs As Boolean
        Dim bValidData As Boolean
        Dim bGetVoted As Boolean
        Dim nStartRecFix As Integer
        Dim nEndRecFix As Integer
        Dim r As Integer
        Dim rr As Integer
        Dim c As Integer
        Dim nGene As Integer

        'PO Benefits section
        '    'machine learning section
        ReDim afTmp(mcolGenes.Count, nStartRec + nNumRec)
        ' Voted mode is on whenever a signal array was given.
        bGetVoted = Not anVotedSig Is Nothing
        ' asInfo holds symbol and date per kept row, and anSignalType holds its signal code. Both
        ' are sized for the full window and trimmed later.
        ReDim asInfo(1, nStartRec + nNumRec)
        ReDim anSignalType(nStartRec + nNumRec)
        ' With voted signals only voted bars are walked; otherwise every bar of the window is
        ' walked.
        If bGetVoted Then
            nStartRecFix = 0
            ' In voted mode r indexes the vote arrays, and rr below is the record that r refers
            ' to.
            nEndRecFix = anVotedRec.Length - 1
        Else
            nStartRecFix = nStartRec
            nEndRecFix = nStartRec + nNumRec - 1
        End If
        c = 0
        For r = nStartRecFix To nEndRecFix
            If bGetVoted Then
                rr = CType(anVotedRec.GetValue(r), Integer)
            Else
                rr = r
            End If
            ' Voted records before nStartRec fall outside the window and are dropped.
            bValidRecs = (rr >= nStartRec)
            If bGetVoted Then
                Select Case anVotedSig(r)
                    Case 1
                        ' The trade must close inside the window. Example: the window ends at
                        ' record 100 and a long entry at 90 lasts 15 bars, so 105 is not below
                        ' 100 and the row is dropped.
                        bValidRecs = bValidRecs And ((rr + anBarsInTradeLong(rr)) < (nStartRec + nNumRec))
                    Case 2
                        ' The same close-inside-the-window test applies to short entries, using
                        ' the short bar counts.
                        bValidRecs = bValidRecs And ((rr + anBarsInTradeShort(rr)) < (nStartRec + nNumRec))
                    ' Voted entries that are neither 1 nor 2 are never kept.
                    Case Else
                        bValidRecs = False
                End Select
            End If

            If bValidRecs Then
                ' bValidData is set when any value is at a Single limit or NaN, so a row is
                ' kept only while it stays False.
                bValidData = False
                ' The loop covers gene rows 0 to Count, so row 0 is copied and checked along with
                ' the genes.
                For nGene = 0 To mcolGenes.Count
                    afTmp(nGene, c) = afData(nGene, rr)
                    bValidData = bValidData Or (afData(nGene, rr) <= Single.MinValue) Or (afData(nGene, rr) >= Single.MaxValue) Or Single.IsNaN(afData(nGene, rr))
                Next nGene

                ' All seven constraint rows of both sides must be inside the Single limits, so a
                ' bar with a bad long measure is dropped from short training as well.
                bValidData = bValidData Or (afConstraintsLong(0, rr) <= Single.MinValue) Or (afConstraintsLong(0, rr) >= Single.MaxValue) Or _
                        (afConstraintsLong(1, rr) <= Single.MinValue) Or (afConstraintsLong(1, rr) >= Single.MaxValue) Or _
                        (afConstraintsLong(2, rr) <= Single.MinValue) Or (afConstraintsLong(2, rr) >= Single.MaxValue) Or _
                        (afConstraintsLong(3, rr) <= Single.MinValue) Or (afConstraintsLong(3, rr) >= Single.MaxValue) Or _
                        (afConstraintsLong(4, rr) <= Single.MinValue) Or (afConstraintsLong(4, rr) >= Single.MaxValue) Or _
                        (afConstraintsLong(5, rr) <= Single.MinValue) Or (afConstraintsLong(5, rr) >= Single.MaxValue) Or _
                        (afConstraintsLong(6, rr) <= Single.MinValue) Or (afConstraintsLong(6, rr) >= Single.MaxValue)

                bValidData = bValidData Or (afConstraintsShort(0, rr) <= Single.MinValue) Or (afConstraintsShort(0, rr) >= Single.MaxValue) Or _
                        (afConstraintsShort(1, rr) <= Single.MinValue) Or (afConstraintsShort(1, rr) >= Single.MaxValue) Or _
                        (afConstraintsShort(2, rr) <= Single.MinValue) Or (afConstraintsShort(2, rr) >= Single.MaxValue) Or _
                        (afConstraintsShort(3, rr) <= Single.MinValue) Or (afConstraintsShort(3, rr) >= Single.MaxValue) Or _
                        (afConstraintsShort(4, rr) <= Single.MinValue) Or (afConstraintsShort(4, rr) >= Single.MaxValue) Or _
                        (afConstraintsShort(5, rr) <= Single.MinValue) Or (afConstraintsShort(5, rr) >= Single.MaxValue) Or _
                        (afConstraintsShort(6, rr) <= Single.MinValue) Or (afConstraintsShort(6, rr) >= Single.MaxValue)

                If bValidData = False Then
                    ' The symbol and record date are kept for each surviving row.
                    asInfo(0, c) = CType(oDP, CNSDPBase).Symbol
                    asInfo(1, c) = oDP.Date(rr)
                    If bGetVoted Then
                        ' In voted mode, the voted code (1 long, 2 short) is kept. Unvoted rows
                        ' get 0.
                        anSignalType(c) = CType(anVotedSig.GetValue(r), Integer)
                    Else
                        anSignalType(c) = 0
                    End If

                    ' Constraint columns are compacted in place from rr down to c. This stays
                    ' correct only while c never runs ahead of rr.
                    afConstraintsLong(0, c) = afConstraintsLong(0, rr)
                    afConstraintsLong(1, c) = afConstraintsLong(1, rr)
                    afConstraintsLong(2, c) = afConstraintsLong(2, rr)
                    afConstraintsLong(3, c) = afConstraintsLong(3, rr)
                    afConstraintsLong(4, c) = afConstraintsLong(4, rr)
                    afConstraintsLong(5, c) = afConstraintsLong(5, rr)
                    afConstraintsLong(6, c) = afConstraintsLong(6, rr)

                    afConstraintsShort(0, c) = afConstraintsShort(0, rr)
                    afConstraintsShort(1, c) = afConstraintsShort(1, rr)
                    afConstraintsShort(2, c) = afConstraintsShort(2, rr)
                    afConstraintsShort(3, c) = afConstraintsShort(3, rr)
                    afConstraintsShort(4, c) = afConstraintsShort(4, rr)
                    afConstraintsShort(5, c) = afConstraintsShort(5, rr)
                    afConstraintsShort(6, c) = afConstraintsShort(6, rr)

                    ' c counts kept rows and is also the next target column.
                    c = c + 1
                End If

            End If

        Next r

        ' Every array is trimmed to the c kept rows, so SaveDataToTable sees no unused tail.
        If c > 0 Then
            ' ReDim Preserve can only change the last dimension, which here is the row count.
            ReDim Preserve afTmp(mcolGenes.Count, c - 1)
            ' afData is replaced only when at least one row survives.
            afData = afTmp
            ReDim Preserve asInfo(1, c - 1)
            ReDim Preserve anSignalType(c - 1)

            ReDim Preserve afConstraintsLong(6, c - 1)
            ReDim Preserve afConstraintsShort(6, c - 1)

            Return True
        End If

    End Function

    ''' <summary>
    ''' Signal pipeline. It uploads inputs for the window, discretizes them per side, matches the
    ''' rules with SearchMatches, merges both sides' signals in record order, then clears and writes
    ''' the vote line. With a probe, it also fills probe details from the side that signalled on the
    ''' probed bar.
    ''' </summary>
    Private Sub GenerateSignals(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oSymbol As INSSymbol, ByRef oGAProbe As CAIProbe)

        Dim afData(,) As Single
        Dim afConstraintsLong(,) As Single
        Dim afConstraintsShort(,) As Single
        Dim nBarsNow As Integer
        Dim anVoteNowRec() As Integer
        Dim anVoteNowSig() As Integer
        Dim bLongHasRules As Boolean
        Dim bShortHasRules As Boolean
        Dim anLongSig() As Integer
        Dim anLongRec() As Integer
        Dim anShortSig() As Integer
        Dim anShortRec() As Integer
        Dim anScoreLong() As Short
        Dim anScoreShort() As Short
        Dim anSig() As Integer
        Dim anRec() As Integer
        Dim nNumSig As Integer
        Dim nLongSig As Integer
        Dim nLongTrueRecs As Integer
        Dim nShortTrueRecs As Integer
        Dim nTotalSig As Integer
        Dim nShortSig As Integer
        Dim r As Integer
        Dim anGenes() As Integer
        Dim anType() As Integer
        Dim anSignals() As Integer
        Dim bGenesLong() As Boolean
        Dim bGenesShort() As Boolean
        Dim bTypes() As Integer
        Dim nInputs As Integer
        Dim tInput As TypeInput
        Dim nInput As Integer
        Dim nLongInputs As Integer
        Dim nShortInputs As Integer
        Dim tTimeframe As TypeTimePeriod
        Dim anScore() As Short
        Dim oConn As CADOConnection
        Dim bxLong(,) As Integer = Nothing
        Dim bxShort(,) As Integer = Nothing
        Dim anVotedRec() As Integer = Nothing
        Dim anVotedSig() As Integer = Nothing
        Dim anLongScore() As Short = Nothing
        Dim anShortScore() As Short = Nothing

        ' For a symbol type without authorization, this returns before the vote line is cleared.
        If goSecurity.AuthorizedARM3(oDP.SymbolType) = False Then
            Exit Sub
        End If

        ' CheckGridTable says whether a side's discretization grid exists. A side without one gets
        ' no discretized data.
        Dim bHasLong As Boolean = moGeneticAlgorithm.CheckGridTable(True)
        Dim bSignalLong As Boolean
        Dim bProbeFound As Boolean
        Dim bHasShort As Boolean = moGeneticAlgorithm.CheckGridTable(False)

        Dim lL As Integer
        Dim nGenesL As Integer
        Dim lS As Integer
        Dim nGenesS As Integer
        Dim nMatchL As Integer
        Dim nMatchS As Integer
        Dim lMatch As Integer
        Dim oGAProbeLong As CAIProbe
        Dim oGAProbeShort As CAIProbe


        ' Each side gets its own probe for the same record, so both searches can fill in rule
        ' details. Whichever side signals on that record is handed back in oGAProbe.
        If Not oGAProbe Is Nothing Then
            ' Each probe copy starts out with only the probed record.
            oGAProbeLong = New CAIProbe
            oGAProbeLong.Rec = oGAProbe.Rec
            oGAProbeShort = New CAIProbe
            oGAProbeShort.Rec = oGAProbe.Rec
        End If

        ' Inputs are uploaded only when at least one grid table exists. Otherwise afData stays
        ' Nothing and SearchMatches tests no rules.
        If bHasLong Or bHasShort Then
            ' The Gene script named from the script root supplies the input values. UploadData
            ' also receives both probe copies and the timeframe list.
            UploadData(mcolGenes, oDP, nStartRec, nNumRec, msVBARootName & "Gene", afData, Nothing, enuAIType.aiBPNeuralNetwork, mcolTimeframes, oGAProbeLong, oGAProbeShort)
        End If

        anType = GetSignalTypes(mcolGenes)

        ' Each side is discretized with its own gene count, so bxLong and bxShort can differ
        ' in width.
        If Not afData Is Nothing Then
            If bHasLong Then
                nGenesL = CountInputs(mcolGenes, True)
                ' DiscretizeData fills this side's bin table and constraint array for the window,
                ' using only genes of this side as given by the signal types.
                moGeneticAlgorithm.DiscretizeData(nStartRec, nNumRec, afData, bxLong, afConstraintsLong, True, nGenesL, GetSignalTypes(mcolGenes))
            End If
            If bHasShort Then
                nGenesS = CountInputs(mcolGenes, False)
                moGeneticAlgorithm.DiscretizeData(nStartRec, nNumRec, afData, bxShort, afConstraintsShort, False, nGenesS, GetSignalTypes(mcolGenes))
            End If
        End If

        ' Long rules are searched first, then short, each with its own bins, score array and
        ' probe.
        SearchMatches(oDP, nStartRec, nNumRec, oSignals, afData, bxLong, nPeriodicity, nCompression, True, nGenesL, anLongSig, anLongRec, anLongScore, oGAProbeLong)
        SearchMatches(oDP, nStartRec, nNumRec, oSignals, afData, bxShort, nPeriodicity, nCompression, False, nGenesS, anShortSig, anShortRec, anShortScore, oGAProbeShort)

        'Sort the signals
        ReDim anScore(nStartRec + nNumRec - 1)
        ' Both lists come out of SearchMatches in record order, which the merge below relies on.
        nMatchL = 0 'pointer to the long list
        nMatchS = 0 'pointer to the short list
        ' The long count starts the total that bounds the merge loop.
        If Not anLongRec Is Nothing Then nLongTrueRecs = anLongRec.Length
        ' nLongTrueRecs ends up as the total of both lists and bounds the merge loop. For
        ' example, 3 long and 2 short records give at most 5 passes.
        If Not anShortRec Is Nothing Then nLongTrueRecs = nLongTrueRecs + anShortRec.Length
        For nNumSig = 0 To nLongTrueRecs - 1
            lL = -1
            lS = -1
            If Not anLongRec Is Nothing Then
                ' lL and lS hold the next unused record of each list, or -1 once a list is used
                ' up.
                If nMatchL < anLongRec.Length Then lL = CType(anLongRec.GetValue(nMatchL), Integer)
            End If
            If Not anShortRec Is Nothing Then
                If nMatchS < anShortRec.Length Then lS = CType(anShortRec.GetValue(nMatchS), Integer)
            End If

            ' The merge walks both lists in record order and emits the earlier record first.
            ' The -1 checks must come before the comparisons, or -1 would count as the
            ' earliest record. Example: long at 10 and 30 with short at 20 gives 10 long, 20
            ' short, 30 long.
            Select Case True
                Case lS = lL
                    If lL = -1 Then '-1 is no more long/short signals
                        ' Both lists are used up, so the merge ends early.
                        Exit For

                    End If

                    ' When both sides fire on the same bar, the long signal is kept and the
                    ' short one at that bar is skipped, since both pointers advance.
                    bSignalLong = True
                    nMatchL += 1
                    nMatchS += 1

                Case lS = -1
                    bSignalLong = True
                    nMatchL += 1

                Case lL = -1
                    bSignalLong = False
                    nMatchS += 1

                ' lS greater than lL means the long record comes first.
                Case lS > lL
                    bSignalLong = True
                    nMatchL += 1

                ' The short record comes first.
                Case lS < lL
                    bSignalLong = False
                    nMatchS += 1

            End Select

            ' The output grows by one per emitted signal. When both sides share a bar, fewer
            ' signals come out than the loop bound.
            ReDim Preserve anSig(nNumSig)
            ReDim Preserve anRec(nNumSig)

            If bSignalLong Then
                ' The pointer has already moved on, so the emitted entry is at nMatchL minus 1.
                anRec(nNumSig) = CType(anLongRec.GetValue(nMatchL - 1), Integer)
                anSig(nNumSig) = CType(anLongSig.GetValue(nMatchL - 1), Integer)
                ' anLongScore and anShortScore are the per-bar score arrays filled by
                ' SearchMatches, indexed by absolute record.
                anScore(anRec(nNumSig)) = anLongScore(anRec(nNumSig))
                ' The long probe is handed back only if the emitted long signal is on the probed
                ' record.
                If Not oGAProbeLong Is Nothing AndAlso anRec(nNumSig) = oGAProbeLong.Rec Then
                    oGAProbe = oGAProbeLong
                    bProbeFound = True
                End If

            Else
                ' Short entries are read at nMatchS minus 1 in the same way.
                anRec(nNumSig) = CType(anShortRec.GetValue(nMatchS - 1), Integer)
                anSig(nNumSig) = CType(anShortSig.GetValue(nMatchS - 1), Integer)
                anScore(anRec(nNumSig)) = anShortScore(anRec(nNumSig))
                If Not oGAProbeShort Is Nothing AndAlso anRec(nNumSig) = oGAProbeShort.Rec Then
                    oGAProbe = oGAProbeShort
                    bProbeFound = True
                End If

            End If

        Next nNumSig

        ' The vote line is cleared first, so a run that yields no signals leaves no earlier
        ' signals behind.
        oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing)

        ' With no signals the line stays cleared.
        If anSig Is Nothing = False Then
            ' The same score array fills both score arguments. Per bar, it holds the hit rate
            ' of the rule that fired.
            oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, anSig.Length, anSig, anRec, anScore, anScore)
        End If

        ' Probe details come from the constraint array of the side whose signal matched the
        ' probed record. Each row gets the bar's bin from that side's discretized table plus
        ' all values of that row.
        If bProbeFound AndAlso (bHasLong Or bHasShort) Then
            ' The constraint array of the side whose probe was handed back supplies the values.
            Dim Data(,) As Single
            If oGAProbe.LongSig Then
                Data = afConstraintsLong
            Else
                Data = afConstraintsShort
            End If
            ' AIResults gets one entry per constraint row, and each entry's Bins gets one value
            ' per column.
            For lL = 0 To Data.GetUpperBound(0)
                ReDim oGAProbe.AIResults(lL).Bins(Data.GetUpperBound(1))
                If oGAProbe.LongSig Then
                    oGAProbe.AIResults(lL).Bin = bxLong(oGAProbe.Rec, lL)
                Else
                    oGAProbe.AIResults(lL).Bin = bxShort(oGAProbe.Rec, lL)
                End If
                For i As Integer = 0 To Data.GetUpperBound(1)
                    oGAProbe.AIResults(lL).Bins(i) = Data(lL, i)
                Next i
            Next lL
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the rule arrays from the stored rule tables. A side stays Nothing when it has
    ''' no rules, when RunFor excludes it, or when its grid table is missing.
    ''' </summary>
    Private Sub GetRules()
        ' Both sides are reset to Nothing first, so a side that finds no rules below stays empty.
        matLongRules = Nothing
        Dim nLongInputs As Integer = CountInputs(mcolGenes, True)
        matShortRules = Nothing
        Dim nShortInputs As Integer = CountInputs(mcolGenes, False)

        Dim bUseDis() As Boolean
        Dim bHasLong As Boolean
        Dim bHasShort As Boolean
        Dim bHasVTL As Boolean
        Dim bHasVTS As Boolean
        Dim nChrom As Integer
        Dim nCPG As Integer
        Dim nGene As Integer
        Dim tInput As TypeInput

        ' The first two flags tell whether each side has stored rules. The third is not used here.
        moGeneticAlgorithm.CheckKBs(bHasLong, bHasShort, bHasVTL)

        'PO Benefits section
        '    'machine learning section
        If bHasLong And moGeneticAlgorithm.RunFor <> CGeneticAlgorithm.enuRunFor.rfShort Then
            If moGeneticAlgorithm.CheckGridTable(True) Then
                ' The grid is loaded before the rules, with the long input count.
                moGeneticAlgorithm.LoadGrid(msUniqueID, nLongInputs, True)
                nChrom = moGeneticAlgorithm.CountRules(True)
                ' Example: five stored rules give slots 0 to 4, each with a gene array sized to
                ' the long input count.
                ReDim matLongRules(nChrom - 1)
                ' VB evaluates the upper bound once, before nChrom is reused as the loop
                ' counter.
                For nChrom = 0 To nChrom - 1
                    matLongRules(nChrom) = New CChromosome
                    ReDim matLongRules(nChrom).Genes(nLongInputs - 1)
                Next nChrom

                ' bUseDis is indexed by position among this side's genes, not by gene number.
                ReDim bUseDis(nLongInputs)
                nCPG = 0
                ' Genes are read from the 1-based collection through nGene plus 1.
                For nGene = 0 To mcolGenes.Count - 1
                    tInput = CType(mcolGenes(nGene + 1), TypeInput)
                    If tInput.nSignal <> enuAISignalType.aiShort Then
                        ' Example: genes long, short and both give long positions 0 and 1, taking
                        ' the flags of genes 1 and 3.
                        bUseDis(nCPG) = tInput.bDisabledLong
                        nCPG = nCPG + 1
                    End If
                Next nGene
                ' LoadRules fills the prepared chromosomes from the stored long rules, using the
                ' disabled flags by position.
                moGeneticAlgorithm.LoadRules(True, msUniqueID, nLongInputs, bUseDis, matLongRules)
            End If
        End If

        'PO Benefits section
        '    'machine Learning Section
        If bHasShort And moGeneticAlgorithm.RunFor <> CGeneticAlgorithm.enuRunFor.rfLong Then
            If moGeneticAlgorithm.CheckGridTable(False) Then
                ' The short side follows the same steps with its own input count and flags.
                moGeneticAlgorithm.LoadGrid(msUniqueID, nShortInputs, False)
                nChrom = moGeneticAlgorithm.CountRules(False)
                ReDim matShortRules(nChrom - 1)
                For nChrom = 0 To nChrom - 1
                    matShortRules(nChrom) = New CChromosome
                    ReDim matShortRules(nChrom).Genes(nShortInputs - 1)
                Next nChrom

                ReDim bUseDis(nShortInputs)
                nCPG = 0
                For nGene = 0 To mcolGenes.Count - 1
                    tInput = CType(mcolGenes(nGene + 1), TypeInput)
                    If tInput.nSignal <> enuAISignalType.aiLong Then
                        bUseDis(nCPG) = tInput.bDisabledShort
                        nCPG = nCPG + 1
                    End If
                Next nGene
                moGeneticAlgorithm.LoadRules(False, msUniqueID, nShortInputs, bUseDis, matShortRules)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds one symbol's training rows. It finds the span, reads earlier votes, uploads inputs,
    ''' scores a hypothetical trade per bar, filters and compacts the rows, then appends them to the
    ''' GA sample table.
    ''' </summary>
    Private Sub CollectData(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal oResult As CVotingResultBase)

        Dim afData(,) As Single 'data for inputs
        Dim afConstraintsLong(,) As Single 'constraints
        Dim afConstraintsShort(,) As Single 'constraints
        Dim anBarsInTradeLong() As Integer
        Dim anBarsInTradeShort() As Integer
        Dim anLongScore() As Short
        Dim anShortScore() As Short
        Dim anVotedRec() As Integer
        Dim anVotedSig() As Integer
        Dim anSignalType() As Integer
        Dim asInfo(,) As String
        Dim nBarsNow As Integer
        Dim nSignalIndex As Integer
        Dim nBackTestIndex As Integer

        'Determine the training period and backtest period
        GetTrainingPeriod(True, moGeneticAlgorithm, Nothing, Nothing, oDP, nStartRec, nNumRec, tSettings, 0, nSignalIndex, nBackTestIndex)

        'Get the signal arrays
        oSignals.VotedSignals(nPeriodicity, oDP.Compression, anVotedSig, anVotedRec, anLongScore, anShortScore)

        ' Nothing is saved for a symbol whose inputs fail to upload.
        If Not UploadData(mcolGenes, oDP, nStartRec, nNumRec, msVBARootName & "Gene", afData, Nothing, enuAIType.aiBPNeuralNetwork, mcolTimeframes, Nothing, Nothing) Then
            ' UploadData returning False means no inputs for this symbol, so no targets are
            ' computed.
            Exit Sub
        End If

        ' nSignalIndex is the first record of the span and nBackTestIndex is its length. Both go
        ' on to target calculation and formatting.
        CalculateTarget(oDP, oSymbol, nStartRec, nNumRec, nSignalIndex, nBackTestIndex, anBarsInTradeLong, anBarsInTradeShort, afConstraintsLong, afConstraintsShort, tSettings, oResult, anLongScore, anShortScore)

        ' Only rows that survive FormatData reach the sample table.
        If FormatData(oDP, nSignalIndex, nBackTestIndex, anVotedSig, anVotedRec, anBarsInTradeLong, anBarsInTradeShort, afData, asInfo, afConstraintsLong, afConstraintsShort, anSignalType) Then
            ' The compacted rows are appended together with their info, constraints and signal
            ' codes.
            moGeneticAlgorithm.SaveDataToTable(afData, asInfo, afConstraintsLong, afConstraintsShort, anSignalType)
        End If

    End Sub

    ''' <summary>
    ''' Opens the assistant as a modal dialog for this strategy file and block ID. The data and
    ''' result arguments are not used.
    ''' </summary>
    Private Sub DoAssistant(ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase)

        Dim oFrm As frmBlockGASignalsAssistant

        oFrm = New frmBlockGASignalsAssistant(msStrategyPath, msUniqueID)
        oFrm.ShowDialog()
        oFrm.Dispose()

    End Sub

    ''' <summary>
    ''' Shows, for one clicked bar, which rule fired and the values behind it. Signals are generated
    ''' again up to the bar with a probe attached.
    ''' </summary>
    Private Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oSymbol As INSSymbol)

        Dim oGAProbe As CAIProbe
        Dim nInput As Integer
        Dim oFrm As frmBlockGASignalsProbe
        Dim oGA As CGeneticAlgorithm
        Dim nGene As Integer
        Dim tGene As TypeInput
        Dim anSignalType() As Integer

        ' A click outside the loaded records does nothing.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then
            Exit Sub
        End If

        oGAProbe = New CAIProbe
        ' The probe carries the clicked record into GenerateSignals.
        oGAProbe.Rec = nRec
        anSignalType = GetSignalTypes(mcolGenes)

        ' Signals are generated over records 0 through nRec, so the probed bar is the last
        ' one.
        GenerateSignals(oDP, 0, nRec + 1, Nothing, oSignals, nPeriodicity, nCompression, oSymbol, oGAProbe)

        ' No results means neither side signalled on the bar, so no window opens.
        If oGAProbe.AIResults.Count = 0 Then
            Exit Sub
        End If

        ' Example: with genes long, short and both under a long probe, results 0 and 1 map to
        ' genes 1 and 3.
        For nInput = 0 To mcolGenes.Count - 1
            tGene = CType(mcolGenes(nInput + 1), TypeInput)

            ' nGene counts only genes on the probe's side, matching the order of the probe
            ' results.
            If (oGAProbe.LongSig = True And tGene.nSignal <> enuAISignalType.aiShort) Or _
                    (oGAProbe.LongSig = False And tGene.nSignal <> enuAISignalType.aiLong) Then

                ' Boolean genes are marked with BoolOperator True, and every other type with
                ' False.
                If tGene.nType = enuAIMeasurementType.aiBoolean Then
                    oGAProbe.AIResults(nGene).BoolOperator = True
                Else
                    oGAProbe.AIResults(nGene).BoolOperator = False
                End If
                nGene = nGene + 1
            End If
        Next nInput

        ' The probe form gets the genes, the probe, the fitness type, the file and ID, both stops
        ' and the signal types, then the live GA.
        oFrm = New frmBlockGASignalsProbe(mcolGenes, oGAProbe, moGeneticAlgorithm.FitnessType, msStrategyPath, msUniqueID, moStopNBar, moStopNPP, anSignalType)
        oFrm.GeneticAlgorithm = moGeneticAlgorithm
        oFrm.ShowDialog()

    End Sub

    ''' <summary>
    ''' Each step falls through to the next, so a file at any listed version is upgraded through
    ''' every later step in one call. The version is saved after each step, so an interrupted
    ''' upgrade resumes at the step that failed. An unlisted or empty version runs no step, and
    ''' the comparisons ignore case.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection)

        Const sPROC As String = "CheckVersion"
        Dim sVersion As String

        ' UpdateVersion runs before the stored version is read.
        UpdateVersion(oIni)
        ' An empty default means a file with no stored version runs no step.
        sVersion = oIni.LoadData("General", "StrategyVersion", "")

        ' The third argument True makes the comparison ignore case.
        If String.Compare(sVersion, "2004 R1", True) = 0 Then
            ConvertFrom2004R1to2004R2(oConn)
            sVersion = "2004 R2"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2004 R2", True) = 0 Then
            ConvertFrom2004R2to2004R5(oConn)
            sVersion = "2004 R5"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2004 R5", True) = 0 Then
            ConvertFrom2004R5to2005R1(oConn)
            sVersion = "2005 R1"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R1", True) = 0 Then
            ConvertFrom2005R1to2005R2(oConn, oIni)
            sVersion = "2005 R2"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R2", True) = 0 Then
            ConvertFrom2005R2to2005R2E(oConn)
            sVersion = "2005 R2E"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R2E", True) = 0 Then
            ConvertFrom2005R2Eto2005R3(oConn)
            sVersion = "2005 R3"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R3", True) = 0 Then
            ConvertFrom2005R3to2006R1(oConn, oIni)
            sVersion = "2006 R1"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2006 R1", True) = 0 Then
            ConvertFrom2006R1to2006R2E(oConn)
            sVersion = "2006 R2E"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2006 R2E", True) = 0 Then
            ConvertFrom2006R2Eto2006R5C(oConn)
            sVersion = "2006 R5C"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2006 R5C", True) = 0 Then
            'no need to create tables or data structures here
            ConvertFrom2007R3Ato2008R2C(oConn)
            sVersion = "2008 R2C"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2008 R2C", True) = 0 Then
            'no need to create tables or data structures here
            ConvertTo2011R3G(oConn, msUniqueID & GENES_TABLE)
            sVersion = "2011 R3G"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

    End Sub

    ''' <summary>
    ''' Changes the chromosome table's bar-offset columns: NumBarsAgo1 is added with 0, and
    ''' NumBarsAgo2 takes over the values of the old NumBarsAgo column.
    ''' </summary>
    Private Sub ConvertFrom2004R1to2004R2(ByVal oConn As CADOConnection)

        Const sPROC As String = "ConvertFrom2004R1to2004R2"

        Dim sTableChromosome As String
        Dim sSQL As String

        ' The chromosome table is named from the block ID.
        sTableChromosome = msUniqueID & "_Chromosome"

        ' An existing NumBarsAgo1 ends the whole step, so NumBarsAgo2 is not checked either.
        If oConn.FieldExists(sTableChromosome, "NumBarsAgo1") Then
            Log("ConvertFrom2004R1to2004R2: field NumBarsAgo1 already exists in " & sTableChromosome)
            Exit Sub
        Else
            sSQL = "ALTER TABLE [" & sTableChromosome & "] ADD [NumBarsAgo1] TEXT(255) NOT NULL"
            oConn.ExecuteNonQuery(sSQL)
            sSQL = "UPDATE [" & sTableChromosome & "] SET [NumBarsAgo1] = 0"
            oConn.ExecuteNonQuery(sSQL)
        End If

        If oConn.FieldExists(sTableChromosome, "NumBarsAgo2") Then
            Log("ConvertFrom2004R1to2004R2: field NumBarsAgo2 already exists in " & sTableChromosome)
        Else
            sSQL = "ALTER TABLE [" & sTableChromosome & "] ADD [NumBarsAgo2] TEXT(255) NOT NULL"
            oConn.ExecuteNonQuery(sSQL)
            ' The old NumBarsAgo values move to NumBarsAgo2 before the old column is dropped.
            sSQL = "UPDATE [" & sTableChromosome & "] SET [NumBarsAgo2] = [NumBarsAgo]"
            oConn.ExecuteNonQuery(sSQL)
            sSQL = "ALTER TABLE [" & sTableChromosome & "] DROP [NumBarsAgo]"
            oConn.ExecuteNonQuery(sSQL)
        End If

    End Sub

    ''' <summary>
    ''' Adds AvgBarsInTrade, MaxExcursion and NumActiveGenes with 0 to each side's rule table that
    ''' exists and lacks them.
    ''' </summary>
    Private Sub ConvertFrom2004R2to2004R5(ByVal oConn As CADOConnection)

        Const sPROC As String = "ConvertFrom2004R2to2004R5"

        Dim sTable As String
        Dim sSQL As String

        sTable = msUniqueID & "_Rules-L"
        If oConn.TableExists(sTable) Then
            If oConn.FieldExists(sTable, "AvgBarsInTrade") = False Then
                ' All three columns are added in one ALTER and filled with 0 by the next
                ' statement.
                sSQL = "ALTER TABLE [" & sTable & "] ADD [AvgBarsInTrade] FLOAT NOT NULL, [MaxExcursion] FLOAT NOT NULL, [NumActiveGenes] INT NOT NULL"
                oConn.ExecuteNonQuery(sSQL)
                sSQL = "UPDATE [" & sTable & "] SET [AvgBarsInTrade]=0, [MaxExcursion]=0, [NumActiveGenes]=0"
                oConn.ExecuteNonQuery(sSQL)
            End If
        End If

        sTable = msUniqueID & "_Rules-S"
        If oConn.TableExists(sTable) Then
            If oConn.FieldExists(sTable, "AvgBarsInTrade") = False Then
                sSQL = "ALTER TABLE [" & sTable & "] ADD [AvgBarsInTrade] FLOAT NOT NULL, [MaxExcursion] FLOAT NOT NULL, [NumActiveGenes] INT NOT NULL"
                oConn.ExecuteNonQuery(sSQL)
                sSQL = "UPDATE [" & sTable & "] SET [AvgBarsInTrade]=0, [MaxExcursion]=0, [NumActiveGenes]=0"
                oConn.ExecuteNonQuery(sSQL)
            End If
        End If

        ' Samples are deleted and collection is marked incomplete, so data is collected again
        ' after the upgrade.
        moGeneticAlgorithm.DeleteSamples()
        mbDataCollectionComplete = False

    End Sub

    ''' <summary>
    ''' Merges four moving-average measurements into one Moving Average measurement with a Type
    ''' parameter, and renames three indicators by dropping the Indicator suffix from their names.
    ''' </summary>
    Private Sub ConvertFrom2004R5to2005R1(ByVal oConn As CADOConnection)

        Const sPROC As String = "ConvertFrom2004R5to2005R1"

        Dim sTableMeasurements As String
        Dim sTableParameters As String
        Dim dt As DataTable
        Dim nCount As Integer
        Dim n As Integer
        Dim r As Integer
        Dim sSQL As String
        Dim sName As String
        Dim s As String
        Dim sOld As String
        Dim sNew As String
        ' sMeasurements and nTypes are parallel arrays, and each moving-average variant maps
        ' to its enuMAType value.
        Dim sMeasurements() As String = {"Moving Average (Exponential)", "Moving Average (Simple)", "Moving Average (Triangular)", "Moving Average (Weighted)"}
        Dim sIndicatorsOld() As String = {"Highest High Price Indicator", "Highest Volume Indicator", "Lowest Low Price Indicator"}
        Dim sIndicatorsNew() As String = {"Highest High Price", "Highest Volume", "Lowest Low Price"}
        Dim nTypes() As enuMAType = {enuMAType.enuExponential, enuMAType.enuSimple, enuMAType.enuTriangular, enuMAType.enuWeighted}

        sTableMeasurements = msUniqueID & "_Measurements"
        sTableParameters = msUniqueID & "_Parameters"
        For n = 0 To sMeasurements.Length - 1
            sSQL = "SELECT * FROM [" & sTableMeasurements & "] WHERE Measurement='" & SQLFixup(sMeasurements(n)) & "'"
            dt = oConn.GetDataTable(sSQL, sTableMeasurements)
            If dt.Rows.Count > 0 Then
                For r = 0 To dt.Rows.Count - 1
                    sName = CType(dt.Rows(r).Item("Name"), String)
                    'we should get a type parameter as well
                    sSQL = "UPDATE [" & sTableParameters & "] SET Parameter = 1 WHERE Name='" & SQLFixup(sName) & "' AND ParameterName='Periods'" 'set the number of periods to the old number of bars
                    oConn.ExecuteNonQuery(sSQL)
                    ' Each merged measurement gets a Type parameter at index 0 that holds its
                    ' former variant.
                    sSQL = "INSERT INTO [" & sTableParameters & "] ([Name], [Parameter], [ParameterName], [Value]) VALUES ('" & SQLFixup(sName) & "', 0, '" & SQLFixup("Type") & "', " & NumericToUS(CInt(nTypes(n))) & ")"
                    oConn.ExecuteNonQuery(sSQL)
                Next r
                ' The variant's rows are renamed only after each of them has its Type row.
                sSQL = "UPDATE [" & sTableMeasurements & "] SET Measurement = 'Moving Average' WHERE Measurement='" & SQLFixup(sMeasurements(n)) & "'"
                oConn.ExecuteNonQuery(sSQL)
            End If
        Next n

        For n = 0 To sIndicatorsOld.Length - 1
            sSQL = "SELECT * FROM [" & sTableMeasurements & "] WHERE Measurement='" & SQLFixup(sIndicatorsOld(n)) & "'"
            dt = oConn.GetDataTable(sSQL, sTableMeasurements)
            If dt.Rows.Count > 0 Then
                For r = 0 To dt.Rows.Count - 1
                    sOld = SQLFixup(sIndicatorsOld(n))
                    sNew = SQLFixup(sIndicatorsNew(n))
                    ' One UPDATE renames every row with the old name, so the loop's later passes
                    ' change nothing more.
                    sSQL = "UPDATE [" & sTableMeasurements & "] SET [" & sTableMeasurements & "].[Measurement] = '" & sNew & "' WHERE ((([" & sTableMeasurements & "].[Measurement])='" & sOld & "'));"
                    oConn.ExecuteNonQuery(sSQL)
                Next r
            End If
        Next n


    End Sub

    ''' <summary>
    ''' Splits the single _Grid table into long and short copies keyed on ID with NOT NULL columns,
    ''' then drops the original. Samples are deleted first.
    ''' </summary>
    Private Sub ConvertFrom2005R1to2005R2(ByVal oConn As CADOConnection, ByVal oIni As CIni)

        Const sPROC As String = "ConvertFrom2005R1to2005R2"

        Dim sSQL As String
        Dim sTableOld As String
        Dim sTableNewL As String
        Dim sTableNewS As String
        Dim nDisc As Short
        Dim n As Short

        sTableOld = msUniqueID & "_Grid"
        sTableNewL = msUniqueID & "_Grid-L"
        sTableNewS = msUniqueID & "_Grid-S"
        moGeneticAlgorithm.DeleteSamples()

        ' Bounds run from Bound0 to Bound(Discretization - 2). With the default of 8 that is
        ' Bound0 to Bound6.
        nDisc = CType(oIni.LoadData("GASettings", "Discretization", 8) - 2, Short)

        If oConn.TableExists(sTableOld) Then
            ' The single grid is copied into separate long and short tables, then the original
            ' is dropped.
            sSQL = "SELECT * INTO [" & sTableNewL & "] FROM [" & sTableOld & "]"
            oConn.ExecuteNonQuery(sSQL)
            ' ID becomes the primary key of the long copy before its columns are made NOT NULL.
            sSQL = "ALTER TABLE [" & sTableNewL & "] ADD PRIMARY KEY ([ID])"
            oConn.ExecuteNonQuery(sSQL)
            sSQL = "ALTER TABLE [" & sTableNewL & "] ALTER [ID] INT NOT NULL"
            oConn.ExecuteNonQuery(sSQL)
            sSQL = "ALTER TABLE [" & sTableNewL & "] ALTER [Type] INT NOT NULL"
            oConn.ExecuteNonQuery(sSQL)
            ' The bound columns are altered one at a time, from Bound0 up to Bound nDisc.
            For n = 0 To nDisc
                sSQL = "ALTER TABLE [" & sTableNewL & "] ALTER [Bound" & n & "] FLOAT NOT NULL"
                oConn.ExecuteNonQuery(sSQL)
            Next n

            ' The short copy is built the same way from the same source rows.
            sSQL = "SELECT * INTO [" & sTableNewS & "] FROM [" & sTableOld & "]"
            oConn.ExecuteNonQuery(sSQL)
            sSQL = "ALTER TABLE [" & sTableNewS & "] ADD PRIMARY KEY ([ID])"
            oConn.ExecuteNonQuery(sSQL)
            sSQL = "ALTER TABLE [" & sTableNewS & "] ALTER [ID] INT NOT NULL"
            oConn.ExecuteNonQuery(sSQL)
            sSQL = "ALTER TABLE [" & sTableNewS & "] ALTER [Type] INT NOT NULL"
            oConn.ExecuteNonQuery(sSQL)
            For n = 0 To nDisc
                sSQL = "ALTER TABLE [" & sTableNewS & "] ALTER [Bound" & n & "] FLOAT NOT NULL"
                oConn.ExecuteNonQuery(sSQL)
            Next n

            sSQL = "DROP TABLE [" & sTableOld & "]"
            oConn.ExecuteNonQuery(sSQL)
        End If

    End Sub

    ''' <summary>
    ''' For every Moving Average row that still has a Type parameter, the variant name is restored.
    ''' Nothing runs without the measurement table.
    ''' </summary>
    Private Sub ConvertFrom2005R2to2005R2E(ByVal oConn As CADOConnection)

        Const sPROC As String = "ConvertFrom2005R2to2005R2E"

        Dim sMeasurement() As String = {"Moving Average (Exponential)", "Moving Average (Simple)", "Moving Average (Triangular)", "Moving Average (Weighted)"}
        Dim n As Integer
        Dim r As Integer
        Dim sTableMeasurements As String
        Dim sTableParameters As String
        Dim sSQL As String
        Dim sName As String
        Dim dtMeasurements As DataTable
        Dim dtParameters As DataTable
        Dim nType As Integer

        sTableMeasurements = msUniqueID & "_Measurements"
        sTableParameters = msUniqueID & "_Parameters"

        If oConn.TableExists(sTableMeasurements) Then
            sSQL = "SELECT * FROM [" & sTableMeasurements & "] WHERE [Measurement]='Moving Average'"
            dtMeasurements = oConn.GetDataTable(sSQL, sTableMeasurements)

            If dtMeasurements.Rows.Count > 0 Then

                For r = 0 To dtMeasurements.Rows.Count - 1
                    sName = CType(dtMeasurements.Rows(r)("Name"), String)

                    ' The Type row is looked up by input name, and only the first match is read.
                    sSQL = "SELECT * FROM [" & sTableParameters & "] WHERE [Name] = '" & SQLFixup(sName) & "' AND ParameterName = 'Type'"
                    dtParameters = oConn.GetDataTable(sSQL, sTableParameters)
                    If dtParameters.Rows.Count > 0 Then
                        ' This reverses the 2005 R1 merge. The stored Type picks the variant
                        ' name, the Type row is removed and Periods moves back to index 0.
                        ' nType indexes sMeasurement, whose order follows enuMAType.
                        nType = CType(dtParameters.Rows(0).Item("Value"), Integer)
                        sSQL = "DELETE * FROM [" & sTableParameters & "] WHERE [Name] = '" & SQLFixup(sName) & "' AND [ParameterName] = 'Type'"
                        oConn.ExecuteNonQuery(sSQL)

                        sSQL = "UPDATE [" & sTableParameters & "] SET Parameter = 0 WHERE Name='" & SQLFixup(sName) & "' AND ParameterName='Periods'"
                        oConn.ExecuteNonQuery(sSQL)

                        sSQL = "UPDATE [" & sTableMeasurements & "] SET [Measurement] = '" & SQLFixup(sMeasurement(nType)) & "' WHERE Name='" & SQLFixup(sName) & "'"
                        oConn.ExecuteNonQuery(sSQL)
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds SignalType to the sample table with 0 for existing rows, then clears the samples.
    ''' </summary>
    Private Sub ConvertFrom2005R2Eto2005R3(ByVal oConn As CADOConnection)

        Const sPROC As String = "ConvertFrom2005R2Eto2005R3"

        Dim sTableData As String
        Dim sSQL As String

        sTableData = msUniqueID & "_Data"
        If oConn.TableExists(sTableData) Then
            If oConn.FieldExists(sTableData, "SignalType") = False Then
                sSQL = "ALTER TABLE [" & sTableData & "] ADD [SignalType] INT NOT NULL"
                oConn.ExecuteNonQuery(sSQL)
                sSQL = "UPDATE [" & sTableData & "] SET [SignalType]=0"
                oConn.ExecuteNonQuery(sSQL)
            End If
        End If

        ' Samples are deleted and collection is marked incomplete, so data is collected again
        ' under the new layout.
        moGeneticAlgorithm.DeleteSamples()

        mbDataCollectionComplete = False

    End Sub

    ''' <summary>
    ''' Brings a pre-2006 block to the 2006 layout and clears its samples.
    ''' </summary>
    Private Sub ConvertFrom2005R3to2006R1(ByVal oConn As CADOConnection, ByVal oIni As CIni)

        Const sPROC As String = "ConvertFrom2005R3to2006R1"

        ' This creates the ten-column 2006 gene layout, not the current one.
        If Not oConn.TableExists(msUniqueID & GENES_TABLE) Then CreateGAGenesTable2006(oConn)
        If Not oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then CreateSystemParamsTable(oConn)

        ' Tables are created in the 2006 layout first, so ConvertToOT2006 has somewhere to
        ' write.
        ConvertToOT2006(oConn, msUniqueID, True, msStrategyPath)

        moGeneticAlgorithm.DeleteSamples()
        mbDataCollectionComplete = False

    End Sub

    ''' <summary>
    ''' Adds the two disabled flags (False) and the two iteration counts to the gene table. The
    ''' counts come from a separate GA pointed at this file when that side's info table exists, and
    ''' are 0 otherwise.
    ''' </summary>
    Private Sub ConvertFrom2006R1to2006R2E(ByVal oConn As CADOConnection)
        'PO Benefits section
        Dim nIterations As Integer
        'machine learning section
        Dim oGA As New CGeneticAlgorithm
        Dim sTableGenes As String
        Dim sTableInfo As String

        ' The temporary GA uses the block's file and ID, so GetNoOfIterations reads this block's
        ' info.
        oGA.Path = msStrategyPath
        oGA.Name = msUniqueID

        sTableGenes = msUniqueID & GENES_TABLE

        If oConn.TableExists(sTableGenes) Then
            If Not oConn.FieldExists(sTableGenes, "DisabledLong") Then
                'PO Benefits section
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableGenes & "] ADD [DisabledLong] BIT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableGenes & "] SET [DisabledLong] = False")
            End If
            If Not oConn.FieldExists(sTableGenes, "DisabledShort") Then
                'PO Benefits section
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableGenes & "] ADD [DisabledShort] BIT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableGenes & "] SET [DisabledShort] = False")
            End If
            If Not oConn.FieldExists(sTableGenes, "IterationsLong") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableGenes & "] ADD [IterationsLong] INT NOT NULL")
                sTableInfo = msUniqueID & "_Info-L"
                If oConn.TableExists(sTableInfo) Then
                    'machine learning section
                    Call oGA.GetNoOfIterations(True, nIterations)
                Else
                    nIterations = 0
                End If
                ' Every gene row gets the same side-wide iteration count.
                oConn.ExecuteNonQuery("UPDATE [" & sTableGenes & "] SET [IterationsLong] = " & nIterations)
            End If
            If Not oConn.FieldExists(sTableGenes, "IterationsShort") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableGenes & "] ADD [IterationsShort] INT NOT NULL")
                sTableInfo = msUniqueID & "_Info-S"
                If oConn.TableExists(sTableInfo) Then
                    'machine learning section
                    Call oGA.GetNoOfIterations(False, nIterations)
                Else
                    nIterations = 0
                End If
                ' The short count is filled in the same way.
                oConn.ExecuteNonQuery("UPDATE [" & sTableGenes & "] SET [IterationsShort] = " & nIterations)
            End If
        End If

        oGA = Nothing

    End Sub
    ''' <summary>
    ''' Replaces the reward-risk and max-excursion columns with zero-filled WildersRisk and
    ''' Excursion columns in the sample and rule tables, and adds zero-filled SNR columns where
    ''' missing.
    ''' </summary>
    Private Sub ConvertFrom2006R2Eto2006R5C(ByVal oConn As CADOConnection)

        Dim sTableData As String
        Dim sTableRulesL As String
        Dim sTableRulesS As String

        sTableData = msUniqueID & "_Data"
        If oConn.TableExists(sTableData) Then
            'PO Benefits section
            If oConn.FieldExists(sTableData, "RewardRiskLong") Then
                ' The new column is added and zeroed before the old one is dropped, so old values
                ' are not carried over.
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableData & "] ADD [WildersRiskLong] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableData & "] SET [WildersRiskLong] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableData & "] DROP [RewardRiskLong]")
            End If
            If oConn.FieldExists(sTableData, "RewardRiskShort") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableData & "] ADD [WildersRiskShort] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableData & "] SET [WildersRiskShort] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableData & "] DROP [RewardRiskShort]")
            End If
            ' SNR columns are added only when missing.
            If Not oConn.FieldExists(sTableData, "SNRLong") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableData & "] ADD [SNRLong] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableData & "] SET [SNRLong] = 0")
            End If
            If Not oConn.FieldExists(sTableData, "SNRShort") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableData & "] ADD [SNRShort] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableData & "] SET [SNRShort] = 0")
            End If
        End If

        sTableRulesL = msUniqueID & "_Rules-L"
        ' Both rule tables get the same changes as the sample table.
        If oConn.TableExists(sTableRulesL) Then
            'PO Benefits section
            If oConn.FieldExists(sTableRulesL, "RewardRisk") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableRulesL & "] ADD [WildersRisk] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableRulesL & "] SET [WildersRisk] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableRulesL & "] DROP [RewardRisk]")
            End If
            ' MaxExcursion values are not carried over, and Excursion starts at 0.
            If oConn.FieldExists(sTableRulesL, "MaxExcursion") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableRulesL & "] ADD [Excursion] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableRulesL & "] SET [Excursion] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableRulesL & "] DROP [MaxExcursion]")
            End If
            If Not oConn.FieldExists(sTableRulesL, "SNR") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableRulesL & "] ADD [SNR] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableRulesL & "] SET [SNR] = 0")
            End If
        End If

        sTableRulesS = msUniqueID & "_Rules-S"
        If oConn.TableExists(sTableRulesS) Then
            'PO Benefits section
            If oConn.FieldExists(sTableRulesS, "RewardRisk") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableRulesS & "] ADD [WildersRisk] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableRulesS & "] SET [WildersRisk] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableRulesS & "] DROP [RewardRisk]")
            End If
            If oConn.FieldExists(sTableRulesS, "MaxExcursion") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableRulesS & "] ADD [Excursion] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableRulesS & "] SET [Excursion] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableRulesS & "] DROP [MaxExcursion]")
            End If
            If Not oConn.FieldExists(sTableRulesS, "SNR") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTableRulesS & "] ADD [SNR] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTableRulesS & "] SET [SNR] = 0")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds zero-filled long and short VBA target columns to the sample table when it exists.
    ''' </summary>
    Private Sub ConvertFrom2007R3Ato2008R2C(ByVal oConn As CADOConnection)

        Dim sTableData As String

        sTableData = msUniqueID & "_Data"
        ' There is no field check here. The chain runs this step once per file because the
        ' version is saved right after it.
        If oConn.TableExists(sTableData) Then
            'PO Benefits section
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTableData & "] ADD [VBATargetLong] FLOAT NOT NULL")
            ' Existing rows get 0 so the NOT NULL column is filled.
            oConn.ExecuteNonQuery("UPDATE [" & sTableData & "] SET [VBATargetLong] = 0")
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTableData & "] ADD [VBATargetShort] FLOAT NOT NULL")
            oConn.ExecuteNonQuery("UPDATE [" & sTableData & "] SET [VBATargetShort] = 0")
        End If

    End Sub

    ''' <summary>
    ''' This layout has no Timeframe or Dynamic column, while ValidateTables expects both and 12
    ''' columns in all.
    ''' </summary>
    Private Sub CreateGAGenesTable2006(ByVal oConn As CADOConnection)
        'PO Benefits section
        Dim sSQL As String

        ' Ten columns, keyed on Number. ConvertToOT2006 writes into this layout during the 2006 R1
        ' upgrade.
        sSQL = "CREATE TABLE [" & msUniqueID & "_GAGenes] (" & _
            "[Number]             INT NOT NULL, " & _
            "[Measurement]         TEXT(255) NOT NULL, " & _
            "[Symbol]              TEXT(255) NOT NULL, " & _
            "[Tolerance]           INT NOT NULL, " & _
            "[Signal]              INT NOT NULL, " & _
            "[Type]                INT NOT NULL, " & _
            "[DisabledLong]        BIT NOT NULL, " & _
            "[DisabledShort]       BIT NOT NULL, " & _
            "[IterationsLong]      INT NOT NULL, " & _
            "[IterationsShort]     INT NOT NULL, " & _
            "Primary Key ([Number]))"

        oConn.ExecuteNonQuery(sSQL)

    End Sub
End Class
