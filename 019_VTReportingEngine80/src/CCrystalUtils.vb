Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports VTBase80

''' <summary>
''' What every report of this library does with Crystal: data sets shaped by the schema files
''' built into the library (Reports\*.xsd), a report bound to its data set, and the report shown in
''' the viewer window or printed.
''' </summary>
Friend NotInheritable Class CCrystalUtils

    ''' <summary>
    ''' Adds the tables and columns of the named schema (for example "Equity.xsd") to oData.
    ''' </summary>
    Friend Shared Sub SetFromXMLSchema(ByVal oData As DataSet, ByVal sSchemaName As String)
        Using oStream As IO.Stream = GetType(CCrystalUtils).Assembly.GetManifestResourceStream(sSchemaName)
            oData.ReadXmlSchema(oStream)
        End Using
    End Sub

    Friend Shared Sub SetDataSources(ByVal oReport As ReportDocument, ByVal oData As DataSet)
        oReport.SetDataSource(oData)
    End Sub

    ''' <summary>
    ''' Prints the report, or shows it in a viewer window titled sTitle (owned by oOwner when one is
    ''' given), left open beside the program when bModeless, else until the user closes it.
    ''' </summary>
    Friend Shared Sub ShowReport(ByVal oReport As ReportDocument, ByVal nReportType As enuReportTypes, ByVal sTitle As String, _
                                 ByVal oOwner As Form, ByVal bPrint As Boolean, ByVal bModeless As Boolean)
        Dim frmView As frmReport

        If bPrint Then
            oReport.PrintToPrinter(1, False, 0, 0)
            Exit Sub
        End If

        frmView = New frmReport
        frmView.Initialize(oReport, sTitle)
        If bModeless Then
            frmView.Show(oOwner)
        Else
            frmView.ShowDialog(oOwner)
        End If
    End Sub

End Class
