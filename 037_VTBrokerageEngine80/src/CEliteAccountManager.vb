''' <summary>
''' Caches per-account yes/no flags, grouped by broker, that are stored in the brokerage database's
''' INI table. The getter reads each flag from the database on first use and serves it from the
''' cache afterwards, while the setter writes a changed value through to the database and then
''' updates the cache. Broker and account keys are both compared case-insensitively in the current
''' culture. For broker X and account A, the cache key is EliteTrader_X, and the stored value is
''' read from section TradeProcessor_EliteTrader_X, key A.
''' </summary>
Friend Class CEliteAccountManager

#Region "Creators/Destructors"

#End Region 'Creators/Destructors

#Region "Properties and Methods"
    Default Friend Property SendTrades(ByVal sBroker As String, ByVal sAccountName As String) As Boolean
        Get
            Dim oIni As VCheck.CIni

            sBroker = "EliteTrader_" & sBroker
            If Not mcolSend.ContainsKey(sBroker) Then
                mcolSend.Add(sBroker, New SortedList(Of String, Boolean)(StringComparer.CurrentCultureIgnoreCase))
            End If

            With mcolSend(sBroker)
                If Not .ContainsKey(sAccountName) Then
                    oIni = New VCheck.CIni(VTBrokerageUtility80.CDBUtils.BrokerageDBPath, VTBrokerageUtility80.CDBUtils.INITableName)
                    .Add(sAccountName, oIni.LoadData("TradeProcessor_" & sBroker, sAccountName, False))
                    oIni.Dispose()
                End If

                Return .Item(sAccountName)
            End With
        End Get
        Set(ByVal value As Boolean)
            Dim oIni As VCheck.CIni

            ' The comparison goes through the getter with the unprefixed broker name, because the
            ' getter adds the prefix itself. It also loads and caches the current value, and an
            ' unchanged value skips the database write.
            If value = SendTrades(sBroker, sAccountName) Then Exit Property
            sBroker = "EliteTrader_" & sBroker

            oIni = New VCheck.CIni(VTBrokerageUtility80.CDBUtils.BrokerageDBPath, VTBrokerageUtility80.CDBUtils.INITableName)
            oIni.SaveData("TradeProcessor_" & sBroker, sAccountName, value)
            oIni.Dispose()

            If Not mcolSend.ContainsKey(sBroker) Then
                mcolSend.Add(sBroker, New SortedList(Of String, Boolean)(StringComparer.CurrentCultureIgnoreCase))
            End If

            With mcolSend(sBroker)
                .Item(sAccountName) = value
            End With
        End Set
    End Property
#End Region

#Region "Variables"
    Private mcolSend As New SortedList(Of String, SortedList(Of String, Boolean))(StringComparer.CurrentCultureIgnoreCase)
#End Region
End Class
