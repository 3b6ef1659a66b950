Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTVBA80
Imports VTStops80
Imports VTReportingEngine80

Partial Public Class CDP
	Inherits VTBase80.COTDPBase
	Implements System.IDisposable
	
	#Region "Module Level Variables"
	
	'perform bad value check for date
	
	'keep track of date up to which calculations have been performed
	
	'mark when another DP is opened for a particular day, so that we can detect
	'a change in day and can discard remembering TickVolume for the previous day
	
	'child dps for non-time based DPs
	
#End Region
	
	Private Sub InitializeInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal dTickSize As Double, ByVal oPeriod As VTBase80.IPeriod, ByVal oTradePeriod As VTBase80.INSTradePeriodPC, ByVal oDPMgr As VTBase80.IOTDPMgr, ByVal oCOTCmdtyData As VTBase80.CCOTCommodityDataBase, ByVal oSeasonalityData As VTBase80.CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
		
		msSymbol = sSymbol
		msCountry = sCountry
		msExchange = sExchange
		mnSymbolType = nSymbolType
		mdTickSize = dTickSize
		moPeriod = oPeriod
		moTradePeriodPC = oTradePeriod
		
		' Parameters are parsed only for non-time-based periods; time-based periods keep zero
		' values.
		If CPeriod.IsNonTimeBased(moPeriod.Periodicity) Then
			If CPeriod.HasParameters(moPeriod.Periodicity) Then
                CPeriod.ParsePeriodParams(moPeriod.Parameters, mnCalcParamUnit, mfCalcParam, mnCalcATRPeriods, mfUserParam1)
                ' A zero or negative user parameter falls back to 1 for point-and-figure.
                If moPeriod.Periodicity = VTBase80.enuPeriodicity.nptPointAndFigure AndAlso mfUserParam1 <= 0 Then mfUserParam1 = 1
            End If
			
			If bSetTradePeriodDP Then
				'Set TradePriodPC Object
				moTradePeriodPC.SetDP(Me)
			End If
		End If
		
		moDPMgr = oDPMgr
		moCOTCmdtyData = oCOTCmdtyData
		moSeasonalityData = oSeasonalityData
		
		mcolChildDPs = New Dictionary(Of String, CDP)
		
		'****IMPORTANT: This code was introduced to handle bad ticks
		mbFilterBadTicks = Not (nSymbolType = NSConst.enuSymbolType.SYMBOL_TYPE_STOCK Or nSymbolType = NSConst.enuSymbolType.SYMBOL_TYPE_MUTUAL_FUND Or nSymbolType = NSConst.enuSymbolType.SYMBOL_TYPE_FUTURE)
        '****IMPORTANT
        'initialize date to detect change of day
        mdOpenCalcDate = Date.MinValue
		
        ' Stays False when goProfile is Nothing; True only for Renko, range or point-and-figure
        ' bars whose profile price setting is Open.
        If Not goProfile Is Nothing Then mbUseOHLCForNTB = (moPeriod.Periodicity = VTBase80.enuPeriodicity.nptRenko And goProfile.RenkoCalculationPrice = enuNTBCalcPrice.Open) Or (moPeriod.Periodicity = VTBase80.enuPeriodicity.nptRangeBar And goProfile.RangeBarCalculationPrice = enuNTBCalcPrice.Open) Or (moPeriod.Periodicity = VTBase80.enuPeriodicity.nptPointAndFigure And goProfile.PFCalculationPrice = enuNTBCalcPrice.Open)
		
	End Sub
	
	Private Function NewBarInBasePC(ByRef dTime As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fLast As Single, ByRef fVolume As Single) As Boolean
		
		Dim dtemp As Date
		Dim oBasePC As VTBase80.CNSDPBase
		
		'get a pointer to the DP
		oBasePC = GetDP(VTBase80.enuDPConfirmation.DP_EOD_ONLY, Me.moPeriod.BasePeriodicity, Me.moPeriod.BaseCompression)
		
		If oBasePC Is Nothing Then Return False
		
		' With fewer than two records there is no earlier bar to report.
		If oBasePC.NumRec < 2 Then Return False
		
		dtemp = oBasePC.Date(oBasePC.NumRec - 1)
		
        ' An equal or earlier last date means no new bar since the previous call; the ByRef
        ' outputs are then left unchanged.
        If dtemp <= mdLastCalcDate Then Return False

		' Recorded before the outputs are filled so that the same completed bar is reported only
		' once.
		mdLastCalcDate = dtemp
		
		' A later last date means a newer bar has started in the base series, so the bar before it
		' counts as completed and is the one returned.
		dTime = oBasePC.Date(oBasePC.NumRec - 2)
		fOpen = oBasePC.Open(oBasePC.NumRec - 2)
		fHigh = oBasePC.High(oBasePC.NumRec - 2)
		fLow = oBasePC.Low(oBasePC.NumRec - 2)
		fLast = oBasePC.Close(oBasePC.NumRec - 2)
		fVolume = oBasePC.Volume(oBasePC.NumRec - 2)
		
		Return True
		
	End Function
End Class
