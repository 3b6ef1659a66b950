' Binds the data set given to Initialize to the Crystal pattern report, sets its title, and prints
' it or shows it in a modeless viewer window.
Imports VTBase80

''' <summary>
''' The pattern statistics report of the pattern window (one row per pattern and term).
''' </summary>
Public Class CPatternReport

    Private Const REPORT_TITLE As String = "Pattern Report"

    Private moData As DataSet

    Public Sub Initialize(ByVal dsReport As DataSet)
        moData = dsReport
    End Sub

    Public Sub GenerateReport(ByVal bPrint As Boolean)
        Dim sNativeStack As String = String.Empty

        Try
            Dim oReport As New CReportPatterns

            ' Without a data set there is nothing to bind, so nothing is shown or printed.
            If moData Is Nothing Then Exit Sub
            CCrystalUtils.SetDataSources(oReport, moData)
            oReport.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
            CCrystalUtils.ShowReport(oReport, enuReportTypes.enuPatternReport, REPORT_TITLE, Nothing, bPrint, True)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            ' Logs the error with sNativeStack's text added and returns without raising it again.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

End Class
