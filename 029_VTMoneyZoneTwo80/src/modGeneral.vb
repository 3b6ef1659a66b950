Option Strict Off
Option Explicit On
Imports VTBase80

Module modGeneral

    '***************************************************************************
    '      This module contains general procedures.
    '***************************************************************************

    Friend goMouse As INSMouse
    Public Const VBTRACETXTFILE = "MoneyZone2.txt"

    '  Get the money zone values for specified window params and entry record
    Friend Function GetMZLevels(ByVal oDp As CNSDPBase, _
                            ByVal oIndicators As CIndicatorLibBase, _
                            ByVal bPlot As Boolean, _
                            ByVal oPlot As CSystemPlotBase, _
                            ByVal nEntryRec As Integer, _
                            ByVal afParams() As Single, _
                            ByRef afMZHigh() As Single, _
                            ByRef afMZLow() As Single) As Boolean
        Dim i As Integer

        '  Define a temporary MoneyZone2 pattern
        Dim oZone As CMoneyZone = New CMoneyZone
        If (oZone Is Nothing) Then Return False

        '  Assign the parameters we need
        For i = 0 To 3
            ' Parameters 0 to 3 are copied one to one, and afParams(4) and afParams(5) are never
            ' read, so afParams must hold at least seven elements.
            oZone.ParameterValue(i) = afParams(i)
        Next
        ' The last parameter is fixed at 100. If the zone has exactly five parameters, the next
        ' line overwrites it with afParams(6), so keep this order.
        oZone.ParameterValue(oZone.NumParameters - 1) = 100
        oZone.ParameterValue(4) = afParams(6)
        '  Get the levels
        Dim bGapsExist As Boolean
        ' The gap flag is not used afterwards, so gaps never change the result.
        If (Not oZone.GetEntryFilterDataWithStartRec(oDp, nEntryRec, oIndicators, _
                                                afMZHigh, afMZLow, bGapsExist)) Then
            Return False
        End If

        '  Our work is done
        oZone = Nothing
        Return True

    End Function


End Module
