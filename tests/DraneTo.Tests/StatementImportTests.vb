Imports System.IO
Imports System.Reflection

''' Importing a broker's statement into a paper account (CPaperClient.LoadIBFile and
''' LoadMBTradingFile, which the import entry calls with the header line it read).
Public Class StatementImportTests

    Private Shared Function Import(ByVal oWorld As CPaperWorld, ByVal sLoader As String, ByVal sStatement As String, ByRef nOpen As Integer, ByRef nHist As Integer, ByRef sError As String) As Boolean
        Using oReader As New StreamReader(New MemoryStream(Text.Encoding.UTF8.GetBytes(sStatement)))
            Dim aoArgs() As Object = {oReader.ReadLine(), oReader, "Acct", 0, 0, Nothing}
            Dim bResult As Boolean = CBool(GetType(CPaperClient).GetMethod(sLoader, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oWorld.Client, aoArgs))
            nOpen = CInt(aoArgs(3))
            nHist = CInt(aoArgs(4))
            sError = CStr(aoArgs(5))
            Return bResult
        End Using
    End Function

    Private Shared Function NewWorld() As CPaperWorld
        Dim oWorld As New CPaperWorld
        oWorld.Symbols.AddRange({"ABC", "ESH009"})
        oWorld.Client.Connect("", "", "", "", 0, 0, 0, 0, "", "", "")
        oWorld.AddAccount("Acct", 10000, 1)
        Return oWorld
    End Function

    ''' An Interactive Brokers statement (tab separated): a buy and its sale become a closed
    ''' position whose profit reaches the account; a futures month written out (ES MAR009) is
    ''' read as its month code (ESH009). A row without tabs stops the import: the file is corrupt.
    <Fact>
    Public Sub InteractiveBrokersStatement()
        Dim oWorld As CPaperWorld = NewWorld()
        Dim nOpen, nHist As Integer
        Dim sError As String = Nothing
        Dim sStatement As String = String.Join(vbLf, _
            "Date Time" & vbTab & "Symbol" & vbTab & "Description" & vbTab & "Quantity" & vbTab & "Price" & vbTab & "Commission" & vbTab & "Amount", _
            "2020-03-02 10:00:00" & vbTab & "ABC" & vbTab & "Abc Corp" & vbTab & "100" & vbTab & "10" & vbTab & "-1" & vbTab & "-1000", _
            "2020-03-03 11:00:00" & vbTab & "ES MAR009" & vbTab & "E-mini" & vbTab & "1" & vbTab & "1000" & vbTab & "-2" & vbTab & "-1000", _
            "2020-03-05 15:00:00" & vbTab & "ABC" & vbTab & "Abc Corp" & vbTab & "-100" & vbTab & "12" & vbTab & "-1" & vbTab & "1200", _
            "Query Name" & vbTab & "Trades")

        Assert.True(Import(oWorld, "LoadIBFile", sStatement, nOpen, nHist, sError))
        Assert.Equal(1, nOpen)
        Assert.Equal(1, nHist)
        Assert.Equal("ESH009", oWorld.Client.OpenPositionCollection.SubPositionsByAccount("Acct")(0).Symbol)
        Dim oClosed As IPosition = oWorld.Client.HistPositionCollection.SubPositionsByAccount("Acct")(0)
        Assert.Equal("ABC", oClosed.Symbol)
        Assert.Equal(12.0, oClosed.ExitPrice)
        Assert.Equal(198.0, oClosed.RealizedPL)
        Assert.Equal(10198.0, oWorld.Client.AccountCollection.Account("Acct").CurrentCash)

        Assert.False(Import(NewWorld(), "LoadIBFile", "Date Time" & vbTab & "Symbol" & vbLf & "2020-03-02 10:00:00 ABC", nOpen, nHist, sError))
        Assert.Equal("The file is corrupt.", sError)
    End Sub

    ''' An MB Trading statement: its separator is found from the header (here "|"), buy and sell
    ''' codes give the sign, the two commissions are added. A quantity that is no number stops
    ''' the import with the code's message, shown with the line it is on.
    <Fact>
    Public Sub MBTradingStatement()
        Dim oWorld As CPaperWorld = NewWorld()
        Dim nOpen, nHist As Integer
        Dim sError As String = Nothing
        Dim sHeader As String = "TRADEDATE|EXECUTIONTIME|CUSIPSYMBOL|SHORTDESCRIPTION|BUYSELLCODE|QUANTITY|PRICE|COMMISSIONGROSSCALCULATED|OTHERCOMMISSION|NETAMOUNT"
        Dim sBoxTitle As String = Nothing

        Assert.True(Import(oWorld, "LoadMBTradingFile", String.Join(vbLf, sHeader, _
            "2020-03-02|0930|ABC|Abc|B|100|10|1.00|0.25|-1001.25", _
            "2020-03-04|141530|ABC|Abc|S|100|11|1.00|0.25|1098.75"), nOpen, nHist, sError))
        Assert.Equal(0, nOpen)
        Assert.Equal(1, nHist)
        Dim oClosed As IPosition = oWorld.Client.HistPositionCollection.SubPositionsByAccount("Acct")(0)
        Assert.Equal(-100.0F, oClosed.Transactions(1).fQuantity)
        Assert.Equal(1.25, oClosed.Transactions(1).dCommission)
        Assert.Equal(New Date(2020, 3, 4, 14, 15, 30), oClosed.Transactions(1).dTransDate)
        Assert.Equal(97.5, oClosed.RealizedPL)

        Dim fnCloseBox As EventHandler = Nothing
        fnCloseBox = Sub(sender, e)
                         Dim oBox As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(oForm) oForm.Visible AndAlso oForm.GetType().FullName.Contains("MessageBox"))
                         If oBox Is Nothing Then Exit Sub
                         RemoveHandler Application.Idle, fnCloseBox
                         sBoxTitle = oBox.Text
                         oBox.Close()
                     End Sub
        AddHandler Application.Idle, fnCloseBox
        Assert.False(Import(NewWorld(), "LoadMBTradingFile", sHeader & vbLf & "2020-03-02|0930|ABC|Abc|B|many|10|1.00|0.25|-1001.25", nOpen, nHist, sError))
        Assert.Equal("The transaction quantity is not in numeric format.", sError)
        Assert.Equal("Incorrect format on line 2", sBoxTitle)
    End Sub

    ''' A comma-separated MB Trading statement: a quoted name holding a comma is one field, and an
    ''' empty field is read as empty, not as the rest of the row.
    <Fact>
    Public Sub MBTradingStatementWithQuotedAndEmptyFields()
        Dim nOpen, nHist As Integer
        Dim sError As String = Nothing
        Dim oWorld As CPaperWorld = NewWorld()
        Assert.True(Import(oWorld, "LoadMBTradingFile", "TRADEDATE,EXECUTIONTIME,CUSIPSYMBOL,BUYSELLCODE,QUANTITY,PRICE,NETAMOUNT,SHORTDESCRIPTION" & vbLf & _
            "2020-03-02,0930,ABC,B,100,10,-1000,""Abc, Inc""", nOpen, nHist, sError))
        Assert.Equal("Abc, Inc", oWorld.Client.OpenPositionCollection.SubPositionsByAccount("Acct")(0).Memo)

        oWorld = NewWorld()
        Assert.True(Import(oWorld, "LoadMBTradingFile", "TRADEDATE,EXECUTIONTIME,CUSIPSYMBOL,SHORTDESCRIPTION,BUYSELLCODE,QUANTITY,PRICE,NETAMOUNT" & vbLf & _
            "2020-03-02,0930,ABC,,B,100,10,-1000", nOpen, nHist, sError))
        Assert.True(String.IsNullOrEmpty(oWorld.Client.OpenPositionCollection.SubPositionsByAccount("Acct")(0).Memo))
    End Sub

End Class
