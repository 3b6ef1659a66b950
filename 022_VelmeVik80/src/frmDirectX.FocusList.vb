''' <summary>
''' The columns menu's Timeframes lists the open profile's time frames (goWorld), one an item (up to
''' seven); the one chosen adds the column of the symbols' signals at that time frame.
''' </summary>
Partial Public Class frmDirectX

    Private Sub mnuPopupColumnsTimeframes_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsTimeframes.DropDownOpening
        Dim sNativeInfo As String = String.Empty
        Try
            Dim aoItems() As ToolStripMenuItem = {mnuPopupColumnsSTime1, mnuPopupColumnsSTime2, mnuPopupColumnsSTime3, mnuPopupColumnsSTime4, mnuPopupColumnsSTime5, mnuPopupColumnsSTime6, mnuPopupColumnsSTime7}
            Dim nPeriodicity As VTBase80.enuPeriodicity, nCompression As Short
            Dim bStrategies, bPatterns As Boolean
            Dim nCount As Integer = If(VTUtility80.goWorld Is Nothing, 0, Math.Min(VTUtility80.goWorld.NumPCS, aoItems.Length))

            For i As Integer = 0 To aoItems.Length - 1
                aoItems(i).Visible = i < nCount
                If i >= nCount Then Continue For
                VTUtility80.goWorld.PCByIndex(i, nPeriodicity, nCompression, bStrategies, bPatterns)
                aoItems(i).Text = VTUtility80.CPeriod.GetDescription(nPeriodicity, nCompression, VTUtility80.CPeriod.enuCPeriodDescription.enuNiceCase)
            Next
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
