' Gives script code the context of the symbol being evaluated, and lets it read other symbols'
' price series aligned to that symbol. Each managed thread has its own stack of frames. A frame
' holds a data provider, an inclusive record range and a failure flag. _PushObjects pushes a frame
' together with a plot and a signal object, and _PopObjects removes all three. The script-facing
' properties, InList and the Get* functions all read the top frame through PeekStackData. GetData
' caches aligned series in a two-level sorted list that expires after DATA_CACHE_TIMEOUT seconds.
' One ReaderWriterLock guards both the thread stacks and the cache. _Initialize must run before
' GetData, because the cache is Nothing until then and again after _Terminate.
Option Explicit On

Imports System.Threading

Imports VTBase80
Imports VTUtility80
Imports Editor
Imports Editor.Enums

''' -----------------------------------------------------------------------------
''' <summary>
'''   Language Modules, Types and Enumerations
''' </summary>
''' -----------------------------------------------------------------------------
<CLSCompliant(False)> _
Public Module _modMain
#Region "Variable Declarations"

  Friend Const PROJECT_NAME As String = "Language Constructs"
  Friend Const PROJECT_NAME_SHORT As String = "Language"
  Friend Const PROJECT_NAMESPACE As String = "VTLanguage80"
  Friend Const PROJECT_ASSEMBLY_KEY As String = "U:\VB60\Dlls\Language.snk"

  ''' <summary>
  ''' Category passed to the CProperty attributes of DebugMsg and TickSize. The Get* functions use
  ''' _CATEGORYDATA instead.
  ''' </summary>
  Private Const _CATEGORY As String = "OmniLanguage"
  Public Const _CATEGORYDATA As String = "Pricing Data"
  Private Const _NAMESPACE As String = ""

  ''' <summary>
  ''' Every lock acquisition below waits at most this long. ReaderWriterLock throws an
  ''' ApplicationException when the wait runs out.
  ''' </summary>
  Private Const TIMEOUT As Int32 = 10000                      'Lock timeout in milliseconds

  '***Data Arrays
  Private Structure TypeDataArrays
    ''' <summary>
    ''' One requested symbol's aligned series, one array per price field. Fields are filled lazily,
    ''' one per GetData call. As a structure it is copied on read, so changes must be written back
    ''' into the owning list.
    ''' </summary>
    Friend afClose() As Single
    Friend afHigh() As Single
    Friend afLow() As Single
    Friend afOpen() As Single
    Friend afVolume() As Single

    ''' <summary>
    ''' An unrecognised field returns Nothing, and GetData treats that as a cache miss.
    ''' </summary>
    Friend Function GetDataArray(ByVal nField As enuField) As Single()
      Select Case nField
        Case enuField.enuFieldOpen
          Return Me.afOpen
        Case enuField.enuFieldHigh
          Return Me.afHigh
        Case enuField.enuFieldLow
          Return Me.afLow
        Case enuField.enuFieldClose
          Return Me.afClose
        Case enuField.enuFieldVolume
          Return Me.afVolume
        Case Else
          Return Nothing
      End Select
    End Function

    ''' <summary>
    ''' An unrecognised field is ignored, so nothing is stored. Only the array reference is kept;
    ''' the array is not copied.
    ''' </summary>
    Friend Sub SetDataArray(ByVal nField As enuField, ByRef afData() As Single)
      Select Case nField
        Case enuField.enuFieldOpen
          Me.afOpen = afData
        Case enuField.enuFieldHigh
          Me.afHigh = afData
        Case enuField.enuFieldLow
          Me.afLow = afData
        Case enuField.enuFieldClose
          Me.afClose = afData
        Case enuField.enuFieldVolume
          Me.afVolume = afData
      End Select
    End Sub
  End Structure
  ''' <summary>
  ''' One context frame. nStartRec and nEndRec are the inclusive record range, which defaults to
  ''' 0..NumRec-1 in most _PushObjects overloads. bFailure is set through _SetVBAFailure.
  ''' </summary>
  Private Structure TypeStackData
    Public oDP As CNSDPBase
    Public nStartRec As Int32
    Public nEndRec As Int32
    Public bFailure As Boolean
  End Structure
  ''' <summary>
  ''' The outer key is the current symbol ("Symbol-Country-Exchange-SymbolType"). The inner key is
  ''' the requested symbol plus the padded periodicity and compression. Adding a new outer key
  ''' clears the list first, so it holds at most one outer entry.
  ''' </summary>
  Private mcolDataArrays As SortedList(Of String, SortedList(Of String, TypeDataArrays))
  ''' <summary>
  ''' Cache lifetime in seconds. Age is measured from mdCacheLastCreated, which changes only when an
  ''' outer key is created, not on each fill.
  ''' </summary>
  Private DATA_CACHE_TIMEOUT As Int32 = 5
  ''' <summary>
  ''' Starts at DateTime.MinValue, so the first GetData call always sees the cache as expired.
  ''' </summary>
  Private mdCacheLastCreated As DateTime

  'Variables
  Private moDataLock As New ReaderWriterLock
  ''' <summary>
  ''' Keyed by ManagedThreadId, so concurrent scripts on different threads never see each other's
  ''' frames. Nested calls on one thread stack up. Entries are only discarded by _Terminate.
  ''' </summary>
  Private mcolDP As New SortedList(Of Int32, Stack(Of TypeStackData))
  Private moSig As New Signal
  Private moListener As System.Diagnostics.TraceListener

#End Region 'Variable Declarations

  ''' <summary>
  ''' Stores the listener and starts an empty cache. moSig is recreated only if _Terminate cleared
  ''' it. Existing thread stacks are left untouched.
  ''' </summary>
  <CLSCompliant(False)> _
  Public Sub _Initialize(ByVal oListener As System.Diagnostics.TraceListener)
    Dim sStack As String = String.Empty

    Try

      'Initialize the module
      moListener = oListener
      mcolDataArrays = New System.Collections.Generic.SortedList(Of String, SortedList(Of String, TypeDataArrays))
      If moSig Is Nothing Then moSig = New Signal

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      ' The filter decides whether the exception is caught at all. Those it rejects propagate
      ' unlogged. sStack is appended to the logged stack trace under the native-exception heading.
      ' Every handler in this module follows the same pattern.
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Sub

  ''' <summary>
  ''' Drops the listener and signal holder, and replaces every thread's stack with an empty list.
  ''' After this, GetData fails until _Initialize runs again.
  ''' </summary>
  Public Sub _Terminate()
    Dim sStack As String = String.Empty
    Try

      'Terminate the module
      moListener = Nothing
      mcolDP = New SortedList(Of Int32, Stack(Of TypeStackData))
      moSig = Nothing
      mcolDataArrays = Nothing

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Sub

  ''' <summary>
  ''' Every overload pushes three frames in the same order: stack data, plot object, signal object.
  ''' _PopObjects pops those same three, so pushes and pops must stay paired per thread. This
  ''' overload covers the full range; for example, NumRec 250 gives records 0..249. It also passes
  ''' the plottable base.
  ''' </summary>
  Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal oSignals As CSignalsBase, ByVal nSigType As enuSignals, ByVal nTradeEntryRec As Int32, ByVal nTradeExitRec As Int32, ByVal fTradeEntryValue As Single, ByVal oPlotBase As CPlottableBase, ByVal anLongScore As Int16(), ByVal anShortScore As Int16())
    Dim sStack As String = String.Empty

    Try
      PushStackData(oDP, 0, oDP.NumRec - 1, False)
      PushPlotObject(oPlot, oPlotBase)
      Signal.PushSignalObject(nScriptType, oSignals, nSigType, nTradeEntryRec, nTradeExitRec, fTradeEntryValue, anLongScore, anShortScore)
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Sub

  ''' <summary>
  ''' Same as the overload above, but with no plottable base, so Nothing is pushed in its place.
  ''' </summary>
  Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal oSignals As CSignalsBase, ByVal nSigType As enuSignals, ByVal nTradeEntryRec As Int32, ByVal nTradeExitRec As Int32, ByVal fTradeEntryValue As Single, ByVal anLongScore As Int16(), ByVal anShortScore As Int16())
    Dim sStack As String = String.Empty

    Try
      PushStackData(oDP, 0, oDP.NumRec - 1, False)
      PushPlotObject(oPlot, Nothing)
      Signal.PushSignalObject(nScriptType, oSignals, nSigType, nTradeEntryRec, nTradeExitRec, fTradeEntryValue, anLongScore, anShortScore)
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Sub

  ''' <summary>
  ''' Only this overload lets the caller choose the record range. The values are stored as given and
  ''' not checked against NumRec.
  ''' </summary>
  Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, ByVal oDP As CNSDPBase, ByVal nStartRec As Int32, ByVal nEndRec As Int32, ByVal oPlot As CSystemPlotBase, ByVal oSignals As CSignalsBase, ByVal nSigType As enuSignals, ByVal nTradeEntryRec As Int32, ByVal nTradeExitRec As Int32, ByVal fTradeEntryValue As Single, ByVal anLongScore As Int16(), ByVal anShortScore As Int16())
    Dim sStack As String = String.Empty

    Try
      PushStackData(oDP, nStartRec, nEndRec, False)
      PushPlotObject(oPlot, Nothing)
      Signal.PushSignalObject(nScriptType, oSignals, nSigType, nTradeEntryRec, nTradeExitRec, fTradeEntryValue, anLongScore, anShortScore)
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Sub

  ''' <summary>
  ''' Data-only context. Empty plot and signal frames are still pushed, using Nothing,
  ''' enuSignalsNone and -1 entry and exit records. This keeps the three stacks the same depth for
  ''' _PopObjects.
  ''' </summary>
  Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, ByVal oDP As CNSDPBase)
    Dim sStack As String = String.Empty

    Try
      PushStackData(oDP, 0, oDP.NumRec - 1, False)
      PushPlotObject(Nothing, Nothing)
      Signal.PushSignalObject(nScriptType, Nothing, enuSignals.enuSignalsNone, -1, -1, 0, Nothing, Nothing)
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Sub

  ''' <summary>
  ''' Pops the three stacks in the order they were pushed. Calling this with no matching push fails
  ''' inside PopStackData.
  ''' </summary>
  Public Sub _PopObjects()
    Dim sStack As String = String.Empty

    Try
      PopStackData()
      PopPlotObject()
      Signal.PopSignalObject()
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Sub

  Public Sub _SetVBAFailure(ByVal bFailure As Boolean)
    Dim sStack As String = String.Empty
    Try

      ' The frame is a structure, and Peek would only return a copy. So the top is popped, changed
      ' and pushed back under one writer lock, and the stack depth is unchanged afterwards.
      moDataLock.AcquireWriterLock(TIMEOUT)
      Try
        Dim tData As TypeStackData = CType(mcolDP(Thread.CurrentThread.ManagedThreadId).Pop, TypeStackData)
        tData.bFailure = bFailure
        mcolDP(Thread.CurrentThread.ManagedThreadId).Push(tData)
      Finally
        moDataLock.ReleaseWriterLock()
      End Try

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Sub

  ''' <summary>
  ''' Reads the flag from the current thread's top frame. If the filter catches an exception, the
  ''' function falls through and returns False, the default for Boolean.
  ''' </summary>
  <CLSCompliant(False)> _
  Public Function _GetVBAFailure() As Boolean
    Dim sStack As String = String.Empty
    Try
      Return PeekStackData.bFailure
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  ''' <summary>
  ''' Builds a frame from loose values so Friend callers never handle TypeStackData directly.
  ''' </summary>
  Friend Sub PushStackData(ByVal oDP As CNSDPBase, ByVal nStartRec As Int32, ByVal nEndRec As Int32, ByVal bFailureFlag As Boolean)
    Dim tData As New TypeStackData
    tData.oDP = oDP
    tData.nStartRec = nStartRec
    tData.nEndRec = nEndRec
    tData.bFailure = bFailureFlag

    PushStackData(tData)
  End Sub

  Private Sub PushStackData(ByVal tData As TypeStackData)
    moDataLock.AcquireWriterLock(TIMEOUT)
    Try
      ' The first push on a thread creates that thread's stack lazily.
      If mcolDP.ContainsKey(Thread.CurrentThread.ManagedThreadId) = False Then
        mcolDP.Add(Thread.CurrentThread.ManagedThreadId, New Stack(Of TypeStackData))
      End If
      mcolDP(Thread.CurrentThread.ManagedThreadId).Push(tData)
    Finally
      moDataLock.ReleaseWriterLock()
    End Try
  End Sub

  Private Function PopStackData() As TypeStackData
    moDataLock.AcquireWriterLock(TIMEOUT)
    Try
      ' A thread that never pushed raises KeyNotFoundException here. An empty stack raises
      ' InvalidOperationException.
      Return mcolDP(Thread.CurrentThread.ManagedThreadId).Pop
    Finally
      moDataLock.ReleaseWriterLock()
    End Try
  End Function

  Private Function PeekStackData() As TypeStackData
    ' Only a reader lock is taken, so concurrent peeks from many threads do not block one another.
    moDataLock.AcquireReaderLock(TIMEOUT)
    Try
      Return mcolDP(Thread.CurrentThread.ManagedThreadId).Peek
    Finally
      moDataLock.ReleaseReaderLock()
    End Try
  End Function

  Public Enum enumPlotSignalArea
    FullArea = 0
    PriceArea
    VolArea
  End Enum

