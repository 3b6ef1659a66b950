Imports System.IO

Public Class EngineTests

    ''' Edit > Broker Settings: a connection is saved and read back; the password is stored as Base64 of its TripleDES form.
    <Fact>
    Public Sub BrokerSettingsAreSavedAndReadBack()
        Dim sFolder As String = Nothing
        Dim asResult() As String = CProgramFolder.Create(sFolder).SaveAndReadSettings()

        Assert.Equal("Interactive Brokers", asResult(0))
        ' A timeout of 0 reads back as the 60 seconds default.
        Assert.Equal("trader/pa55@127.0.0.1:7496#3 60s", asResult(1))
        Assert.Equal("True", asResult(2))
        Assert.Equal("My IB", asResult(3))
        Assert.NotEqual("pa55", asResult(4))
        Assert.Equal("pa55", DecryptTripleDES(Convert.FromBase64String(asResult(4))))
        Assert.True(File.Exists(Path.Combine(sFolder, "Brokerage", "Brokerage.otd")))
    End Sub

    ''' A save that the database refuses (a connection renamed as another) keeps every stored connection.
    <Fact>
    Public Sub RefusedBrokerSettingsSaveKeepsTheStoredConnections()
        Dim sFolder As String = Nothing
        Assert.Equal("refused,My IB,Second", CProgramFolder.Create(sFolder).RenameOntoAnotherConnection())
    End Sub

    ''' The licence stays in force: the stand-in licence server refuses every check, so the brokerage modules stay off, and the log says why.
    <Fact>
    Public Sub LicensedFeaturesStayOff()
        Dim sFolder As String = Nothing
        Using oServer As New LicenceServer.LicenceServerStandIn()
            Dim asResult() As String = CProgramFolder.Create(sFolder).CheckLicence(oServer.Port)
            Assert.Equal(New String() {"False", "False", "False", "False"}, asResult.Take(4).ToArray())
            Assert.Contains("Licence for Brokerage: REFUSED no licence for Brokerage; not licensed.", asResult(4))
            Assert.True(oServer.Requests > 20)
        End Using
    End Sub

    ''' The Elite account manager keeps, per broker and account, whether trades go to the Elite server.
    <Fact>
    Public Sub EliteAccountFlagsAreKept()
        Dim sFolder As String = Nothing
        Assert.Equal(New String() {"False", "True", "False"}, CProgramFolder.Create(sFolder).SendTradesToElite())
    End Sub

End Class
