' Shows one report in a viewer that fills the form. Initialize sets the window title and hands the
' report document to that viewer.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Windows.Forms

''' <summary>
''' The viewer window of a report.
''' </summary>
Friend Class frmReport
    Inherits System.Windows.Forms.Form

    Friend WithEvents crvReport As CrystalReportViewer

    ''' <summary>
    ''' The viewer is created in InitializeComponent, so Initialize can only pass it a report after
    ''' construction.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.crvReport = New CrystalReportViewer
        Me.SuspendLayout()
        Me.crvReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.crvReport.Name = "crvReport"
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.crvReport)
        Me.Name = "frmReport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
    End Sub

    Friend Sub Initialize(ByVal oReport As ReportDocument, ByVal sTitle As String)
        Me.Text = sTitle
        crvReport.ReportSource = oReport
    End Sub

End Class
