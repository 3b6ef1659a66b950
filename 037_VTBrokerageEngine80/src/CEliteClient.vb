Imports VTBase80
Imports VTBrokerageUtility80

''' <summary>
''' Elite Broker: the managed accounts of the Elite trade service, traded through its order
''' gateway. The gateway's host is the Elite trade server's ([EliteTrader] TradeServerAddress in
''' web.ini) when the connection gives none.
''' </summary>
Public Class CEliteClient
    Inherits VTInteractiveBrokers80.CGatewayClient

    Public Sub New(ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal oOTUtility As IOTUtility, ByVal oSWLiveTradeServer As CSWLiveTradeServerAPI, ByVal oNotifyManager As CNotificationManager, ByVal oBrokerageDB As dao.Database, ByVal oThreadSynch As VTUtility80.frmThreadSynch)
        MyBase.New(oDataManager, oAnalyzeManager, oOTUtility, oSWLiveTradeServer, oNotifyManager, oBrokerageDB, oThreadSynch)
    End Sub

    Public Overrides ReadOnly Property Broker() As String
        Get
            Return "Elite Broker"
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultHost() As String
        Get
            Return VCheck.CIni.LoadStringFromIni(VTUtility80.modAppUtils.AppPath & CDBUtils.WebINIPath, "EliteTrader", "TradeServerAddress", "").Split(":"c)(0)
        End Get
    End Property

End Class
