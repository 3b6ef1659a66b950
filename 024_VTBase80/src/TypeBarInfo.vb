Imports System.IO

''' <summary>
''' A bar as the analysis stores it beside its vote line: the bar's date and prices, so that a vote
''' line read back can be checked against the data it was voted on.
''' </summary>
<System.Runtime.InteropServices.Guid("D75C37E4-1F1B-42E8-BFC5-41C993A5FF1D")> _
Public Structure TypeBarInfo
    Public dDate As Date
    Public tQuote As TypeBarQuote

    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        oBin.Write(dDate.ToBinary())
        With tQuote
            oBin.Write(.fOpen)
            oBin.Write(.fHigh)
            oBin.Write(.fLow)
            oBin.Write(.fClose)
            oBin.Write(.fVolume)
            oBin.Write(.fOpenInt)
        End With
    End Sub

    Public Sub FromBinary(ByVal oBin As BinaryReader)
        dDate = Date.FromBinary(oBin.ReadInt64())
        With tQuote
            .fOpen = oBin.ReadSingle()
            .fHigh = oBin.ReadSingle()
            .fLow = oBin.ReadSingle()
            .fClose = oBin.ReadSingle()
            .fVolume = oBin.ReadSingle()
            .fOpenInt = oBin.ReadSingle()
        End With
    End Sub

    ''' <summary>
    ''' Orders by date; with bPrices, bars of one date that differ in a price or the volume differ
    ''' too (by close). 0 means the same bar.
    ''' </summary>
    Public Function CompareTo(ByVal tOther As TypeBarInfo, ByVal bPrices As Boolean) As Integer
        Dim nResult As Integer = dDate.CompareTo(tOther.dDate)
        If nResult <> 0 OrElse Not bPrices Then Return nResult
        With tQuote
            If .fOpen <> tOther.tQuote.fOpen OrElse .fHigh <> tOther.tQuote.fHigh OrElse .fLow <> tOther.tQuote.fLow OrElse _
               .fClose <> tOther.tQuote.fClose OrElse .fVolume <> tOther.tQuote.fVolume OrElse .fOpenInt <> tOther.tQuote.fOpenInt Then
                Return IIf(.fClose < tOther.tQuote.fClose, -1, 1)
            End If
        End With
        Return 0
    End Function
End Structure

''' <summary>
''' The prices and volume of a bar.
''' </summary>
Public Structure TypeBarQuote
    Public fOpen As Single
    Public fHigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVolume As Single
    Public fOpenInt As Single
End Structure
