''' <summary>
''' Holds one price series for a symbol at one periodicity and compression: open, high, low, close,
''' volume, open interest, dates and TBO values, read either as whole arrays or by record index. It
''' locates records by date or TBO and keeps a set of analytical calculations attached to the
''' series, identified by string. It can copy itself, take new bars one at a time or in batches, and
''' reach related series and the symbol object. Initialize receives the trade period, manager, COT
''' and seasonality objects together with the symbol identity and tick size.
''' </summary>
<System.Runtime.InteropServices.Guid("8FE01456-A0D8-4B23-8BA7-9F88F2FE9D66")> _
Public Interface IOTDP

    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData)

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property TickSize() As Double

    Property InitialSize() As Integer
    ReadOnly Property TradePeriodPC() As INSTradePeriodPC

    ReadOnly Property NumRec() As Integer
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ReadOnly Property ArrTBO() As Integer()
    ReadOnly Property ArrOpenInt() As Single()

    ''' <summary>
    ''' Open is the Default property, so oDP(lRec) reads the open of record lRec.
    ''' </summary>
    Default ReadOnly Property Open(ByVal lRec As Integer) As Single
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ''' <summary>
    ''' TBO is the only per-record property that can be written; InitialSize and ProfitData are the
    ''' only other writable properties.
    ''' </summary>
    Property TBO(ByVal lRec As Integer) As Integer
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

    Property ProfitData() As IProfitData

    ReadOnly Property Dirty() As Boolean

    ''' <summary>
    ''' Both lookups return an Integer record index, one for a date and one for a TBO.
    ''' </summary>
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
    ''' <summary>
    ''' These conversions take a periodicity and compression explicitly, while the INSTradePeriodPC
    ''' conversions take only the date or TBO.
    ''' </summary>
    Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    ' Removes any Analytical Data Calculated for the DP
    Sub RemoveCalculations(ByVal bIncludeNative As Boolean)

    ' Adds an Analytical Data calculation
    Sub AddCalculation(ByVal oCalculations As INSCalculations)

    ' Checks if a calculation exist
    Function CalculationExist(ByVal sIdentifier As String) As Boolean

    ' Gets a DP calculation
    Function GetCalculation(ByVal sIdentifier As String) As INSCalculations
    ' Removes an Analytical Data Calculation
    Sub RemoveCalculation(ByVal oCalculations As INSCalculations)

    ' Updating a calculation
    Sub UpdateCalculations(ByVal lStartRec As Integer)

    ''' <summary>
    ''' GetDPCalculation returns an INSCalculations for an enuDPCalculationType, an enuTerm and a
    ''' ByRef Single array of parameters.
    ''' </summary>
    Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations

    Function Copy() As IOTDP
    ''' <summary>
    ''' Copy is overloaded, taking either no arguments or a record count nNumRec.
    ''' </summary>
    Function Copy(ByVal nNumRec As Integer) As IOTDP

    ''' <summary>
    ''' AddBar takes one bar with its date, TBO and a bLastBar flag. AddBarsToDP takes arrays for
    ''' nNumBars bars with no TBO values and returns an Integer.
    ''' </summary>
    Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
    Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single) As Integer

    ''' <summary>
    ''' GetDP reaches a related series by confirmation type, GetDPEx by full symbol identity, and
    ''' GetDPExEx adds a bKeepReference flag; all three take the target periodicity and compression.
    ''' </summary>
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP

    ' Setting a Price to a DP
    Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
    ''' <summary>
    ''' SetPriceArr carries no TBO array; SetArrTBO is the separate entry point for those values.
    ''' </summary>
    Sub SetArrTBO(ByRef alTBO() As Integer)
    Sub SetNumRec(ByVal lNumRec As Integer)
    ''' <summary>
    ''' Unlike the array setter, SetPrice and SetDate take single values with an Integer lNumRec;
    ''' SetDate passes its Date ByRef.
    ''' </summary>
    Sub SetPrice(ByVal lNumRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
    Sub SetDate(ByVal lNumRec As Integer, ByRef dDate As Date)

    Function GetSymbolObject() As INSSymbol
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Returns an Integer for a market date and an enuPivotPointType.
    ''' </summary>
    Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer

End Interface
