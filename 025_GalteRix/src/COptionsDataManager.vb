' Keeps an in-memory cache of optionable records keyed by symbol text and fills it from local
' chain files, a symbols database, downloaded option chains and downloaded modeled history.
' Lookups read or seed the cache under a lock on the dictionary itself. Updates go through
' UpdateOptionableInternal, either synchronously behind moSemaphore or on thread-pool workers
' behind moThreadSemaphore, with duplicate background requests filtered by a key set. Fresh data
' are built into a separate COptionable and then merged into the cached instance by
' UpdateOptionableInCache, on moThreadSynch's thread when needed, which also writes the optionable
' flag to the database and saves the chain file. The update paths dereference the semaphores,
' moThreadSynch, the delegate and both collections, so these must be assigned before the first
' update and must not be released by Terminate while one runs.
Option Strict On
Option Explicit On

Imports System.IO
Imports VTBase80
Imports VTBase80.modMain
Imports VCheck.modLocalize
Imports VTUtility80.modUtilityMain
Imports VTUtility80.modOptionsUtils
Imports VTUtility80.modDBUtils
Imports VTBase80.modOTError


Partial Public Class COptionsDataManager
    Implements VTBase80.IOptionsDataManager

    ''' <summary>
    ''' Signature matches UpdateOptionableInCache, so that method can be handed to Control.Invoke
    ''' together with its five arguments.
    ''' </summary>
    Private Delegate Sub DelegateUpdateOptionable(ByVal tSymbol As TypeSymbol, ByVal oOptionable As COptionable, ByVal bChain As Boolean, ByVal bHistory As Boolean, ByVal bForceUpdate As Boolean)

    ''' <summary>
    ''' Cache keyed only by the symbol string, so country, exchange and type play no part in a
    ''' lookup; the dictionary object is also the lock taken around every cache access.
    ''' </summary>
    Private maoOptionData As Dictionary(Of String, COptionable)
    ''' <summary>
    ''' Set only while UpdateOptionable holds moSemaphore; background updates started by
    ''' BeginUpdateOptionable never change it.
    ''' </summary>
    Private mbBusy As Boolean
    ''' <summary>
    ''' Gate for UpdateOptionable, tested without waiting, so a caller that cannot take it at once
    ''' gets False instead of blocking.
    ''' </summary>
    Private moSemaphore As Threading.Semaphore
    ''' <summary>
    ''' Gate for background updates; each worker waits at most 30 seconds for it before failing its
    ''' request.
    ''' </summary>
    Private moThreadSemaphore As Threading.Semaphore
    Private moDbVersionPrevVolume As Version
    ''' <summary>
    ''' Minimum database version that has the UnderlyingSymbols data; below it the optionable flag
    ''' is neither read nor written.
    ''' </summary>
    Private moDbVersionUnderlying As Version
    ''' <summary>
    ''' Minimum version checked by Initialize; a lower version is only logged.
    ''' </summary>
    Private moDbVersionRequired As Version
    ''' <summary>
    ''' Control whose thread owns cache merges; InvokeRequired on it decides whether
    ''' UpdateOptionableInternal marshals the merge.
    ''' </summary>
    Private moThreadSynch As Windows.Forms.UserControl
    ''' <summary>
    ''' Delegate instance passed to moThreadSynch.Invoke; it must point at UpdateOptionableInCache.
    ''' </summary>
    Private moUpdateOptionableInCache As DelegateUpdateOptionable
    ''' <summary>
    ''' Keys built by Key for background requests in flight; the set is also its own lock object.
    ''' </summary>
    Private moQueuedRequests As HashSet(Of String)

    ''' <summary>
    ''' Verifies authorization and that the required symbols database is installed at the required
    ''' version, logging a message when it is not; nothing is assigned here, so every outcome leaves
    ''' the object unchanged and sDatabasePath is not consulted.
    ''' </summary>
    Public Sub Initialize(ByVal sDatabasePath As String)
        Const sPROC As String = "COptionDataManager.Initialize"
        Dim sNativeStack As String = String.Empty

        Try

            ' Without a security object there is nothing to check, so the method returns quietly.
            If goSecurity Is Nothing Then Exit Sub
            If Not (goSecurity.AuthorizedOptionsModule Or goSecurity.AuthorizedOptionsModule2) Then Exit Sub

            If goDBCD Is Nothing Then Exit Sub

            ' Authorization for the V2 module takes precedence, so only the V2 database is checked
            ' when both modules are authorized.
            If goSecurity.AuthorizedOptionsModule2 Then
                Dim oDb As CClientDatabase = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeOptionableV2)
                If oDb Is Nothing Then
                    modOTError.Log("Optionable V2 database not installed")
                    Exit Sub
                ElseIf oDb.DatabaseVersion < moDbVersionRequired Then
                    modOTError.Log("Incorrent version for Optionable V2 database: installed={0}, required={1}", oDb.DatabaseVersion.ToString, moDbVersionRequired.ToString)
                    Exit Sub
                End If
            Else
                'options
                Dim oDb As CClientDatabase = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeOptions)
                If oDb Is Nothing Then
                    modOTError.Log("Options database not installed")
                ElseIf oDb.DatabaseVersion < moDbVersionRequired Then
                    modOTError.Log("Incorrent version for options database: installed={0}, required={1}", oDb.DatabaseVersion.ToString, moDbVersionRequired.ToString)
                End If
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            ' Only exceptions accepted by FilterNativeException reach this handler; they are
            ' logged with sNativeStack appended, and the same pattern closes each public member
            ' below.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Disposes the synchronization control and clears the field; an update that later reaches
    ''' moThreadSynch.InvokeRequired would then hit Nothing, so Terminate must follow the last
    ''' update.
    ''' </summary>
    Public Sub Terminate()
        Const sPROC As String = "COptionDataManager.Terminate"
        Dim sNativeStack As String = String.Empty

        Try

            If moThreadSynch IsNot Nothing Then
                moThreadSynch.Dispose()
                moThreadSynch = Nothing
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' gets a value indicating dbmngr is busy updating optionable data
    ''' </summary>
    Public ReadOnly Property Busy() As Boolean Implements VTBase80.IOptionsDataManager.Busy
        Get
            Const sPROC As String = "COptionDataManager.Busy.Get"
            Dim sNativeStack As String = String.Empty
            Dim bRet As Boolean

            Try

                ' A plain field read with no lock, reporting only the synchronous update path.
                bRet = mbBusy

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' gets data associated with the specified optionable
    ''' </summary>
    Public Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As VTBase80.IOptionable Implements VTBase80.IOptionsDataManager.LoadOptionable
        ' Returns the cached optionable for the symbol, or builds one from the symbols database,
        ' the saved chain info file and stored history, then caches it. On a caught exception the
        ' function falls through and returns Nothing.
        Const sPROC As String = "COptionDataManager.LoadOptionable"
        Dim sNativeStack As String = String.Empty
        Dim oRet As COptionable = Nothing
        Dim oTS As TypeSymbol = Nothing

        Try

            ' Unauthorized callers get Nothing rather than an empty optionable.
            If Not (goSecurity.AuthorizedOptionsModule OrElse goSecurity.AuthorizedOptionsModule2) Then
                Return Nothing
            End If

            If goDBCD Is Nothing Then Return Nothing

            Dim oDB As CClientDatabase

            'check for chain in cache
            SyncLock maoOptionData
                ' A hit is returned as is, even if it was cached under a different country or
                ' exchange.
                If maoOptionData.TryGetValue(sSymbol, oRet) Then
                    Return oRet
                End If
            End SyncLock

            'read optionable information if exists (meta, not optionable data such as chains, rates and ivcs)
            oRet = New COptionable(sSymbol, sCountry, sExchange)

            ' Prefers the US V2 database when it exists and is new enough; otherwise falls back to
            ' the per-country options database, the only choice without V2 authorization.
            If goSecurity.AuthorizedOptionsModule2 Then
                oDB = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeOptionableV2)
                If oDB Is Nothing OrElse oDB.DatabaseVersion < moDbVersionUnderlying Then
                    oDB = goDBCD.GetSymbolsDatabase(sCountry, enuSymbolType.enuSymbolTypeOptions)
                End If
            Else
                oDB = goDBCD.GetSymbolsDatabase(sCountry, enuSymbolType.enuSymbolTypeOptions)
            End If
            ' SupportsOptions is taken from the database only when its version reaches
            ' moDbVersionUnderlying; otherwise it keeps the value COptionable starts with.
            If oDB IsNot Nothing AndAlso oDB.DatabaseVersion >= moDbVersionUnderlying Then _
                oRet.SupportsOptions = IsOptionableSymbol(oDB, sSymbol, sCountry, sExchange, nSymbolType)

            ' IIf returns Object, so DirectCast is needed under Option Strict to turn the chosen
            ' enum back into enuSymbolType.
            oTS = New TypeSymbol(sSymbol, sCountry, sExchange, DirectCast(IIf(goSecurity.AuthorizedOptionsModule2, enuSymbolType.enuSymbolTypeOptionableV2, enuSymbolType.enuSymbolTypeOptionable), enuSymbolType))
            ' Loading happens outside the cache lock, so two threads may both build an optionable
            ' for the same symbol; the recheck below resolves that.
            LoadOptionableChain(oRet, oTS)
            LoadOptionableHistory(oRet)

            ' A symbol not flagged in the database still counts as optionable when a chain was
            ' loaded or any history exists, i.e. HistoryStartDate is not Date.MinValue.
            If Not oRet.SupportsOptions Then oRet.SupportsOptions = oRet.HasChain OrElse oRet.HistoryStartDate <> Date.MinValue

            'add to cache
            SyncLock maoOptionData
                Dim oCached As COptionable = Nothing
                ' If another thread cached the symbol meanwhile, its instance wins and this one is
                ' discarded, so every caller shares one object per symbol.
                If maoOptionData.TryGetValue(sSymbol, oCached) Then
                    oRet = oCached
                Else
                    maoOptionData.Add(sSymbol, oRet)
                End If
            End SyncLock

            'return success
            Return oRet

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Loads optionable data including option contracts and synchroniously updates optionable cache
    ''' </summary>
    ''' <remarks>this function is thread safe</remarks>
    Public Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean Implements VTBase80.IOptionsDataManager.UpdateOptionable
        ' Runs one update on the caller's thread, returning False without waiting if another
        ' synchronous update holds the semaphore.
        Const sPROC As String = "COptionDataManager.UpdateOptionable"
        Dim sNativeStack As String = String.Empty

        Try

            ' WaitOne(0, True) tests the semaphore without blocking; the True argument exits the
            ' synchronization context for the wait.
            If Not moSemaphore.WaitOne(0, True) Then Return False

            ' Busy is raised only after the semaphore is held, and the Finally below clears it and
            ' releases the semaphore even if the update throws.
            mbBusy = True
            Try

                Return UpdateOptionableInternal(sSymbol, sCountry, sExchange, nSymbolType, bChain, bModeledData, bForce)

            Finally
                moSemaphore.Release()
                mbBusy = False
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Returns the cached optionable or caches an empty placeholder, so a caller holds the same
    ''' instance that later updates merge into.
    ''' </summary>
    Friend Function GetOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As VTBase80.IOptionable
        If Not (goSecurity.AuthorizedOptionsModule OrElse goSecurity.AuthorizedOptionsModule2) Then Return Nothing

        If goDBCD Is Nothing Then Return Nothing

        'check for chain in cache
        Dim oRet As COptionable = Nothing
        SyncLock maoOptionData
            If Not maoOptionData.TryGetValue(sSymbol, oRet) Then
                oRet = New COptionable(sSymbol, sCountry, sExchange)
                maoOptionData.Add(sSymbol, oRet)
            End If
            Return oRet
        End SyncLock
    End Function

    ''' <summary>
    ''' Throttles, downloads the chain and modeled history into a fresh COptionable outside the
    ''' cache lock, then merges it into the cache; False only when unauthorized or the chain
    ''' download returns Nothing.
    ''' </summary>
    Private Function UpdateOptionableInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean
        If Not (goSecurity.AuthorizedOptionsModule OrElse goSecurity.AuthorizedOptionsModule2) Then Return False

        Dim bForceUpdate As Boolean
        Dim dStartDate As Date

        'check if update is needed (is data missing last update was a busy day and busy period is over)
        SyncLock maoOptionData
            'check for chain in cache
            Dim oCachedOptionable As COptionable = Nothing
            ' For an uncached symbol dStartDate keeps its default and bForceUpdate stays False, so
            ' a full chain is requested and simply added.
            If maoOptionData.TryGetValue(sSymbol, oCachedOptionable) Then
                'get update interval, if day switched update all data
                If Now.DayOfYear = oCachedOptionable.LastUpdated.DayOfYear Then
                    'if the interval is not over yet stop update
                    If Not bForce Then
                        ' Example: interval 60, last update 10:00:00, now 10:00:45 gives 45 < 60,
                        ' so True is returned with no download; bForce skips this test.
                        If Now.Subtract(oCachedOptionable.LastUpdated).TotalSeconds < goGlobals.OptionChainUpdateInterval Then
                            Return True
                        End If
                    End If
                    'set start date because update is needed and day is not new
                    dStartDate = oCachedOptionable.MostRecentQuoteTime
                Else
                    'day switch detected - force update
                    bForceUpdate = True
                End If
            End If
        End SyncLock

        ' The new data go into a separate object so downloads never run while the cache lock is
        ' held.
        Dim oOptionable As New COptionable(sSymbol, sCountry, sExchange)
        Dim tSymbol As New TypeSymbol(sSymbol, sCountry, sExchange, DirectCast(IIf(goSecurity.AuthorizedOptionsModule2, enuSymbolType.enuSymbolTypeOptionableV2, enuSymbolType.enuSymbolTypeOptionable), enuSymbolType))
        If bChain Then
            ' dStartDate limits the request to quotes after the cached MostRecentQuoteTime, and
            ' that field of the new object is then set from dStartDate for the next throttled
            ' call.
            Dim oChain As IList(Of IOptionContract) = goOmniDataDownload.DownloadOptionChain(sSymbol, sCountry, sExchange, tSymbol.nType, Now.Date, dStartDate)
            If oChain Is Nothing Then Return False

            ' Each element is cast to COptionContract by For Each, so another IOptionContract
            ' implementation would throw; contract types are recomputed from expiration and
            ' invalid contracts are dropped.
            For Each nOptionContract As COptionContract In oChain
                nOptionContract.Contract.Type = DetermineOptionType(nOptionContract.Contract.ExpirationDate)
                If oOptionable.IsValidOption(nOptionContract.Contract) Then
                    oOptionable.AddContract(nOptionContract)
                End If
            Next

            oOptionable.MostRecentQuoteTime = dStartDate
        End If

        If bModeledData Then
            ' A failed history download clears bModeledData, so the merge does not copy empty
            ' history over the cached history.
            If Not DownloadOptionableHistory(tSymbol) Then
                bModeledData = False
            Else
                LoadOptionableHistory(oOptionable)
            End If
        End If

        'update control class must call this code through invoke in order to sync with current thread
        If moThreadSynch.InvokeRequired Then
            moThreadSynch.Invoke(moUpdateOptionableInCache, tSymbol, oOptionable, bChain, bModeledData, bForceUpdate)
            Windows.Forms.Application.DoEvents()
        Else
            UpdateOptionableInCache(tSymbol, oOptionable, bChain, bModeledData, bForceUpdate)
        End If

        ' True even when the history part failed; only a missing chain is reported as failure.
        Return True
    End Function

    ''' <summary>
    ''' Merges freshly downloaded data into the cached instance so references already handed out
    ''' stay valid, then records the optionable flag and saves the chain file when a chain was
    ''' downloaded.
    ''' </summary>
    Private Sub UpdateOptionableInCache(ByVal tSymbol As TypeSymbol, ByVal oOptionable As COptionable, ByVal bChain As Boolean, ByVal bHistory As Boolean, ByVal bForceUpdate As Boolean)
        'update data
        Dim oCachedOptionable As COptionable = Nothing
        SyncLock maoOptionData
            If maoOptionData.TryGetValue(oOptionable.Symbol, oCachedOptionable) Then
                'update chain if requested
                If bChain Then
                    ' A day switch clears the old chain first, so contracts missing from today's
                    ' download do not survive; otherwise contracts are merged one at a time via
                    ' UpdateContract.
                    If bForceUpdate Then
                        oCachedOptionable.ClearChain()
                    End If
                    ' Both the Chain(True) and the Chain(False) lists are merged.
                    For Each oContract As IOptionContract In oOptionable.Chain(True)
                        oCachedOptionable.UpdateContract(oContract)
                    Next
                    For Each oContract As IOptionContract In oOptionable.Chain(False)
                        oCachedOptionable.UpdateContract(oContract)
                    Next
                End If

                'copy history to cached optionable
                If bHistory Then
                    oOptionable.CopyHistoryTo(oCachedOptionable)
                End If
            Else
                'add new optionable
                maoOptionData.Add(oOptionable.Symbol, oOptionable)
                oCachedOptionable = oOptionable
            End If

            ' LastUpdated, which drives the throttle, is stamped only for chain updates, and
            ' SupportsOptions is overwritten by HasChain, so an empty chain marks the symbol as
            ' not optionable.
            If bChain Then
                'update supports options flag
                oCachedOptionable.LastUpdated = Now
                oCachedOptionable.SupportsOptions = oCachedOptionable.HasChain
            End If
        End SyncLock

        'update options availability flag
        If bChain Then
            ' Database selection mirrors LoadOptionable; the flag write and file save run after
            ' the cache lock is released.
            Dim oDB As CClientDatabase

            If goSecurity.AuthorizedOptionsModule2 Then
                oDB = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeOptionableV2)
                If oDB Is Nothing OrElse oDB.DatabaseVersion < moDbVersionUnderlying Then
                    oDB = goDBCD.GetSymbolsDatabase(tSymbol.sCountry, enuSymbolType.enuSymbolTypeOptions)
                End If
            Else
                oDB = goDBCD.GetSymbolsDatabase(tSymbol.sCountry, enuSymbolType.enuSymbolTypeOptions)
            End If
            If oDB IsNot Nothing AndAlso oDB.DatabaseVersion >= moDbVersionUnderlying Then _
                UpdateOptionableFlag(oDB, tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, oCachedOptionable.SupportsOptions)

            'save chain data
            SaveOptionableChain(oCachedOptionable, tSymbol)
        End If
    End Sub

    Public Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date Implements VTBase80.IOptionsDataManager.OptionableLastUpdated
        ' Returns the cached LastUpdated, or Date.MinValue when the symbol is not cached.
        Const sPROC As String = "COptionDataManager.OptionableLastUpdated"
        Dim sNativeStack As String = String.Empty

        Try

            SyncLock maoOptionData
                'check for chain in cache
                Dim oCachedOptionable As COptionable = Nothing
                If maoOptionData.TryGetValue(sSymbol, oCachedOptionable) Then
                    Return oCachedOptionable.LastUpdated
                End If
                Return Date.MinValue
            End SyncLock

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Loads optionable data including option contracts and updates optionable cache
    ''' </summary>
    ''' <remarks>this function is thread safe</remarks>
    Public Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As System.AsyncCallback) As System.IAsyncResult Implements VTBase80.IOptionsDataManager.BeginUpdateOptionable
        ' Queues an update on the thread pool and returns a CNSAsyncResult; Nothing is returned
        ' when unauthorized or when the same request is already queued, and EndUpdateOptionable
        ' cannot take Nothing.
        Const sPROC As String = "COptionDataManager.BeginUpdateOptionable"
        Dim sNativeStack As String = String.Empty

        Try

            If Not (goSecurity.AuthorizedOptionsModule OrElse goSecurity.AuthorizedOptionsModule2) Then Return Nothing

            'create key and check if request is already running
            Dim sKey As String
            SyncLock moQueuedRequests
                ' Unlike the cache key this includes country, exchange and type, e.g. "IBM", "US",
                ' "NYSE" and a type value of 5 give "IBM;US;NYSE;5".
                sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)
                If moQueuedRequests.Contains(sKey) Then
                    Return Nothing
                Else
                    moQueuedRequests.Add(sKey)
                End If
            End SyncLock

            'create user request
            Dim oAsyncResult As New CNSAsyncResult(oState, oCallback)
            ' The order must match the indexes unpacked in UpdateOptionableThread; the final True
            ' forces the update, so background requests always skip the interval throttle.
            Dim oParams As Object() = New Object() {oAsyncResult, sSymbol, sCountry, sExchange, nSymbolType, bChain, bModeledData, True}

            'start processing
            Threading.ThreadPool.QueueUserWorkItem(AddressOf UpdateOptionableThread, oParams)

            'return async handle
            Return oAsyncResult

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

    Public Sub EndUpdateOptionable(ByVal oResult As System.IAsyncResult) Implements VTBase80.IOptionsDataManager.EndUpdateOptionable
        ' Blocks until the worker signals completion; an error recorded in the result's Exception
        ' property is not rethrown here.
        Const sPROC As String = "COptionDataManager.EndUpdateOptionable"
        Dim sNativeStack As String = String.Empty

        Try

            If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    Private Sub UpdateOptionableThread(ByVal oState As Object)
        ' Unpacks the parameter array by position in the order built by BeginUpdateOptionable.
        Dim oParams As Object() = CType(oState, Object())
        Dim oAsyncResult As CNSAsyncResult = CType(oParams(0), CNSAsyncResult)
        Dim sSymbol As String = DirectCast(oParams(1), String)
        Dim sCountry As String = DirectCast(oParams(2), String)
        Dim sExchange As String = DirectCast(oParams(3), String)
        Dim nSymbolType As enuSymbolType = DirectCast(oParams(4), enuSymbolType)
        Dim bChain As Boolean = DirectCast(oParams(5), Boolean)
        Dim bHistory As Boolean = DirectCast(oParams(6), Boolean)
        Dim bForce As Boolean = DirectCast(oParams(7), Boolean)

        Try
            'wait until other downloads from different thread are completed
            If Not moThreadSemaphore.WaitOne(30000, True) Then Throw New ApplicationException(sSymbol & ": failed to update the optionable data: Timeout.")

            Try

                ' A False result is turned into an exception so the caller can tell failure from
                ' success through the result.
                If Not UpdateOptionableInternal(sSymbol, sCountry, sExchange, nSymbolType, bChain, bHistory, bForce) Then Throw New ApplicationException(sSymbol & ": failed to update the optionable data. Unknown error.")

            Finally
                moThreadSemaphore.Release()
            End Try

        Catch ex As Exception
            ' Every failure, including the timeout, is stored in the result, so nothing escapes
            ' the worker thread.
            oAsyncResult.Exception = ex
        End Try

        'remove from the queue
        Dim sKey As String
        ' The key is removed on success and failure alike, so the same request can be queued again
        ' afterwards.
        SyncLock moQueuedRequests
            sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)
            If moQueuedRequests.Contains(sKey) Then moQueuedRequests.Remove(sKey)
        End SyncLock

        'finish wait handle and invoke callback
        oAsyncResult.SignalCompletion()
        oAsyncResult.InvokeCallback()
    End Sub

    ''' <summary>
    ''' sorts optionable chain based on current stock price and distance to that price
    ''' </summary>
    Public Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean) Implements VTBase80.IOptionsDataManager.Sort
        ' Sorts the cached chain under the cache lock; a symbol that is not cached is ignored.
        Const sPROC As String = "COptionDataManager.Sort"
        Dim sNativeStack As String = String.Empty

        Try

            'sort chain
            SyncLock maoOptionData
                Dim oCachedOptionable As COptionable = Nothing
                If maoOptionData.TryGetValue(sSymbol, oCachedOptionable) Then
                    oCachedOptionable.Sort(fStock, oComparer, bForceSort)
                End If
            End SyncLock

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' downloads missing historical information for all available optionables
    ''' </summary>
    Public Function UpdateOptionsData(ByVal hWndParent As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean Implements VTBase80.IOptionsDataManager.UpdateOptionsData
        ' Downloads modeled history for all optionables in one batch, then reloads history into
        ' every cached optionable; the result is the batch download's result.
        Const sPROC As String = "COptionDataManager.UpdateOptionsData"
        ' VB Static locals keep their values between calls: the first blocks re-entry, the second
        ' records a completed run so a later unforced call returns False.
        Static mbSTUpdateOptionsData As Boolean
        Static mbSTDone As Boolean
        Dim sNativeStack As String = String.Empty

        Try

            'reentrancy check
            If mbSTUpdateOptionsData Then Return False
            mbSTUpdateOptionsData = True

            Try

                'check security
                If Not (goSecurity.AuthorizedOptionsModule Or goSecurity.AuthorizedOptionsModule2) Then Return False

                'check if already updated (allow updating twice if forced)
                If mbSTDone And Not bForce Then Return False

                'retrieve highly volatile optionables
                Dim aeTypes(0) As enuSymbolType
                ' Single-element arrays because DownloadBatch takes arrays; abListed and abNYSE
                ' keep their default False values.
                Dim abListed(0) As Boolean
                Dim abNYSE(0) As Boolean
                If goSecurity.AuthorizedOptionsModule2 Then
                    aeTypes(0) = enuSymbolType.enuSymbolTypeOptionableV2
                Else
                    aeTypes(0) = enuSymbolType.enuSymbolTypeOptionable
                End If
                'check for server files
                If Not goGlobals.goLSNSData.IsInstalled(aeTypes(0), False) Then
                    ' Exit Function returns the default False, and the Finally below still resets
                    ' the cancel flag and the re-entry guard.
                    Exit Function
                End If

                goProcess.ProcessIsCancelable = True
                goProcess.ProcessMajor = TL("Downloading options modeled data...")

                'request signal watch file before the update
                goSignalWatch.GetWebINIFile(True)

                'download highly volatile optionables
                Dim bRet As Boolean = goGlobals.goOmniDataBatchDownload.DownloadBatch(hWndParent, Not bShowProgress, aeTypes, 1, True, abListed, abNYSE)

                'reload full history
                goProcess.ProcessMajor = TL("Reloading cached data...")
                ' Reloading refreshes history on objects callers already hold, since cache entries
                ' are never replaced here.
                ReloadHistory()

                'end progress
                goProcess.ProcessMajor = TL("Options modeled data update done.")

                'set update flag
                mbSTDone = True

                Return bRet

            Finally
                ' Runs on every exit path, including the early Returns above.
                goProcess.ProcessIsCancelable = False
                mbSTUpdateOptionsData = False
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

#Region " Data Update Functions "

    ''' <summary>
    ''' Returns False when the symbol's history directory does not exist; otherwise loads the chain
    ''' info file into the optionable and returns True.
    ''' </summary>
    Private Function LoadOptionableChain(ByVal oOptionable As COptionable, ByVal tSymbol As TypeSymbol) As Boolean
        If Not (goSecurity.AuthorizedOptionsModule OrElse goSecurity.AuthorizedOptionsModule2) Then Return False

        If goDBUpdates Is Nothing Then Return False

        'exit if chain path doesn't exist
        Dim sPath As String = goDBUpdates.GetHistoryPath(tSymbol)
        If Not Directory.Exists(sPath) Then Return False

        'load from chain info file
        oOptionable.Load(goDBUpdates.GetInfoFileName(tSymbol))
        Return True
    End Function

    ''' <summary>
    ''' Creates the history directory when missing so the info file can be written, then saves the
    ''' optionable into it.
    ''' </summary>
    Private Function SaveOptionableChain(ByVal oOptionable As COptionable, ByVal tSymbol As TypeSymbol) As Boolean
        If Not (goSecurity.AuthorizedOptionsModule OrElse goSecurity.AuthorizedOptionsModule2) Then Return False

        If goDBUpdates Is Nothing Then Return False

        'create chain path if does not exist
        Dim sPath As String = goDBUpdates.GetHistoryPath(tSymbol)
        If Not Directory.Exists(sPath) Then
            Directory.CreateDirectory(sPath)
        End If

        'save to history info file
        oOptionable.Save(goDBUpdates.GetInfoFileName(tSymbol))
        Return True
    End Function

#End Region

#Region " Private "

    ''' <summary>
    ''' Rebuilds an optionable's history from all stored bars, always using the V2 type for the
    ''' lookup, and copies each bar field by field between BeginAddHistory and EndAddHistory.
    ''' </summary>
    Friend Shared Function LoadOptionableHistory(ByVal oOptionable As COptionable) As Boolean
        'get the complete history
        Dim atData() As TypeBar = Nothing
        Dim nBars As Integer

        Dim tSymbol As New TypeSymbol(oOptionable.Symbol, oOptionable.Country, oOptionable.Exchange, enuSymbolType.enuSymbolTypeOptionableV2)

        ' Date.MaxValue with Integer.MaxValue bars asks for the complete history; on failure
        ' nothing is added and False is returned.
        If Not LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, atData, nBars) Then Return False

        oOptionable.BeginAddHistory()

        Dim nBar As Integer
        Dim oParams As TypeOptionableHistoryRecord
        ' The mapping here is the inverse of the one in DownloadOptionableHistory; the two must
        ' change together.
        For nBar = 0 To nBars - 1
            oParams.Date = atData(nBar).dDate
            oParams.fInterestRate = atData(nBar).tQuote.fIR

            oParams.tParamsCalls.IVA = atData(nBar).tQuote.tIVCalls.fIVA
            oParams.tParamsCalls.IVB = atData(nBar).tQuote.tIVCalls.fIVB
            oParams.tParamsCalls.IVC = atData(nBar).tQuote.tIVCalls.fIVC
            oParams.tParamsCalls.IVD = atData(nBar).tQuote.tIVCalls.fIVD
            oParams.tParamsCalls.IVE = atData(nBar).tQuote.tIVCalls.fIVE
            oParams.tParamsCalls.IVAvg = atData(nBar).tQuote.tIVCalls.fIVAvg
            oParams.tParamsCalls.VolSum = atData(nBar).tQuote.tIVCalls.fVolSum
            oParams.tParamsCalls.OISum = atData(nBar).tQuote.tIVCalls.fOISum

            oParams.tParamsPuts.IVA = atData(nBar).tQuote.tIVPuts.fIVA
            oParams.tParamsPuts.IVB = atData(nBar).tQuote.tIVPuts.fIVB
            oParams.tParamsPuts.IVC = atData(nBar).tQuote.tIVPuts.fIVC
            oParams.tParamsPuts.IVD = atData(nBar).tQuote.tIVPuts.fIVD
            oParams.tParamsPuts.IVE = atData(nBar).tQuote.tIVPuts.fIVE
            oParams.tParamsPuts.IVAvg = atData(nBar).tQuote.tIVPuts.fIVAvg
            oParams.tParamsPuts.VolSum = atData(nBar).tQuote.tIVPuts.fVolSum
            oParams.tParamsPuts.OISum = atData(nBar).tQuote.tIVPuts.fOISum

            oOptionable.AddHistoryRecord(oParams)
        Next

        oOptionable.EndAddHistory()

        Return True
    End Function

    ''' <summary>
    ''' Downloads modeled history newer than the latest stored bar, converts it to TypeBar records,
    ''' stores it and refreshes the bar caches; False when the end date cannot be found or the
    ''' download fails.
    ''' </summary>
    Private Function DownloadOptionableHistory(ByVal tSymbol As TypeSymbol) As Boolean
        Dim atNewData() As TypeBar, aoNewData() As TypeOptionableHistoryRecord = Nothing
        Dim nNewBars As Integer, nBar As Integer
        Dim bSymbolCached As Boolean

        'get the latest date
        Dim dLatestDate As Date
        ' With no history in either store, 1/1/1900 is used as the start, and the same value later
        ' selects SaveNewHistory over UpdateHistory.
        If Not goDBCD.HistoryExists(tSymbol) AndAlso Not goDBUpdates.HistoryExists(tSymbol) Then
            dLatestDate = #1/1/1900#
        Else
            If Not DetermineSymbolEndDate(tSymbol, dLatestDate, bSymbolCached) Then Return False
        End If

        'download
        If Not goOmniDataDownload.DownloadOptionableHistory(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, dLatestDate, Now, nNewBars, aoNewData) Then Return False

        'convert data to common record type for storing
        ReDim atNewData(nNewBars - 1)
        For nBar = 0 To nNewBars - 1
            atNewData(nBar).dDate = aoNewData(nBar).Date
            atNewData(nBar).tQuote.fIR = aoNewData(nBar).fInterestRate

            atNewData(nBar).tQuote.tIVCalls.fIVA = aoNewData(nBar).tParamsCalls.IVA
            atNewData(nBar).tQuote.tIVCalls.fIVB = aoNewData(nBar).tParamsCalls.IVB
            atNewData(nBar).tQuote.tIVCalls.fIVC = aoNewData(nBar).tParamsCalls.IVC
            atNewData(nBar).tQuote.tIVCalls.fIVD = aoNewData(nBar).tParamsCalls.IVD
            atNewData(nBar).tQuote.tIVCalls.fIVE = aoNewData(nBar).tParamsCalls.IVE
            atNewData(nBar).tQuote.tIVCalls.fIVAvg = aoNewData(nBar).tParamsCalls.IVAvg
            atNewData(nBar).tQuote.tIVCalls.fVolSum = aoNewData(nBar).tParamsCalls.VolSum
            atNewData(nBar).tQuote.tIVCalls.fOISum = aoNewData(nBar).tParamsCalls.OISum

            atNewData(nBar).tQuote.tIVPuts.fIVA = aoNewData(nBar).tParamsPuts.IVA
            atNewData(nBar).tQuote.tIVPuts.fIVB = aoNewData(nBar).tParamsPuts.IVB
            atNewData(nBar).tQuote.tIVPuts.fIVC = aoNewData(nBar).tParamsPuts.IVC
            atNewData(nBar).tQuote.tIVPuts.fIVD = aoNewData(nBar).tParamsPuts.IVD
            atNewData(nBar).tQuote.tIVPuts.fIVE = aoNewData(nBar).tParamsPuts.IVE
            atNewData(nBar).tQuote.tIVPuts.fIVAvg = aoNewData(nBar).tParamsPuts.IVAvg
            atNewData(nBar).tQuote.tIVPuts.fVolSum = aoNewData(nBar).tParamsPuts.VolSum
            atNewData(nBar).tQuote.tIVPuts.fOISum = aoNewData(nBar).tParamsPuts.OISum
        Next

        'save the data
        If dLatestDate = #1/1/1900# Then
            SaveNewHistory(tSymbol, atNewData, nNewBars, False)
        Else
            'add new history data
            goDBUpdates.UpdateHistory(tSymbol, atNewData, nNewBars, False)
        End If

        'update cache if cached
        UpdateCachedQuotes(tSymbol, atNewData, nNewBars)
        UpdateCachedCorrections(tSymbol, False, atNewData, nNewBars)

        'delete any existing file requests
        goDBCD.DeleteFileRequest(tSymbol)

        Return True
    End Function

    ''' <summary>
    ''' Holds the cache lock for the whole loop, so every other cache access waits while each
    ''' optionable's history is read.
    ''' </summary>
    Private Sub ReloadHistory()
        SyncLock maoOptionData
            'reload full history cache
            For Each oOptionable As COptionable In maoOptionData.Values
                LoadOptionableHistory(oOptionable)
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Finds the date of the latest stored bar, searching the bar cache, then the updates store,
    ''' then the main store; Date.MinValue when none has data.
    ''' </summary>
    Private Function DetermineSymbolEndDate(ByRef tSymbol As TypeSymbol, ByRef dEndDate As Date, ByRef bSymbolCached As Boolean) As Boolean
        Dim atCachedData() As TypeBar = Nothing, nCachedBars As Integer

        bSymbolCached = False

        'get last history record date
        If LoadCachedHistory(tSymbol, Date.MaxValue, 1, atCachedData, nCachedBars) Then
            ' The last loaded element is taken as the latest bar.
            dEndDate = atCachedData(nCachedBars - 1).dDate
            bSymbolCached = True
        Else
            Try
                If goDBUpdates.LoadHistory(tSymbol, Date.MaxValue, 1, atCachedData, nCachedBars) Then      'unsorted
                    ' The updates store returns bars unsorted, so Array.Sort relies on TypeBar's
                    ' default ordering to put the latest bar last.
                    Array.Sort(atCachedData)    'sorted
                    dEndDate = atCachedData(nCachedBars - 1).dDate
                ElseIf goDBCD.LoadHistory(tSymbol, Date.MaxValue, 1, atCachedData, nCachedBars) Then      'already sorted
                    dEndDate = atCachedData(nCachedBars - 1).dDate
                Else
                    dEndDate = Date.MinValue
                End If

            Catch ex As Exception
                Dim sFileName As String = goDBUpdates.GetHistoryFileName(tSymbol)
                ' A decoding failure in either store is reported with the updates store's file
                ' name, and False stops the download.
                goDBCD.HandleDecodingException("CBatchDownload.DownloadSymbol", ex, tSymbol.sCountry, tSymbol.nType, sFileName, enuFileType.enuHistory)
                Return False

            End Try
        End If
        Return True
    End Function

