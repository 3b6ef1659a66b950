''' <summary>
''' A signal placed by a click on the chart: long and short as the chart's buy and sell marks,
''' reinforcing long and short as their hollow marks.
''' </summary>
<ComClass(CDrawSignalClassId, CDrawSignalInterfaceId)>
Public Class CDrawSignal
    Inherits CDrawTrendline

    Public Sub New()
        LineType = enuGraphType.enuGraphTypeSignal
        mbOnePoint = True
    End Sub

    Public Property Signal() As enuSignals = enuSignals.enuSignalsLong

    Protected Overrides Sub DrawMarks(ByVal fLastX As Single, ByVal nColor As Integer)
        Select Case Signal
            Case enuSignals.enuSignalsReinforcingLong
                moPicture.DrawSignal(enuSignals.IndicatorBuySignal, mfX1, mfY1)
            Case enuSignals.enuSignalsReinforcingShort
                moPicture.DrawSignal(enuSignals.IndicatorSellSignal, mfX1, mfY1)
            Case Else
                moPicture.DrawSignal(Signal, mfX1, mfY1)
        End Select
    End Sub

    Protected Overrides Sub WriteMore(ByVal oWriter As IO.BinaryWriter)
        oWriter.Write(CInt(Signal))
    End Sub

    Protected Overrides Sub ReadMore(ByVal oReader As IO.BinaryReader)
        Signal = CType(oReader.ReadInt32(), enuSignals)
    End Sub

    Protected Overrides ReadOnly Property Name() As String
        Get
            Return TL("Signal")
        End Get
    End Property

End Class
