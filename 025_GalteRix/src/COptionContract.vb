' Holds one option contract of a chain with its quote and greeks, read from or written to a
' Contract XML element, and prices the same contract on past bars of its underlying. The live
' values are plain fields, set by SetData or Load and returned unchanged by the properties. The
' Hist properties take the underlying's data (CNSDPBase) and a bar index: Stats fetches that day's
' modeled rate and volatility from the data's OptionData, HistPrice asks it for the option price
' at a chosen stock price, and the greeks are recomputed from those. Two comparers sort contracts
' by expiration, then by strike or by moneyness.
Option Strict Off
Option Explicit On

Imports System.Xml

''' <summary>
''' An option contract of a chain: the option (COption) and its last quote and greeks. On a past
''' bar of the underlying (Hist*), the contract is priced from the underlying's modeled volatility
''' and rate (the optionable's history) with Black-Scholes.
''' </summary>
Public Class COptionContract
    Implements IOptionContract

    ''' <summary>
    ''' Starts as a new COption, so SetData and Load can fill its fields without a Contract being
    ''' assigned first.
    ''' </summary>
    Private moContract As IOption = New COption
    ''' <summary>
    ''' Quote and greeks of the last update; they stay 0 until SetData or Load sets them.
    ''' </summary>
    Private mfBid, mfAsk, mfOpen, mfHigh, mfLow, mfLast, mfPrevClose As Single
    Private mfVolume, mfPrevVolume, mfOpenInterest, mfIV, mfDelta, mfGamma, mfTheta, mfVega As Single
    Private mdDate As Date

    Public Property Contract() As IOption Implements IOptionContract.Contract
        Get
            Return moContract
        End Get
        Set(ByVal Value As IOption)
            moContract = Value
        End Set
    End Property

    ''' <summary>Sets the contract's quote (the unit goes to the option).</summary>
    Public Sub SetData(ByVal nUnit As Integer, ByVal fBid As Single, ByVal fAsk As Single, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fLast As Single, ByVal fPrevClose As Single, ByVal fVolume As Single, ByVal fPrevVolume As Single, ByVal fOpenInterest As Single, ByVal fIV As Single, ByVal fDelta As Single, ByVal fGamma As Single, ByVal fTheta As Single, ByVal fVega As Single, ByVal dDate As Date)
        ' Only the unit is written to the option; the strike, expiration and side must already be
        ' on Contract.
        moContract.Unit = nUnit
        mfBid = fBid : mfAsk = fAsk : mfOpen = fOpen : mfHigh = fHigh : mfLow = fLow : mfLast = fLast
        mfPrevClose = fPrevClose : mfVolume = fVolume : mfPrevVolume = fPrevVolume : mfOpenInterest = fOpenInterest
        mfIV = fIV : mfDelta = fDelta : mfGamma = fGamma : mfTheta = fTheta : mfVega = fVega
        mdDate = dDate
    End Sub

    Public ReadOnly Property Bid() As Single Implements IOptionContract.Bid
        Get
            Return mfBid
        End Get
    End Property

    Public ReadOnly Property Ask() As Single Implements IOptionContract.Ask
        Get
            Return mfAsk
        End Get
    End Property

    Public ReadOnly Property Open() As Single Implements IOptionContract.Open
        Get
            Return mfOpen
        End Get
    End Property

    Public ReadOnly Property High() As Single Implements IOptionContract.High
        Get
            Return mfHigh
        End Get
    End Property

    Public ReadOnly Property Low() As Single Implements IOptionContract.Low
        Get
            Return mfLow
        End Get
    End Property

    Public ReadOnly Property Last() As Single Implements IOptionContract.Last
        Get
            Return mfLast
        End Get
    End Property

    Public ReadOnly Property PrevClose() As Single Implements IOptionContract.PrevClose
        Get
            Return mfPrevClose
        End Get
    End Property

    Public ReadOnly Property Change() As Single Implements IOptionContract.Change
        Get
            ' A missing last or previous close, held as 0, gives no change rather than a jump from
            ' or to 0.
            If mfPrevClose = 0 OrElse mfLast = 0 Then Return 0
            Return mfLast - mfPrevClose
        End Get
    End Property

    Public ReadOnly Property ChangePct() As Single Implements IOptionContract.ChangePct
        Get
            If mfPrevClose = 0 OrElse mfLast = 0 Then Return 0
            ' Percent of the previous close: a last of 2.50 after 2.00 gives 100 × 0.50 / 2.00 =
            ' 25.
            Return 100 * (mfLast - mfPrevClose) / mfPrevClose
        End Get
    End Property

    Public ReadOnly Property Volume() As Single Implements IOptionContract.Volume
        Get
            Return mfVolume
        End Get
    End Property

    Public ReadOnly Property PrevVolume() As Single Implements IOptionContract.PrevVolume
        Get
            Return mfPrevVolume
        End Get
    End Property

    Public ReadOnly Property OpenInterest() As Single Implements IOptionContract.OpenInterest
        Get
            Return mfOpenInterest
        End Get
    End Property

    Public ReadOnly Property IV() As Single Implements IOptionContract.IV
        Get
            Return mfIV
        End Get
    End Property

    Public ReadOnly Property Delta() As Single Implements IOptionContract.Delta
        Get
            Return mfDelta
        End Get
    End Property

    Public ReadOnly Property Theta() As Single Implements IOptionContract.Theta
        Get
            Return mfTheta
        End Get
    End Property

    Public ReadOnly Property Vega() As Single Implements IOptionContract.Vega
        Get
            Return mfVega
        End Get
    End Property

    Public ReadOnly Property Gamma() As Single Implements IOptionContract.Gamma
        Get
            Return mfGamma
        End Get
    End Property

    Public ReadOnly Property [Date]() As Date Implements IOptionContract.Date
        Get
            Return mdDate
        End Get
    End Property

#Region "Modeled history"

    ''' <summary>The modeled rate and volatility of the bar's date; False without history.</summary>
    Private Function Stats(ByVal oDp As CNSDPBase, ByVal nRec As Integer, ByRef fRate As Single, ByRef fIV As Single) As Boolean
        ' Fails when there is no data, when the data has no option history, or when the index is
        ' outside 0 to NumRec - 1. Otherwise GetOptionStats is asked for the rate and volatility
        ' of the bar's date, for this side, strike and expiration at the bar's close, and its own
        ' success is returned.
        If oDp Is Nothing OrElse oDp.OptionData Is Nothing OrElse nRec < 0 OrElse nRec >= oDp.NumRec Then Return False
        Return oDp.OptionData.GetOptionStats(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Close(nRec), fRate, fIV)
    End Function

    Private Function HistPrice(ByVal oDp As CNSDPBase, ByVal nRec As Integer, ByVal fStock As Single) As Single
        ' Applies the same guards as Stats and returns 0 on them. The price comes from
        ' OptionData.OptionPrice at the bar's date for this contract, with fStock as the
        ' underlying's price, so the Hist prices differ only in that stock price.
        If oDp Is Nothing OrElse oDp.OptionData Is Nothing OrElse nRec < 0 OrElse nRec >= oDp.NumRec Then Return 0
        Return oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, fStock)
    End Function

    Default Public ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistClose
        Get
            ' As the default property, oContract(oDp, nRec) reads this: the price at the bar's
            ' close.
            Return HistPrice(oDp, nRec, oDp.Close(nRec))
        End Get
    End Property

    Public ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistOpen
        Get
            Return HistPrice(oDp, nRec, oDp.Open(nRec))
        End Get
    End Property

    ''' <summary>A call is worth most at the underlying's high, a put at its low.</summary>
    Public ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistHigh
        Get
            ' For a call on a bar with a high of 55 and a low of 45, HistHigh prices the contract
            ' at 55 and HistLow at 45; a put swaps the two.
            Return HistPrice(oDp, nRec, If(moContract.Call, oDp.High(nRec), oDp.Low(nRec)))
        End Get
    End Property

    Public ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistLow
        Get
            Return HistPrice(oDp, nRec, If(moContract.Call, oDp.Low(nRec), oDp.High(nRec)))
        End Get
    End Property

    Public ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistIV
        Get
            Dim fRate, fIV As Single
            ' Returns 0 when Stats fails, the same value a caller gets from a modeled volatility
            ' of 0.
            If Not Stats(oDp, nRec, fRate, fIV) Then Return 0
            Return fIV
        End Get
    End Property

    Public ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistInterest
        Get
            Dim fRate, fIV As Single
            If Not Stats(oDp, nRec, fRate, fIV) Then Return 0
            Return fRate
        End Get
    End Property

    Public ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistDelta
        Get
            Dim fRate, fIV As Single, dDelta As Double
            If Not Stats(oDp, nRec, fRate, fIV) Then Return 0
            ' Delta takes the expiration and bar dates and is computed at the bar's close with the
            ' modeled rate and volatility; a failed Stats and a failed calculation both give 0.
            If Not OptionCalculateDelta(moContract.Call, oDp.Close(nRec), moContract.StrikePrice, fRate, fIV, moContract.ExpirationDate, oDp.Date(nRec), dDelta) Then Return 0
            Return CSng(dDelta)
        End Get
    End Property

    Public ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistGamma
        Get
            Dim fRate, fIV, fGamma As Single
            If Not Stats(oDp, nRec, fRate, fIV) Then Return 0
            ' Gamma takes a day count instead of dates. The date parts alone are subtracted, so an
            ' expiration ten days after the bar gives 10 whatever the times of day.
            Dim nDays As Integer = CInt(moContract.ExpirationDate.Date.Subtract(oDp.Date(nRec).Date).TotalDays)
            If Not OptionCalculateGamma(moContract.Call, oDp.Close(nRec), moContract.StrikePrice, fRate, fIV, nDays, fGamma) Then Return 0
            Return fGamma
        End Get
    End Property

    Public ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistTheta
        Get
            Dim fRate, fIV, fTheta As Single
            If Not Stats(oDp, nRec, fRate, fIV) Then Return 0
            ' As in HistDelta, theta takes both dates and falls back to 0 on either failure.
            If Not OptionCalculateTheta(moContract.Call, oDp.Close(nRec), moContract.StrikePrice, fRate, fIV, moContract.ExpirationDate, oDp.Date(nRec), fTheta) Then Return 0
            Return fTheta
        End Get
    End Property

#End Region

#Region "Chain file"

    ''' <summary>
    ''' Reads a Contract element of a chain file (its option symbol, strike, expiration, unit and
    ''' quote as attributes); False when it isn't a valid contract of sUnderlying.
    ''' </summary>
    Public Function Load(ByVal oNode As XmlNode, ByVal sUnderlying As String) As Boolean
        Dim sSymbol As String = GetXMLValue(oNode, "@Symbol")
        ' A missing Symbol attribute rejects the element before anything on the contract changes.
        If sSymbol.Length = 0 Then Return False
        With moContract
            .Symbol = sSymbol
            .UnderlyingSymbol = sUnderlying
            ' Only the exact text 1 marks a call; anything else makes a put.
            .Call = GetXMLValue(oNode, "@Call") = "1"
            ' Val reads the leading number and gives 0 for a missing or non-numeric strike, which
            ' fails the final test.
            .StrikePrice = CSng(Val(GetXMLValue(oNode, "@Strike")))
            .ExpirationDate = DateStringToUS(GetXMLValue(oNode, "@Expiration"))
            .Unit = CInt(Val(GetXMLValue(oNode, "@Unit")))
            .IsFromRealChain = True
            ' The type is derived from the expiration set just above, so this line must come after
            ' it.
            .Type = DetermineOptionType(.ExpirationDate)
        End With
        mfBid = Number(oNode, "@Bid") : mfAsk = Number(oNode, "@Ask") : mfOpen = Number(oNode, "@Open")
        mfHigh = Number(oNode, "@High") : mfLow = Number(oNode, "@Low") : mfLast = Number(oNode, "@Last")
        mfPrevClose = Number(oNode, "@PrevClose") : mfVolume = Number(oNode, "@Volume") : mfPrevVolume = Number(oNode, "@PrevVolume")
        mfOpenInterest = Number(oNode, "@OpenInterest") : mfIV = Number(oNode, "@IV") : mfDelta = Number(oNode, "@Delta")
        mfGamma = Number(oNode, "@Gamma") : mfTheta = Number(oNode, "@Theta") : mfVega = Number(oNode, "@Vega")
        mdDate = DateStringToUS(GetXMLValue(oNode, "@Date"))
        ' Reports the contract invalid without a positive strike or a real expiration, after its
        ' fields and quote have already been overwritten from this element.
        Return moContract.StrikePrice > 0 AndAlso moContract.ExpirationDate > gdNULL_DATE
    End Function

    Private Shared Function Number(ByVal oNode As XmlNode, ByVal sXPath As String) As Single
        Dim fValue As Single
        ' Parsed with the invariant culture, so a decimal point reads the same in any locale; a
        ' missing or malformed attribute leaves 0.
        Single.TryParse(GetXMLValue(oNode, sXPath), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fValue)
        Return fValue
    End Function

    ''' <summary>Writes the contract as a Contract element (what Load reads).</summary>
    Public Sub Save(ByVal oWriter As XmlTextWriter)
        XMLNewLine(oWriter, 2)
        oWriter.WriteStartElement("Contract")
        oWriter.WriteAttributeString("Symbol", moContract.Symbol)
        ' Written as 1 or 0, matching the exact test Load makes.
        oWriter.WriteAttributeString("Call", If(moContract.Call, "1", "0"))
        oWriter.WriteAttributeString("Strike", NumericToUS(moContract.StrikePrice))
        oWriter.WriteAttributeString("Expiration", DateFormatToUS(moContract.ExpirationDate))
        oWriter.WriteAttributeString("Unit", NumericToUS(moContract.Unit))
        ' Each attribute name matches the one Load reads into the same field.
        For Each oValue As KeyValuePair(Of String, Single) In New KeyValuePair(Of String, Single)() { _
                New KeyValuePair(Of String, Single)("Bid", mfBid), New KeyValuePair(Of String, Single)("Ask", mfAsk), _
                New KeyValuePair(Of String, Single)("Open", mfOpen), New KeyValuePair(Of String, Single)("High", mfHigh), _
                New KeyValuePair(Of String, Single)("Low", mfLow), New KeyValuePair(Of String, Single)("Last", mfLast), _
                New KeyValuePair(Of String, Single)("PrevClose", mfPrevClose), New KeyValuePair(Of String, Single)("Volume", mfVolume), _
                New KeyValuePair(Of String, Single)("PrevVolume", mfPrevVolume), New KeyValuePair(Of String, Single)("OpenInterest", mfOpenInterest), _
                New KeyValuePair(Of String, Single)("IV", mfIV), New KeyValuePair(Of String, Single)("Delta", mfDelta), _
                New KeyValuePair(Of String, Single)("Gamma", mfGamma), New KeyValuePair(Of String, Single)("Theta", mfTheta), _
                New KeyValuePair(Of String, Single)("Vega", mfVega)}
            oWriter.WriteAttributeString(oValue.Key, NumericToUS(oValue.Value))
        Next
        oWriter.WriteAttributeString("Date", DateFormatToUS(mdDate))
        oWriter.WriteEndElement()
    End Sub

