Option Strict Off
Option Explicit On

Imports VTBase80

Partial Public Class CBlockStops

    ''' <summary>
    ''' Makes the stop of one row of the stops table: the plug-in sStopType (its ProgId) measured
    ''' as the row says (Unit, ClosePrices, EntryCalcOption), on and optimized as the row says,
    ''' with its parameter ranges from the parameters table (in Parameter order).
    ''' </summary>
    Private Sub InitStop(ByVal oRow As DataRow, ByVal sStopType As String, ByRef oStop As CStopBase, ByRef tStopInfo As TypeStopInfo)
        Dim sStop As String = CStr(oRow.Item("Stop"))
        Dim aoParams() As DataRow

        oStop = CreateStopObject(sStopType)
        If Not IsDBNull(oRow.Item("Unit")) Then oStop.Unit = CType(CInt(oRow.Item("Unit")), enuPriceUnit)
        If oRow.Table.Columns.Contains("ClosePrices") AndAlso Not IsDBNull(oRow.Item("ClosePrices")) Then oStop.UseClosePrice = CBool(oRow.Item("ClosePrices"))
        If Not IsDBNull(oRow.Item("EntryCalcOption")) Then oStop.EntryCalcOption = CType(CInt(oRow.Item("EntryCalcOption")), INSStops.enuEntryCalcOptions)

        tStopInfo = New TypeStopInfo(oStop)
        tStopInfo.bEnabled = CBool(oRow.Item("Enabled"))
        tStopInfo.bOptimize = CBool(oRow.Item("Optimize"))

        aoParams = mdtParameters.Select("[Stop] = '" & VTUtility80.modDBUtils.SQLFixup(sStop) & "'", "Parameter ASC")
        InitStopParameters(tStopInfo, aoParams)
        ' The stop starts with its default parameters.
        SetStopParams(oStop, tStopInfo.afDefParam)
    End Sub

End Class
