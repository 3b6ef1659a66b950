Imports System
Imports System.Runtime.InteropServices


''' <summary>
''' This interface shares Initialize, Dispose and Analyze with IPairTraderModuleBase, but its ShowUI
''' takes the symbol to show. The fixed Guid is what COM clients bind to.
''' </summary>
<Guid("FF4261AF-B53F-4A4D-B645-4CD36EB6ABE5")> Public Interface ISeasonalityModuleBase

    '----------------------------------------------
    'Initialize(nParentHandle, bLoadSettings)
    '<summary>
    '  Initializes Seasonality module
    '</summary>
    '<param name="nParentHandle" >Handle of the form to parent the UI for this module's dialogs and graphs (as integer)</param>
    '<param name="bLoadSettings" >Load the default settings for this module(True/False)</param>
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean) 'Load a dll with the above interface and initialize  

    '----------------------------------------------
    'ShowUI () 
    '<summary>
    ''' Shows the Seasonality module UI
    '''</summary> 
    '<param name="sSymbol" >The symbol for the data set that will be changed. </param>        
    '<param name="sCountry" >Symbols specific to the exchange for a given country</param>
    '<param name="sExchange" >A trading place where trades occur Example: "NYSE" </param>
    '<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' This interface does not inherit IDisposable, so Using blocks never call Dispose. The host
    ''' must call it itself.
    ''' </summary>
    Sub Dispose() 'Destroy any objects in UI, and call dispose for each one  

    '----------------------------------------------
    'Analyze    (sSymbol, sCountry, sExchange, nSymbolType, bReloadData) 
    '<summary>
    ''' Analyzes the symbol. 
    '''</summary>
    '<param name="sSymbol" >The symbol for the data set that will be changed. </param>        
    '<param name="sCountry" >Symbols specific to the exchange for a given country</param>
    '<param name="sExchange" >A trading place where trades occur Example: "NYSE" </param>
    '<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>
    '<param name="bReloadData">True/False (Boolean) - Update Data Bars to display</param>
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    ''' <summary>
    ''' MarketRelative works together with ReferenceSymbol, the market-wide symbol the bars are
    ''' compared against.
    ''' </summary>
    Property MarketRelative() As Boolean 'Indicates bars in the historical seasonality display have a relative volatility compared to a broad market index

    ''' <summary>
    ''' ReferenceSymbol is a bare symbol string. Unlike Analyze, it carries no country, exchange or
    ''' symbol type.
    ''' </summary>
    Property ReferenceSymbol() As String 'Reference (market-wide) symbol from the database
End Interface
