Imports VTPatternEngine80

''' <summary>
''' The program's folder as the pattern engine finds it (a temp folder): the pattern
''' classifications database Database\Assistants.otd that ships with the program (made here
''' through the DAO stand-in, with hits and average profit of the gap finder's keys), a profile
''' whose settings (table INI) the engine reads, and what the core sets at its start: the folder,
''' the log, the process status, and the licence object of the brokerage engine, which the licence
''' server refuses (as it always is here).
''' </summary>
Public Class CPatternApp
    Public ReadOnly AppDir As String
    Public ReadOnly ProfilePath As String
    Public ReadOnly Process As New CFake(Of IOTProcessStatus)

    Public Sub New()
        AppDir = IO.Path.Combine(IO.Path.GetTempPath(), "VTPatternEngine80.Tests", Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(AppDir, "Database"))
        VCheck.modGlobals.gsAppPath = AppDir
        modOTError.InitError(AppDir, "Test.Log")
        modOTError.SetErrorOccurred(False)
        VTBase80.modMain.goProcess = Process.Instance
        VTBrokerageEngine80.modBrokerageEngine.goSecurity = New VTBrokerageEngine80.CSecurity

        Dim oDB As DAO.Database = goDBEngine.CreateDatabase(IO.Path.Combine(AppDir, "Database", "Assistants.otd"), ";LANGID=0x0409;CP=1252;COUNTRY=0")
        oDB.Execute("CREATE TABLE [Classifications] ([PatternName] TEXT(50), [PatternKey] TEXT(50), [Hits] LONG, [AvgProfit] SINGLE)")
        oDB.Execute("CREATE UNIQUE INDEX [PrimaryKey] ON [Classifications] ([PatternName], [PatternKey])")
        Dim oRecordset As DAO.Recordset = oDB.OpenRecordset("Classifications")
        For Each aoRow As Object() In New Object()() {New Object() {"Gap", "+_U_0_0", 7, 4.5F}, New Object() {"Gap", "-_D_0_0", 12, 9.0F}, _
                                                      New Object() {"Gap3", "+_B_94_-9", 20, 10.0F}}
            oRecordset.AddNew()
            oRecordset.Fields("PatternName").Value = aoRow(0)
            oRecordset.Fields("PatternKey").Value = aoRow(1)
            oRecordset.Fields("Hits").Value = aoRow(2)
            oRecordset.Fields("AvgProfit").Value = aoRow(3)
            oRecordset.Update()
        Next
        oRecordset.Close()
        oDB.Close()

        ProfilePath = IO.Path.Combine(AppDir, "Test.vtp")
        Dim oIni As New CIni(ProfilePath, "Ini")
        oIni.SaveData("Patterns_Gaps", "Enabled", True)
        oIni.SaveData("Patterns", "RightEdge", 5)
        oIni.Dispose()
    End Sub

    ''' <summary>The pattern engine as the core makes it at the start and when the profile opens.</summary>
    Public Function NewManager() As CPatternManager
        Dim oMgr As New CPatternManager
        Assert.True(oMgr.Initialize())
        oMgr.LoadSettings(ProfilePath)
        Return oMgr
    End Function

    Public Function LogText() As String
        Return If(IO.File.Exists(modOTError.LogFile), IO.File.ReadAllText(modOTError.LogFile), "")
    End Function

    ''' <summary>
    ''' 40 daily bars of symbol TEST around 10 that gap up into bar 30 (from a high of 10.2 to a low
    ''' of 10.6) and down into bar 36 (from a low of 10.6 to a high of 10.2).
    ''' </summary>
    Public Shared Function GapSeries() As CTestSeries
        Dim oDP As New CTestSeries
        For nRec As Integer = 0 To 39
            Select Case nRec
                Case Is < 30 : oDP.AddBar(10, 10.2F, 9.8F, 10)
                Case Is < 36 : oDP.AddBar(10.8F, 11, 10.6F, 10.8F)
                Case Else : oDP.AddBar(10, 10.2F, 9.8F, 10)
            End Select
        Next
        Return oDP
    End Function
End Class

''' <summary>The series of a test as one symbol's daily data pack.</summary>
Public Class CTestSeries
    Inherits CSeriesDP

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return "TEST"
        End Get
    End Property
    Public Overrides ReadOnly Property Country() As String
        Get
            Return "US"
        End Get
    End Property
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Return "NYSE"
        End Get
    End Property
    Public Overrides ReadOnly Property SymbolType() As enuSymbolType
        Get
            Return enuSymbolType.enuSymbolTypeStock
        End Get
    End Property
    Public Overrides ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Return enuPeriodicity.enuPeriodDaily
        End Get
    End Property
    Public Overrides ReadOnly Property Compression() As Short
        Get
            Return 1
        End Get
    End Property
    Public Overrides ReadOnly Property Period() As IPeriod
        Get
            Return New VTUtility80.CPeriod With {.DescriptionTL = "Daily"}
        End Get
    End Property
End Class