#Region "Symbol Data Routines"

  <COTLanguageFunctions()> _
  <CProperty("DebugMsg", "", _CATEGORY, "Message", "", "", CType(2, CProperty.enuLongsShorts), "", CType(246, ExcludedUserType))> _
  Public Sub DebugMsg(ByVal sMessage As String)
    Dim sStack As String = String.Empty
    Try

      ' Without a listener the message is silently dropped. The write is queued through
      ' BeginInvoke, so the script does not wait for it.
      If moListener IsNot Nothing Then
        gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubString(AddressOf moListener.WriteLine), sMessage)
      End If

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Sub

  Public ReadOnly Property SymbolData() As CNSDPBase
    Get
      ' These three properties have no handler, so a missing frame surfaces to the script as an
      ' exception.
      Return PeekStackData.oDP
    End Get
  End Property

  Public ReadOnly Property StartRec() As Int32
    Get
      Return PeekStackData.nStartRec
    End Get
  End Property

  Public ReadOnly Property EndRec() As Int32
    Get
      Return PeekStackData.nEndRec
    End Get
  End Property


  Public ReadOnly Property IndicatorLib() As CIndicatorLibBase
    Get
      Dim sStack As String = String.Empty
      Try
        ' Each access builds a new indicator library instance, so callers that reuse it should
        ' keep their own reference.
        Return New VTIndi80.CIndicatorLib
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
      End Try
    End Get
  End Property

  <COTLanguageFunctions()> _
  Public ReadOnly Property Symbol() As String
    Get
      Dim sStack As String = String.Empty
      Try
        Return PeekStackData.oDP.Symbol
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
      End Try
    End Get
  End Property

  <COTLanguageFunctions()> _
  Public ReadOnly Property Country() As String
    Get
      Dim sStack As String = String.Empty
      Try
        Return PeekStackData.oDP.Country
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
      End Try
    End Get
  End Property

  <COTLanguageFunctions()> _
  Public ReadOnly Property Exchange() As String
    Get
      Dim sStack As String = String.Empty
      Try
        Return PeekStackData.oDP.Exchange
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
      End Try
    End Get
  End Property

  <COTLanguageFunctions()> _
  Public ReadOnly Property SymbolType() As enuSymbolType
    Get
      Dim sStack As String = String.Empty
      Try
        Return PeekStackData.oDP.SymbolType
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
      End Try
    End Get
  End Property

  <COTLanguageFunctions()> _
  Public ReadOnly Property Periodicity() As enuPeriodicity
    Get
      Dim sStack As String = String.Empty
      Try
        Return PeekStackData.oDP.Periodicity
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
      End Try
    End Get
  End Property

  <COTLanguageFunctions()> _
  Public ReadOnly Property Compression() As Int16
    Get
      Dim sStack As String = String.Empty
      Try
        Return PeekStackData.oDP.Compression
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
      End Try
    End Get
  End Property

  <COTLanguageFunctions()> _
  <CProperty("TickSize", "", _CATEGORY)> _
  Public ReadOnly Property TickSize() As Single
    Get
      Dim sStack As String = String.Empty
      Try
        ' Converts the provider's tick size to Single, so any extra precision it carries is
        ' rounded.
        Return CType(PeekStackData.oDP.TickSize, Single)
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
      End Try
    End Get
  End Property

  <COTLanguageFunctions()> _
  Public Function InList(ByVal sList As String, ByVal sSymbol As String) As Single()
    Dim sStack As String = String.Empty
    Try
      ' Empty country and exchange are passed through to the four-argument overload.
      Return InList(sList, sSymbol, "", "")
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  Public Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
    Dim sStack As String = String.Empty
    Try
      Dim oDP As CNSDPBase = PeekStackData.oDP

      ' The result is a per-record mask sized to the current symbol. For NumRec 3 it is {-1,-1,-1}
      ' when the list contains the symbol, and {0,0,0} otherwise.
      Dim afData(oDP.NumRec - 1) As Single
      ' The -1 symbol type is the same value that GetData's callers pass.
      If DirectCast(oDP, COTDPBase).GetDPMgr.InList(sList, sSymbol, sCountry, sExchange, CType(-1, enuSymbolType)) = True Then
        Dim x As Int32
        For x = 0 To afData.Length - 1
          afData(x) = -1
        Next
      End If
      Return afData

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  <CProperty("GetOpen", "", _CATEGORYDATA, "Symbol")> _
  Public Function GetOpen(ByVal sSymbol As String) As Single()
    Dim sStack As String = String.Empty
    Try
      ' Each one-argument Get* function passes empty country and exchange to its three-argument
      ' form.
      Return GetOpen(sSymbol, "", "")
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  Public Function GetOpen(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
    Dim sStack As String = String.Empty
    Try
      ' Each three-argument Get* function only selects the field. GetData does the caching and
      ' alignment.
      Return GetData(sSymbol, sCountry, sExchange, CType(-1, enuSymbolType), enuField.enuFieldOpen)
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  <CProperty("GetHigh", "", _CATEGORYDATA, "Symbol")> _
  Public Function GetHigh(ByVal sSymbol As String) As Single()
    Dim sStack As String = String.Empty
    Try
      Return GetHigh(sSymbol, "", "")
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  Public Function GetHigh(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
    Dim sStack As String = String.Empty
    Try
      Return GetData(sSymbol, sCountry, sExchange, CType(-1, enuSymbolType), enuField.enuFieldHigh)
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  <CProperty("GetLow", "", _CATEGORYDATA, "Symbol")> _
  Public Function GetLow(ByVal sSymbol As String) As Single()
    Dim sStack As String = String.Empty
    Try
      Return GetLow(sSymbol, "", "")
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  Public Function GetLow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
    Dim sStack As String = String.Empty
    Try
      Return GetData(sSymbol, sCountry, sExchange, CType(-1, enuSymbolType), enuField.enuFieldLow)
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  <CProperty("GetClose", "", _CATEGORYDATA, "Symbol")> _
  Public Function GetClose(ByVal sSymbol As String) As Single()
    Dim sStack As String = String.Empty
    Try
      Return GetClose(sSymbol, "", "")
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  Public Function GetClose(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
    Dim sStack As String = String.Empty
    Try
      Return GetData(sSymbol, sCountry, sExchange, CType(-1, enuSymbolType), enuField.enuFieldClose)
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  <CProperty("GetVolume", "", _CATEGORYDATA, "Symbol")> _
  Public Function GetVolume(ByVal sSymbol As String) As Single()
    Dim sStack As String = String.Empty
    Try
      Return GetVolume(sSymbol, "", "")
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  Public Function GetVolume(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
    Dim sStack As String = String.Empty
    Try
      Return GetData(sSymbol, sCountry, sExchange, CType(-1, enuSymbolType), enuField.enuFieldVolume)
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  Public Function LongAdvisor() As Single()
    Dim sStack As String = String.Empty
    Try
      ' LongAdvisor and ShortAdvisor pass straight through to Signal.
      Return Signal._LongAdvisor()
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  <COTLanguageFunctions()> _
  Public Function ShortAdvisor() As Single()
    Dim sStack As String = String.Empty
    Try
      Return Signal._ShortAdvisor()
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)
    End Try
  End Function

  ''' <summary>
  ''' Returns the requested symbol's field aligned record-for-record to the current symbol, so the
  ''' result always has the current NumRec entries. It first tries a read-only cache lookup, then
  ''' loads under the writer lock.
  ''' </summary>
  Private Function GetData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nField As enuField) As Single()
    Dim dCacheTimeout As TimeSpan = TimeSpan.FromSeconds(DATA_CACHE_TIMEOUT)

    Dim tData As TypeStackData = PeekStackData()
    With tData.oDP
      ' Identifies the current symbol. Together with the sub key, the same requested series is
      ' cached separately for each main symbol.
      Dim sMainKey As String = .Symbol & "-" & .Country & "-" & .Exchange & "-" & CType(.SymbolType, Int32)
      ' Periodicity and Compression are this module's properties, so they read the top frame
      ' again. Example: symbol "XYZ", empty country and exchange, type -1, periodicity 2 and
      ' compression 1 give "XYZ----1-002-001".
      Dim sSubKey As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & CType(nSymbolType, Int32) & "-" & CType(Periodicity, Int32).ToString.PadLeft(3, "0"c) & "-" & Compression.ToString.PadLeft(3, "0"c)

      moDataLock.AcquireReaderLock(TIMEOUT)
      Try

        Dim colDataArrays As SortedList(Of String, TypeDataArrays)
        ' The fast path needs all of these: the cache is within its timeout, both keys exist, and
        ' the stored array length equals the current NumRec. The length check rejects data cached
        ' before the main symbol gained records. Returning inside the Try still releases the lock
        ' through Finally.
        If dCacheTimeout >= Date.Now.Subtract(mdCacheLastCreated) AndAlso mcolDataArrays.ContainsKey(sMainKey) Then
          colDataArrays = mcolDataArrays.Item(sMainKey)
          If colDataArrays.ContainsKey(sSubKey) Then
            Dim tDataArray As TypeDataArrays = colDataArrays.Item(sSubKey)
            Dim afData() As Single = tDataArray.GetDataArray(nField)
            If ((afData IsNot Nothing) AndAlso (afData.Length = .NumRec)) Then
              Return afData
            End If
          End If
        End If

      Finally
        moDataLock.ReleaseReaderLock()
      End Try

      ' The reader lock was released first, so another thread may have filled or expired the entry
      ' in between. Everything is therefore checked again under the writer lock.
      moDataLock.AcquireWriterLock(TIMEOUT)
      Try
        ' Once the cache is older than the timeout, the whole cache is emptied. The main key is
        ' then missing, so the next block recreates it and resets the timestamp. For example, a
        ' cache created at 0 s is rebuilt on the first call after 5 s.
        If dCacheTimeout < Date.Now.Subtract(mdCacheLastCreated) Then
          mcolDataArrays.Clear()
        End If

        'Create a collection for this main key in the global collection
        If mcolDataArrays.ContainsKey(sMainKey) = False Then
          ' A different main symbol evicts everything, so only one main symbol's series are ever
          ' cached.
          mcolDataArrays.Clear()
          mcolDataArrays.Add(sMainKey, New SortedList(Of String, TypeDataArrays))
          mdCacheLastCreated = Now
        End If

        'Add a new struct to the collection for this sub key, if it doesn't already exist, then set a reference to the struct
        Dim colDataArrays As SortedList(Of String, TypeDataArrays) = mcolDataArrays.Item(sMainKey)
        Dim tDataArray As TypeDataArrays
        ' An existing struct is reused so the other fields already loaded for this sub key
        ' survive. A field that is missing or the wrong length falls through to a reload.
        If colDataArrays.ContainsKey(sSubKey) Then
          tDataArray = colDataArrays.Item(sSubKey)
          Dim afData() As Single = tDataArray.GetDataArray(nField)
          If (afData Is Nothing) OrElse (afData.Length <> .NumRec) Then
            'Continue along to load up the array
          Else
            Return afData
          End If
        Else
          tDataArray = New TypeDataArrays
          colDataArrays.Add(sSubKey, tDataArray)
        End If

        'Spawn a new COTDPBase object for given symbol
        Dim afAlignedData() As Single
        ' Fetches a data provider for the requested symbol at the current periodicity and
        ' compression.
        Dim ofDPEx As COTDPBase = DirectCast(.GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, Periodicity, Compression, True), COTDPBase)
        If ofDPEx IsNot Nothing Then
          Dim afData() As Single
          Select Case nField
            Case enuField.enuFieldOpen
              afData = ofDPEx.ArrOpen
            Case enuField.enuFieldHigh
              afData = ofDPEx.ArrHigh
            Case enuField.enuFieldLow
              afData = ofDPEx.ArrLow
            Case enuField.enuFieldClose
              afData = ofDPEx.ArrClose
            Case enuField.enuFieldVolume
              afData = ofDPEx.ArrVolume
            Case Else
              'To prevent the compiler from complaining about a variable not being initialized
              afData = New Single(.NumRec - 1) {}
          End Select

          ' Series are aligned by record mapping rather than copied, because the two symbols'
          ' record counts and dates can differ.
          afAlignedData = AlignFloatData(DirectCast(tData.oDP, CNSDPBase), DirectCast(ofDPEx, CNSDPBase), afData)
        Else
          ' If no provider is returned, a zero-filled array is used. It is cached like real data,
          ' so repeated requests keep returning zeros until the cache expires.
          afAlignedData = New Single(.NumRec - 1) {}
        End If

        tDataArray.SetDataArray(nField, afAlignedData)
        ' Writing the struct back is required because tDataArray is a copy. Without it, the loaded
        ' field would be lost and reloaded on every call.
        colDataArrays.Item(sSubKey) = tDataArray
        Return afAlignedData

      Finally
        moDataLock.ReleaseWriterLock()
      End Try
    End With
  End Function

  Private Function AlignFloatData(ByVal oDPMainSymbol As CNSDPBase, ByVal oDPSymbol As CNSDPBase, ByVal afData() As Single) As Single()
    ' For each main record x, ConvertRecord gives the matching record y in the other symbol. An
    ' in-range y copies that value, and anything else carries the previous value forward. Example:
    ' data {10,11,12} with mapping 0→0, 1→-1, 2→2 yields {10,10,12}. If record 0 has no match, it
    ' stays 0.
    Dim afAlignedData(oDPMainSymbol.NumRec - 1) As Single
    Dim x As Int32
    For x = 0 To oDPMainSymbol.NumRec - 1
      Dim y As Int32 = VTUtility80.CStrategyBlockUtils.ConvertRecord(DirectCast(oDPMainSymbol, COTDPBase), DirectCast(oDPSymbol, COTDPBase), x, True, False)
      If y >= 0 AndAlso y < afData.Length Then
        afAlignedData(x) = afData(y)

      ElseIf x > 0 Then
        'Carry forward the previous value
        afAlignedData(x) = afAlignedData(x - 1)

      End If
    Next
    Return afAlignedData
  End Function

#End Region 'Symbol Data Routines

  'Accessor - hide the actual signal object from the system
  Friend Function GetSignalObj() As CSignalsBase
    ' Fails with a NullReferenceException after _Terminate, because moSig is Nothing until
    ' _Initialize runs again.
    Return moSig.SignalObj
  End Function

End Module
