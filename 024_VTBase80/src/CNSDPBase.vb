''' <summary>
''' The data pack as plug-ins, blocks and charts read it: one symbol's bars in one time frame,
''' held in parallel arrays indexed from 0 to NumRec - 1. The pack that holds the data (CDP in
''' VTVotingEngine80, through COTDPBase) supplies every member; the base keeps only the profit and
''' option data that are handed on to it. Through INSDP it serves callers of the interface.
''' </summary>
Public MustInherit Class CNSDPBase
    Implements INSDP

#Region "Identity"

    ''' <summary>
    ''' Of the identity members, only Period and TradePeriod are mapped to INSDP, so Symbol,
    ''' Country, Exchange and SymbolType are reachable only through a CNSDPBase reference; they are
    ''' also the arguments that GetDPEx takes to fetch another pack.
    ''' </summary>
    Public MustOverride ReadOnly Property Symbol() As String
    Public MustOverride ReadOnly Property Country() As String
    Public MustOverride ReadOnly Property Exchange() As String
    Public MustOverride ReadOnly Property SymbolType() As enuSymbolType
    Public MustOverride ReadOnly Property Period() As IPeriod Implements INSDP.Period
    Public MustOverride ReadOnly Property Periodicity() As enuPeriodicity
    Public MustOverride ReadOnly Property Compression() As Short
    Public MustOverride ReadOnly Property TickSize() As Double
    ''' <summary>
    ''' TradePeriod takes its own periodicity and compression, so it can be asked about a time frame
    ''' other than the pack's own Periodicity and Compression.
    ''' </summary>
    Public MustOverride ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements INSDP.TradePeriod

#End Region

#Region "Data Access"

    ' Number of valid records in the arrays; 0 means no data.
    Public MustOverride ReadOnly Property NumRec() As Integer Implements INSDP.NumRec

    ' Whole series, as stored.
    Public MustOverride Function ArrOpen() As Single()
    ''' <summary>
    ''' Like ArrOpen, these series are declared as functions, but INSDP exposes them as read-only
    ''' properties, and a function can't implement a property; the private wrappers in the INSDP
    ''' region bridge the two, while ArrOpenInt is already a property and implements INSDP directly.
    ''' </summary>
    Public MustOverride Function ArrHigh() As Single()
    Public MustOverride Function ArrLow() As Single()
    Public MustOverride Function ArrClose() As Single()
    Public MustOverride Function ArrVolume() As Single()
    Public MustOverride Function ArrDate() As Date()
    Public MustOverride ReadOnly Property ArrOpenInt() As Single() Implements INSDP.ArrOpenInt

    ' One record.
    Public MustOverride ReadOnly Property Open(ByVal lRec As Integer) As Single Implements INSDP.Open
    ''' <summary>
    ''' Each per-record member takes a record index, which by the arrays' layout runs from 0 to
    ''' NumRec - 1.
    ''' </summary>
    Public MustOverride ReadOnly Property High(ByVal lRec As Integer) As Single Implements INSDP.High
    Public MustOverride ReadOnly Property Low(ByVal lRec As Integer) As Single Implements INSDP.Low
    Public MustOverride ReadOnly Property Close(ByVal lRec As Integer) As Single Implements INSDP.Close
    Public MustOverride ReadOnly Property Volume(ByVal lRec As Integer) As Single Implements INSDP.Volume
    Public MustOverride ReadOnly Property [Date](ByVal lRec As Integer) As Date Implements INSDP.Date
    Public MustOverride ReadOnly Property CloseDate(ByVal lRec As Integer) As Date Implements INSDP.CloseDate
    Public MustOverride ReadOnly Property OpenInt(ByVal lRec As Integer) As Single Implements INSDP.OpenInt
    ''' <summary>
    ''' TBO is the only per-record member that can be written, and it is not part of INSDP.
    ''' </summary>
    Public MustOverride Property TBO(ByVal lRec As Integer) As Integer
    ''' <summary>
    ''' ATREx takes its own period count, while ATR takes only the record.
    ''' </summary>
    Public MustOverride ReadOnly Property ATR(ByVal lRec As Integer) As Single Implements INSDP.ATR
    Public MustOverride ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single Implements INSDP.ATREx

    ' Record number of a date, 0 when none lies within 180 days before it.
    Public MustOverride Function FindRecordByDate(ByVal dDate As Date) As Integer Implements INSDP.FindRecordByDate
    ''' <summary>
    ''' Counterpart of FindRecordByDate for the CloseDate series.
    ''' </summary>
    Public MustOverride Function FindRecordByCloseDate(ByVal dDate As Date) As Integer Implements INSDP.FindRecordByCloseDate

#End Region

#Region "Other Time Frames"

    ''' <summary>
    ''' GetDP takes no symbol, only a confirmation type and a time frame, while GetDPEx names the
    ''' symbol explicitly and GetDPExEx adds bKeepReference; all three return CNSDPBase, and the
    ''' INSDP wrappers below hand the result on as INSDP.
    ''' </summary>
    Public MustOverride Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Public MustOverride Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Public MustOverride Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As CNSDPBase

