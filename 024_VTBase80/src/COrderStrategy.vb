''' <summary>
''' One trade of a strategy: the bars of its signal, entry and exit (record numbers of the data
''' pack) with the signal masks and execution types, the prices and their profit, the stops that
''' were live at the last bar, and the fills of its trade plan. Kept in the voting signals and
''' written with them to the results.
''' </summary>
Public Class COrderStrategy
    Public sSource As String
    Public bLong As Boolean
    ' True when the exits stay the same while the signal repeats.
    Public bMechanical As Boolean

    Public nSigEntryRec As Integer
    Public nEntryRec As Integer
    Public nSigExitRec As Integer
    ' 0 while the trade is open.
    Public nExitRec As Integer
    Public nSigEntryMask As Integer
    Public nEntryMask As Integer
    Public nSigExitMask As Integer
    Public nExitMask As Integer
    Public nEntryExecution As Integer
    Public nExitExecution As Integer
    Public nADV As Integer

    Public nFulcrumRec As Integer
    Public nFulcrumEndRec As Integer
    Public nFulcrumDirection As Integer

    Public fEntryValue As Single
    Public fExitValue As Single
    Public fEntryExchangeRate As Single
    Public fExitExchangeRate As Single
    Public fEntryPairPrice1 As Single
    Public fEntryPairPrice2 As Single
    Public fExitPairPrice1 As Single
    Public fExitPairPrice2 As Single
    Public fMargin As Single
    Public fProfitPctGross As Single
    Public fProfitPctNet As Single
    Public fAPR As Single

    ' Parallel: each stop's name, level and whether it is active.
    Public asStops() As String
    Public afStopLevels() As Single
    Public abStopActive() As Boolean

    Public aoOrderTradePlan() As COrderTradePlan

    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        Dim i As Integer

        oBin.Write(If(sSource, ""))
        oBin.Write(bLong)
        oBin.Write(bMechanical)
        For Each n As Integer In New Integer() {nSigEntryRec, nEntryRec, nSigExitRec, nExitRec, nSigEntryMask, nEntryMask, nSigExitMask, nExitMask, _
                                                nEntryExecution, nExitExecution, nADV, nFulcrumRec, nFulcrumEndRec, nFulcrumDirection}
            oBin.Write(n)
        Next
        For Each f As Single In New Single() {fEntryValue, fExitValue, fEntryExchangeRate, fExitExchangeRate, fEntryPairPrice1, fEntryPairPrice2, _
                                              fExitPairPrice1, fExitPairPrice2, fMargin, fProfitPctGross, fProfitPctNet, fAPR}
            oBin.Write(f)
        Next

        ' -1 stands for an array that is Nothing.
        oBin.Write(If(asStops Is Nothing, -1, asStops.Length))
        If asStops IsNot Nothing Then
            For i = 0 To asStops.Length - 1
                oBin.Write(If(asStops(i), ""))
                oBin.Write(If(afStopLevels Is Nothing OrElse i >= afStopLevels.Length, 0.0!, afStopLevels(i)))
                oBin.Write(abStopActive IsNot Nothing AndAlso i < abStopActive.Length AndAlso abStopActive(i))
            Next
        End If

        oBin.Write(If(aoOrderTradePlan Is Nothing, -1, aoOrderTradePlan.Length))
        If aoOrderTradePlan IsNot Nothing Then
            For i = 0 To aoOrderTradePlan.Length - 1
                ' Unused slots of the array stay Nothing.
                oBin.Write(aoOrderTradePlan(i) IsNot Nothing)
                If aoOrderTradePlan(i) IsNot Nothing Then aoOrderTradePlan(i).ToBinary(oBin)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads back what ToBinary wrote, in the same order.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        Dim i As Integer
        Dim nCount As Integer

        sSource = oBin.ReadString()
        bLong = oBin.ReadBoolean()
        bMechanical = oBin.ReadBoolean()
        nSigEntryRec = oBin.ReadInt32()
        nEntryRec = oBin.ReadInt32()
        nSigExitRec = oBin.ReadInt32()
        nExitRec = oBin.ReadInt32()
        nSigEntryMask = oBin.ReadInt32()
        nEntryMask = oBin.ReadInt32()
        nSigExitMask = oBin.ReadInt32()
        nExitMask = oBin.ReadInt32()
        nEntryExecution = oBin.ReadInt32()
        nExitExecution = oBin.ReadInt32()
        nADV = oBin.ReadInt32()
        nFulcrumRec = oBin.ReadInt32()
        nFulcrumEndRec = oBin.ReadInt32()
        nFulcrumDirection = oBin.ReadInt32()
        fEntryValue = oBin.ReadSingle()
        fExitValue = oBin.ReadSingle()
        fEntryExchangeRate = oBin.ReadSingle()
        fExitExchangeRate = oBin.ReadSingle()
        fEntryPairPrice1 = oBin.ReadSingle()
        fEntryPairPrice2 = oBin.ReadSingle()
        fExitPairPrice1 = oBin.ReadSingle()
        fExitPairPrice2 = oBin.ReadSingle()
        fMargin = oBin.ReadSingle()
        fProfitPctGross = oBin.ReadSingle()
        fProfitPctNet = oBin.ReadSingle()
        fAPR = oBin.ReadSingle()

        nCount = oBin.ReadInt32()
        asStops = Nothing : afStopLevels = Nothing : abStopActive = Nothing
        If nCount >= 0 Then
            ReDim asStops(nCount - 1)
            ReDim afStopLevels(nCount - 1)
            ReDim abStopActive(nCount - 1)
            For i = 0 To nCount - 1
                asStops(i) = oBin.ReadString()
                afStopLevels(i) = oBin.ReadSingle()
                abStopActive(i) = oBin.ReadBoolean()
            Next
        End If

        nCount = oBin.ReadInt32()
        aoOrderTradePlan = Nothing
        If nCount >= 0 Then
            ReDim aoOrderTradePlan(nCount - 1)
            For i = 0 To nCount - 1
                If oBin.ReadBoolean() Then
                    aoOrderTradePlan(i) = New COrderTradePlan
                    aoOrderTradePlan(i).FromBinary(oBin)
                End If
            Next
        End If
    End Sub
End Class
