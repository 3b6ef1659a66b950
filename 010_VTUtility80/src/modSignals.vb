''' <summary>
''' Signal helpers: a trade's direction, used as a factor (+1 long, -1 short) in profit sums.
''' </summary>
Public Module modSignals
    Public Enum enuSigSign
        enuNone = 0
        enuLong = 1
        enuShort = -1
    End Enum

    ''' <summary>
    ''' The direction an entry signal opens: long for a long signal bit, short for a short one.
    ''' </summary>
    Public Function OrderSign(ByVal nSignal As Integer) As enuSigSign
        If (nSignal And VTBase80.enuSignals.enuSignalsLong) <> 0 Then
            Return enuSigSign.enuLong
        ElseIf (nSignal And VTBase80.enuSignals.enuSignalsShort) <> 0 Then
            Return enuSigSign.enuShort
        End If
        Return enuSigSign.enuNone
    End Function
End Module