#End Region

End Class

''' <summary>Orders contracts by expiration, then strike.</summary>
Public Class COptionContractDateStrikeComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim oX As IOption = CType(x, IOptionContract).Contract
        Dim oY As IOption = CType(y, IOptionContract).Contract
        ' Earlier expiration first; within an expiration, lower strike first, whether call or put.
        Dim nResult As Integer = oX.ExpirationDate.CompareTo(oY.ExpirationDate)
        If nResult <> 0 Then Return nResult
        Return oX.StrikePrice.CompareTo(oY.StrikePrice)
    End Function

End Class

''' <summary>
''' Orders contracts by expiration, then from deepest in the money to farthest out of it at the
''' stock price.
''' </summary>
Public Class COptionContractITMComparer
    Implements IComparer

    ''' <summary>
    ''' The underlying's price that every moneyness value is measured from.
    ''' </summary>
    Private ReadOnly mfStock As Single

    Public Sub New(ByVal fStock As Single)
        mfStock = fStock
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim oX As IOption = CType(x, IOptionContract).Contract
        Dim oY As IOption = CType(y, IOptionContract).Contract
        Dim nResult As Integer = oX.ExpirationDate.CompareTo(oY.ExpirationDate)
        If nResult <> 0 Then Return nResult
        ' y and x are swapped so that the largest moneyness sorts first: at a stock price of 50, a
        ' 45 call (+5) comes before a 55 call (-5).
        Return Moneyness(oY).CompareTo(Moneyness(oX))
    End Function

    Private Function Moneyness(ByVal oOption As IOption) As Single
        ' Positive in the money and negative out of it: at 50, a 45 call gives 5, a 45 put gives
        ' -5 and a 55 put gives 5.
        Return If(oOption.Call, mfStock - oOption.StrikePrice, oOption.StrikePrice - mfStock)
    End Function

End Class
