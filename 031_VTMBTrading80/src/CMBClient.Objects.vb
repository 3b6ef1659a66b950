''' <summary>
''' The MB Trading client's making and its link to the broker's desktop software: the
''' communications manager is created by its ProgId, as the installed desktop registers it, and
''' hands out the order and quotes clients whose events the client handles.
''' </summary>
Partial Public Class CMBClient

    Private Const MB_COMM_MANAGER_PROGID As String = "TelleRo.MiroliaComMgr"

    Public Sub New(ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal oOTUtility As IOTUtility, ByVal oSWLiveTradeServer As CSWLiveTradeServerAPI, ByVal oNotifyManager As CNotificationManager, ByVal oBrokerageDB As dao.Database, ByVal oThreadSynch As VTUtility80.frmThreadSynch)
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moOTUtility = oOTUtility
        moSWLiveTradeServer = oSWLiveTradeServer
        moNotifyManager = oNotifyManager
        moBrokerageDB = oBrokerageDB
        moThreadSynch = oThreadSynch
        moVendorUtils = New CVendorUtils
        msAccountName = "MB Trading"
    End Sub

    ''' <summary>
    ''' Creates the desktop's communications manager with its order and quotes clients (their
    ''' events then come to the handlers), the server status list and the delegates through which
    ''' the handlers queue their work on the thread synchronization window. False, with the
    ''' reason in sError, when the desktop software is not installed.
    ''' </summary>
    Private Function InitMBObjects(ByRef sError As String) As Boolean
        If Not IsMBInstalled() Then
            sError = TL("The MB Trading desktop software is not installed on this computer.")
            Return False
        End If

        moMBCommManager = CType(CreateObject(MB_COMM_MANAGER_PROGID), TelleRo.MiroliaComMgr)
        moMBOrderClient = moMBCommManager.OrderClient
        moMBQuotesClient = moMBCommManager.Quotes
        mcolServerStatus = New SortedList

        mdelOnHealthUpdate = AddressOf OnHealthUpdate
        mdelOnCriticalShutdown = AddressOf OnCriticalShutdown
        mdelOnQuoteServerConnect = AddressOf OnQuotesServerConnect
        mdelOnQuoteServerClose = AddressOf OnQuotesServerClose
        mdelOnQuoteServerLogonSucceed = AddressOf OnQuotesServerLogonSucceed
        mdelOnOrderServerConnect = AddressOf OnOrderServerConnect
        mdelOnOrderServerClose = AddressOf OnOrderServerClose
        mdelOnOrderServerLogonSucceed = AddressOf OnOrderServerLogonSucceed
        mdelOnAccountLoaded = AddressOf OnAccountLoaded
        mdelOnBalanceUpdate = AddressOf OnBalanceUpdate
        mdelOnDefaultAccountChanged = AddressOf OnDefaultAccountChanged
        mdelOnSubmit = AddressOf OnSubmit
        mdelOnAcknowledge = AddressOf OnAcknowledge
        mdelOnExecute = AddressOf OnExecute
        mdelOnReplacePlaced = AddressOf OnReplacePlaced
        mdelOnReplaceRejected = AddressOf OnReplaceRejected
        mdelOnRemove = AddressOf OnRemove
        mdelOnHistoryAdded = AddressOf OnHistoryAdded
        mdelOnPositionAdded = AddressOf OnPositionAdded
        mdelOnPositionUpdated = AddressOf OnPositionUpdated
        mdelMonitorReconnect = AddressOf MonitorReconnect
        mdelMonitorDisconnect = AddressOf MonitorDisconnect
        Return True
    End Function

    ''' <summary>
    ''' Lets the desktop's objects go and logs the session off; the manager window closes.
    ''' </summary>
    Private Sub TerminateMBObjects()
        ' Let go before the logoff: Disconnect has told the listeners already, and the session's
        ' close events, queued now, would land after a following Connect's logon and undo it.
        Dim oMBOrderClient As TordeRex.MiroliaOrderClient = moMBOrderClient
        moMBOrderClient = Nothing
        moMBQuotesClient = Nothing
        moMBCommManager = Nothing
        If oMBOrderClient IsNot Nothing Then oMBOrderClient.Disconnect()
        If moMIROLIAManager IsNot Nothing Then
            RemoveHandler moMIROLIAManager.OnSavePrefs, AddressOf moMIROLIAManager_OnSavePrefs
            moMIROLIAManager.Dispose()
            moMIROLIAManager = Nothing
        End If
    End Sub

End Class
