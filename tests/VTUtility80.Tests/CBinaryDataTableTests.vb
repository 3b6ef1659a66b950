''' <summary>
''' Checks that a DataTable written to a stream by CBinaryDataTable and read back keeps its column
''' names in order, the column types, the row values and DBNull cells.
''' </summary>
Public Class CBinaryDataTableTests

    ''' A table written by CBinaryDataTable comes back with its columns, types, values and Nulls.
    <Fact>
    Public Sub TableSerializedAndReadBack()
        Dim oTable As New DataTable
        oTable.Columns.Add("Symbol", GetType(String))
        oTable.Columns.Add("Bars", GetType(Integer))
        oTable.Columns.Add("Start", GetType(Date))
        oTable.Columns.Add("Score", GetType(Double))
        oTable.Rows.Add("IBM", 250, #1/2/2020#, 0.75)
        ' The DBNull in the Double column is the Null the last assertion expects to come back.
        oTable.Rows.Add("MSFT", 10, #3/4/2021#, DBNull.Value)

        Dim oStream As IO.Stream = New IO.MemoryStream
        Call New CBinaryDataTable(oTable).Serialize(oStream)
        ' Serialize leaves the MemoryStream at the end of what it wrote, so the stream is rewound
        ' before reading.
        oStream.Position = 0
        Dim oCopy As DataTable = CBinaryDataTable.Deserialize(oStream).DataTable

        Assert.Equal(New String() {"Symbol", "Bars", "Start", "Score"}, oCopy.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal(GetType(Date), oCopy.Columns("Start").DataType)
        Assert.Equal(2, oCopy.Rows.Count)
        Assert.Equal(New Object() {"IBM", 250, #1/2/2020#, 0.75}, oCopy.Rows(0).ItemArray)
        Assert.True(IsDBNull(oCopy.Rows(1)("Score")))
    End Sub

End Class
