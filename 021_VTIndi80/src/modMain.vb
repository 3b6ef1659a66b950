' Declares the native indicator routines that VB code calls in VTIndi80.dll, plus one project-wide
' late-bound object. Each VB name ending in CPP is bound to the export given by its Alias, so the
' VB name can change but the Alias string cannot. Series cross the boundary as the address of one
' value plus the count lNumRec, and the native routine writes its results into the output storage.
' The Integer each routine returns has whatever meaning the native code gives it. Option Strict
' Off is what allows goSecurity to be used late-bound.
Option Strict Off
Option Explicit On

''' <summary>
''' Module members are shared and need no instance, so these declarations can be called by name
''' anywhere in the assembly. Friend keeps them out of other assemblies.
''' </summary>
Module modMain
	
	
	''' <summary>
	''' Because it is typed as Object, every member call on it is resolved at run time. A misspelled
	''' member or a Nothing value fails only when that call runs, never at compile time.
	''' </summary>
	Public goSecurity As Object 'CSecurity stands in VTBrokerageEngine80, which builds on this part
	
	''' <summary>
	''' Each ByRef Single hands over only the address of one Single, and lNumRec is the only length
	''' the native side gets. The storage behind every address must therefore hold at least lNumRec
	''' values. Arguments are matched by position, so their order must match the export's.
	''' </summary>
	Friend Declare Function indAccumDistCPP Lib "VTIndi80.dll" Alias "indAccumDist" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByRef afVolume As Single, ByRef afAccumDist As Single, ByVal lNumRec As Integer) As Integer
	Friend Declare Function indADXCPP Lib "VTIndi80.dll" Alias "indADX" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afAccumDist As Single, ByRef afPlusDIp As Single, ByRef afMinusDIp As Single, ByRef afADXR As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indBearPowerCPP Lib "VTIndi80.dll" Alias "indBearPower" (ByRef afLow As Single, ByRef afExpMovAvg As Single, ByRef afBearPower As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indBullPowerCPP Lib "VTIndi80.dll" Alias "indBullPower" (ByRef afHigh As Single, ByRef afExpMovAvg As Single, ByRef afBullPower As Single, ByVal lNumRec As Integer) As Integer
	
	''' <summary>
	''' The Alias is written as "indCci", not with the VB name's casing, and only the Alias has to
	''' match the export.
	''' </summary>
	Friend Declare Function indCCICPP Lib "VTIndi80.dll" Alias "indCci" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afCCI As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indCCIDalrizaCPP Lib "VTIndi80.dll" Alias "indCciDalriza" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afCCI As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indChaikinOscCPP Lib "VTIndi80.dll" Alias "indChaikinOsc" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByRef afVolume As Single, ByRef afChaikinOsc As Single, ByVal lNumRec As Integer) As Integer
	Friend Declare Function indExpMovAvgCPP Lib "VTIndi80.dll" Alias "indExpMovAvg" (ByRef afHigh As Single, ByVal lPeriod As Integer, ByRef afExpMovAvg As Single, ByVal lNumRec As Integer) As Integer
	
	''' <summary>
	''' Both periods are Integer, so passing them in reverse order still compiles and silently
	''' changes the result. The same holds for indVolOscCPP and the three periods of
	''' indStochasticCPP.
	''' </summary>
	Friend Declare Function indMacdCPP Lib "VTIndi80.dll" Alias "indMacd" (ByRef afHigh As Single, ByVal nPeriod1 As Integer, ByVal nPeriod2 As Integer, ByRef afMACD As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indMomentumCPP Lib "VTIndi80.dll" Alias "indMomentum" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afMomentum As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indMoneyFlowIndexCPP Lib "VTIndi80.dll" Alias "indMoneyFlowIndex" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByRef afVolume As Single, ByVal nPeriods As Integer, ByRef afMOneyFlowIndex As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indNegVolIndexCPP Lib "VTIndi80.dll" Alias "indNegVolIndex" (ByRef afClose As Single, ByRef afVolume As Single, ByRef afNegVolIndex As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indPosVolIndexCPP Lib "VTIndi80.dll" Alias "indPosVolIndex" (ByRef afClose As Single, ByRef afVolume As Single, ByRef afPosVolIndex As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indOnBalanceVolCPP Lib "VTIndi80.dll" Alias "indOnBalanceVol" (ByRef afClose As Single, ByRef afVolume As Single, ByRef afOnBalanceVol As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indPriceRateOfChangeCPP Lib "VTIndi80.dll" Alias "indPriceRateOfChange" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afPriceRateOfChange As Single, ByVal lNumRec As Integer) As Integer
	
	''' <summary>
	''' This is the only declaration that takes a Short series (anTBO), which is passed as 16-bit
	''' values. It fills two outputs, afSlope and afIntercept.
	''' </summary>
	Friend Declare Function indRegLineCPP Lib "VTIndi80.dll" Alias "indRegLine" (ByRef afClose As Single, ByRef anTBO As Short, ByVal nPeriods As Integer, ByRef afSlope As Single, ByRef afIntercept As Single, ByVal lNumRec As Integer) As Integer
	Friend Declare Function indRelStrengthIndexCPP Lib "VTIndi80.dll" Alias "indRelStrengthIndex" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afRelStrengthIndex As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indSimpleMovAvgCPP Lib "VTIndi80.dll" Alias "indSimpleMovAvg" (ByRef afHigh As Single, ByVal lPeriod As Integer, ByRef afMovAvg As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indStdDevCPP Lib "VTIndi80.dll" Alias "indStdDev" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afStdDev As Single, ByVal lNumRec As Integer) As Integer
	
	''' <summary>
	''' It has the same signature as indStdErrRegCPP below, so only the Alias decides which export
	''' runs.
	''' </summary>
	Friend Declare Function indStdErrCPP Lib "VTIndi80.dll" Alias "indStdErr" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afStdErrReg As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indStdErrRegCPP Lib "VTIndi80.dll" Alias "indStdErrReg" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afStdErrReg As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indStochasticCPP Lib "VTIndi80.dll" Alias "indStochastic" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nKPeriods As Integer, ByVal nKSlowingPeriods As Integer, ByVal nDPeriods As Integer, ByRef afPercK As Single, ByRef afPercD As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indTrixCPP Lib "VTIndi80.dll" Alias "indTrix" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afTrix As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indTrixMomentumCPP Lib "VTIndi80.dll" Alias "indTrixMomentum" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afTrixMomentum As Single, ByVal lNumRec As Integer) As Integer
	Friend Declare Function indVarianceCPP Lib "VTIndi80.dll" Alias "indVariance" (ByRef afValues As Single, ByVal nPeriods As Integer, ByRef afVariance As Single, ByVal lNumRec As Integer) As Integer
	''' <summary>
	''' Here lNumRec is not the last argument. nType follows it, and a call that stops after the
	''' count will not compile.
	''' </summary>
	Friend Declare Function indVolAccumulationCPP Lib "VTIndi80.dll" Alias "indVolAccumulation" (ByRef afOpen As Single, ByRef afClose As Single, ByRef afHigh As Single, ByRef afLow As Single, ByRef afVolume As Single, ByVal nPeriods As Integer, ByRef afVolAccumulation As Single, ByVal lNumRec As Integer, ByVal nType As Integer) As Integer
	
	Friend Declare Function indVolOscCPP Lib "VTIndi80.dll" Alias "indVolOsc" (ByRef afVolume As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afVolOsc As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indWeightedMovAvgCPP Lib "VTIndi80.dll" Alias "indWeightedMovAvg" (ByRef afHigh As Single, ByVal lPeriod As Integer, ByRef afWeightedMovAvg As Single, ByVal lNumRec As Integer) As Integer
	
	Friend Declare Function indWILLRCPP Lib "VTIndi80.dll" Alias "indWILLR" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afExpMovAvg As Single, ByVal lNumRec As Integer) As Integer
	
	''' <summary>
	''' The peaks and valleys outputs are Integer, not Single. Under Option Strict Off, a ByRef
	''' argument of another type is converted into a temporary and copied back after the call. The
	''' native code would then see the temporary's address, not the caller's buffer, so these
	''' arguments must really be Integer storage.
	''' </summary>
	Friend Declare Function indZigZagOldCPP Lib "VTIndi80.dll" Alias "indZigZagOld" (ByRef afHigh As Single, ByRef afLow As Single, ByVal fScalePercent As Single, ByRef anPeaks As Integer, ByRef anValleys As Integer, ByVal lNumRec As Integer) As Integer
	
End Module
