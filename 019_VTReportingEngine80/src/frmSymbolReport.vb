' Lists symbol names on the left and shows the selected symbol's report in the viewer beside them.
' Items reach the list only through Initialize, which also stores the summary object that the
' selection handler asks for each new report.
Imports CrystalDecisions.Windows.Forms

''' <summary>
''' The symbol drill-down of the performance summary: the symbols traded are listed, and the one
''' picked is reported on by every strategy (CPerformanceSummary.GetSymbolReport).
''' </summary>
Friend Class frmSymbolReport
    Inherits System.Windows.Forms.Form

    Friend WithEvents lstSymbols As System.Windows.Forms.ListBox
    Friend WithEvents crvReport As CrystalReportViewer
    Private moSummary As CPerformanceSummary

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lstSymbols = New System.Windows.Forms.ListBox
        Me.crvReport = New CrystalReportViewer
        Me.SuspendLayout()
        Me.lstSymbols.Dock = System.Windows.Forms.DockStyle.Left
        Me.lstSymbols.Name = "lstSymbols"
        Me.lstSymbols.Width = 120
        Me.crvReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.crvReport.Name = "crvReport"
        Me.ClientSize = New System.Drawing.Size(900, 600)
        Me.Controls.Add(Me.crvReport)
        Me.Controls.Add(Me.lstSymbols)
        Me.Name = "frmSymbolReport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Performance Summary Report"
        Me.ResumeLayout(False)
    End Sub

    Friend Sub Initialize(ByVal oSummary As CPerformanceSummary, ByVal asSymbols() As String)
        moSummary = oSummary
        lstSymbols.Items.Clear()
        ' A Nothing array leaves the list empty, so no selection and no report can follow.
        If Not asSymbols Is Nothing Then lstSymbols.Items.AddRange(asSymbols)
    End Sub

    Private Sub lstSymbols_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstSymbols.SelectedIndexChanged
        ' When the list is cleared or loses its selection, SelectedItem is Nothing and the report
        ' already shown stays in the viewer.
        If lstSymbols.SelectedItem Is Nothing Then Exit Sub
        crvReport.ReportSource = moSummary.GetSymbolReport(CStr(lstSymbols.SelectedItem))
    End Sub

End Class
