Option Strict On
Imports System.Runtime.InteropServices
<System.Runtime.InteropServices.Guid("44AD779E-8D32-4155-A6B8-B11CBD770ED5")> _
Public Structure TypePoint
	Dim dX As Double
	Dim dY As Double
End Structure

''' <summary>
''' Dim inside a structure declares a Public field, so the Dim and Public fields here are equally
''' visible.
''' </summary>
<System.Runtime.InteropServices.Guid("1DB5981B-5502-4693-B15B-27CE171B6AE6")> _
Public Structure TypeAnalyzeSettings
	'Statistics Parameters
	Dim bFixedMarketDate As Boolean
	Dim dMarketDate As Date
	Dim dStatsDate As Date
	Dim bStatsAtLastBar As Boolean
	Dim dLastOptimized As Date
	' Backtest settings
	Dim dBTEndDate As Date
	Dim dBTRunDate As Date
	''' <summary>
	''' UnmanagedType.Bool marshals as a 4-byte Win32 BOOL, unlike the 2-byte VariantBool fields in
	''' TypeOrderRec.
	''' </summary>
	<MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bFloatingBacktest As Boolean
	Dim dBTFixedStartDate As Date
	Dim dBTFixedEndDate As Date
	Dim nLenBT As Integer 'Length of Backtest (Integer) in Days
	'ForwardTest settings
	Dim nLenFT As Integer 'The Forwardtest Length is not really used.. over all we just fold in all VoteList information
	Dim bFloatingForwadTest As Boolean
	Dim dFTFixedStartDate As Date
	Dim dFTFixedEndDate As Date
	Dim dFTStartDate As Date
	Dim dFTEndDate As Date
	
	'Setup the the default of the symbol to analyze
	Dim nUpdatePeriodicity As enuPeriodicity
	Dim nUpdateCompression As Short
	
	Dim nPass As enuNeuralNetworkPass
	''' <summary>
	''' The commissions are a nested structure, so copying these settings copies them by value.
	''' </summary>
	Dim tCommissions As TypeTradeCommissions
	
	<MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bOptimized As Boolean
	<MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bFullRun As Boolean
	Dim dSymBTStartDate As Date
	Dim dSymBTEndDate As Date
	<MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bOptimizeAsNeeded As Boolean
	''' <summary>
	''' asStrategies below is an array, so copying this structure shares the same array, and it is
	''' Nothing until assigned.
	''' </summary>
	Dim nAnalyzedStrategies As enuAnalyzedStrategies 'This has enumeration of the following values (enuNone, enuAll, enuSpecified)
	'if nAnalyzedStrategies = enuSpecified then asStrategies will have a stringarray of 2 strategies
	'oStrategieszInfo(5) and oStrategieszInfo(6) are reserved for transformations
	Dim asStrategies() As String
	<MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bDynamicBacktest As Boolean
	Dim nDynamicConfirmId As Integer
	<MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Public bForceFullOptimization As Boolean

End Structure

Public Structure TypeIVParams
		Dim IVA As Single
		Dim IVB As Single
		Dim IVC As Single
		Dim IVD As Single
		Dim IVE As Single
		Dim IVAvg As Single
		Dim VolSum As Single
		Dim OISum As Single
	End Structure


    ''' <summary>
    ''' colPositions is a List reference, so copies of this structure share one list, and it is
    ''' Nothing until created.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("C66FF810-A60E-46AD-9442-B538CBEF2ABB")> Public Structure TypeOptionCurvesInfo
        ' Starts Here
        Dim colPositions As System.Collections.Generic.List(Of VTBase80.CPositionInfo)
        Dim fStockPrice As Single
        Dim fPositionValueAtEntry As Single

        Dim dStartDate As Date
        Dim dEndDate As Date

        Dim bDirty As Boolean

        Dim fCommissionPerContract As Single
        Dim bDrawFixedLoss As Boolean
        Dim fFixedLoss As Single
        Dim bDrawFixedProfit As Boolean
        Dim fFixedProfit As Single

        Dim bLabelPercGain As Boolean
        Dim bLabelPoints As Boolean
        Dim bLabelTotalGain As Boolean

    End Structure
''' <summary>
''' bMechanical and bLong below marshal as 2-byte VARIANT_BOOL, where True is -1.
''' </summary>
<System.Runtime.InteropServices.Guid("786C0793-F41E-41FF-89E3-56170BB5B99D")> _
Public Structure TypeOrderRec
	Dim lSigEntryRec As Integer 'Sig to be calculated
	Dim lSigEntryTBO As Integer
	Dim nSigEntryMask As Integer
	'An array of Mask Bits, some signals are identified as both long and short signals
	'in which case we have to trap for this and use the last bit to designate whether
	'it was a long or short signal...
	Dim lSigEntrySigIndex As Integer
	Dim lSigExitRec As Integer
	Dim lSigExitTBO As Integer
	Dim lSigExitSigIndex As Integer
	Dim nSigExitMask As Integer
	Dim lEntryTBO As Integer
	Dim lEntrySigIndex As Integer
	Dim nEntryMask As Integer
	Dim lExitTBO As Integer
	Dim lExitSigIndex As Integer
	Dim nExitMask As Integer
	Dim nEntryExecution As Integer 'An enumartion which denotes how a present entry was determined
	<MarshalAs(System.Runtime.InteropServices.UnmanagedType.VariantBool)> Public bMechanical As Boolean
	<MarshalAs(System.Runtime.InteropServices.UnmanagedType.VariantBool)> Public bLong As Boolean
End Structure
	
<System.Runtime.InteropServices.Guid("B9153692-C5BC-41ED-9627-F7304AF7C8B4")> _
Public Structure TypePatternInfo
    ''' <summary>
    ''' The strings marshal as BSTR for COM callers.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sPattern As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    Public nDirection As enuPatternDirection
    Public nStrength As enuPatternPower
    Public dDate As Date
End Structure

<System.Runtime.InteropServices.Guid("048B2A0E-6FCC-4737-8061-6CF6E4BEBB34")> _
Public Structure TypePlotTemplate
	Dim nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Public sProgID As String
	''' <summary>
	''' oPlottable is an interface reference, so copying a template shares the plottable object.
	''' </summary>
	Dim oPlottable As INSPlottable
	Dim nPlotarea As enuPCDChartZone
