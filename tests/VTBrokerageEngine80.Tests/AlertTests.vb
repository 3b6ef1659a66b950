Imports System.IO

Public Class AlertTests

    Private Shared Function NewProfileDatabase() As dao.Database
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(Path.Combine(sDir, "Profile.otd"), ";LANGID=0x0409;CP=1252;COUNTRY=0")
        oDB.Execute("CREATE TABLE [Alerts] ([AlertID] LONG, [Symbol] TEXT(50), [Country] TEXT(10), [Exchange] TEXT(20), [Type] LONG, [Periodicity] LONG, [Compression] SHORT, " & _
                    "[CreationDate] DATETIME, [NumBands] SHORT, [Date1] DATETIME, [Price1] SINGLE, [Date2] DATETIME, [Price2] SINGLE, [PriceAbove] BIT, [LastLimit] SINGLE, " & _
                    "[Fired] BIT, [FiredAt] SINGLE, [DateFired] DATETIME, [Acknowledged] BIT, [DateAcknowledged] DATETIME, [Mode] LONG, [TrendLine] BIT, [WAVPath] TEXT(255), " & _
                    "[RTField] LONG, [GTC] BIT, [AlertType] LONG, [Status] LONG, [AlwaysActive] BIT, [SigDirection] LONG, [SigType] LONG)")
        Return oDB
    End Function

    ''' A trendline alert is created, stays quiet while the price is under its line and fires when a bar's price reaches the line: it is stored as fired and the program is told.
    <Fact>
    Public Sub TrendlineAlertFiresWhenPriceReachesTheLine()
        Dim oDB As dao.Database = NewProfileDatabase()
        Dim oData As New CFake(Of IDataManager)
        Dim oRTData As New CFake(Of IOTRTData)
        Dim oOTUtility As New CFake(Of IOTUtility)
        Dim oManager As CVTAlertManager
        Dim nChanges As Integer
        Dim nBand As Short
        Dim bPriceAbove As Boolean

        VTUtility80.modUtilityMain.goGlobals = New VTUtility80.CGlobals
        VTUtility80.modUtilityMain.goGlobals.gdbProfile = oDB
        oRTData.Answers("get_Symbol") = "ABC"
        oRTData.Answers("get_Country") = "US"
        oRTData.Answers("get_Exchange") = "NYSE"
        oRTData.Answers("get_SymbolType") = enuSymbolType.enuSymbolTypeStock
        oData.Answers("GetDataObject") = oRTData.Instance

        oManager = New CVTAlertManager(oData.Instance, New CFake(Of IAnalyzeManager)().Instance, oOTUtility.Instance)
        AddHandler oManager.AlertsChanged, Sub(colAlerts) nChanges += 1

        ' The line rises from 10 on 6 January to 20 on 16 January: 15 on the 11th.
        Dim nID As Integer = oManager.AddTrendlineAlert("ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1, #1/2/2020#, #1/6/2020#, 10, #1/16/2020#, 20, 0, nBand, bPriceAbove)
        Dim oAlert As CVTAlert = oManager.GetAlert(nID)
        Assert.True(oAlert.PriceAbove)

        oAlert.CheckAlert(14.5F, #1/11/2020#, enuMode.SIMULATION_MODE)
        Assert.False(oAlert.Fired)
        oAlert.CheckAlert(15.25F, #1/11/2020#, enuMode.SIMULATION_MODE)
        Assert.True(oAlert.Fired)
        Assert.Equal(#1/11/2020#, oAlert.DateFired)
        Assert.Equal(15.0F, oAlert.Limit)
        Assert.Equal(IAlertManager.enuAlertStatus.Alert_Triggered, oAlert.Status)
        Assert.Equal(2, nChanges)
        Assert.Contains(oOTUtility.Calls, Function(s) s.StartsWith("EnableTrendlineAlert(ABC,US,NYSE") AndAlso s.Contains(",False,"))

        ' A fired alert does not fire again; it is stored as fired.
        oAlert.CheckAlert(16.0F, #1/12/2020#, enuMode.SIMULATION_MODE)
        Assert.Equal(2, nChanges)
        Dim oRS As dao.Recordset = oDB.OpenRecordset("SELECT Fired, FiredAt FROM Alerts")
        Assert.Equal(1, oRS.RecordCount)
        Assert.True(CBool(oRS.Fields("Fired").Value))
        Assert.Equal(15.25F, CSng(oRS.Fields("FiredAt").Value))
        oRS.Close()
        oDB.Close()
    End Sub

    ''' A price alert below its limit fires when the price falls to the limit, not before.
    <Fact>
    Public Sub PriceAlertBelowLimitFiresAtTheLimit()
        Dim oAlert As New CVTAlert
        oAlert.Limit = 50
        oAlert.DirectionBelow = True
        oAlert.CheckAlert(50.5F, #3/2/2020#, enuMode.SIMULATION_MODE)
        Assert.False(oAlert.Fired)
        oAlert.CheckAlert(50.0F, #3/3/2020#, enuMode.SIMULATION_MODE)
        Assert.True(oAlert.Fired)
        Assert.Equal(50.0F, oAlert.FiredAt)
    End Sub

End Class
