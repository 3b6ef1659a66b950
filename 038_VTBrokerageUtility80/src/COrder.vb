' Implements an order record behind the IOrder interface: each property reads or writes one
' private field, and the class adds field-by-field ordering, cloning, copying from another IOrder
' and loading from a binary stream. Almost every member is a Private interface implementation, so
' callers reach them only through an IOrder reference, not through a COrder variable. The symbol
' type decides how the nested option contract is handled: when it equals enuSymbolType.Option,
' Clone, CopyProperties and FromBinary also clone, copy or read that contract. Clone assigns
' through the property setters, so their date cleaning and null-to-empty handling apply, while
' CopyProperties and FromBinary write the fields directly. Deriving from MarshalByRefObject and
' returning no lifetime service lets the order be used by reference across remoting boundaries
' without its lease running out.
Option Explicit On

Imports System.IO
Imports VTBase80.modNumbers
Imports VTBase80.modOTError
Imports VTBase80.EVENTS
Imports VTBase80

Partial Public Class COrder
    Inherits MarshalByRefObject
    Implements VTBase80.IOrder

    ''' <summary>
    ''' In .NET remoting, a Nothing lifetime service means the remoted object gets an infinite
    ''' lease, so a client holding a proxy is not cut off by lease expiry.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Dim sDetails As String = String.Empty
        Try
            Return Nothing
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sDetails)
            ' Reached only when FilterNativeException accepts the exception; sDetails starts
            ' empty, is passed to the filter, and is appended under its own heading after the
            ' managed stack trace in the log entry.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sDetails, False)
        End Try
    End Function

    ''' <summary>
    ''' Orders two IOrder values by comparing fields in a fixed sequence, from AccountName through
    ''' UnderlyerSymbolType and then the option contract. It returns the first non-zero result, so
    ''' an earlier field always outweighs a later one. TimeLimit and StopLossType take no part. If
    ''' every compared field is equal the result is zero.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim nResult As Integer = 0

        Dim sDetails As String = String.Empty
        Try

            ' A missing argument returns -1 instead of throwing, so this instance is reported as
            ' smaller than Nothing.
            If oObject Is Nothing Then
                CompareTo = -1
                Exit Function
            End If

            ' Any object that is not an IOrder gets the same -1 as Nothing, so callers cannot tell
            ' the two cases apart from the result.
            If TypeOf oObject IsNot IOrder Then
                CompareTo = -1
                Exit Function
            End If

            ' The narrowing from Object to IOrder is implicit, which needs Option Strict to be
            ' off; the TypeOf test above ensures the conversion cannot fail.
            Dim oIn As IOrder = oObject

            ' Each step calls CompareTo on the argument's value and passes this instance's field,
            ' so the sign is taken from the argument's point of view. For example, an argument
            ' account "B" against this account "A" gives a positive result. String.CompareTo is
            ' culture-sensitive.
            nResult = oIn.AccountName.CompareTo(msAccountName)
            ' VB converts the Integer to Boolean, so any non-zero result, negative or positive,
            ' counts as True and ends the comparison here.
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            ' Boolean.CompareTo ranks True above False. An acknowledged argument against an
            ' unacknowledged order therefore returns 1 at this step.
            nResult = oIn.Acknowledged.CompareTo(mbAcknowledged)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            ' Dates compare chronologically, so a later bar date on the argument gives a positive
            ' result.
            nResult = oIn.BarExecutedDate.CompareTo(mdBarExecutedDate)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.BarSubmittedDate.CompareTo(mdBarSubmittedDate)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Commission.CompareTo(mdCommission)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Compression.CompareTo(mnCompression)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Country.CompareTo(msCountry)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Exchange.CompareTo(msExchange)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.ExecutionDate.CompareTo(mdExecutionDate)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.ExecutionPrice.CompareTo(mdExecutionPrice)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Margin.CompareTo(mdMargin)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Message.CompareTo(msMessage)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            ' Enum fields compare by their underlying numeric values, not by their names.
            nResult = oIn.OrderClass.CompareTo(mnOrderClass)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.OrderAction.CompareTo(mnOrderAction)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.OrderAtTime.CompareTo(mdOrderAtTime)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.orderDate.CompareTo(mdOrderDate)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.OrderEvent.CompareTo(mnOrderEvent)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.orderNumber.CompareTo(msOrderNumber)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.OrderType.CompareTo(mnOrderType)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Periodicity.CompareTo(mnPeriodicity)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.LastPrice.CompareTo(mdLastPrice)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.PriceFactor.CompareTo(mdPriceFactor)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            ' Quantities are Single values, so two quantities that print alike can still differ in
            ' their low bits and decide the order here.
            nResult = oIn.Quantity.CompareTo(mfQuantity)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.QuantityFilled.CompareTo(mfQuantityFilled)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.QuantityFilledLast.CompareTo(mfQuantityFilledLast)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.QuantityRemaining.CompareTo(mfQuantityRemaining)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.QuantityInPosition.CompareTo(mfQuantityInPosition)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Replaceable.CompareTo(mbReplaceable)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Route.CompareTo(msRoute)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.LimitPrice.CompareTo(mdLimitPrice)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.StopPrice.CompareTo(mdStopPrice)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Symbol.CompareTo(msSymbol)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.SymbolType.CompareTo(mnSymbolType)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.TimeInForce.CompareTo(mnTimeInForce)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.Token.CompareTo(msToken)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.TrailOffset.CompareTo(mdTrailOffset)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            ' Submitted is the last plain field; after it, only the underlyer fields and the
            ' option contract remain.
            nResult = oIn.Submitted.CompareTo(mbSubmitted)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.UnderlyerCountry.CompareTo(msUnderlyerCountry)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.UnderlyerExchange.CompareTo(msUnderlyerExchange)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If


            nResult = oIn.UnderlyerSymbol.CompareTo(msUnderlyerSymbol)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            nResult = oIn.UnderlyerSymbolType.CompareTo(mnUnderlyerSymbolType)
            If nResult Then
                CompareTo = nResult
                Exit Function
            End If

            ' The option contracts are compared only when both sides have one. If neither has one,
            ' this step is skipped and nResult stays zero.
            If oIn.OptionContract IsNot Nothing AndAlso moOption IsNot Nothing Then
                nResult = oIn.OptionContract.CompareTo(moOption)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If
            ElseIf oIn.OptionContract Is Nothing AndAlso moOption Is Nothing Then
            Else
                ' When exactly one side has an option contract, the result is -1, no matter which
                ' side lacks it.
                CompareTo = -1
                Exit Function
            End If

            ' Every earlier check has already exited on a non-zero value, so nResult is zero here
            ' unless the option comparison returned zero as well.
            CompareTo = nResult
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sDetails)
            ' If the filter accepts an exception, it is logged and the function returns its
            ' default of zero, which reports the two orders as equal.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sDetails, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds a new COrder and assigns every value through the IOrder setters, so the dates pass
    ''' through CDBUtils.CleanDate and a null OrderNumber, Route, Token or Message becomes "".
    ''' TimeLimit and StopLossType are not carried over and keep the new object's defaults.
    ''' </summary>
    Private Function IOrder_Clone() As IOrder Implements IOrder.Clone
        Dim oClone As IOrder = New COrder
        oClone.AccountName = msAccountName
        oClone.Symbol = msSymbol
        oClone.Country = msCountry
        oClone.Exchange = msExchange
        oClone.SymbolType = mnSymbolType
        oClone.UnderlyerSymbol = msUnderlyerSymbol
        oClone.UnderlyerCountry = msUnderlyerCountry
        oClone.UnderlyerExchange = msUnderlyerExchange
        oClone.UnderlyerSymbolType = mnUnderlyerSymbolType
        oClone.PriceFactor = mdPriceFactor
        oClone.Margin = mdMargin
        oClone.Periodicity = mnPeriodicity
        oClone.Compression = mnCompression
        ' At this point the clone shares this order's option object by reference. Only the option
        ' branch below gives it an independent copy.
        oClone.OptionContract = moOption
        oClone.Acknowledged = mbAcknowledged
        oClone.BarExecutedDate = mdBarExecutedDate
        oClone.BarSubmittedDate = mdBarSubmittedDate
        oClone.OrderDate = mdOrderDate
        oClone.OrderAtTime = mdOrderAtTime
        oClone.ExecutionDate = mdExecutionDate
        oClone.ExecutionPrice = mdExecutionPrice
        oClone.OrderNumber = msOrderNumber
        oClone.Token = msToken
        oClone.Message = msMessage
        oClone.OrderClass = mnOrderClass
        oClone.OrderEvent = mnOrderEvent
        oClone.OrderAction = mnOrderAction
        oClone.OrderType = mnOrderType
        oClone.Route = msRoute
        oClone.LastPrice = mdLastPrice
        oClone.Commission = mdCommission
        oClone.TrailOffset = mdTrailOffset
        oClone.Quantity = mfQuantity
        oClone.QuantityFilled = mfQuantityFilled
        oClone.QuantityFilledLast = mfQuantityFilledLast
        oClone.QuantityRemaining = mfQuantityRemaining
        oClone.QuantityInPosition = mfQuantityInPosition
        oClone.Replaceable = mbReplaceable
        oClone.LimitPrice = mdLimitPrice
        oClone.StopPrice = mdStopPrice
        oClone.TimeInForce = mnTimeInForce
        oClone.Submitted = mbSubmitted
        ' For option orders, the shared reference is replaced with moOption.Clone, so later
        ' changes to either contract do not affect the other. For other symbol types the reference
        ' stays shared.
        If mnSymbolType = CLng(enuSymbolType.Option) Then
            oClone.OptionContract = moOption.Clone
        End If
        Return oClone
    End Function

    ''' <summary>
    ''' Overwrites this order's fields directly from the source without calling the setters, so no
    ''' date cleaning or null-to-empty handling happens. Commission, TimeLimit and StopLossType are
    ''' not among the copied values, so this order keeps its own.
    ''' </summary>
    Private Sub IOrder_CopyProperties(ByVal oOrderSource As IOrder) Implements IOrder.CopyProperties
        msAccountName = oOrderSource.AccountName
        msSymbol = oOrderSource.Symbol
        msCountry = oOrderSource.Country
        msExchange = oOrderSource.Exchange
        mnSymbolType = oOrderSource.SymbolType
        msUnderlyerSymbol = oOrderSource.UnderlyerSymbol
        msUnderlyerCountry = oOrderSource.UnderlyerCountry
        msUnderlyerExchange = oOrderSource.UnderlyerExchange
        mnUnderlyerSymbolType = oOrderSource.UnderlyerSymbolType
        mdPriceFactor = oOrderSource.PriceFactor
        mdMargin = oOrderSource.Margin
        mnPeriodicity = oOrderSource.Periodicity
        mnCompression = oOrderSource.Compression
        ' Takes the source's option reference as is. After this line both orders point to the same
        ' option object.
        moOption = oOrderSource.OptionContract
        mbAcknowledged = oOrderSource.Acknowledged
        mdBarExecutedDate = oOrderSource.BarExecutedDate
        mdBarSubmittedDate = oOrderSource.BarSubmittedDate
        mdLastPrice = oOrderSource.LastPrice
        mdLimitPrice = oOrderSource.LimitPrice
        mdStopPrice = oOrderSource.StopPrice
        mdTrailOffset = oOrderSource.TrailOffset
        mdExecutionDate = oOrderSource.ExecutionDate
        mdExecutionPrice = oOrderSource.ExecutionPrice
        msMessage = oOrderSource.Message
        mnOrderClass = oOrderSource.OrderClass
        mnOrderAction = oOrderSource.OrderAction
        mdOrderAtTime = oOrderSource.OrderAtTime
        mdOrderDate = oOrderSource.OrderDate
        mnOrderEvent = oOrderSource.OrderEvent
        msOrderNumber = oOrderSource.OrderNumber
        mnOrderType = oOrderSource.OrderType
        mfQuantity = oOrderSource.Quantity
        mfQuantityFilled = oOrderSource.QuantityFilled
        mfQuantityFilledLast = oOrderSource.QuantityFilledLast
        mfQuantityRemaining = oOrderSource.QuantityRemaining
        mfQuantityInPosition = oOrderSource.QuantityInPosition
        mbReplaceable = oOrderSource.Replaceable
        msRoute = oOrderSource.Route
        mnTimeInForce = oOrderSource.TimeInForce
        msToken = oOrderSource.Token
        mbSubmitted = oOrderSource.Submitted

        ' For option orders, an option object is created first if the source had none, and then it
        ' is asked to copy the source's OptionContract.
        If mnSymbolType = CLng(enuSymbolType.Option) Then
            If moOption Is Nothing Then moOption = New VTUtility80.COption
            moOption.CopyProperties(oOrderSource.OptionContract)
        End If
    End Sub

    ''' <summary>
    ''' Reads fields in a fixed sequence, and that sequence and the primitive types define the
    ''' stream layout, so a writer must produce exactly the same order. Values are assigned straight
    ''' to the fields, bypassing the setters. TrailOffset, QuantityFilledLast, QuantityRemaining,
    ''' QuantityInPosition, Replaceable and StopLossType are not read and keep their current values.
    ''' </summary>
    Private Sub IOrder_FromBinary(ByVal oReader As System.IO.BinaryReader) Implements IOrder.FromBinary
        msAccountName = CBinaryUtils.StringFromBinary(oReader)
        msSymbol = CBinaryUtils.StringFromBinary(oReader)
        msCountry = CBinaryUtils.StringFromBinary(oReader)
        msExchange = CBinaryUtils.StringFromBinary(oReader)
        ' Enumerations are stored as 16-bit integers and cast back. A value outside the enum's
        ' defined members still converts without error.
        mnSymbolType = CType(oReader.ReadInt16, enuSymbolType)
        msUnderlyerSymbol = CBinaryUtils.StringFromBinary(oReader)
        msUnderlyerCountry = CBinaryUtils.StringFromBinary(oReader)
        msUnderlyerExchange = CBinaryUtils.StringFromBinary(oReader)
        mnUnderlyerSymbolType = CType(oReader.ReadInt16, enuSymbolType)
        mnPeriodicity = CType(oReader.ReadInt16, enuPeriodicity)
        mnCompression = CType(oReader.ReadInt16, Int16)
        msOrderNumber = CBinaryUtils.StringFromBinary(oReader)
        msToken = CBinaryUtils.StringFromBinary(oReader)
        msMessage = CBinaryUtils.StringFromBinary(oReader)
        msRoute = CBinaryUtils.StringFromBinary(oReader)
        mnOrderClass = CType(oReader.ReadInt16, IOrder.enuOrderClass)
        mnOrderAction = CType(oReader.ReadInt16, IOrder.enuOrderAction)
        mnOrderType = CType(oReader.ReadInt16, IOrder.enuOrderType)
        mnOrderEvent = CType(oReader.ReadInt16, IOrder.enuOrderEvent)
        mnTimeInForce = CType(oReader.ReadInt16, IOrder.enuTimeInForce)
        ' TimeLimit is the only 32-bit integer in the layout. It sits between TimeInForce and the
        ' Acknowledged flag.
        mnTimeLimit = oReader.ReadInt32
        mbAcknowledged = oReader.ReadBoolean
        ' Dates travel as OLE Automation doubles. For example, 0.0 becomes midnight on 30 December
        ' 1899, and the fraction of the value gives the time of day.
        mdBarExecutedDate = Date.FromOADate(oReader.ReadDouble)
        mdBarSubmittedDate = Date.FromOADate(oReader.ReadDouble)
        mdOrderDate = Date.FromOADate(oReader.ReadDouble)
        mdExecutionDate = Date.FromOADate(oReader.ReadDouble)
        mdOrderAtTime = Date.FromOADate(oReader.ReadDouble)
        mdExecutionPrice = oReader.ReadDouble
        mdPriceFactor = oReader.ReadDouble
        mdMargin = oReader.ReadDouble
        mdLastPrice = oReader.ReadDouble
        mdLimitPrice = oReader.ReadDouble
        mdStopPrice = oReader.ReadDouble
        ' Quantities are read as Single, while Commission follows them as a Double, so any writer
        ' must keep those widths in this position.
        mfQuantity = oReader.ReadSingle
        mfQuantityFilled = oReader.ReadSingle
        mdCommission = oReader.ReadDouble
        mbSubmitted = oReader.ReadBoolean

        ' Only option orders carry a nested contract. A fresh COption reads its own data from the
        ' same reader right after Submitted, so it consumes the rest of this order's record.
        If mnSymbolType = CLng(enuSymbolType.Option) Then
            moOption = New VTUtility80.COption
            moOption.FromBinary(oReader)
        End If
    End Sub

    ''' <summary>
    ''' Private members that implement an interface can still be called through IOrder; each plain
    ''' accessor here simply reads or writes its field without checks.
    ''' </summary>
    Private Property IOrder_Symbol() As String Implements IOrder.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal nValue As String)
            msSymbol = nValue
        End Set
    End Property

    Private Property IOrder_Country() As String Implements IOrder.Country
        Get
            Return msCountry
        End Get
        Set(ByVal nValue As String)
            msCountry = nValue
        End Set
    End Property

    Private Property IOrder_Exchange() As String Implements IOrder.Exchange
        Get
            Return msExchange
        End Get
        Set(ByVal nValue As String)
            msExchange = nValue
        End Set
    End Property

    ''' <summary>
    ''' This value controls the option branches in Clone, CopyProperties and FromBinary, which act
    ''' only when it equals enuSymbolType.Option.
    ''' </summary>
    Private Property IOrder_SymbolType() As enuSymbolType Implements IOrder.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal nValue As enuSymbolType)
            mnSymbolType = nValue
        End Set
    End Property

    Private Property IOrder_UnderlyerSymbol() As String Implements VTBase80.IOrder.UnderlyerSymbol
        Get
            Return msUnderlyerSymbol
        End Get
        Set(ByVal nValue As String)
            msUnderlyerSymbol = nValue
        End Set
    End Property

    Private Property IOrder_UnderlyerCountry() As String Implements VTBase80.IOrder.UnderlyerCountry
        Get
            Return msUnderlyerCountry
        End Get
        Set(ByVal nValue As String)
            msUnderlyerCountry = nValue
        End Set
    End Property

    Private Property IOrder_UnderlyerExchange() As String Implements VTBase80.IOrder.UnderlyerExchange
        Get
            Return msUnderlyerExchange
        End Get
        Set(ByVal nValue As String)
            msUnderlyerExchange = nValue
        End Set
    End Property

    Private Property IOrder_UnderlyerSymbolType() As enuSymbolType Implements VTBase80.IOrder.UnderlyerSymbolType
        Get
            Return mnUnderlyerSymbolType
        End Get
        Set(ByVal nValue As enuSymbolType)
            mnUnderlyerSymbolType = nValue
        End Set
    End Property

    Private Property IOrder_PriceFactor() As Double Implements IOrder.PriceFactor
        Get
            Return mdPriceFactor
        End Get
        Set(ByVal nValue As Double)
            mdPriceFactor = nValue
        End Set
    End Property

    Private Property IOrder_Margin() As Double Implements IOrder.Margin
        Get
            Return mdMargin
        End Get
        Set(ByVal nValue As Double)
            mdMargin = nValue
        End Set
    End Property

    Private Property IOrder_Periodicity() As enuPeriodicity Implements IOrder.Periodicity
        Get
            Return mnPeriodicity
        End Get
        Set(ByVal nValue As enuPeriodicity)
            mnPeriodicity = nValue
        End Set
    End Property

    ''' <summary>
    ''' Compression is stored as Int16 and takes part in the comparison as a number.
    ''' </summary>
    Private Property IOrder_Compression() As Int16 Implements IOrder.Compression
        Get
            Return mnCompression
        End Get
        Set(ByVal nValue As Int16)
            mnCompression = nValue
        End Set
    End Property

    ''' <summary>
    ''' Stores and returns the option object by reference, with no copying, so outside changes to
    ''' that contract show up in this order.
    ''' </summary>
    Private Property IOrder_OptionContract() As VTBase80.IOption Implements VTBase80.IOrder.OptionContract
        Get
            Return moOption
        End Get
        Set(ByVal nValue As VTBase80.IOption)
            moOption = nValue
        End Set
    End Property

    Private Property IOrder_AccountName() As String Implements IOrder.AccountName
        Get
            Return msAccountName
        End Get
        Set(ByVal nValue As String)
            msAccountName = nValue
        End Set
    End Property

    Private Property IOrder_BarSubmittedDate() As Date Implements IOrder.BarSubmittedDate
        Get
            Return mdBarSubmittedDate
        End Get
        Set(ByVal nValue As Date)
            ' Dates set through this setter are passed through CDBUtils.CleanDate before being
            ' stored. FromBinary and CopyProperties write the field directly and skip that step.
            mdBarSubmittedDate = CDBUtils.CleanDate(nValue)
        End Set
    End Property

    Private Property IOrder_BarExecutedDate() As Date Implements IOrder.BarExecutedDate
        Get
            Return mdBarExecutedDate
        End Get
        Set(ByVal nValue As Date)
            ' BarExecutedDate gets the same CleanDate treatment as BarSubmittedDate.
            mdBarExecutedDate = CDBUtils.CleanDate(nValue)
        End Set
    End Property

    Private Property IOrder_Acknowledged() As Boolean Implements IOrder.Acknowledged
        Get
            Return mbAcknowledged
        End Get
        Set(ByVal nValue As Boolean)
            mbAcknowledged = nValue
        End Set
    End Property

    Private Property IOrder_ExecutionDate() As Date Implements IOrder.ExecutionDate
        Get
            Return mdExecutionDate
        End Get
        Set(ByVal nValue As Date)
            ' ExecutionDate is cleaned on assignment in the same way.
            mdExecutionDate = CDBUtils.CleanDate(nValue)
        End Set
    End Property

    Private Property IOrder_ExecutionPrice() As Double Implements IOrder.ExecutionPrice
        Get
            Return mdExecutionPrice
        End Get
        Set(ByVal nValue As Double)
            mdExecutionPrice = nValue
        End Set
    End Property

    Private Property IOrder_OrderClass() As IOrder.enuOrderClass Implements IOrder.OrderClass
        Get
            Return mnOrderClass
        End Get
        Set(ByVal nValue As IOrder.enuOrderClass)
            mnOrderClass = nValue
        End Set
    End Property

    Private Property IOrder_OrderEvent() As IOrder.enuOrderEvent Implements IOrder.OrderEvent
        Get
            Return mnOrderEvent
        End Get
        Set(ByVal nValue As IOrder.enuOrderEvent)
            mnOrderEvent = nValue
        End Set
    End Property

    Private Property IOrder_OrderAction() As IOrder.enuOrderAction Implements IOrder.OrderAction
        Get
            Return mnOrderAction
        End Get
        Set(ByVal nValue As IOrder.enuOrderAction)
            mnOrderAction = nValue
        End Set
    End Property

    Private Property IOrder_OrderDate() As Date Implements IOrder.OrderDate
        Get
            Return mdOrderDate
        End Get
        Set(ByVal nValue As Date)
            ' OrderDate is cleaned too. OrderAtTime, further down, is the one date setter that
            ' stores its value unchanged.
            mdOrderDate = CDBUtils.CleanDate(nValue)
        End Set
    End Property

    Private Property IOrder_OrderNumber() As String Implements IOrder.OrderNumber
        Get
            Return msOrderNumber
        End Get
        Set(ByVal nValue As String)
            ' A null order number is stored as "". This keeps the string comparison in CompareTo
            ' from being called on Nothing when the value was set through this property.
            If nValue IsNot Nothing Then msOrderNumber = nValue Else msOrderNumber = ""
        End Set
    End Property

    Private Property IOrder_OrderType() As IOrder.enuOrderType Implements IOrder.OrderType
        Get
            Return mnOrderType
        End Get
        Set(ByVal nValue As IOrder.enuOrderType)
            mnOrderType = nValue
        End Set
    End Property

    ''' <summary>
    ''' TimeLimit is reachable within this assembly and through IOrder. It is read from the
    ''' binary stream but is not compared, cloned or copied.
    ''' </summary>
    Friend Property [TimeLimit]() As Integer Implements IOrder.TimeLimit
        Get
            Return mnTimeLimit
        End Get
        Set(ByVal nTimeLimit As Integer)
            mnTimeLimit = nTimeLimit
        End Set
    End Property

    Private Property IOrder_LastPrice() As Double Implements IOrder.LastPrice
        Get
            Return mdLastPrice
        End Get
        Set(ByVal nValue As Double)
            mdLastPrice = nValue
        End Set
    End Property

    ''' <summary>
    ''' Commission is compared, cloned and read from the stream, but CopyProperties does not copy
    ''' it.
    ''' </summary>
    Private Property IOrder_Commission() As Double Implements IOrder.Commission
        Get
            Return mdCommission
        End Get
        Set(ByVal nValue As Double)
            mdCommission = nValue
        End Set
    End Property

    Private Property IOrder_TrailOffset() As Double Implements IOrder.TrailOffset
        Get
            Return mdTrailOffset
        End Get
        Set(ByVal nValue As Double)
            mdTrailOffset = nValue
        End Set
    End Property

    Private Property IOrder_Quantity() As Single Implements IOrder.Quantity
        Get
            Return mfQuantity
        End Get
        Set(ByVal nValue As Single)
            mfQuantity = nValue
        End Set
    End Property

    Private Property IOrder_Replaceable() As Boolean Implements IOrder.Replaceable
        Get
            Return mbReplaceable
        End Get
        Set(ByVal nValue As Boolean)
            mbReplaceable = nValue
        End Set
    End Property

    Private Property IOrder_Route() As String Implements IOrder.Route
        Get
            Return msRoute
        End Get
        Set(ByVal nValue As String)
            ' Route follows the same rule: Nothing becomes an empty string.
            If nValue IsNot Nothing Then msRoute = nValue Else msRoute = ""
        End Set
    End Property

    Private Property IOrder_QuantityFilled() As Single Implements IOrder.QuantityFilled
        Get
            Return mfQuantityFilled
        End Get
        Set(ByVal nValue As Single)
            mfQuantityFilled = nValue
        End Set
    End Property

    Private Property IOrder_QuantityFilledLast() As Single Implements IOrder.QuantityFilledLast
        Get
            Return mfQuantityFilledLast
        End Get
        Set(ByVal nValue As Single)
            mfQuantityFilledLast = nValue
        End Set
    End Property

    Private Property IOrder_QuantityRemaining() As Single Implements IOrder.QuantityRemaining
        Get
            Return mfQuantityRemaining
        End Get
        Set(ByVal nValue As Single)
            mfQuantityRemaining = nValue
        End Set
    End Property

    Private Property IOrder_QuantityInPosition() As Single Implements IOrder.QuantityInPosition
        Get
            Return mfQuantityInPosition
        End Get
        Set(ByVal nValue As Single)
            mfQuantityInPosition = nValue
        End Set
    End Property

    Private Property IOrder_LimitPrice() As Double Implements IOrder.LimitPrice
        Get
            Return mdLimitPrice
        End Get
        Set(ByVal nValue As Double)
            mdLimitPrice = nValue
        End Set
    End Property

    Private Property IOrder_StopPrice() As Double Implements IOrder.StopPrice
        Get
            Return mdStopPrice
        End Get
        Set(ByVal nValue As Double)
            mdStopPrice = nValue
        End Set
    End Property

    ''' <summary>
    ''' StopLossType is held here only. It is not compared, cloned, copied or read from the binary
    ''' stream.
    ''' </summary>
    Private Property IOrder_StopLossType() As Boolean Implements IOrder.StopLossType
        Get
            Return mbStopLossType
        End Get
        Set(ByVal nValue As Boolean)
            mbStopLossType = nValue
        End Set
    End Property

    Private Property IOrder_OrderAtTime() As Date Implements IOrder.OrderAtTime
        Get
            Return mdOrderAtTime
        End Get
        Set(ByVal nValue As Date)
            ' Unlike the other date setters, OrderAtTime stores the value as given, without
            ' CDBUtils.CleanDate.
            mdOrderAtTime = nValue
        End Set
    End Property

    Private Property IOrder_TimeInForce() As IOrder.enuTimeInForce Implements IOrder.TimeInForce
        Get
            Return mnTimeInForce
        End Get
        Set(ByVal nValue As IOrder.enuTimeInForce)
            mnTimeInForce = nValue
        End Set
    End Property

    Private Property IOrder_Token() As String Implements IOrder.Token
        Get
            Return msToken
        End Get
        Set(ByVal nValue As String)
            ' Token follows the same rule: Nothing becomes an empty string.
            If nValue IsNot Nothing Then msToken = nValue Else msToken = ""
        End Set
    End Property

    Private Property IOrder_Message() As String Implements IOrder.Message
        Get
            Return msMessage
        End Get
        Set(ByVal nValue As String)
            ' Message follows the same rule: Nothing becomes an empty string.
            If nValue IsNot Nothing Then msMessage = nValue Else msMessage = ""
        End Set
    End Property

    Private Property IOrder_Submitted() As Boolean Implements IOrder.Submitted
        Get
            Return mbSubmitted
        End Get
        Set(ByVal nValue As Boolean)
            ' Submitted is the last field in the binary layout and the last plain field compared
            ' before the underlyer fields.
            mbSubmitted = nValue
        End Set
    End Property

End Class
