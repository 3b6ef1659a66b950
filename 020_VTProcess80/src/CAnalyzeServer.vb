' Keeps one shared analysis object per symbol key, hands it out with a reference count, and passes
' vote and pattern results from those analyses on to subscribed listeners. Vote and signal-refresh
' requests either run on the caller's thread or go into a sorted queue that a worker thread drains
' through WorkIt and WorkItEx. A manual-reset event wakes the worker, and a single reader-writer
' lock guards the queue, the key of the symbol being worked on and the pause counter.
' RefreshSignalsAsynch pauses dequeuing while it runs, and it queues its work instead when the
' worker is busy with the same symbol. A separate counted busy flag reports whether the worker is
' inside a task, and Terminate waits for the worker after goGlobals.gbExit ends its loop.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTIndicators80
Imports GalteRix
Imports VTUtility80
Imports VTVotingEngine80

<ComClass("AC93572B-A4A7-4ABD-AC65-3C4295FBFB56", "661D44FE-F4FC-4028-ABD7-5352C4BDBB8F")> _
Partial Public Class CAnalyzeServer
    Implements VTBase80.IOTAnalyzeNotify

	''' <summary>
	''' The server owns this symbol object: the SymbolObject setter disposes the previous value, and
	''' Terminate disposes the current one.
	''' </summary>
	Private moSymbolObject As CSymbol
	''' <summary>
	''' Subscribers keyed by the handle that SubscribeAnalyzeNotification returns. Because this is a
	''' SortedList, NotifyVote calls them in handle string order, so "Chart_10" is called before
	''' "Chart_2".
	''' </summary>
	Private mcolNotify As System.Collections.Generic.SortedList(Of String, INSAnalyzeNotify)

	''' <summary>
	''' Only stored and handed back through rsFocusList; nothing in this class reads the recordset.
	''' </summary>
	Private mrsFocusList As dao.Recordset
	
	''' <summary>
	''' Switches set and read by callers through the matching properties; of these, only
	''' mbAnalyzeDisabled is consulted here, by VoteASynch.
	''' </summary>
	Private mbAnalyze As Boolean
	Private mbAnalyzeDisabled As Boolean
	Private mbAnalyzePatterns As Boolean
	Private mbAnalyzeSignals As Boolean
	Private mbAnalyzeUpdateOrders As Boolean
	Private mbForceAnalyzeDaily As Boolean
	Private mnAnalyzeDailyInterval As Integer
	
	''' <summary>
	''' Run counts and accumulated times exposed through properties; nothing in this class updates
	''' them, so their values are whatever callers last assigned.
	''' </summary>
	Private mnNumRunsSignals As Integer
	Private mdTotalTimeSignals As Double
	
	Private mnNumRunsPatterns As Integer
	Private mdTotalTimePatterns As Double
	''' <summary>
	''' Milliseconds allowed for each lock acquisition and for the worker join in Terminate. A
	''' ReaderWriterLock acquisition that does not succeed in this time throws an exception rather
	''' than waiting on.
	''' </summary>
	Private Const TIMEOUT As Integer = 30000
	
	''' <summary>
	''' A single lock covers moVoteInfo, msKeyCurrentAnalysis and mnThreadPaused, so a producer
	''' checking the current key cannot interleave with the worker dequeuing and setting it.
	''' </summary>
	Private moVoteLock As System.Threading.ReaderWriterLock
	''' <summary>
	''' Pending requests keyed as two-digit task number, symbol key, periodicity and compression,
	''' joined by "_". The worker always takes Keys(0), the smallest key, so every pending refresh
	''' ("01_...") runs before any vote ("02_..."). A request whose key is already pending is
	''' dropped.
	''' </summary>
	Private moVoteInfo As System.Collections.Generic.SortedList(Of String, TypeVoteInformation)
	''' <summary>
	''' Symbol key of the request the worker is currently processing, or empty while it is idle;
	''' RefreshSignalsAsynch compares against it to decide whether to queue.
	''' </summary>
	Private msKeyCurrentAnalysis As String
	''' <summary>
	''' A count rather than a flag, so overlapping pausers each have to unpause. While it is above
	''' zero, WorkItEx leaves the queue untouched.
	''' </summary>
	Private mnThreadPaused As Integer
	
	''' <summary>
	''' Has its own lock, separate from moVoteLock, so reading Busy never waits on queue traffic.
	''' </summary>
	Private moBusyLock As System.Threading.ReaderWriterLock
	''' <summary>
	''' Above zero while the worker is running a dequeued task; WorkItEx increments it once and
	''' decrements it once per task.
	''' </summary>
	Private mnBusy As Integer
	
	''' <summary>
	''' Worker thread that runs WorkIt; Terminate joins it.
	''' </summary>
	Private moThread As System.Threading.Thread
	''' <summary>
	''' Set by producers after they add to the queue. The worker resets it only while holding
	''' moVoteLock and only when the queue has just become empty, so a later Add is always followed
	''' by a Set and no request is stranded.
	''' </summary>
	Private moSignalEvent As System.Threading.ManualResetEvent
	
	''' <summary>
	''' The numeric value becomes the queue key prefix, so a lower value is dequeued before a higher
	''' one for every symbol.
	''' </summary>
	Private Enum enuASynchTask
        enuNOP = 0
        enuRefreshSignals = 1
        enuVote = 2
    End Enum
	
	''' <summary>
	''' Snapshot of one queued request's arguments. Vote requests fill the vote fields and refresh
	''' requests fill the offset fields; unset fields keep their defaults. Reference-type members
	''' such as oServerScans and the aoGeometry array point at the caller's objects.
	''' </summary>
	Private Structure TypeVoteInformation
		Dim nTask As enuASynchTask
		Dim sList As String
        Dim sGroup As String
		Dim sSymbol As String
		Dim sCountry As String
        Dim sExchange As String
		Dim nSymbolType As enuSymbolType
		Dim nPeriodicity As VTBase80.enuPeriodicity
		Dim nCompression As Short
		Dim nPatternPower As enuPatternPower
		Dim bRunStrategies As Boolean
		Dim bRunPatterns As Boolean
		Dim oServerScans As CGeometryServer
		Dim aoGeometry() As CGeometry
		Dim tSettings As VTBase80.TypeAnalyzeSettings
		Dim nMinPeriodicity As VTBase80.enuPeriodicity
		Dim nMinCompression As Short
		Dim sProfileName As String
        Dim bUseOffset As Boolean
        Dim dOffset As Date
	End Structure
	
	''' <summary>
	''' Waits for the worker thread, which ends once goGlobals.gbExit is set, then disposes the
	''' symbol object and drops the analysis collection. The analyses in that collection are not
	''' disposed here.
	''' </summary>
	Public Sub Terminate()
        Const PROCNAME As String = "Terminate"

        Dim sStackTrace As String = String.Empty

        Try
            ' Join waits at most TIMEOUT milliseconds, and disposal goes ahead whether the worker
            ' finished or the wait ran out.
            moThread.Join(TIMEOUT)
            If (Not (moSymbolObject Is Nothing)) Then moSymbolObject.Dispose()
			
			mcolAnalysis = Nothing
			moSymbolObject = Nothing
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			
		End Try
	End Sub

	Private ReadOnly Property IOTAnalyzeNotify_Name() As String Implements VTBase80.IOTAnalyzeNotify.Name
		Get
			' A fixed name that identifies this server when it is registered as an analysis notify
			' sink.
			IOTAnalyzeNotify_Name = "CAnalyserver"
		End Get
	End Property
	
	Private Sub IOTAnalyzeNotify_NotifyChange(ByVal oAnalysis As VTBase80.IAnalyze, ByVal nMessage As VTBase80.IOTAnalyzeNotify.enuAnalysisChangedType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) Implements VTBase80.IOTAnalyzeNotify.NotifyChange

	End Sub
	
	''' <summary>
	''' Reads the signal and pattern state of one analysis for the given timeframe once, then
	''' forwards it to every subscriber. A subscriber that throws is unsubscribed on the spot.
	''' </summary>
	Private Sub IOTAnalyzeNotify_NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements VTBase80.IOTAnalyzeNotify.NotifyVote
		Dim isz As Integer
		Dim nSignalType As Integer
		Dim nSignal As Short
		Dim nPriorSignal As Short
		Dim nSignalDate As Integer
		Dim bForceBar As Integer
		Dim tPatternInfo() As TypePatternInfo
		Dim nSignalPos As VTBase80.enuSignals
		Dim nSignalG As VTBase80.enuSignals
		Dim pnColor As Integer
		Dim nPriorSignalDate As Integer
		Dim INotify As INSAnalyzeNotify
		Dim sWorld As String
		Dim sNotifyKey As String
		
        ' With no subscribers, this skips querying the analysis at all.
        If (mcolNotify.Count <= 0) Then Return
		
		' Every output argument is filled ByRef by the analysis and then reused unchanged for each
		' subscriber in the loop below.
		oAnalysis.GetSignalInfo(nPeriodicity, nCompression, nSignalType, nSignal, pnColor, nSignalDate, nPriorSignal, nPriorSignalDate, bForceBar, sNotifyKey, nSignalPos, nSignalG)
		
		oAnalysis.GetPatternInfo(nPeriodicity, nCompression, tPatternInfo)

        isz = 0
        ' A manual index is used instead of For Each because subscribers can be removed during the
        ' loop. The count is re-read on each pass.
        Do While (isz < mcolNotify.Count)
            INotify = mcolNotify.Values(isz)
			
			sWorld = goWorld.Name
			
			Try 
				Call INotify.NotifyVote(oAnalysis.Symbol, oAnalysis.Country, oAnalysis.Exchange, oAnalysis.SymbolType, nPeriodicity, nCompression, sWorld, sNotifyKey, nSignalType, nSignal, nSignalDate, nPriorSignal, nPriorSignalDate, bForceBar, nSignalPos, nSignalG)
				
				' The pattern notification is sent only when the analysis returned at least one
				' pattern; a Nothing or empty array sends just the vote.
				If (Not tPatternInfo Is Nothing) Then
					If (tPatternInfo.Length > 0) Then
                        Call INotify.NotifyPattern(oAnalysis.Symbol, oAnalysis.Country, oAnalysis.Exchange, oAnalysis.SymbolType, nPeriodicity, nCompression, sWorld, tPatternInfo)
					End If
				End If

				' The index advances only on success. After a RemoveAt, the next subscriber has
				' moved into the same index. For example, with three subscribers where the second
				' throws, the loop continues at index 1 with the former third.
				isz = isz + 1
				
			Catch ex As Exception
				
				' Any exception from either call drops this subscriber permanently; it is not
				' logged.
				Call mcolNotify.RemoveAt(isz)
				
			End Try
		Loop
	End Sub

    ''' <summary>
    ''' A counting flag: each Busy = True must be paired with Busy = False, and the getter reports
    ''' True while the count is above zero.
    ''' </summary>
    Public Property Busy() As Boolean
        Get
            Dim sStackTrace As String = String.Empty

            Try
                Call moBusyLock.AcquireReaderLock(TIMEOUT)
                Try
                    Busy = (mnBusy > 0)
                Finally
                    Call moBusyLock.ReleaseReaderLock()
                End Try
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try
        End Get
        Set(ByVal bBusy As Boolean)
            ' The setter has no catch, so a lock timeout here reaches the caller. In WorkItEx that
            ' caller is its Finally block, and WorkIt's inner handler catches the exception.
            Call moBusyLock.AcquireWriterLock(TIMEOUT)
            Try
                If (bBusy) Then
                    mnBusy = (mnBusy + 1)
                Else
                    mnBusy = (mnBusy - 1)
                End If
            Finally
                Call moBusyLock.ReleaseWriterLock()
            End Try
        End Set
    End Property

    Public Property SymbolObject() As CSymbol
        Get
            Const PROCNAME As String = "SymbolObject"

            Dim sStackTrace As String = String.Empty

            Try
                SymbolObject = moSymbolObject
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal oSymbolObject As CSymbol)
            ' Assigning a new object disposes the one held before, so callers hand ownership to
            ' the server when they assign.
            If (Not (moSymbolObject Is Nothing)) Then moSymbolObject.Dispose()
            moSymbolObject = oSymbolObject
        End Set
    End Property

    Public Property rsFocusList() As dao.Recordset
        Get
            Const PROCNAME As String = "rsFocusList"

            Dim sStackTrace As String = String.Empty

            Try
                rsFocusList = mrsFocusList
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal rsFocusList As dao.Recordset)
            ' Only the reference is kept; the recordset is not opened, moved or closed here.
            mrsFocusList = rsFocusList
        End Set
    End Property

    Public ReadOnly Property NewEnum() As System.Collections.IEnumerator
        Get
            Const PROCNAME As String = "NewEnum"

            Dim sStackTrace As String = String.Empty

            Try
                ' Enumerates the per-symbol analyses held by the server, which lets COM clients
                ' use For Each.
                NewEnum = mcolAnalysis.GetEnumerator
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared analysis for a symbol, creating and initializing it on first request, and
    ''' registers oNotify with it. Every call must be matched by FreeReference, because each call
    ''' counts as one reference. If a caught exception occurs, the result is Nothing.
    ''' </summary>
    Function GetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As VTBase80.IOTAnalyzeNotify) As CAnalyze
        Const PROCNAME As String = "GetReference"

        Dim sStackTrace As String = String.Empty

        Try
            'Look up analysis instance - this is where
            'from the user perspective - the client either processes
            'their own data, downloads data from the server as they need it,
            'or subscribes to a server process that caches the latest data
            'based on requests of all its clients.  In that case, this entire
            'client/server model is transparent to the end user.

            Dim sKey As String
            Dim oInstance As CAnalyze

            ' The same key built from symbol, country, exchange and type is used again in
            ' FreeReference to remove the entry, so both methods must build it identically.
            sKey = CProcessUtils.Key(sSymbol, sCountry, sExchange, nSymbolType)

            ' When the key already exists, an existing instance is reused and the initialization
            ' below is not repeated.
            If (mcolAnalysis.ContainsKey(sKey)) Then
                oInstance = mcolAnalysis.Item(sKey)
            Else
                oInstance = New CAnalyze
                oInstance.Symbol = sSymbol
                oInstance.Country = sCountry
                oInstance.Exchange = sExchange
                oInstance.SymbolType = nSymbolType

                'This is currently required to initialize moPeriodicArrayManager
                Call oInstance.InitForSymbol()
                'Initialize all objects for the analysis instance
                Call oInstance.Initialize(sSymbol, sCountry, sExchange, nSymbolType)

                ' The instance is added only after both initialization steps complete, so other
                ' callers never find a half-initialized analysis.
                Call mcolAnalysis.Add(sKey, oInstance)

            End If

            ' AddReference runs on both the new and the existing path, and also when oNotify is
            ' Nothing, as VoteSynch and RefreshSignalsAsynch pass; each such call still adds to
            ' the count.
            GetReference = oInstance

            'Sink oNotify with analysis instance
            Call oInstance.AddReference(oNotify)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

        End Try
    End Function

    ''' <summary>
    ''' Releases one reference. When the last one is gone, the analysis is dropped from the server
    ''' and disposed.
    ''' </summary>
    Sub FreeReference(ByVal oAnalysis As CAnalyze, ByVal oNotify As VTBase80.IOTAnalyzeNotify)
        Const PROCNAME As String = "FreeReference"

        Dim sStackTrace As String = String.Empty

        Try
            'Unsink oNotify from analysis instance
            Call oAnalysis.FreeReference(oNotify)
			
			' A count below one means no holder remains. The check runs after the release above,
			' so releasing the final reference destroys the instance in the same call.
			If (oAnalysis.ReferenceCount < 1) Then
				Dim sKey As String
				
				' Destroy object
				sKey = CProcessUtils.Key(oAnalysis.Symbol, oAnalysis.Country, oAnalysis.Exchange, oAnalysis.SymbolType)
                ' Removal happens before Dispose, so a concurrent GetReference cannot be handed an
                ' instance that is already disposed.
                Call mcolAnalysis.Remove(sKey)
                Call oAnalysis.Dispose()
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

        End Try
    End Sub
	
	Friend Function GetDateField(ByVal sField As String, ByVal sSymbol As String, ByVal dDefault As Date) As Date
        GetDateField = Now
    End Function
	
	''' <summary>
	''' Registers a listener for NotifyVote and returns, in sHandle, the key needed to unsubscribe.
	''' </summary>
	Public Sub SubscribeAnalyzeNotification(ByVal oNotifee As INSAnalyzeNotify, ByRef sHandle As String)
		' A Static local in an instance method lives once per server instance, so handles are
		' numbered per server.
		Static nSinkCount As Integer
		Const PROCNAME As String = "SubscribeAnalyzeNotification"

		Dim sStackTrace As String = String.Empty
		
		Try
            nSinkCount = nSinkCount + 1
            ' For example, a notifee named "Chart" gets "Chart_1", and the next subscriber gets
            ' "Chart_2". Because the counter never resets, handles are not reused after
            ' unsubscribing.
            sHandle = oNotifee.Name & "_" & nSinkCount
            Call mcolNotify.Add(sHandle, oNotifee)
				
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try
	End Sub
	
	Public Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)
		Const PROCNAME As String = "UnSubscribeAnalyzeNotification"

		Dim sStackTrace As String = String.Empty
		
		Try
            ' An unknown or already removed handle is ignored rather than raising an error.
            If (mcolNotify.ContainsKey(sHandle)) Then
                Call mcolNotify.Remove(sHandle)
            End If
				
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try
	End Sub
	
	Public Sub SaveOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings)
		Dim oInstance As CAnalyze
		Const PROCNAME As String = "SaveOrders"

		Dim sStackTrace As String = String.Empty
		
		Try
			
			' Applies to every held analysis. The filtered catch encloses the whole loop, so an
			' accepted exception from one instance skips all the remaining ones; the same holds
			' for the similar loops below.
			For	Each oInstance In mcolAnalysis.Values
				Call oInstance.SaveOrders(nPeriodicity, nCompression, tSettings)
			Next oInstance
				
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try
	End Sub
	
	Public Sub CheckAnalyzeStatus(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
		Dim oInstance As CAnalyze
		Const PROCNAME As String = "CheckAnalyzeStatus"

		Dim sStackTrace As String = String.Empty
		
		Try
			' When the profile's AnalyzePriorBarCompletion option is off, no analysis is checked
			' at all.
			If goProfile.AnalyzePriorBarCompletion Then
				
				For	Each oInstance In mcolAnalysis.Values
					Call oInstance.CheckAnalyzeStatus(nPeriodicity, nCompression)
				Next oInstance
			End If
				
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try
	End Sub
	
	Public Sub RunAllAnalysis()
		Dim oInstance As CAnalyze
		Const PROCNAME As String = "RunAllAnalysis"

		Dim sStackTrace As String = String.Empty
		
		Try
			
			For	Each oInstance In mcolAnalysis.Values
				' The first three optional arguments are omitted and the fourth is True, so every
				' analysis is run with the same options.
				Call oInstance.RunAnalysis(, , , True)
			Next oInstance
				
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try
	End Sub
	
	Public Sub RunAllAnalysisQueued(ByVal nAnalysisCommand As enuSymbolCommand)
		Dim oInstance_Renamed As CAnalyze
		Dim nSignal As Integer
		Dim bClearTraded As Boolean
		Dim nPriority As enuSymbolTestPriority
		Dim sStackTrace As String = String.Empty
		Const PROCNAME As String = "RunAllAnalysisQueued"

        Try
            ' Instead of running the analyses here, this re-queues every held symbol through
            ' goOTProcessCallback.
            For Each oInstance_Renamed In mcolAnalysis.Values

                nSignal = oInstance_Renamed.CurrentSignal(goGlobals.MainPeriodicity, goGlobals.MainCompression)
                nPriority = goOTProcessCallback.DetermineAnalysisPriority(oInstance_Renamed)

                ' Each request is sent at low priority and requires both analysis and signal
                ' refresh, with the given command and neural-network pass 0.
                goOTProcessCallback.CmdRequestAddSymbolToAnalyze("", "", oInstance_Renamed.Symbol, oInstance_Renamed.Country, oInstance_Renamed.Exchange, oInstance_Renamed.SymbolType, nAnalysisCommand, enuSymbolTestPriority.enuSymbolTestPriorityLow, enuProcessRequire.enuTestCommandAnalyze Or enuProcessRequire.enuTestCommandRefreshSignals, enuNeuralNetworkPass.enuPass0)

            Next oInstance_Renamed

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

        End Try
    End Sub
	
	Public Sub ResetPatternStats(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
		Dim oInstance As CAnalyze
		Const PROCNAME As String = "ResetPatternStats"

		Dim sStackTrace As String = String.Empty
		
		Try
			
			For	Each oInstance In mcolAnalysis.Values
				' Clears pattern statistics only for the given timeframe on every analysis.
				Call oInstance.ResetPatternStats(nPeriodicity, nCompression)
			Next oInstance
				
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try
	End Sub
	
	Public Sub ClearAllSignals()
		Dim oInstance As CAnalyze
		Const PROCNAME As String = "ClearAllSignals"

		Dim sStackTrace As String = String.Empty
		
		Try
			
			For	Each oInstance In mcolAnalysis.Values
				Call oInstance.ClearAllSignals()
			Next oInstance
				
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try
	End Sub
	
	Public Sub ClearTimeFrameSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
		Dim oInstance As CAnalyze
		Const PROCNAME As String = "ClearTimeFrameSignals"

		Dim sStackTrace As String = String.Empty
		
		Try
			
			For	Each oInstance In mcolAnalysis.Values
				' Limited to the given periodicity and compression, unlike ClearAllSignals, which
				' clears every timeframe.
				Call oInstance.ClearTimeFrameSignals(nPeriodicity, nCompression)
			Next oInstance
				
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try
	End Sub
	
	''' <summary>
	''' A plain stored value; nothing in this class reads it.
	''' </summary>
	Public Property AnalyzeDailyInterval() As Integer
		Get
			Const PROCNAME As String = "AnalyzeDailyInterval"

			Dim sStackTrace As String = String.Empty
			
			Try
				AnalyzeDailyInterval = mnAnalyzeDailyInterval
				
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try
		End Get
		Set(ByVal nAnalyzeDailyInterval As Integer)
			mnAnalyzeDailyInterval = nAnalyzeDailyInterval
		End Set
	End Property
	
	Public Property Analyze() As Boolean
        Get
            Const PROCNAME As String = "Analyze"

            Dim sStackTrace As String = String.Empty

            Try
                Analyze = mbAnalyze
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal bAnalyze As Boolean)
            ' Stored only; no method here checks it before analysing.
            mbAnalyze = bAnalyze
        End Set
    End Property

    Public Property AnalyzeDisabled() As Boolean
        Get
            Const PROCNAME As String = "AnalyzeDisabled"

            Dim sStackTrace As String = String.Empty

            Try
                AnalyzeDisabled = mbAnalyzeDisabled
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal bAnalyzeDisabled As Boolean)
            ' When True, VoteASynch returns immediately, discarding both queued and inline votes.
            ' Other entry points ignore it.
            mbAnalyzeDisabled = bAnalyzeDisabled
        End Set
    End Property

    Public Property ForceAnalyzeDaily() As Boolean
        Get
            Const PROCNAME As String = "ForceAnalyzeDaily"

            Dim sStackTrace As String = String.Empty

            Try
                ForceAnalyzeDaily = mbForceAnalyzeDaily
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal bForceAnalyzeDaily As Boolean)
            mbForceAnalyzeDaily = bForceAnalyzeDaily
        End Set
    End Property
	
    Public Property AnalyzeSignals() As Boolean
        Get
            Const PROCNAME As String = "AnalyzeSignals"

            Dim sStackTrace As String = String.Empty

            Try
                AnalyzeSignals = mbAnalyzeSignals
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal bAnalyzeSignals As Boolean)
            mbAnalyzeSignals = bAnalyzeSignals
        End Set
    End Property
	
    Public Property AnalyzePatterns() As Boolean
        Get
            Const PROCNAME As String = "AnalyzePatterns"

            Dim sStackTrace As String = String.Empty

            Try
                AnalyzePatterns = mbAnalyzePatterns
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal bAnalyzePatterns As Boolean)
            mbAnalyzePatterns = bAnalyzePatterns
        End Set
    End Property
	
    Public Property AnalyzeUpdateOrders() As Boolean
        Get
            Const PROCNAME As String = "AnalyzeUpdateOrders"

            Dim sStackTrace As String = String.Empty

            Try
                AnalyzeUpdateOrders = mbAnalyzeUpdateOrders
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal bAnalyzeUpdateOrders As Boolean)
            mbAnalyzeUpdateOrders = bAnalyzeUpdateOrders
        End Set
    End Property

    Public Property TotalTimeSignals() As Double
        Get
            Const PROCNAME As String = "TotalTimeSignals"

            Dim sStackTrace As String = String.Empty

            Try
                ' These statistics properties only store what callers assign; the class never
                ' accumulates into them itself.
                TotalTimeSignals = mdTotalTimeSignals
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal dTotalTimeSignals As Double)
            mdTotalTimeSignals = dTotalTimeSignals
        End Set
    End Property
	
    Public Property TotalTimePatterns() As Double
        Get
            Const PROCNAME As String = "TotalTimePatterns"

            Dim sStackTrace As String = String.Empty

            Try
                TotalTimePatterns = mdTotalTimePatterns
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal dTotalTimePatterns As Double)
            mdTotalTimePatterns = dTotalTimePatterns
        End Set
    End Property
	
    Public Property NumRunsSignals() As Integer
        Get
            Const PROCNAME As String = "NumRunsSignals"

            Dim sStackTrace As String = String.Empty

            Try
                NumRunsSignals = mnNumRunsSignals
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal nNumRunsSignals As Integer)
            mnNumRunsSignals = nNumRunsSignals
        End Set
    End Property
	
    Public Property NumRunsPatterns() As Integer
        Get
            Const PROCNAME As String = "NumRunsPatterns"

            Dim sStackTrace As String = String.Empty

            Try
                NumRunsPatterns = mnNumRunsPatterns
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

            End Try
        End Get
        Set(ByVal nNumRunsPatterns As Integer)
            mnNumRunsPatterns = nNumRunsPatterns
        End Set
    End Property
	
	''' <summary>
	''' Worker loop: it keeps calling WorkItEx until goGlobals.gbExit is set, so one failing task
	''' does not end the thread.
	''' </summary>
	Public Sub WorkIt()
		Const PROCNAME As String = "WorkIt"

		Dim sStackTrace As String = String.Empty
		
		Try
			Do 
                Try
                    Call WorkItEx()
                Catch ex As Exception
                    LogError(ex, Err.Number, Err.Description, True)
                End Try
            Loop Until (goGlobals.gbExit)
			
			Call Log("Analysis thread terminated.")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)

        End Try
	End Sub

    ''' <summary>
    ''' Takes at most one request from the queue and runs it outside the lock, so producers can keep
    ''' adding while a vote or refresh is in progress.
    ''' </summary>
    Private Sub WorkItEx()
        Dim bBusy As Boolean

        Try
            ' The 100 ms wait bounds how long the worker goes without rechecking goGlobals.gbExit
            ' while idle.
            If (moSignalEvent.WaitOne(100, False)) Then
                Call moVoteLock.AcquireWriterLock(TIMEOUT)
                Dim sKey As String
                Dim typVoteInfo As TypeVoteInformation
                Try
                    msKeyCurrentAnalysis = ""
                    typVoteInfo = New TypeVoteInformation
                    ' ThreadPaused takes a reader lock while this thread already holds the writer
                    ' lock; ReaderWriterLock permits that for the owning thread. While paused, the
                    ' event stays set, so the worker keeps polling until the pause lifts.
                    If (moVoteInfo.Count > 0) And (Not ThreadPaused) Then
                        ' Keys(0) is the smallest key, so refresh requests are taken before votes
                        ' (see the key format in VoteASynch).
                        sKey = moVoteInfo.Keys(0)
                        typVoteInfo = moVoteInfo.Item(sKey)
                        Call moVoteInfo.Remove(sKey)
                        ' Busy is raised only for a request with a non-empty symbol, and the local
                        ' bBusy records this so that the Finally block lowers it exactly once.
                        If (Not typVoteInfo.sSymbol Is Nothing) Then
                            If (Not typVoteInfo.sSymbol.Length = 0) Then
                                Busy = True
                                bBusy = True
                            End If
                        End If
                        ' The key is published while the lock is still held, so
                        ' RefreshSignalsAsynch can see which symbol is in progress before the task
                        ' starts.
                        msKeyCurrentAnalysis = CProcessUtils.Key(typVoteInfo.sSymbol, typVoteInfo.sCountry, typVoteInfo.sExchange, typVoteInfo.nSymbolType)
                        ' The event is reset only when the queue has just emptied. If items
                        ' remain, it stays set, so the next WaitOne returns at once.
                        If (moVoteInfo.Count = 0) Then
                            Call moSignalEvent.Reset()
                        End If
                    End If
                Finally
                    Call moVoteLock.ReleaseWriterLock()
                End Try

                ' The lock has been released by this point; the request is run from the local copy
                ' that was taken out of the queue.
                With typVoteInfo
                    If (Not .sSymbol Is Nothing) Then
                        If (Len(.sSymbol) > 0) Then

                            Select Case .nTask
                                Case enuASynchTask.enuNOP
                                    'nop

                                Case enuASynchTask.enuVote
                                    Call VoteSynch(.sList, .sGroup, .sSymbol, .sCountry, .sExchange, .nSymbolType, .nPeriodicity, .nCompression, .nPatternPower, .bRunStrategies, .bRunPatterns, .oServerScans, .aoGeometry, .tSettings, .nMinPeriodicity, .nMinCompression, .sProfileName)

                                Case enuASynchTask.enuRefreshSignals
                                    ' Passing False makes RefreshSignalsAsynch run inline on this
                                    ' worker instead of queueing the request again.
                                    Call RefreshSignalsAsynch(False, .oServerScans, .sList, .sGroup, .sSymbol, .sCountry, .sExchange, .nSymbolType, .nPeriodicity, .nCompression, .nPatternPower, .bUseOffset, .dOffset, .bRunStrategies, .bRunPatterns)

                            End Select

                            Call moVoteLock.AcquireWriterLock(TIMEOUT)
                            Try
                                ' Clearing the key tells RefreshSignalsAsynch that the symbol is
                                ' no longer being processed.
                                msKeyCurrentAnalysis = ""
                            Finally
                                Call moVoteLock.ReleaseWriterLock()
                            End Try

                            ' A short sleep after each task yields the processor between requests.
                            System.Threading.Thread.Sleep(10)
                        End If
                    End If
                End With
            End If
        Finally
            ' Runs even when the task throws, so the busy count returns to its earlier value.
            If (bBusy) Then
                bBusy = False
                Busy = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A counted pause shared with the queue lock: each ThreadPaused = True must be followed by
    ''' ThreadPaused = False.
    ''' </summary>
    Public Property ThreadPaused() As Boolean
        Get
            Dim sStackTrace As String = String.Empty
			
            Try
                Call moVoteLock.AcquireReaderLock(TIMEOUT)
                Try
                    ThreadPaused = (mnThreadPaused > 0)
                Finally
                    Call moVoteLock.ReleaseReaderLock()
                End Try
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try
		End Get
        Set(ByVal bPause As Boolean)
            Call moVoteLock.AcquireWriterLock(TIMEOUT)
            Try
                If (bPause) Then
                    mnThreadPaused = (mnThreadPaused + 1)
                Else
                    mnThreadPaused = (mnThreadPaused - 1)
                End If
            Finally
                Call moVoteLock.ReleaseWriterLock()
            End Try
		End Set
	End Property
	
	''' <summary>
	''' Votes for one symbol and timeframe, either inline or by queueing the request for the worker
	''' thread.
	''' </summary>
	Public Sub VoteASynch(ByVal bExcuteOnNewThread As Boolean, ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nPatternPower As enuPatternPower, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal oServerScans As CGeometryServer, ByRef aoGeometry() As CGeometry, ByRef tSettings As TypeAnalyzeSettings, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByVal sProfileName As String)
		
		Const PROCNAME As String = "VoteASynch"

		Dim sStackTrace As String = String.Empty
		
		Try
			
			Dim sKey As String
			Dim typVoteInfo As TypeVoteInformation
			
			typVoteInfo = New TypeVoteInformation
			
			' The disabled check comes before any queueing, so no request is stored while analysis
			' is disabled.
			If (AnalyzeDisabled = True) Then Exit Sub
			
			If (bExcuteOnNewThread) Then
				With typVoteInfo
					
					.nTask = enuASynchTask.enuVote
                    .sList = sList
                    .sGroup = sGroup
					.sSymbol = sSymbol
					.sCountry = sCountry
                    .sExchange = sExchange
                    .nSymbolType = nSymbolType
			        .nPeriodicity = nPeriodicity
			        .nCompression = nCompression
			        .nPatternPower = nPatternPower
			        .bRunStrategies = bRunStrategies
			        .bRunPatterns = bRunPatterns
			        .oServerScans = oServerScans
                    ' The array reference is stored, not its contents, so changes the caller makes
                    ' to its elements before the worker runs are seen by the vote.
                    .aoGeometry = aoGeometry
					.tSettings = tSettings
					.nMinPeriodicity = nMinPeriodicity
					.nMinCompression = nMinCompression
					.sProfileName = sProfileName
				End With
				
				Call moVoteLock.AcquireWriterLock(TIMEOUT)
				Try
					' For example, a vote at periodicity 3 and compression 1 gets the key "02_" &
					' symbol key & "_3_1", so a second identical vote queued before the first runs
					' is dropped.
					sKey = Format(CInt(typVoteInfo.nTask), "00") & "_" & CProcessUtils.Key(sSymbol, sCountry, sExchange, nSymbolType) & "_" & nPeriodicity & "_" & nCompression
					'To avoid thread locking problem, throw away duplicate requests
                    If (Not moVoteInfo.ContainsKey(sKey)) Then Call moVoteInfo.Add(sKey, typVoteInfo)
                Finally
                    Call moVoteLock.ReleaseWriterLock()
                End Try

                ' The event is set after the lock is released and also when the request was
                ' dropped as a duplicate; waking the worker for nothing does no harm.
                Call moSignalEvent.Set()
				
			Else
				
				' The inline path skips the queue and its duplicate check entirely, running
				' VoteSynch on the caller's thread.
				Call VoteSynch(sList, sGroup, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, nPatternPower, bRunStrategies, bRunPatterns, oServerScans, aoGeometry, tSettings, nMinPeriodicity, nMinCompression, sProfileName)
			End If
				
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try
    End Sub
	
	''' <summary>
	''' Performs the vote: it takes temporary references to the analysis and the scan, votes in the
	''' main group, repeats the vote for each extra geometry, and always releases both references.
	''' </summary>
	Private Sub VoteSynch(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nPatternPower As enuPatternPower, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal oServerScans As CGeometryServer, ByRef aoGeometry() As CGeometry, ByRef tSettings As TypeAnalyzeSettings, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByVal sProfileName As String)
        Dim oThis As CAnalyze
        Dim oScan As CGeometry
        Dim tVoteInfo As TypeVoteInformation
		
        tVoteInfo = New TypeVoteInformation

        ' Passing Nothing as the notify sink still counts as a reference. If no one else holds
        ' this symbol, the analysis is created here and disposed by the release in Finally.
        oThis = GetReference(sSymbol, sCountry, sExchange, nSymbolType, Nothing)
        Try

        oScan = oServerScans.GetReference(sList, sSymbol, "", sCountry, sExchange, sGroup, nSymbolType)
        ' The offset settings are read from goTransform when the vote runs, not when it was
        ' queued.
        Call oThis.Vote(goVote, oScan, nPeriodicity, nCompression, nPatternPower, bRunStrategies, bRunPatterns, goTransform.OffsetEnabled, goTransform.OffsetDate, tSettings, nMinPeriodicity, nMinCompression, sProfileName)
		
        ' Each extra geometry receives the same timeframe and switches, so the vote is also
        ' recorded in the other groups the symbol belongs to.
        If Not (aoGeometry Is Nothing) Then
            Dim nIndex As Integer

            For nIndex = 0 To aoGeometry.Length - 1
                Call oThis.UpdateVoteInOtherGroups(goVote, aoGeometry(nIndex), nPeriodicity, nCompression, nPatternPower, bRunStrategies, bRunPatterns, goTransform.OffsetEnabled, goTransform.OffsetDate)
            Next
        End If
		
        Finally
		' The scan is released only if it was obtained, but the analysis reference is always
		' released.
		If Not (oScan Is Nothing) Then Call oServerScans.FreeReference(oScan)
		
        Call goAnalyzeServer.FreeReference(oThis, Nothing)
        End Try
	End Sub
	
	''' <summary>
	''' Refreshes signals for a symbol, either inline or by queueing the request when the worker is
	''' currently processing that same symbol and the caller allows it.
	''' </summary>
	Public Sub RefreshSignalsAsynch(ByVal bExcuteOnNewThreadIfNecessary As Boolean, ByVal oServerScans As CGeometryServer, ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nPatternPower As enuPatternPower, ByVal bUseOffset As Boolean, ByVal dOffset As Date, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean)
		
		Const PROCNAME As String = "RefreshSignalsAsynch"

		Dim sStackTrace As String = String.Empty
		
		Try
			
			Dim bMatch As Boolean
			Dim sKey As String
            Dim typVoteInfo As TypeVoteInformation

            typVoteInfo = New TypeVoteInformation
            Try
                ' Pausing first stops the worker from starting new requests while this call
                ' decides what to do and runs; the Finally block undoes the pause.
                ThreadPaused = True
                Call moVoteLock.AcquireWriterLock(TIMEOUT)
                Try
                    ' Queueing happens only when it is allowed and the worker's current key
                    ' matches this symbol. Otherwise the refresh runs here, even if a request for
                    ' the symbol is waiting in the queue.
                    bMatch = bExcuteOnNewThreadIfNecessary AndAlso (msKeyCurrentAnalysis = CProcessUtils.Key(sSymbol, sCountry, sExchange, nSymbolType))
                Finally
                    Call moVoteLock.ReleaseWriterLock()
                End Try

                ' A queued refresh gets the "01_" prefix, so it is taken before any pending vote
                ' once the worker is free.
                If (bMatch) Then
                    With typVoteInfo
                        .nTask = enuASynchTask.enuRefreshSignals
                        .sList = sList
                        .sGroup = sGroup
                        .sSymbol = sSymbol
                        .sCountry = sCountry
                        .sExchange = sExchange
                        .nSymbolType = nSymbolType
                        .nPeriodicity = nPeriodicity
                        .nCompression = nCompression
                        .oServerScans = oServerScans
                        .bUseOffset = bUseOffset
                        .dOffset = dOffset
                        .bRunPatterns = bRunPatterns
                        .bRunStrategies = bRunStrategies
                    End With

                    Call moVoteLock.AcquireWriterLock(TIMEOUT)
                    Try
                        sKey = Format(CInt(typVoteInfo.nTask), "00") & "_" & CProcessUtils.Key(sSymbol, sCountry, sExchange, nSymbolType) & "_" & nPeriodicity & "_" & nCompression
                        'To avoid thread locking problem, throw away duplicate requests
                        If (Not moVoteInfo.ContainsKey(sKey)) Then Call moVoteInfo.Add(sKey, typVoteInfo)
                    Finally
                        Call moVoteLock.ReleaseWriterLock()
                    End Try

                    Call moSignalEvent.Set()

                Else

                    Dim oData As CRTData
                    Dim oAnalyze As CAnalyze
                    Dim oScan As CGeometry

                    ' Data is fetched before the analysis. If no data object is returned, no
                    ' analysis or scan reference is taken.
                    oData = goDataServer.GetReferenceVT(sSymbol, "", sCountry, sExchange, sGroup, nSymbolType, False, False, Nothing)

                    If (oData Is Nothing) Then
                        ' Exit Sub inside the Try still runs the outer Finally, so the pause count
                        ' is restored on this path too.
                        Exit Sub
                    Else
                        Try
                        ' The local oAnalyze is checked for Nothing in Finally because
                        ' GetReference returns Nothing after a caught error.
                        oAnalyze = goAnalyzeServer.GetReference(sSymbol, sCountry, sExchange, nSymbolType, Nothing)

                        oScan = oServerScans.GetReference(sList, sSymbol, "", sCountry, sExchange, sGroup, nSymbolType)

                        Call oAnalyze.RefreshSignals(goVote, oData, oScan, nPeriodicity, nCompression, nPatternPower, bUseOffset, dOffset, bRunPatterns, bRunStrategies)

                        Finally
                        ' References are released in the reverse order of acquisition: scan,
                        ' analysis, then data.
                        If Not (oScan Is Nothing) Then Call oServerScans.FreeReference(oScan)

                        If Not (oAnalyze Is Nothing) Then Call goAnalyzeServer.FreeReference(oAnalyze, Nothing)

                        Call goDataServer.FreeReference(oData, Nothing)
                        End Try

                    End If
                End If
            Finally
                ThreadPaused = False
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
        End Try
    End Sub
End Class
