// Stand-in for Crystal Reports' viewer control (CrystalDecisions.Windows.Forms), which can't be
// had here: shows the report's document as read-only text in a fixed-width font.
using System;
using System.Drawing;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;

namespace CrystalDecisions.Windows.Forms
{
    public class CrystalReportViewer : UserControl
    {
        private readonly TextBox moText = new TextBox();
        private object moSource;

        public CrystalReportViewer()
        {
            moText.Multiline = true;
            moText.ReadOnly = true;
            moText.WordWrap = false;
            moText.ScrollBars = ScrollBars.Both;
            moText.Font = new Font(FontFamily.GenericMonospace, 9);
            moText.Dock = DockStyle.Fill;
            Controls.Add(moText);
        }

        /// <summary>The report shown; setting it lays the report out again.</summary>
        public object ReportSource
        {
            get { return moSource; }
            set
            {
                moSource = value;
                var oReport = value as ReportDocument;
                moText.Text = oReport == null ? "" : string.Join(Environment.NewLine, oReport.Lines());
            }
        }
    }
}
