''' <summary>
''' A text label placed by a click on the chart: its text from the point to the right.
''' </summary>
<ComClass(CDrawTextClassId, CDrawTextInterfaceId)>
Public Class CDrawText
    Inherits CDrawTrendline

    Public Sub New()
        LineType = enuGraphType.enuGraphTypeText
        mbOnePoint = True
    End Sub

    Public Property Text() As String = ""

    Protected Overrides Sub DrawMarks(ByVal fLastX As Single, ByVal nColor As Integer)
        moPicture.Text(Text, mfX1, mfY1, 0, 0, nColor, Nothing, enuTextFormat.enuTextFormatLeftBottom)
    End Sub

    ''' <summary>
    ''' A click on the text hits it.
    ''' </summary>
    Protected Overrides Function HitTest(ByVal fX As Single, ByVal fY As Single) As Boolean
        If moPicture Is Nothing OrElse CType(Me, IOTGraph).IsEmpty Then Return False
        Dim fDevX, fDevY, fTextX, fTextY As Single
        moPicture.PointUserToDev(fX, fY, fDevX, fDevY, False, GraphScale)
        moPicture.PointUserToDev(mfX1, mfY1, fTextX, fTextY, False, GraphScale)
        Return fDevX >= fTextX AndAlso fDevX <= fTextX + moPicture.TextWidth(Text) AndAlso fDevY <= fTextY AndAlso fDevY >= fTextY - moPicture.TextHeight(Text)
    End Function

    Protected Overrides Sub WriteMore(ByVal oWriter As IO.BinaryWriter)
        oWriter.Write(Text)
    End Sub

    Protected Overrides Sub ReadMore(ByVal oReader As IO.BinaryReader)
        Text = oReader.ReadString()
    End Sub

    Protected Overrides ReadOnly Property Name() As String
        Get
            Return TL("Text")
        End Get
    End Property

End Class
