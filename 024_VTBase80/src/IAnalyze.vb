Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity. SetupData, DirtySetup, GetSignalInfo and CurrentSignal key
''' their results by periodicity plus compression, and some also by strategy. The same
''' periodicity with another compression is therefore a separate entry. All identity properties
''' are read-only, so consumers cannot retarget the instrument.
''' </summary>
<Guid("855AB29B-9F5C-41D3-8756-319FCE5DC271")> _
Public Interface IAnalyze
    ''' <summary>
    ''' Symbol, Country, Exchange and SymbolType together identify the instrument. Other
    ''' interfaces here pass the same four-part key as separate arguments.
    ''' </summary>
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property BacktestOutOfDate() As Boolean

    ''' <summary>
    ''' Gets the setup data that the user has created for the specific
    ''' strategy.  Setup is related to backtesting and the ability for the
    ''' user to modify the trade, strategy, etc, and then to recalculate these
    ''' values.
    ''' </summary>
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Set and get the dirty flag based on setup.  If user has 
    ''' changed the signal (for MDA), then returns that it is set as the current signal.  Otherwise,
    ''' it returns the signal originally computed with the strategy.
    ''' </summary>
    ''' <value>Boolean</value>
    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean


    ''' <param name="lSignalCurrent">Trading signal (see CTSignal.bas) for current bar.  Data from current bar.</param>
    ''' <param name="nCurrentAdv">Advice for trading during current bar.  
    ''' Looking at advice from perspective of current bar's close.</param>
    ''' <param name="lBarsInTrade">Current number of bars in trade - updated as new bars come in and as trading recommendations are made.  
    ''' If this section of BT code is running, then we assume we are in a trade.</param>
    ''' <param name="lSignalPreviousBar">Trading signal (see CTSignal.bas) for the previous bar.</param>
    ''' <param name="nPreviousAdv">Advice for trading during the previous bar.  
    ''' Looking at advice from perspective of previous bar's close.</param>
    ''' <param name="nSignalCurrentUnMasked">Non-masked trading signal (see CTSignal.bas) for the current bar (trade in or out of market).</param>
    ''' <param name="nSignalPreviousUnMasked">Non-masked trading signal (see CTSignal.bas) for the previous bar (trade in or out of market).</param>
    ''' <param name="sStrategy">Used to obtain the signal in an alert notify.</param>
    ''' <param name="nEnumSignalCurrent">Used to obtain the signal in an alert notify.</param>
    ''' <param name="nEnumSignalpreviousBar">Used to obtain the signal in an alert notify.</param>
    ''' <remarks>Returns nonBacktested data.  Use SetupData to retrieve updated data. 
    ''' </remarks>
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef lSignalCurrent As Int32, _
        ByRef nCurrentAdv As Short, _
        ByRef lBarsInTrade As Int32, ByRef lSignalPreviousBar As Int32, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Int32, _
        ByRef nSignalPreviousUnMasked As Int32, ByRef sStrategy As String, ByRef nEnumSignalCurrent As enuSignals, ByRef nEnumSignalpreviousBar As enuSignals)


    ''' <summary>
    ''' This is a Sub with a ByRef array, so the implementation sizes the array. No separate
    ''' count is returned, so an empty result shows only through the array.
    ''' </summary>
    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As TypePatternInfo)


    ''' <summary>
    ''' Signal doesn't seem to have a specific purpose here.  Returns the value of
    ''' the signal for the last bar in the specified periodicity.
    ''' </summary>
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer


End Interface
