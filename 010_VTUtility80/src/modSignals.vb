''' <summary>
''' Signal helpers: a trade's direction, used as a factor (+1 long, -1 short) in profit sums.
''' </summary>
Public Module modSignals
    Public Enum enuSigSign
        enuNone = 0
        enuLong = 1
        enuShort = -1
        ' The names the voting engine (018) uses for these values:
        None = enuNone
        [Long] = enuLong
        BuyBell = enuLong
        [Short] = enuShort
        DnBell = enuShort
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

    ''' <summary>
    ''' The direction of a signal value. A signal carries its direction in one of three fields:
    ''' the system bits (1 long, 2 short), the reinforcing bits (&H200 long, &H400 short) or the
    ''' entry order bits (&H10000 long, &H20000 short). A field holding both directions gives none.
    ''' </summary>
    Public Function SigSign(ByVal nSignal As Integer) As enuSigSign
        If (nSignal And &H30000) = &H10000 Or (nSignal And &H600) = &H200 Or (nSignal And 3) = 1 Then
            Return enuSigSign.enuLong
        ElseIf (nSignal And &H30000) = &H20000 Or (nSignal And &H600) = &H400 Or (nSignal And 3) = 2 Then
            Return enuSigSign.enuShort
        End If
        Return enuSigSign.enuNone
    End Function

    ''' <summary>
    ''' The direction of a real entry only (system bits or entry order bits); a reinforcing signal
    ''' alone has none.
    ''' </summary>
    Public Function PureSigSign(ByVal nSignal As Integer) As enuSigSign
        If (nSignal And &H30000) = &H10000 Or (nSignal And 3) = 1 Then
            Return enuSigSign.enuLong
        ElseIf (nSignal And &H30000) = &H20000 Or (nSignal And 3) = 2 Then
            Return enuSigSign.enuShort
        End If
        Return enuSigSign.enuNone
    End Function

    ''' <summary>
    ''' The entry an executed order signal plots: enuSignalsLong for a long entry order bit
    ''' (&H10000), enuSignalsShort for a short one (&H20000), else 0.
    ''' </summary>
    Public Function OrderSignal(ByVal nSignal As Integer) As Integer
        If (nSignal And &H10000) <> 0 Then
            Return VTBase80.enuSignals.enuSignalsLong
        ElseIf (nSignal And &H20000) <> 0 Then
            Return VTBase80.enuSignals.enuSignalsShort
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Binary search of an ascending array between nLow and nHigh. With exactmatch the index of
    ''' nValue, else the index of the first element at or above nValue; -1 when there is none.
    ''' </summary>
    Public Function BinarySearchShort(ByVal anArray() As Integer, ByVal nValue As Integer, ByVal nLow As Integer, ByVal nHigh As Integer, ByVal exactmatch As Boolean) As Integer
        Dim nMid As Integer
        Dim nFound As Integer = -1

        If anArray Is Nothing Then Return -1
        If nHigh > anArray.Length - 1 Then nHigh = anArray.Length - 1
        Do While nLow <= nHigh
            nMid = (nLow + nHigh) \ 2
            If anArray(nMid) = nValue Then
                Return nMid
            ElseIf anArray(nMid) < nValue Then
                nLow = nMid + 1
            Else
                nFound = nMid
                nHigh = nMid - 1
            End If
        Loop
        If exactmatch Then Return -1
        Return nFound
    End Function
End Module