End Structure

<System.Runtime.InteropServices.Guid("59A41444-065B-47B1-A8EC-E37FAD93CEC2")> _
Public Structure TypeResult
    Dim sItem As String
	Dim nNumValues As Integer
    Dim afValues() As Single
End Structure

	''' <summary>
	''' The text fields marshal as BSTR, and the prices are held as Single.
	''' </summary>
	<System.Runtime.InteropServices.Guid("A97BEFDA-EEB5-4E3A-9216-8251F32D588E")> _
	Public Structure TypeSymbolInfo
		<MarshalAs(UnmanagedType.BStr)> Public sCountry As String 'ISO 3 Character Code (eg USA, GBR, HKG, JPN, FRA, AUS, CAN)
		<MarshalAs(UnmanagedType.BStr)> Public sExchange As String 'Equivelant to the IDC - Individual Data Source
		Dim nSymbolType As enuSymbolType
		<MarshalAs(UnmanagedType.BStr)> Public sName As String
		<MarshalAs(UnmanagedType.BStr)> Public sIndex As String
		<MarshalAs(UnmanagedType.BStr)> Public sSector As String
		<MarshalAs(UnmanagedType.BStr)> Public sGroup As String
		<MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
		Dim dStartDate As Date
		Dim dEndDate As Date
		Dim fOpen As Single
		Dim fhigh As Single
		Dim fLow As Single
		Dim fClose As Single
		Dim fVOlume As Single
		Dim fPrevClose As Single
	End Structure
<System.Runtime.InteropServices.Guid("FFF62048-B72C-4667-AB3C-866270AB16E4")> _
Public Structure TypeSortRecord
	<MarshalAs(UnmanagedType.BStr)> Public sSymbol As String
	<MarshalAs(UnmanagedType.BStr)> Public sCountry As String
	<MarshalAs(UnmanagedType.BStr)> Public sExchange As String
	Dim nSymbolType As enuSymbolType
	Dim nRecord As Integer
	'Data on which we will sort the record
	Dim fDataSingle As Single
	Dim nDataInteger As Integer
	<MarshalAs(UnmanagedType.BStr)> Public sDataString As String
	
End Structure
'Strategies Sort Record to be used as a sort buffer for sorting by strategy.
<System.Runtime.InteropServices.Guid("D6AA63A4-44DE-40A3-99AB-BACBDB1A8195")> _
Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> Public sName As String 'The name of the strategy
    '9/2012 - These have been made VariantBool since this data is served up by NSStrategies
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanicalExits As Boolean 'True of the exit is mechanical, false if the exit is a technical exit. (read exitDate)
    ''' <summary>
    ''' Like bMechanicalExits, these marshal as VARIANT_BOOL, where True is -1.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bNonOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bDynOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bUsesOptions As Boolean
End Structure

<System.Runtime.InteropServices.Guid("437D3A14-36EB-45BF-B75F-7AEF613A4A3F")> _
Public Structure TypeSysStats
	''' <summary>
	''' resParm is an array, so copies of this structure share it.
	''' </summary>
	Dim resParm() As Single
	''' <summary>
	''' The counts are Short, so a count above 32,767 raises an overflow under VB's default checked
	''' arithmetic.
	''' </summary>
	Dim nl As Short 'Number of longs triggerd)
	Dim pl As Short 'Number of profitable longs
	Dim lpp As Single 'Percent of profitable longs
	Dim ns As Short 'Number of shorts
	Dim ps As Short ' Number of profitable Shorts
	Dim spp As Single ' Percent of profitable Shorts
	Dim fNet As Single ' Net % gain
	Dim fAPR As Single ' APR
	Dim nDaysInMarket As Short ' The Number of days the Backtest was run upong (10/16/2013 brought back for ease of use)
	Dim fAvgPerTrade As Single 'The Avg Gain Per Trade
	Dim nHitRate As Short 'The Max HITRate -- changed for Hitrate to short to Single ' Hit rate.
	Dim nSigRate As Single 'Shorts 2 frac bits for C 'Number of signals for information only
	Dim dBTEndDate As Date ' The date the backtest last ended on (added 3/2/06)
	
End Structure

<System.Runtime.InteropServices.Guid("D47DC863-9F47-4E19-A9BF-437436AD0CA2")> _
Public Structure TypeTradeCommissions
	''' <summary>
	''' Net is 0, so a zeroed structure selects Net, the dollars case in the note.
	''' </summary>
	Dim nCalculationMethod As enuCalculationMethod ' The Calc method if false then dollars, true then percent
	Dim fSlippage As Single
	Dim fEntryCommission As Single
	Dim fExitCommission As Single
End Structure

''' <summary>
''' Both scales are nested structures and are copied by value with this one.
''' </summary>
<System.Runtime.InteropServices.Guid("C3186154-719F-452F-8073-F92CD4FE6121")> _
Public Structure TypeUserScale
	Dim tDevScale As tScale
	Dim tUserScale As tScale
	Dim bUsed As Boolean
	Dim bLogScale As Boolean
	Dim nChartZone As enuPCDChartZone
	Dim bUseThisScale As Boolean
End Structure
