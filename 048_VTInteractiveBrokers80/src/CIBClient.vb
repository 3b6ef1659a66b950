''' <summary>
''' Interactive Brokers: trades through the order gateway the user runs (its host, port and
''' client id in the broker settings; this machine when no host is given).
''' </summary>
Public Class CIBClient
    Inherits CGatewayClient

    Public Sub New(ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal oOTUtility As IOTUtility, ByVal oSWLiveTradeServer As CSWLiveTradeServerAPI, ByVal oNotifyManager As CNotificationManager, ByVal oBrokerageDB As dao.Database, ByVal oThreadSynch As frmThreadSynch)
        MyBase.New(oDataManager, oAnalyzeManager, oOTUtility, oSWLiveTradeServer, oNotifyManager, oBrokerageDB, oThreadSynch)
    End Sub

    Public Overrides ReadOnly Property Broker() As String
        Get
            Return "Interactive Brokers"
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultHost() As String
        Get
            Return "127.0.0.1"
        End Get
    End Property

End Class