#End Region

#Region "Profit, Options and Pairs"

    ''' <summary>
    ''' ProfitData and OptionData are the only auto-implemented, overridable members, so their
    ''' values live in the base and stay Nothing until set; OptionData serves INSDP directly,
    ''' ProfitData does not.
    ''' </summary>
    Public Overridable Property ProfitData() As IProfitData
    Public Overridable Property OptionData() As IOptionable Implements INSDP.OptionData
    Public MustOverride ReadOnly Property SupportsOptions() As Boolean Implements INSDP.SupportsOptions

    ' A pair trader pack is the spread of PairDP1 and PairDP2, combined by SpreadOperation.
    Public MustOverride Property IsPairTrader() As Boolean
    Public MustOverride Property SpreadOperation() As enuSpreadOperation
    Public MustOverride Property PairDP1() As IOTDP
    Public MustOverride Property PairDP2() As IOTDP
    ''' <summary>
    ''' Pair prices are looked up by date and price type, while pair weights are looked up by record
    ''' index.
    ''' </summary>
    Public MustOverride ReadOnly Property PairPrice1(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
    Public MustOverride ReadOnly Property PairPrice2(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
    Public MustOverride ReadOnly Property PairWeight1(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property PairWeight2(ByVal nRec As Integer) As Single

#End Region

#Region "INSDP"

    ''' <summary>
    ''' These wrappers are private, so they are reached only through an INSDP reference; each calls
    ''' the overridable member, so the derived pack's implementation supplies the data.
    ''' </summary>
    Private ReadOnly Property INSDP_ArrOpen() As Single() Implements INSDP.ArrOpen
        Get
            Return ArrOpen()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrHigh() As Single() Implements INSDP.ArrHigh
        Get
            Return ArrHigh()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrLow() As Single() Implements INSDP.ArrLow
        Get
            Return ArrLow()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrClose() As Single() Implements INSDP.ArrClose
        Get
            Return ArrClose()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrVolume() As Single() Implements INSDP.ArrVolume
        Get
            Return ArrVolume()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrDate() As Date() Implements INSDP.ArrDate
        Get
            Return ArrDate()
        End Get
    End Property
    ''' <summary>
    ''' CNSDPBase implements INSDP, so the returned pack widens to INSDP without a cast, and a
    ''' Nothing result passes through as Nothing.
    ''' </summary>
    Private Function INSDP_GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP Implements INSDP.GetDP
        Return GetDP(nType, nPeriodicity, nCompression)
    End Function
    Private Function INSDP_GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP Implements INSDP.GetDPEx
        Return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Function
    ''' <summary>
    ''' bKeepReference is passed on unchanged; what it does is decided by the derived pack's
    ''' GetDPExEx.
    ''' </summary>
    Private Function INSDP_GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP Implements INSDP.GetDPExEx
        Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, bKeepReference)
    End Function

#End Region

End Class
