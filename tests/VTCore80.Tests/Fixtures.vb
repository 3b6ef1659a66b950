Imports Moq
Imports VTUtility80

''' <summary>
''' Daily bars a test makes (in the program, 018's CDP of a symbol's real-time data): bar n on
''' 2 Jan 2020 plus n days, its time bar ordinal (TBO) n.
''' </summary>
Public Class CDailyBars
    Inherits PatternSeries.CSeriesDP

    Private ReadOnly moTradePeriod As INSTradePeriodPC

    Public Sub New(ByVal nBars As Integer)
        For i As Integer = 0 To nBars - 1
            AddClose(CSng(100 + 10 * Math.Sin(i / 6.0) + i * 0.1), 0.5F, 1000 + 50 * (i Mod 7))
        Next
        ' A day's TBO is its distance from the first bar.
        Dim oTP As New Mock(Of INSTradePeriodPC)
        oTP.Setup(Function(o) o.ConvertDateToTBO(It.IsAny(Of Date))).Returns(Function(d As Date) CInt((d.Date - #1/2/2020#).TotalDays))
        moTradePeriod = oTP.Object
    End Sub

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
            Return CType(0, enuSymbolType)
        End Get
    End Property
    Public Overrides ReadOnly Property Period() As IPeriod
        Get
            Return New CPeriod(enuPeriodicity.Daily, 1)
        End Get
    End Property
    Public Overrides ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Return enuPeriodicity.Daily
        End Get
    End Property
    Public Overrides ReadOnly Property Compression() As Short
        Get
            Return 1
        End Get
    End Property
    Public Overrides ReadOnly Property TradePeriodPC() As INSTradePeriodPC
        Get
            Return moTradePeriod
        End Get
    End Property
    Public Overrides Property TBO(ByVal lRec As Integer) As Integer
        Get
            Return lRec
        End Get
        Set(ByVal Value As Integer)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Overrides Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
        Return If(lTBO >= 0 AndAlso lTBO < NumRec, lTBO, -1)
    End Function
    Public Overrides Function ArrDate() As Date()
        Return Enumerable.Range(0, NumRec).Select(Function(i) [Date](i)).ToArray()
    End Function
    Public Overrides ReadOnly Property ArrOpenInt() As Single()
        Get
            Return New Single(NumRec - 1) {}
        End Get
    End Property
End Class

''' <summary>
''' The program's settings as the core makes them (goGlobals with its ini in a database of a temp
''' folder), no broker (goBrokerManager answers nothing), the licence object as the brokerage
''' engine makes it (037 CSecurity, no licence keys) and the pattern manager.
''' </summary>
Public Class CProgramSettings
    Implements IDisposable

    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "VTCore80.Tests." & Guid.NewGuid.ToString("N"))

    Public Sub New()
        IO.Directory.CreateDirectory(Folder)
        modUtilityMain.goGlobals = New CGlobals
        modUtilityMain.goGlobals.ConfigDatabasePath = IO.Path.Combine(Folder, "VelmeVik.otd")
        modUtilityMain.goGlobals.goIni = New VCheck.CIni(modUtilityMain.goGlobals.ConfigDatabasePath, "INI")
        modUtilityMain.goBrokerManager = New Mock(Of IBrokerManager)().Object
        VTPatternEngine80.modMain.goPatternMgr = New VTPatternEngine80.CPatternManager
        VTBrokerageEngine80.modBrokerageEngine.goSecurity = New VTBrokerageEngine80.CSecurity
        VTBase80.modMain.goMouse = New VCheck.CBusy
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        modUtilityMain.goGlobals.goIni.Dispose()
    End Sub
End Class
