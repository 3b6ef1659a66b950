' Keeps the set of loaded strategies in a SortedList keyed by full strategy file path, each value
' being a CStrategyMain. It adds, removes, deletes and looks them up by index, by name or by
' unique ID. Enable and analysis flags live in goProfileIni, in the "Strategies" section keyed by
' strategy name and in the "Analysis" section. The StrategyAdded and StrategyRemoved events carry
' the strategy's UniqueID. Callers must run Initialize after AddStrategy or Reset, and ResetCache
' before a simulation. Every member traps exceptions that pass modOTError.FilterNativeException,
' logs them, and leaves its return value at the type default.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.InteropServices
Imports VTUtility80
Imports VTVBA80
Imports VTGeneticAlgorithmSolver80
Imports VTNeuralNetworkSolver80
Imports VTDataStoreAPI80
Imports VTGraphs80
Imports System.Data.OleDb
Imports VTBase80

<Guid("1D02AEDD-7EA9-45CA-8C09-E3DEC5FF9391")>
Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements CStrategyManager._CStrategyManager, IStrategyManager

    Public Event BestStrategyChanged As BestStrategyChangedEventHandler
    Public Event StrategyAdded As StrategyAddedEventHandler
    Public Event StrategyRemoved As StrategyRemovedEventHandler

    Private mbBoostPriority As Boolean

    Private msProfilePath As String
    Private msProfileName As String

    Private moResultsMgr As CResultsMgr

    ''' <summary>
    ''' Key is the full path built as AppPath &amp; "\Strategies\" &amp; name &amp; ".ots".
    ''' StrategyLoaded, Strategy(name) and DeleteStrategy rebuild keys in that same form, so
    ''' AddStrategy paths must match it for lookups by name to succeed. Being a SortedList, index
    ''' order follows key order.
    ''' </summary>
    Private mcolStrategies As SortedList
    Private mcolPeriods As SortedList
    Private moVote As CBlockVoting
    Private moRanking As CBlockSystemRanking
    Private moStops As CBlockStops
    Private mdChangedBackTest As DateTime
    Private matSymbols() As tSymbol
    Private mnNumSymbols As Int32


    Private Const INI_ITEM_DATE_TEST_PERIOD As String = "Test Period Date"
    Private mbLoadingStrategies As Boolean

    Private mbExitOnReversingSignals As Boolean
    Private mbUseReinforcingSignals As Boolean

    Private msBadSystemNames As String
    Private mbValidateStrategySystemsCalled As Boolean

    WriteOnly Property ProfilePath() As String
        Set(ByVal Value As String)
            Dim sNativeStack As String = String.Empty
            Try
                ' The name is derived from the path, so both fields stay in step. For example,
                ' "C:\Profiles\Main.ini" gives msProfileName "Main".
                msProfilePath = Value
                msProfileName = System.IO.Path.GetFileNameWithoutExtension(Value)

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Set
    End Property


    Public Overrides Sub ResetCache()
        '------------------------------------------------
        'Purpose:   this is called on all the components right before we run a simulation so they can allocate cache.
        '------------------------------------------------
        Dim sNativeStack As String = String.Empty
        Try
            Dim oStrategy As CStrategyMain
            ' Forwards the cache reset to each loaded strategy first, then to the results manager
            ' when one exists.
            For Each oStrategy In mcolStrategies.Values
                oStrategy.ResetCache()
            Next

            ' moResultsMgr is Nothing after Reset, so this guard skips it until a new one is
            ' assigned.
            If Not moResultsMgr Is Nothing Then moResultsMgr.ResetCache()

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

   


    Sub Reset() Implements _CStrategyManager.Reset, IStrategyManager.Reset
        '------------------------------------------------
        'Purpose: reset all strategies
        ' modOTEngine.frmMainForm must call Initialize after doing this reset
        '------------------------------------------------
        Dim sNativeStack As String = String.Empty
        Try
            Dim oStrategy As IDisposable
            Dim oStrat As CStrategyMain

            ' Each strategy is disposed through its IDisposable interface before the collection is
            ' cleared, so nothing is left referenced but undisposed.
            For Each oStrat In mcolStrategies.Values
                oStrategy = oStrat
                oStrategy.Dispose()
            Next

            If Not moResultsMgr Is Nothing Then
                moResultsMgr.Dispose()
                ' Cleared to Nothing so later ResetCache or Reset calls skip the disposed manager.
                moResultsMgr = Nothing
            End If

            mcolStrategies.Clear()

            ' Setting the date back to MinValue marks the settings as never saved.
            mdSettingsDate = Date.MinValue

            ' Symbol array and count are reset together so the count stays equal to the array
            ' length (zero).
            matSymbols = New tSymbol() {}
            mnNumSymbols = 0

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Function AddStrategy(ByVal sPath As String) As CStrategyMain
        Dim sNativeStack As String = String.Empty
        Try
            ' Passes Nothing for both database connections and returns whatever the full overload
            ' returns, which is Nothing if it failed.
            AddStrategy = AddStrategy(sPath, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Function AddStrategy(ByVal sPath As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection) As CStrategyMain
        '------------------------------------------------
        'Purpose: add a new strategy "sPath"
        '  must run the Initialize function after this function is called
        '------------------------------------------------
        Dim sNativeStack As String = String.Empty
        Try
            ' The object is created before the duplicate check. On a duplicate it is never stored,
            ' and the method returns Nothing through the catch.
            Dim oStrategy As New CStrategyMain

            'don't add duplicates
            If mcolStrategies.Contains(sPath) Then _
                Throw New Exception("AddStrategy: duplicate strategy - " & sPath)

            ' The strategy is stored before InitStrategy runs. If initialization throws, the entry
            ' stays in the collection while the method returns Nothing.
            mcolStrategies.Add(sPath, oStrategy)

            'do common strategy block initialization
            InitStrategy(oStrategy, sPath, oDB, oADOConn)

            ' Raised only after a successful InitStrategy, so listeners get a strategy whose
            ' UniqueID has been set up.
            RaiseEvent StrategyAdded(oStrategy.UniqueID)

            AddStrategy = oStrategy
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Sub RemoveStrategy(ByVal sPath As String)
        Dim sNativeStack As String = String.Empty
        Try
            Dim sProjectID As String
            Dim oStrategy As CStrategyMain
            Dim oTemp As IDisposable

            If Not mcolStrategies.Contains(sPath) Then _
                Throw New Exception("RemoveStrategy called with invalid strategy: " & sPath)

            ' The UniqueID is read before Dispose, because it is needed afterwards to delete
            ' scripts and to raise StrategyRemoved.
            oStrategy = CType(mcolStrategies(sPath), CStrategyMain)
            sProjectID = oStrategy.UniqueID

            oTemp = oStrategy : oTemp.Dispose()

            mcolStrategies.Remove(sPath)

            ' Removes the private VBA scripts stored under this strategy's UniqueID.
            VTVBA80.CIDE.DeleteProjectScripts(enuVBACompileProject.kStrategyPrivate, sProjectID)

            ' Enable flags are keyed by bare name, so the path is reduced. For example,
            ' "C:\App\Strategies\Trend.ots" becomes "Trend".
            DisableStrategy(System.IO.Path.GetFileNameWithoutExtension(sPath))

		    ' Stamps the manager settings date with the current time after a removal.
		    StrategyManagerSettingsDate = Now

            ' Raised last, after disposal, removal and disabling, so handlers see the strategy
            ' already gone.
            RaiseEvent StrategyRemoved(sProjectID)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Sub DeleteStrategy(ByVal sStrategy As String)
        Dim sNativeStack As String = String.Empty
        Try
            Dim sStrategyPath As String


            ' Uses the same path form as the collection keys, so the StrategyLoaded check and
            ' RemoveStrategy target the same entry.
            sStrategyPath = modAppUtils.AppPath & "\Strategies\" & sStrategy & ".ots"

            If StrategyLoaded(sStrategy) Then RemoveStrategy(sStrategyPath)

            ' The time-frame section is removed whether or not the strategy was loaded. The
            ' "Strategies" enable flag is set False only through RemoveStrategy, when it was
            ' loaded.
            goProfileIni.DeleteSection("TimeFrameEnabled_" & sStrategy)

            ' Dir returns an empty string when the file is missing, so Kill runs only for an
            ' existing file.
            If Len(Dir(sStrategyPath)) Then Kill(sStrategyPath)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Function NumStrategies() As Integer Implements _CStrategyManager.NumStrategies, IStrategyManager.NumStrategies
        Dim sNativeStack As String = String.Empty
        Try
            NumStrategies = mcolStrategies.Count

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Function Strategy(ByVal nIndex As Integer) As String Implements _CStrategyManager.Strategy, IStrategyManager.Strategy
        Dim sNativeStack As String = String.Empty
        Try
            ' Index follows the SortedList key order, not the order of addition. An out-of-range
            ' index throws inside the Try and yields Nothing if the filter passes it.
            Strategy = CType(mcolStrategies.GetByIndex(nIndex), CStrategyMain).UniqueID

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Function Strategy(ByVal sStrategyName As String) As CStrategyMain
        Dim sNativeStack As String = String.Empty
        Try
            Dim sStrategyPath As String

            ' Builds the collection key from a bare name. An unknown name throws, and the caller
            ' gets Nothing.
            sStrategyPath = modAppUtils.AppPath & "\Strategies\" & sStrategyName & ".ots"

            If Not mcolStrategies.Contains(sStrategyPath) Then _
                Throw New Exception("Strategy called with invalid strategy: " & sStrategyPath)

            Strategy = CType(mcolStrategies(sStrategyPath), CStrategyMain)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Function IsMechanicalStrategy(ByVal sStrategyPath As String) As Boolean
        Dim sNativeStack As String = String.Empty
        Dim oIni As CIni
        Dim vStrategyInfo() As TypeStrategyRecord

        Dim bAutoTradeStrategy As Boolean, bNonOptimized As Boolean, bMechanicalStrategy As Boolean

        Try
            ' First pass: if the strategy file holds no classification info, GetStrategiesInfo is
            ' run so it is populated. The file is then opened again for a second read.
            oIni = New CIni(sStrategyPath, "Ini")
            'get info from strategy file if there
            If CStrategyMain.GetStrategyInfo(oIni, bAutoTradeStrategy, bNonOptimized, bMechanicalStrategy, False) = False Then
                'get available strategies info, sets goStrategyInfo
                GetStrategiesInfo(vStrategyInfo)
            End If
            oIni.Dispose()


            'look in strategy info object for classification info
            oIni = New CIni(sStrategyPath, "Ini")
            ' The second read fills the flags after any GetStrategiesInfo update. The returned
            ' value is the auto-trade flag, not bMechanicalStrategy.
            CStrategyMain.GetStrategyInfo(oIni, bAutoTradeStrategy, bNonOptimized, bMechanicalStrategy, False)
            oIni.Dispose()

            IsMechanicalStrategy = bAutoTradeStrategy

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Function IsNonOptimizedStrategy(ByVal sStrategyPath As String) As Boolean
        Dim sNativeStack As String = String.Empty
        Dim oIni As CIni
        Dim vStrategyInfo() As TypeStrategyRecord

        Dim bAutoTradeStrategy As Boolean, bNonOptimized As Boolean, bMechanicalStrategy As Boolean

        Try
            ' Same two-pass read as IsMechanicalStrategy. Here the result is the non-optimized
            ' flag.
            oIni = New CIni(sStrategyPath, "Ini")
            'get info from strategy file if there
            If CStrategyMain.GetStrategyInfo(oIni, bAutoTradeStrategy, bNonOptimized, bMechanicalStrategy, False) = False Then
                'get available strategies info, sets goStrategyInfo
                GetStrategiesInfo(vStrategyInfo)
            End If
            oIni.Dispose()

            'look in strategy info object for classification info
            oIni = New CIni(sStrategyPath, "Ini")
            CStrategyMain.GetStrategyInfo(oIni, bAutoTradeStrategy, bNonOptimized, bMechanicalStrategy, False)
            oIni.Dispose()

            IsNonOptimizedStrategy = bNonOptimized

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean _
        Implements _CStrategyManager.IsStrategyEnabled, IStrategyManager.IsStrategyEnabled
        Dim sNativeStack As String = String.Empty
        Try
            ' A strategy with no entry in the profile counts as disabled, since the default is
            ' False.
            IsStrategyEnabled = goProfileIni.LoadData("Strategies", sStrategy, False)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Sub EnableStrategy(ByVal sStrategy As String) Implements _CStrategyManager.EnableStrategy, IStrategyManager.EnableStrategy
        Dim sNativeStack As String = String.Empty
        Try
            goProfileIni.SaveData("Strategies", sStrategy, True)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Sub DisableStrategy(ByVal sStrategy As String) Implements _CStrategyManager.DisableStrategy, IStrategyManager.DisableStrategy
        Dim sNativeStack As String = String.Empty
        Try
            goProfileIni.SaveData("Strategies", sStrategy, False)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Sub DisableAllStrategies()
        Dim sNativeStack As String = String.Empty
        Try
            Dim oStrategy As CStrategyMain

            For Each oStrategy In mcolStrategies.Values
                ' Writes False for each loaded strategy only. Enable flags of strategies that are
                ' not loaded are left unchanged.
                goProfileIni.SaveData("Strategies", oStrategy.UniqueID, False)
            Next

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Sub EnableAnalysis(ByVal bEnable As Boolean)
        Dim sNativeStack As String = String.Empty
        Try
            goProfileIni.SaveData("Analysis", "Enabled", bEnable)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Function IsAnalysisEnabled() As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            ' Analysis is on by default: a missing entry reads as True.
            IsAnalysisEnabled = goProfileIni.LoadData("Analysis", "Enabled", True)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Function StrategyLoaded(ByVal sStrategy As String) As Boolean _
        Implements _CStrategyManager.StrategyLoaded, IStrategyManager.StrategyLoaded
        Dim sNativeStack As String = String.Empty
        Try
            ' Turns a bare name into the collection key. For example, "Trend" is checked as
            ' AppPath & "\Strategies\Trend.ots".
            StrategyLoaded = mcolStrategies.ContainsKey(modAppUtils.AppPath & "\Strategies\" & sStrategy & ".ots")

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Function GetStrategy(ByVal sPath As String) As CStrategyBlockBase
        Dim sNativeStack As String = String.Empty
        Try
            Dim oStrategy As CStrategyMain

            If Not mcolStrategies.Contains(sPath) Then _
                Throw New Exception("GetStrategy called with invalid strategy: " & sPath)

            ' Returned as the base type. A path that is not loaded throws, and Nothing is
            ' returned.
            oStrategy = CType(mcolStrategies(sPath), CStrategyMain)
            GetStrategy = oStrategy

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Function GetStrategyByUniqueId(ByVal sUniqueId As String) As CStrategyBlockBase _
        Implements _CStrategyManager.GetStrategyByUniqueId, IStrategyManager.GetStrategyByUniqueId
        '------------------------------------------------
        'Purpose: returns strategy object given the unique ID
        '------------------------------------------------
        Dim sNativeStack As String = String.Empty
        Try
            ' Linear scan over all strategies. The first one whose UniqueID compares equal
            ' (case-sensitive CompareTo) is returned, and Nothing is returned when none match.
            For Each oStrategy As CStrategyMain In mcolStrategies.Values
                ' Nothing entries are skipped so that reading UniqueID cannot fail on them.
                If Not oStrategy Is Nothing Then
                    If oStrategy.UniqueID.CompareTo(sUniqueId) = 0 Then Return oStrategy
                End If
            Next

            Return Nothing

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function


    Public Property BoostPriority() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                BoostPriority = mbBoostPriority
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get

        Set(ByVal bBoostPriority As Boolean)
            ' The setter only stores the flag. Nothing in this class applies it to process
            ' priority.
            mbBoostPriority = bBoostPriority
        End Set
    End Property

End Class
