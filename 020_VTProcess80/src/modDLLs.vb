' Declares the native entry points the library calls: most come from OTUtil80.dll and one from
' OTMain80.dll, plus the Win32 TrackMouseEvent call with its structure and flag constants. Most
' routines take an Integer DP value as their first argument and read or change the data behind it
' through other arguments. The DLLs are loaded on the first call to one of their routines, so a
' missing or mismatched DLL only surfaces as an exception at that call, not when the module loads.
Option Strict Off
Option Explicit On
Imports VTBase80
Imports VTGraphs80
Imports VTVBA80
Imports VTUtility80.modProcess.DP_CONTENTS
''' <summary>
''' The module is Public, but every DLL routine except TrackMouseEvent is Friend, so only code in
''' this assembly can call them.
''' </summary>
Public Module modDLLs

    '********************************************************************************************************
    '*** OTUTIL DLL
    '********************************************************************************************************
    Friend Declare Function ConvertDateToInteger Lib "Dlls\OTUtil80.dll" Alias "ConvertDateToLong" (ByVal year As Short, ByVal mday As Short, ByVal month As Short, ByVal hour As Short, ByVal minute As Short, ByVal second As Short) As Integer
    ''' <summary>
    ''' The six ByRef Short arguments are outputs that the DLL fills in from lTime.
    ''' </summary>
    Friend Declare Sub ConvertIntegerToDate Lib "Dlls\OTUtil80.dll" Alias "ConvertLongToDate" (ByVal lTime As Integer, ByRef year As Short, ByRef mday As Short, ByRef month As Short, ByRef hour As Short, ByRef minute As Short, ByRef second As Short)
    Friend Declare Function GetNumRec Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer) As Integer
    Friend Declare Function GetPeriodDP Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal lPeriod As Integer, ByVal iCompression As Short) As Integer
    ''' <summary>
    ''' The return value comes back as a COM interface reference, not as a raw handle.
    ''' </summary>
    Friend Declare Function GetDPObject Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer) As IOTDP
    Friend Declare Function AddDPToChain Lib "Dlls\OTUtil80.dll" (ByVal newdp As Integer, ByVal chaindp As Integer) As Integer
    ''' <summary>
    ''' nNumBarsAdded is written back by the DLL. The function's own Integer result is a separate
    ''' value.
    ''' </summary>
    Friend Declare Function AddBarsToDP Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal aDate() As Date, ByVal aOpen() As Single, ByVal aHigh() As Single, ByVal aLow() As Single, ByVal aClose() As Single, ByVal aVolume() As Single, ByVal aOpenInt() As Single, ByVal nNumBars As Integer, ByVal bLocalTime As Boolean, ByRef nNumBarsAdded As Integer) As Integer
    ''' <summary>
    ''' nNumTicks is a Short, so one call can pass at most 32767 ticks.
    ''' </summary>
    Friend Declare Function UpdateMinuteDP Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal arrTime() As Integer, ByVal arrPrices() As Single, ByVal arrVolume() As Single, ByVal nNumTicks As Short, ByRef nAdded As Short) As Boolean

    '********************************************************************************************************
    '*** OTMAIN DLL
    '********************************************************************************************************
    Friend Declare Sub ProcessDataPtrsVB Lib "Dlls\OTMain80.dll" (ByVal DP As Integer, ByVal nSymbolType As enuSymbolType, ByVal lMarketDate As Integer, ByVal bLimitDataLoad As Integer, ByVal lMaxRecords As Integer, ByVal nStartRec As Short, ByVal bPrimaryAnalysis As Integer, ByVal nATRPeriods As Short, ByVal bFilterData As Integer)
    ''' <summary>
    ''' Although it sits under the OTMAIN heading, this routine is loaded from OTUtil80.dll.
    ''' </summary>
    Friend Declare Function ReduceData Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal nPeriodicity As Byte, ByVal nCompression As Short, ByVal nNumBars As Short) As Boolean

    ''' <summary>
    ''' oDP, sCountry and sExchange are passed ByRef, so the DLL can fill them in for the caller.
    ''' </summary>
    Friend Declare Function CreateDPObject Lib "Dlls\OTUtil80.dll" (ByVal lDP As Integer, ByVal bSetTrendlines As Boolean, ByRef oDP As IOTDP, ByRef sCountry As String, ByRef sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCommodityData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData) As Integer
    Friend Declare Function GetNumAlloc Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer) As Integer
    Friend Declare Sub FreeData Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer)
    Friend Declare Function AllocDataPtrsStruct Lib "Dlls\OTUtil80.dll" () As Integer
    ''' <summary>
    ''' Allocation counts are Integer here, but the record index in GetDPData, SetDPData and
    ''' ConvertTimeToRecord is Short. Records past index 32767 therefore can't be addressed through
    ''' those calls.
    ''' </summary>
    Friend Declare Function AllocDataPtrs Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal nNumRec As Integer) As Boolean
    Friend Declare Function DPGrowArrays Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal nAddRecs As Integer) As Boolean
    Friend Declare Sub FreeDataPtrsStruct Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer)
    Friend Declare Function ConvertTimeToRecord Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal nTime As Integer) As Short
    Friend Declare Function GetDateOfRec Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal nPeriodicity As Byte, ByVal iCompression As Short, ByVal nIndex As Short) As Integer
    Friend Declare Function GetDPData Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal NumRec As Short, ByRef lDate As Integer, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single) As Integer
    Friend Declare Function SetDPData Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal NumRec As Short, ByVal lDate As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single) As Integer
    ''' <summary>
    ''' sSymbol is passed ByRef like SymbolId in SetDPSymbol. nNumRec gives how many elements of
    ''' each array are read.
    ''' </summary>
    Friend Declare Sub SetDPFromArray Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByRef sSymbol As String, ByVal nPeriodicity As Byte, ByVal iCompression As Short, ByVal nNumRec As Short, ByVal oTP As INSTradePeriodPC, ByVal aDate() As Integer, ByVal aOpen() As Single, ByVal aHigh() As Single, ByVal aLow() As Single, ByVal aClose() As Single, ByVal aVolume() As Single, ByVal aOpenInt() As Single)
    Friend Declare Function GetDPTP Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer) As INSTradePeriodPC
    Friend Declare Sub SetDPTP Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal oTP As INSTradePeriodPC)
    Friend Declare Sub SetDPObject Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal oDP As IOTDP)
    Friend Declare Sub SetDPPeriodicity Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal nPeriodicity As Byte)
    Friend Declare Sub SetDPCompression Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByVal nCompression As Short)
    Friend Declare Sub SetDPSymbol Lib "Dlls\OTUtil80.dll" (ByVal DP As Integer, ByRef SymbolId As String)

    ''' <summary>
    ''' Win32 returns nonzero on success. cbSize must hold the structure's size, which is 16 bytes:
    ''' four 4-byte Integers.
    ''' </summary>
    Public Declare Function TrackMouseEvent Lib "user32" (ByRef tEventTrack As tTRACKMOUSEEVENT) As Integer 'track when the mouse leaves

    Public Structure tTRACKMOUSEEVENT
        Dim cbSize As Integer
        Dim dwFlags As Integer
        ''' <summary>
        ''' The window handle is held in a 32-bit Integer.
        ''' </summary>
        Dim hWnd As Integer
        Dim dwHoverTime As Integer
    End Structure

    ''' <summary>
    ''' The S suffix makes these Short literals, which widen to Integer. HOVER asks for a hover
    ''' notification and LEAVE asks for a notification when the mouse leaves the window.
    ''' </summary>
    Public Const TME_HOVER As Integer = &H1S
    Public Const TME_LEAVE As Integer = &H2S
    Public Const TME_QUERY As Integer = &H40000000
    ''' <summary>
    ''' As a signed Integer this is -2147483648, which keeps the top bit set as the API expects.
    ''' </summary>
    Public Const TME_CANCEL As Integer = &H80000000

    ''' <summary>
    ''' This is -1 as an Integer, so the DWORD value has all bits set, which tells Windows to use
    ''' the system's default hover time.
    ''' </summary>
    Public Const HOVER_DEFAULT As Integer = &HFFFFFFFF

End Module
