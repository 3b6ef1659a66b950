' Holds the state of one order and writes it as a single binary record. The constructor first
' gives every string and date a known start value. ToBinary then writes, in a fixed sequence, the
' instrument strings, enum values narrowed to Int16, the order's own strings and enums, five dates
' as doubles, prices, two quantities, commission and the submitted flag. An option order's option
' comes last. The fixed-width values total 128 bytes spread between eleven strings, so adding,
' removing or retyping a field here needs the same change in FromBinary.
Option Explicit On

Imports System.IO
Imports VTBase80

''' <summary>
''' The order's fields, its constructor and its binary writer. ToBinary writes exactly what
''' FromBinary reads, in the same order and with the same types.
''' </summary>
Partial Public Class COrder

    Private msAccountName As String
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private msUnderlyerSymbol As String
    Private msUnderlyerCountry As String
    Private msUnderlyerExchange As String
    Private mnUnderlyerSymbolType As enuSymbolType
    Private moOption As IOption
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Int16
    Private mdPriceFactor As Double
    Private mdMargin As Double
    Private mbAcknowledged As Boolean
    Private mbSubmitted As Boolean
    Private mdBarSubmittedDate As Date
    Private mdBarExecutedDate As Date
    Private mnOrderClass As IOrder.enuOrderClass
    Private mnOrderAction As IOrder.enuOrderAction
    Private mdExecutionDate As Date
    Private mdExecutionPrice As Double
    Private mnOrderEvent As IOrder.enuOrderEvent
    Private mdOrderDate As Date
    Private msOrderNumber As String
    Private mnOrderType As IOrder.enuOrderType
    Private mdLastPrice As Double
    Private mdCommission As Double
    Private mdTrailOffset As Double
    Private mfQuantity As Single
    Private mfQuantityFilledLast As Single
    Private mfQuantityFilled As Single
    Private mfQuantityRemaining As Single
    Private mfQuantityInPosition As Single
    Private mbReplaceable As Boolean
    Private msRoute As String
    Private mdLimitPrice As Double
    Private mdStopPrice As Double
    Private mbStopLossType As Boolean
    Private mnTimeInForce As IOrder.enuTimeInForce
    Private mnTimeLimit As Integer
    Private mdOrderAtTime As Date
    Private msToken As String
    Private msMessage As String

    ''' <summary>
    ''' A new order holds empty strings and the cleaned empty date, so it compares, clones and
    ''' round-trips through ToBinary/FromBinary without change.
    ''' </summary>
    Public Sub New()
        msAccountName = ""
        msSymbol = ""
        msCountry = ""
        msExchange = ""
        msUnderlyerSymbol = ""
        msUnderlyerCountry = ""
        msUnderlyerExchange = ""
        msOrderNumber = ""
        msRoute = ""
        msToken = ""
        msMessage = ""
        ' All five dates start from this one cleaned value, so a fresh order writes the same date
        ' five times.
        mdBarSubmittedDate = CDBUtils.CleanDate(Date.MinValue)
        mdBarExecutedDate = mdBarSubmittedDate
        mdExecutionDate = mdBarSubmittedDate
        mdOrderDate = mdBarSubmittedDate
        mdOrderAtTime = mdBarSubmittedDate
    End Sub

    Private Sub IOrder_ToBinary(ByVal oWriter As BinaryWriter) Implements IOrder.ToBinary
        CBinaryUtils.StringToBinary(msAccountName, oWriter)
        CBinaryUtils.StringToBinary(msSymbol, oWriter)
        CBinaryUtils.StringToBinary(msCountry, oWriter)
        CBinaryUtils.StringToBinary(msExchange, oWriter)
        ' CShort narrows each enum to a two-byte Int16, so an enum value above 32767 raises
        ' OverflowException here. FromBinary must read an Int16 at this point to stay in step.
        oWriter.Write(CShort(mnSymbolType))
        CBinaryUtils.StringToBinary(msUnderlyerSymbol, oWriter)
        CBinaryUtils.StringToBinary(msUnderlyerCountry, oWriter)
        CBinaryUtils.StringToBinary(msUnderlyerExchange, oWriter)
        oWriter.Write(CShort(mnUnderlyerSymbolType))
        oWriter.Write(CShort(mnPeriodicity))
        oWriter.Write(mnCompression)
        CBinaryUtils.StringToBinary(msOrderNumber, oWriter)
        CBinaryUtils.StringToBinary(msToken, oWriter)
        CBinaryUtils.StringToBinary(msMessage, oWriter)
        CBinaryUtils.StringToBinary(msRoute, oWriter)
        oWriter.Write(CShort(mnOrderClass))
        oWriter.Write(CShort(mnOrderAction))
        oWriter.Write(CShort(mnOrderType))
        oWriter.Write(CShort(mnOrderEvent))
        oWriter.Write(CShort(mnTimeInForce))
        oWriter.Write(mnTimeLimit)
        oWriter.Write(mbAcknowledged)
        ' Dates go out as eight-byte OLE Automation doubles, in the order bar-executed,
        ' bar-submitted, order, execution, order-at-time.
        oWriter.Write(mdBarExecutedDate.ToOADate())
        oWriter.Write(mdBarSubmittedDate.ToOADate())
        oWriter.Write(mdOrderDate.ToOADate())
        oWriter.Write(mdExecutionDate.ToOADate())
        oWriter.Write(mdOrderAtTime.ToOADate())
        oWriter.Write(mdExecutionPrice)
        oWriter.Write(mdPriceFactor)
        oWriter.Write(mdMargin)
        oWriter.Write(mdLastPrice)
        oWriter.Write(mdLimitPrice)
        oWriter.Write(mdStopPrice)
        ' Of the five quantity fields only these two are written. The last-filled, remaining and
        ' in-position quantities, the trail offset, the stop-loss flag and the replaceable flag
        ' are not part of the binary form.
        oWriter.Write(mfQuantity)
        oWriter.Write(mfQuantityFilled)
        oWriter.Write(mdCommission)
        oWriter.Write(mbSubmitted)

        ' The option follows only for option orders, as FromBinary expects.
        If mnSymbolType = CLng(enuSymbolType.Option) Then
            ' The option's own ToBinary appends its bytes to the same writer, so it has to be the
            ' last block read back.
            moOption.ToBinary(oWriter)
        End If
    End Sub

End Class
