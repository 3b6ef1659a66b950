Public Class OTUtilityTests

    ''' The OT utility hands the brokerage's requests to the program's main window (its signal watch) and answers the customer number it was made with.
    <Fact>
    Public Sub RequestsGoToTheMainWindow()
        Dim oSignalWatch As New CFake(Of IOTSignalWatch)
        Dim oUtility As IOTUtility

        oSignalWatch.Answers("get_Mode") = enuMode.LAB_MODE
        oUtility = New COTUtility(oSignalWatch.Instance, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 4711)
        oUtility.SetBroker("My IB")
        oUtility.RefreshBrokerList()
        oUtility.PerformDalrizaSubCheck()

        Assert.Equal(New String() {"SetBroker(My IB)", "RefreshBrokerList()", "PerformDalrizaSubCheck()"}, oSignalWatch.Calls.ToArray())
        Assert.Equal(enuMode.LAB_MODE, oUtility.Mode)
        Assert.Equal(4711, oUtility.CustNum)
    End Sub

End Class