#End Region

#Region "COptionable Version Management -"

    ''' <summary>
    ''' True only when UnderlyingSymbols has a row for the symbol with Optionable set; matching is
    ''' by symbol alone, and no row or a null value gives False.
    ''' </summary>
    Private Function IsOptionableSymbol(ByVal oDB As CClientDatabase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Dim sSQL As String
        Dim oValue As Object

        'our supported symbol info for options is going to be stored in
        '   UnderlyingSymbols table
        sSQL = String.Format("SELECT [Symbol] FROM [UnderlyingSymbols] WHERE [Symbol] = '{0}' AND [Optionable] = True", SQLFixup(sSymbol))
        oValue = oDB.ExecuteScalar(sSQL)
        If oValue Is Nothing OrElse IsDBNull(oValue) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Keeps UnderlyingSymbols in step with bOptionable: an existing row with a different value is
    ''' updated, a missing row is inserted only when optionable, and otherwise no statement runs.
    ''' </summary>
    Private Sub UpdateOptionableFlag(ByVal oDB As CClientDatabase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bOptionable As Boolean)
        Dim sSQL As String
        Dim oValue As Object

        'check if symbol already exists
        sSQL = String.Empty
        sSQL = String.Format("SELECT [Optionable] FROM [UnderlyingSymbols] WHERE [Symbol] = '{0}'", SQLFixup(sSymbol))
        oValue = oDB.ExecuteScalar(sSQL)
        sSQL = String.Empty
        ' Example: a row holding False with bOptionable True gives an UPDATE to True; no row with
        ' bOptionable False gives no statement, so symbols are never inserted as non-optionable.
        If oValue IsNot Nothing AndAlso Not IsDBNull(oValue) Then
            If bOptionable <> CBool(oValue) Then
                sSQL = String.Format("UPDATE [UnderlyingSymbols] SET [Optionable] = {0} WHERE [Symbol] = '{1}'", IIf(bOptionable, "True", "False"), SQLFixup(sSymbol))
            End If
        ElseIf bOptionable Then
            sSQL = String.Format("INSERT INTO [UnderlyingSymbols] ([Symbol],[Country],[Exchange],[Type],[Optionable]) VALUES('{0}','{1}','{2}',{3},True)", SQLFixup(sSymbol), SQLFixup(sCountry), SQLFixup(sExchange), CInt(nSymbolType))
        End If
        If sSQL <> String.Empty Then
            oDB.ExecuteNonQuery(sSQL)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Builds the request key for moQueuedRequests from all four identifying values, separated by
    ''' semicolons.
    ''' </summary>
    Private Function Key(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & CInt(nSymbolType)
    End Function

End Class
