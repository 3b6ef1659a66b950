' Checks that CGrid saves the display column widths of a C1TrueDBGrid into a CIni profile database
' and restores them on a new grid that has the same name. ShowGrid builds the same one-row,
' two-column grid on each form, so both halves of the test see the same columns.
Imports System.Windows.Forms
Imports C1.Win.C1TrueDBGrid

Public Class CGridTests

    Private Shared Function ShowGrid(ByVal oForm As Form) As C1TrueDBGrid
        Dim oTable As New DataTable
        oTable.Columns.Add("Symbol", GetType(String))
        oTable.Columns.Add("Price", GetType(Double))
        oTable.Rows.Add("IBM", 120.5)
        Dim oGrid As New C1TrueDBGrid
        oGrid.Name = "tdbWatch"
        oGrid.Dock = DockStyle.Fill
        oForm.Controls.Add(oGrid)
        oForm.Show()
        CGrid.InitGrid(oGrid)
        oGrid.DataSource = oTable
        Return oGrid
    End Function

    ''' Column widths the user set are stored in the profile and put back on a new grid; a column
    ''' never stored gets the default width.
    <Fact>
    Public Sub ColumnWidthsSavedAndRestored()
        Dim sPath As String = IO.Path.Combine(NewTempDir(), "Profile.mdb")
        Using oForm As New Form
            Dim oGrid As C1TrueDBGrid = ShowGrid(oForm)
            Assert.Equal(2, oGrid.Splits(0).DisplayColumns.Count)
            oGrid.Splits(0).DisplayColumns("Symbol").Width = 80
            oGrid.Splits(0).DisplayColumns("Price").Width = 120
            Dim oIni As New CIni(sPath, "Ini")
            CGrid.SaveGrid(oIni, oGrid)
            oIni.Dispose()
        End Using

        Using oForm As New Form
            Dim oGrid As C1TrueDBGrid = ShowGrid(oForm)
            Dim oIni As New CIni(sPath, "Ini")
            ' The stored widths for tdbWatch override the single default of 50.
            CGrid.LoadGrid(oIni, oGrid, 50)
            Assert.Equal(80, oGrid.Splits(0).DisplayColumns("Symbol").Width)
            ' Column 1 is Price, so this index lookup reads the width that was saved by name.
            Assert.Equal(120, oGrid.Splits(0).DisplayColumns(1).Width)

            ' A grid name with nothing stored gets the default array, one width per column in
            ' order: 55 for column 0 and 66 for column 1.
            oGrid.Name = "tdbOther"
            CGrid.LoadGrid(oIni, oGrid, New Integer() {55, 66})
            Assert.Equal(55, oGrid.Splits(0).DisplayColumns(0).Width)
            Assert.Equal(66, oGrid.Splits(0).DisplayColumns(1).Width)
            oIni.Dispose()
        End Using
    End Sub

End Class
