Imports VTBase80

''' <summary>
''' The report of one GA rule (the GA solver's DisplayRuleInfo): the samples of the rule's data
''' table that the rule selects, with their profit, APR, bars in trade and excursion.
''' </summary>
Public Class CGARulesReport

    Private Const REPORT_TITLE As String = "GA Rule Report"

    Private msName As String
    Private mnRule As Integer
    Private moData As DataSet

    ''' <summary>
    ''' sName is the GA's name, nRule the rule's ID; dsData holds one table of samples (Symbol,
    ''' Date, BarsInTrade, Profit, APR, Excursion).
    ''' </summary>
    Public Sub Initialize(ByVal sName As String, ByVal nRule As Integer, ByVal dsData As DataSet)
        msName = sName
        mnRule = nRule
        moData = dsData
    End Sub

    Public Sub GenerateReport(ByVal bPrint As Boolean)
        Dim sNativeStack As String = String.Empty

        Try
            Dim oReport As New CReportGARules

            If moData Is Nothing OrElse moData.Tables.Count = 0 Then Exit Sub

            ' The report lays out the table under the name it knows.
            moData.Tables(0).TableName = "Samples"
            CCrystalUtils.SetDataSources(oReport, moData)
            oReport.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
            oReport.SetParameterValue("GA_NAME", msName)
            oReport.SetParameterValue("RULE", mnRule)

            CCrystalUtils.ShowReport(oReport, enuReportTypes.enuGARuleSummary, REPORT_TITLE & " - " & msName & " Rule " & mnRule, Nothing, bPrint, True)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

End Class
