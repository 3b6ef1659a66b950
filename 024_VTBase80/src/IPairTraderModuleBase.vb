Imports System
Imports System.Runtime.InteropServices


'********************************************************
'The IPairTraderModuleBase interface provides a standard interface for the system that allows
'for visualization of the Pair Tool analysis functionality. The pair tool can be used to graphically
'identify the most profitable trading of pairs based on historical analysis of selected symbols. 
'The pair analysis is done on pair member spread analysis for the price, volume, profit and level of risk. 
'*********************************************************

<Guid("6850BF30-33BD-492F-85E7-D808240FF2A7")> Public Interface IPairTraderModuleBase

    ''' <summary>
    ''' Initialize takes the parent form's handle as a 32-bit Integer, and bLoadSettings chooses
    ''' whether the module's saved settings are loaded. The host loads the module's DLL first and
    ''' then calls this.
    ''' </summary>
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean) 'Load a dll with the above interface and initialize  

    '----------------------------------------------
    'ShowUI () 
    '<summary>
    ''' Shows the pair tool
    '''</summary> 
    Sub ShowUI()

    ''' <summary>
    ''' Dispose is an ordinary member of this interface. The interface does not inherit IDisposable,
    ''' so a Using block never calls it. The host must call it itself when the pair tool is closed.
    ''' </summary>
    Sub Dispose() 'Destroy any objects in UI, and call dispose for each one    

    '----------------------------------------------
    'Analyze    (sSymbol, sCountry, sExchange, nSymbolType, bReloadData) 
    '<summary>
    ''' Predict the impact of a pair on another pair each determined by a symbol. 
    '''</summary>
    '''<param name="sSymbol"> A Symbol has type, country, exchange, currency type, last price, etc </param>       
    '''<param name="sCountry">Symbols specific to the exchange for a given country </param>       
    '''<param name="sExchange">A trading place where trades occur -- Example: "NYSE" </param>       
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="bReloadData">Redownload data to the charts or not. </param>       
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    '----------------------------------------------
    'SetNumBarsDisplayed    (nNumBars) 
    '<summary>
    ''' Number of Data bars to display on the chart
    '''</summary>
    '''<param name="nNumBars">Quantity of bars displayed: range 1 - 200 </param>       
    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)

End Interface
