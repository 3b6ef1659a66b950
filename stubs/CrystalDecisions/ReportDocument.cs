// Stand-in for Crystal Reports' ReportDocument/ReportClass (CrystalDecisions.CrystalReports.Engine),
// which can't be had here. A report class names, in its constructor, the sections it shows (a
// table of its data set, with the columns to list) and the summaries under them; the document is
// the report's title, its parameters and those sections laid out as plain text lines.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ReportDocument : IDisposable
    {
        private const int LINES_PER_PAGE = 60;

        private class Section
        {
            public string Table;
            public string Heading;
            public string[] Columns;
            public readonly List<KeyValuePair<string, SummaryOperation>> Summaries = new List<KeyValuePair<string, SummaryOperation>>();
        }

        private readonly List<Section> moSections = new List<Section>();
        private readonly List<KeyValuePair<string, object>> moParameters = new List<KeyValuePair<string, object>>();
        private DataSet moData;

        public void SetDataSource(DataSet dataSet)
        {
            moData = dataSet;
        }

        /// <summary>A parameter given again replaces its value; the header lists them in the order first given.</summary>
        public void SetParameterValue(string name, object val)
        {
            int n = moParameters.FindIndex(p => string.Equals(p.Key, name, StringComparison.OrdinalIgnoreCase));
            if (n >= 0) moParameters[n] = new KeyValuePair<string, object>(moParameters[n].Key, val);
            else moParameters.Add(new KeyValuePair<string, object>(name, val));
        }

        /// <summary>A section listing the rows of sTable: the given columns, or all of them when none are given.</summary>
        protected void AddSection(string sTable, string sHeading, params string[] asColumns)
        {
            moSections.Add(new Section { Table = sTable, Heading = sHeading, Columns = asColumns });
        }

        /// <summary>A summary line of sColumn under the last section of sTable.</summary>
        protected void AddSummary(string sTable, string sColumn, SummaryOperation nOperation)
        {
            Section oSection = moSections.Last(s => string.Equals(s.Table, sTable, StringComparison.OrdinalIgnoreCase));
            oSection.Summaries.Add(new KeyValuePair<string, SummaryOperation>(sColumn, nOperation));
        }

        /// <summary>The title line: the REPORT_TITLE parameter, else the report's class name.</summary>
        internal string Title
        {
            get
            {
                foreach (KeyValuePair<string, object> oParam in moParameters)
                    if (string.Equals(oParam.Key, "REPORT_TITLE", StringComparison.OrdinalIgnoreCase) && oParam.Value != null)
                        return Convert.ToString(oParam.Value, CultureInfo.CurrentCulture);
                return GetType().Name;
            }
        }

        private static string Text(object v)
        {
            if (v == null || v is DBNull) return "";
            if (v is DateTime)
            {
                DateTime d = (DateTime)v;
                return d.TimeOfDay == TimeSpan.Zero ? d.ToString("d", CultureInfo.CurrentCulture) : d.ToString("g", CultureInfo.CurrentCulture);
            }
            if (v is float || v is double || v is decimal) return Convert.ToDecimal(v, CultureInfo.InvariantCulture).ToString("N2", CultureInfo.CurrentCulture);
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        private static bool IsNumber(Type oType)
        {
            return oType == typeof(int) || oType == typeof(short) || oType == typeof(long) || oType == typeof(byte) ||
                   oType == typeof(float) || oType == typeof(double) || oType == typeof(decimal);
        }

        private static string Summary(DataTable oTable, string sColumn, SummaryOperation nOperation)
        {
            List<object> aoValues = oTable.Rows.Cast<DataRow>().Select(r => r[sColumn]).Where(v => !(v is DBNull)).ToList();
            if (nOperation == SummaryOperation.Count) return aoValues.Count.ToString(CultureInfo.CurrentCulture);
            if (aoValues.Count == 0) return "";
            List<decimal> adValues = aoValues.Select(v => Convert.ToDecimal(v, CultureInfo.InvariantCulture)).ToList();
            decimal dValue;
            switch (nOperation)
            {
                case SummaryOperation.Sum: dValue = adValues.Sum(); break;
                case SummaryOperation.Average: dValue = adValues.Average(); break;
                case SummaryOperation.Maximum: dValue = adValues.Max(); break;
                default: dValue = adValues.Min(); break;
            }
            return dValue.ToString("N2", CultureInfo.CurrentCulture);
        }

        /// <summary>The document: title, parameters, then each section's rows in columns and its summaries.</summary>
        internal List<string> Lines()
        {
            var asLines = new List<string>();
            string sTitle = Title;
            asLines.Add(sTitle);
            asLines.Add(new string('=', Math.Max(sTitle.Length, 20)));
            foreach (KeyValuePair<string, object> oParam in moParameters)
                if (!string.Equals(oParam.Key, "REPORT_TITLE", StringComparison.OrdinalIgnoreCase))
                    asLines.Add(oParam.Key + ": " + Text(oParam.Value));

            var oSections = new List<Section>(moSections);
            if (oSections.Count == 0 && moData != null)
                foreach (DataTable oTable in moData.Tables)
                    oSections.Add(new Section { Table = oTable.TableName, Heading = oTable.TableName, Columns = new string[0] });

            foreach (Section oSection in oSections)
            {
                asLines.Add("");
                asLines.Add(oSection.Heading);
                asLines.Add(new string('-', Math.Max(oSection.Heading.Length, 1)));
                DataTable oTable = moData == null ? null : moData.Tables[oSection.Table];
                if (oTable == null) continue;
                List<DataColumn> aoColumns = oSection.Columns.Length == 0
                    ? oTable.Columns.Cast<DataColumn>().ToList()
                    : oSection.Columns.Select(c => oTable.Columns[c]).ToList();

                var aasCells = new List<string[]>();
                aasCells.Add(aoColumns.Select(c => c.Caption).ToArray());
                foreach (DataRow oRow in oTable.Rows)
                    aasCells.Add(aoColumns.Select(c => Text(oRow[c])).ToArray());
                int[] anWidth = Enumerable.Range(0, aoColumns.Count).Select(i => aasCells.Max(r => r[i].Length)).ToArray();
                for (int nRow = 0; nRow < aasCells.Count; nRow++)
                {
                    var oLine = new StringBuilder();
                    for (int i = 0; i < aoColumns.Count; i++)
                    {
                        if (i > 0) oLine.Append("  ");
                        // Numbers are right-aligned, as in a printed report.
                        oLine.Append(nRow > 0 && IsNumber(aoColumns[i].DataType) ? aasCells[nRow][i].PadLeft(anWidth[i]) : aasCells[nRow][i].PadRight(anWidth[i]));
                    }
                    asLines.Add(oLine.ToString().TrimEnd());
                    if (nRow == 0) asLines.Add(string.Join("  ", anWidth.Select(w => new string('-', w))));
                }
                foreach (KeyValuePair<string, SummaryOperation> oSummary in oSection.Summaries)
                    asLines.Add(oSummary.Value + " of " + oTable.Columns[oSummary.Key].Caption + ": " + Summary(oTable, oSummary.Key, oSummary.Value));
            }
            return asLines;
        }

        /// <summary>The document's pages, LINES_PER_PAGE lines each.</summary>
        private List<List<string>> Pages()
        {
            List<string> asLines = Lines();
            var oPages = new List<List<string>>();
            for (int n = 0; n < asLines.Count; n += LINES_PER_PAGE)
                oPages.Add(asLines.GetRange(n, Math.Min(LINES_PER_PAGE, asLines.Count - n)));
            return oPages;
        }

        /// <summary>
        /// Prints pages startPageN to endPageN (0 and 0: all) nCopies times on the default printer.
        /// A machine without a printer prints to a file instead, as a print-to-file port would:
        /// &lt;temp&gt;/Crystal Reports/&lt;title&gt;.txt, pages separated by form feeds; a job of
        /// the same title goes after the ones already printed (nothing printed is lost).
        /// </summary>
        public void PrintToPrinter(int nCopies, bool collated, int startPageN, int endPageN)
        {
            List<List<string>> oPages = Pages();
            int nFirst = startPageN > 0 ? startPageN - 1 : 0;
            int nLast = endPageN > 0 ? Math.Min(endPageN, oPages.Count) - 1 : oPages.Count - 1;
            var oJob = new List<List<string>>();
            for (int nCopy = 0; nCopy < Math.Max(nCopies, 1); nCopy++)
                for (int n = nFirst; n <= nLast; n++)
                    oJob.Add(oPages[n]);

            if (PrinterSettings.InstalledPrinters.Count > 0)
            {
                int nPage = 0;
                using (var oDoc = new PrintDocument())
                using (var oFont = new Font(FontFamily.GenericMonospace, 9))
                {
                    oDoc.DocumentName = Title;
                    oDoc.PrintPage += (s, e) =>
                    {
                        float y = e.MarginBounds.Top;
                        foreach (string sLine in oJob[nPage])
                        {
                            e.Graphics.DrawString(sLine, oFont, Brushes.Black, e.MarginBounds.Left, y);
                            y += oFont.GetHeight(e.Graphics);
                        }
                        nPage++;
                        e.HasMorePages = nPage < oJob.Count;
                    };
                    oDoc.Print();
                }
                return;
            }

            string sFolder = Path.Combine(Path.GetTempPath(), "Crystal Reports");
            Directory.CreateDirectory(sFolder);
            string sName = new string(Title.Select(c => Path.GetInvalidFileNameChars().Contains(c) ? '_' : c).ToArray());
            string sFile = Path.Combine(sFolder, sName + ".txt");
            File.AppendAllText(sFile, (File.Exists(sFile) ? "\f" : "") + string.Join("\f", oJob.Select(p => string.Join(Environment.NewLine, p) + Environment.NewLine)));
        }

        public virtual void Dispose()
        {
            moData = null;
        }
    }

    /// <summary>The base of the report classes made for each report (a ReportDocument with its layout).</summary>
    public class ReportClass : ReportDocument
    {
    }
}
