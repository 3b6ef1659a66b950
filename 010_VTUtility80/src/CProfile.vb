Imports VTBase80

''' <summary>
''' The open profile (goProfile): its kind, and the market date it runs at when that date is fixed.
''' It is the program's world too (goWorld).
''' </summary>
Partial Public Class CProfile
    Implements IWorld

    Public Property Name As String = "" Implements IWorld.Name
    Public Property ProfileMode As enuProfileMode = enuProfileMode.enuEOD Implements IWorld.ProfileMode
    Public Property FixedMarketDate As Boolean
    Public Property MarketDate As Date

    Public ReadOnly Property IsEODProfile() As Boolean Implements IWorld.IsEODProfile
        Get
            Return ProfileMode = enuProfileMode.enuEOD
        End Get
    End Property

    ''' <summary>
    ''' The trade period of the default market at a periodicity and compression.
    ''' </summary>
    Public Shared Function GetDefaultTP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Return goTradePeriodMgr.GetReference("", goTradePeriodMgr.DefaultCountry, goTradePeriodMgr.DefaultExchange, nPeriodicity, nCompression)
    End Function

    ''' <summary>
    ''' A period at a periodicity and compression, its base the same.
    ''' </summary>
    ''' <summary>
    ''' How many bars of a time frame the profile loads (section "Data Load Limits" of the
    ''' profile's settings, item periodicity_compression).
    ''' </summary>
    Public Sub SetDataLoadLimit(ByVal nBars As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        If modUtilityMain.goProfileIni Is Nothing Then Exit Sub
        modUtilityMain.goProfileIni.SaveData("Data Load Limits", CInt(nPeriodicity) & "_" & nCompression, nBars)
        If nPeriodicity = enuPeriodicity.Daily AndAlso nCompression = 1 AndAlso modUtilityMain.goGlobals IsNot Nothing Then modUtilityMain.goGlobals.LimitBarsDaily = nBars
    End Sub

    Public Shared Function GetPeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod
        Dim oPeriod As New CPeriod
        oPeriod.Initialize(nPeriodicity, nCompression)
        Return oPeriod
    End Function

End Class
