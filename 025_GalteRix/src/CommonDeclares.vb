' Holds the GUID strings for the assembly's exposed types, the constants and process-wide
' variables the rest of the code reads and assigns, and one value type of eight Single figures.
' The globals live in modules, so all callers share them, and each starts at its type default
' (Nothing, 0 or False) unless given an initializer here. TypeIVParams stores a record as six or
' eight Singles in a fixed order. FromBinary, ToBinary, Size, IsEmpty and the rounded CompareTo
' all take a price type, and a record must be read with the same price type it was written with,
' or the stream position shifts by eight bytes. Each member runs its work in a Try whose Catch
' runs only when FilterNativeException returns True, and that Catch hands the exception to
' LogError; any other exception propagates to the caller.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Management
Imports System.Windows.Forms
Imports VTBase80
Imports VTUtility80
Imports VTVBA80
Imports VTVendorUtils80
Imports DevComponents.DotNetBar
Imports System.Security

''' <summary>
''' Each exposed type gets a set of GUID strings named after it: a class id, an interface id and, in
''' most sets, an event id.
''' </summary>
Module modGUIDs
    ' GUIDS' (change these EACH time new class interfaces are added to ALTATECData)
    Friend Const CNSDataLibClassId As String = "68B3388A-9484-49D0-B02F-7744E3F3CCAE" 'Do NOT change after released
    Friend Const CNSDataLibInterfaceId As String = "A81CEDAD-F0FF-4C1A-BF68-6947B61CADDD"
    Friend Const CLSNSDataClassId As String = "21B54183-2CF4-40B8-90E2-5CE399DCB083"
    Friend Const CLSNSDataInterfaceId As String = "39B15B8F-2760-4670-B07E-9BAC014060A7"
    Friend Const CBatchDownloadClassID As String = "E0FE5A00-797F-4430-8788-1105C3809421"
    Friend Const CBatchDownloadInterfaceID As String = "6129058F-F44D-488E-9A7E-DD551D4E29F2"
    Friend Const CBatchDownloadEventID As String = "84EB6374-BB21-4551-979D-135FA33B0FD5"
    Friend Const CIniClassId As String = "E3817CF7-B9FE-4D53-8B54-55192FA006BE"
    Friend Const CIniInterfaceId As String = "7DF3FE53-46A5-4132-A7C1-F94462978DB6"
    Friend Const CEODNSDataClassId As String = "A4183863-9DEC-4121-A871-8D0A0C06CDD9"
    Friend Const CEODNSDataInterfaceId As String = "B6333662-3ED6-4B6C-AFF5-5684C3A770FB"
    Friend Const CEODNSDataEventsId As String = "8A788892-A969-4FCB-9EB6-3971376407BC"
    Friend Const ctlOmniScansClassId As String = "F7DB5471-BCE5-4757-BDDA-18FB1C79603E"
    Friend Const ctlOmniScansInterfaceId As String = "E0170344-CDAF-4B1E-9CBE-8E0CA520F0B3"
    Friend Const ctlOmniScansEventID As String = "7DBA0060-5ABE-4D27-9631-202E6465FE97"
    Friend Const ctlOmniScansV2ClassId As String = "4EF7836C-3724-49c0-B2B1-471A2EFAED58"
    Friend Const ctlOmniScansV2InterfaceId As String = "B9BA0D40-DF09-4f5e-A72C-3B99747101F9"
    Friend Const ctlOmniScansV2EventID As String = "8D476C3E-DAAE-40a6-AA26-B4D3CC096B2F"
    Friend Const frmOmniScanClassID As String = "BFB075CE-8093-4050-9D06-9713E2641ABC"
    Friend Const frmOmniScanInterfaceId As String = "671329A7-AA70-427c-A6DD-F1205140DDCA"
    Friend Const COmniScansClassId As String = "77E91D64-96E6-4187-8AE0-C25E7EDF664D"
    Friend Const COmniScansInterfaceId As String = "188AA8DB-8487-4B5D-9318-1EC587742DA4"
    Friend Const COmniScansEventID As String = "39F7787C-030F-4F20-81E6-3EA90BFBDDC9"
    Friend Const frmImportScansClassId As String = "945FA6E8-56DE-4318-ADD4-DB35A105DC19"
    Friend Const frmImportScansInterfaceId As String = "BEEEBE19-FFF9-4EE9-85D1-D7BC35E23D73"
    Friend Const frmImportScansEventId As String = "505D4C2B-3A8E-4CF6-BF65-455A3285DC94"
    Friend Const COS_SymbolListMgrClassId As String = "B4C6A5F9-895F-4FB8-B5CE-46739BCBAA36"
    Friend Const COS_SymbolListMgrInterfaceId As String = "531F659C-AD65-42AB-BAB8-AC0EAAC0011E"
    Friend Const COS_SymbolListMgrEventID As String = "7C22EA52-CD1A-4680-BCC3-55ABFAEC7ABE"
    Friend Const COS_SymbolListClassId As String = "EA70ADCE-7FE2-46E0-93E2-F71A1F5A7544"
    Friend Const COS_SymbolListInterfaceId As String = "7F1DA88A-D582-41AE-B1BB-990E524B14D3"
    Friend Const COS_SymbolListEventID As String = "8D85900A-6005-474D-A5CA-1DBF1F266B29"
    Friend Const COS_SymbolListFolderClassId As String = "E2837842-7ECC-402C-9D9B-26B6A94A7233"
    Friend Const COS_SymbolListFolderInterfaceId As String = "5C6D1087-292E-4B16-8088-B0EFFF24414E"
    Friend Const COS_SymbolListFolderEventID As String = "72743A8D-4201-4025-BA39-E7D8B251EC1E"
    Friend Const COS_SymbolListFolderCollClassId As String = "86180659-B179-437B-8D8D-8397E197D1D1"
    Friend Const COS_SymbolListFolderCollInterfaceId As String = "6114B08C-0466-4B7D-97D5-00ADA9093110"
    Friend Const COS_SymbolListFolderCollEventID As String = "6A484F13-0043-4583-B9E6-6D3833D4C6A2"
    Friend Const COS_SymbolListCollClassId As String = "74A17B21-541B-4454-A605-D0C7AA8E28B7"
    Friend Const COS_SymbolListCollInterfaceId As String = "073D817D-6D6E-413A-BC00-BDE9B3B8A3BB"
    Friend Const COS_SymbolListCollEventID As String = "8E689F1A-C907-4E41-A440-3ABD6EEECD7F"
    Friend Const COS_CriteriaRuleClassId As String = "C4A83A2B-9DA3-444D-AEA2-30E879AD8B2E"
    Friend Const COS_CriteriaRuleInterfaceId As String = "B86EB5DD-F2B9-464E-9AF0-8417F78338D2"
    Friend Const COS_CriteriaRuleEventID As String = "E9856705-FC54-49EB-8E40-DDF8EC6F76C8"
    Friend Const COS_CriteriaRuleCollClassId As String = "4A3AA3D5-F27A-4B53-A91B-46EB45A6B2BD"
    Friend Const COS_CriteriaRuleCollInterfaceId As String = "C0ED4163-E220-4454-A3A4-DB0F52E3B4C4"
    Friend Const COS_CriteriaRuleCollEventID As String = "FE8AE394-CDEB-44B5-9FCD-BA2570C22A80"
    Friend Const CCustomGroupClassId As String = "F5B4F360-DB9F-4132-B0A0-02BBD88CAA6D"
    Friend Const CCustomGroupInterfaceId As String = "2C9F8874-DBAB-4CEB-B85B-D6E1271493A0"
    Friend Const CCustomGroupEventID As String = "82E81C5C-E34F-474B-9E06-5778D48D43A6"
    Friend Const CCustomGroupManagerClassId As String = "00ED907F-5A45-4343-B03A-F09C72A362CB"
    Friend Const CCustomGroupManagerInterfaceId As String = "EB9C8F8E-68E1-45EA-8630-86FA20D99E0E"
    Friend Const CCustomGroupManagerEventID As String = "C183A198-8359-44B2-A9DA-FA3D27320C2C"
    Friend Const CCustomGroupCollectionClassId As String = "EBF2B030-031A-407E-8D6E-9108C0A6633A"
    Friend Const CCustomGroupCollectionInterfaceId As String = "D92C44FE-C395-44F4-8B7B-9CF985977ED4"
    Friend Const CCustomGroupCollectionEventID As String = "BDD86BEB-6458-4592-A843-08D4DF4E85B4"
    Friend Const CNSSymbolClassId As String = "5F8F38C3-82DA-4614-B500-98E1A419D30C"
    Friend Const CNSSymbolInterfaceId As String = "CB64451E-9A83-4802-8D4A-BFD774E31046"
    Friend Const CNSSymbolEventID As String = "E5894F30-9D2B-4310-B65E-8A715C0DF603"
    Friend Const CSecurityClassId As String = "18080EAC-8A2B-4F60-B33D-C1520A907ADB"
    Friend Const CSecurityInterfaceId As String = "B8E23F2D-B4E7-400F-A56E-A65B9BDB526C"
    Friend Const CSecurityEventID As String = "C1C02DFD-4D9E-4635-AE0F-381A7F7769C2"
    Friend Const CSubscriptionClassId As String = "943EBE4F-2017-49F9-BD97-4A674FD49213"
    Friend Const CSubscriptionInterfaceId As String = "27BF1EC0-5853-406D-BDF9-B0F10F90AA68"
    Friend Const CSubscriptionEventID As String = "E342AD04-6913-4BBE-8C02-A8E58CD39111"
    Friend Const CSubscriptionCollectionClassId As String = "54C852B9-FECB-46AC-8C20-9C3FCAB1CFA2"
    Friend Const CSubscriptionCollectionInterfaceId As String = "2EE02557-CF18-4F87-A8A2-4FD6F8290992"
    Friend Const CSubscriptionCollectionEventID As String = "48F5923A-5E48-48EF-9497-15BC31078249"
End Module

''' <summary>
''' Being a module, its members need no instance, and every part of the assembly sees the same
''' values.
''' </summary>
Public Module modNSDataMain
    Friend Const PROJECT_NAME As String = "DataFeed"
    Friend Const PROJECT_NAME_SHORT As String = "NSData"
    Friend Const PROJECT_NAMESPACE As String = "GalteRix"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "U:\VB60\Dlls\NSData.snk"

    '//-----------------------------------
    '// All Global variables go here ...
    '//-----------------------------------
    Friend Const VENDORSDATABASE As String = "\Dlls\Vendors.otd"
    Friend Const INDEXTRANSLATIONID As String = "NSData"
    Friend Const VENDORTRANSLATIONID As String = "11"
    Friend Const VENDORTRANSLATIONIDFUTURES As String = "14"
    Friend Const WEBINI As String = "\Database\VTWeb.INI"

    ''' <summary>
    ''' Has no initializer, so it is Nothing until some other code assigns it; code that reads it
    ''' before setup must allow for Nothing.
    ''' </summary>
    Public gsRootPath As String
    Public gsPath As String

    ''' <summary>
    ''' Start as empty strings rather than Nothing, so they can be concatenated or compared with an
    ''' empty string without a null test.
    ''' </summary>
    Public gsAdminMessageTitle As String = ""
    Public gsAdminMessageText As String = ""

    ''' <summary>
    ''' Nothing here creates these object references, so each stays Nothing until assigned
    ''' elsewhere, and dereferencing one earlier raises NullReferenceException.
    ''' </summary>
    Public goDPMgr As IOTDPMgr
    Public goIndiLib As CIndicatorLibBase
    Public gnAppWindow As IntPtr
    Public gnFLAppWindow As IntPtr
    Public gbServerScans As Boolean
    ''' <summary>
    ''' Declared Friend, so it is visible only inside this assembly, and it reads 0 until assigned.
    ''' </summary>
    Friend mnConnectionHandle As Integer
    Public gnAdminMessageId As Integer
    Public goSymbolListManager As CSymbolListManager
    Public goGroupsManager As CCustomGroupManager
    Public gsComputerId As String = ""
    Friend gbAdminMsgSaved As Boolean
    'Vendor Preferences
    Friend moTranslation As CVendorsUtils
    Friend mnTranslation As Integer
    Friend gctlOmniScans As ctlOmniScans
    Friend goSecurity As CSecurity
    Friend gsDalrizaINI As String
    Friend gsOmniDataINI As String
    Public goSignalWatch As IOTSignalWatch
    Friend Const INI_DB As String = "\VT.otd"
    Friend Const INI_TABLE As String = "INI"
End Module

''' <summary>
''' Implements the untyped IComparable, so framework sorting goes through the Object overload, which
''' compares all eight fields without rounding; the overload with a price type and decimal count
''' runs only when called directly.
''' </summary>
Public Structure TypeIVParams
    Implements IComparable

    Public fIVA As Single
    Public fIVB As Single
    Public fIVC As Single
    Public fIVD As Single
    Public fIVE As Single
    Public fIVAvg As Single
    ''' <summary>
    ''' fVolSum and fOISum take part in storage, emptiness and rounded comparison only for
    ''' enuOptionableStatsV2; for other price types FromBinary leaves them at their prior values and
    ''' ToBinary skips them.
    ''' </summary>
    Public fVolSum As Single
    Public fOISum As Single

    ''' <summary>
    ''' Returns True when every field the price type stores equals zero; for other types the two
    ''' sums are ignored, so a record with only fVolSum set still counts as empty. Single equality
    ''' treats -0 as zero but NaN as nonzero. If the filter catches an exception, the function ends
    ''' without a Return and yields False.
    ''' </summary>
    Public Function IsEmpty(ByVal nPriceType As modNSDataStorage.enuPriceType) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            If nPriceType = modNSDataStorage.enuPriceType.enuOptionableStatsV2 Then
                Return fIVA = 0 AndAlso fIVB = 0 AndAlso fIVC = 0 AndAlso fIVD = 0 AndAlso fIVE = 0 AndAlso fIVAvg = 0 AndAlso fVolSum = 0 AndAlso fOISum = 0
            End If
            Return fIVA = 0 AndAlso fIVB = 0 AndAlso fIVC = 0 AndAlso fIVD = 0 AndAlso fIVE = 0 AndAlso fIVAvg = 0
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' The managed stack trace and sNativeInfo are joined under a label so both land in one
            ' logged message.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads fields in exactly the order ToBinary writes them, four bytes each. A short stream
    ''' makes ReadSingle raise EndOfStreamException, which is caught only if the filter accepts it.
    ''' Fields read before the failure keep their new values.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal nPriceType As modNSDataStorage.enuPriceType)
        Dim sNativeInfo As String = String.Empty
        Try
            fIVA = oBin.ReadSingle()
            fIVB = oBin.ReadSingle()
            fIVC = oBin.ReadSingle()
            fIVD = oBin.ReadSingle()
            fIVE = oBin.ReadSingle()
            fIVAvg = oBin.ReadSingle()
            ' The two sums are read only for the V2 type, so with a mismatched price type the
            ' reader either leaves eight bytes unread or consumes eight bytes of whatever follows.
            If nPriceType = modNSDataStorage.enuPriceType.enuOptionableStatsV2 Then
                fVolSum = oBin.ReadSingle()
                fOISum = oBin.ReadSingle()
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' BinaryWriter writes each Single as four little-endian bytes, giving 24 bytes, or 32 for
    ''' enuOptionableStatsV2, which matches Size.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal nPriceType As modNSDataStorage.enuPriceType)
        Dim sNativeInfo As String = String.Empty
        Try
            oBin.Write(fIVA)
            oBin.Write(fIVB)
            oBin.Write(fIVC)
            oBin.Write(fIVD)
            oBin.Write(fIVE)
            oBin.Write(fIVAvg)
            If nPriceType = modNSDataStorage.enuPriceType.enuOptionableStatsV2 Then
                oBin.Write(fVolSum)
                oBin.Write(fOISum)
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Len of a Single is 4, so the result is 8 * 4 = 32 bytes for enuOptionableStatsV2 and 6 * 4 =
    ''' 24 for every other price type, the same counts ToBinary writes. It is Shared, so it can be
    ''' called without an instance.
    ''' </summary>
    Public Shared Function Size(ByVal nPriceType As modNSDataStorage.enuPriceType) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            If nPriceType = modNSDataStorage.enuPriceType.enuOptionableStatsV2 Then
                Return 8 * Len(New Single)
            End If
            Return 6 * Len(New Single)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Compares field by field in storage order and returns at the first difference, so earlier
    ''' fields dominate: a lower fIVA sorts first whatever later fields hold. Each Single is widened
    ''' to Double and rounded to nDecimals first, so with nDecimals = 2, fIVA values 0.1234 and
    ''' 0.1249 both become 0.12 and the comparison moves on to fIVB. Math.Round rounds halves to
    ''' even by default and raises ArgumentOutOfRangeException when nDecimals is outside 0 to 15.
    ''' </summary>
    Public Function CompareTo(ByVal tParams As TypeIVParams, ByVal nPriceType As modNSDataStorage.enuPriceType, ByVal nDecimals As Integer) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nResult As Integer = Math.Round(CDbl(fIVA), nDecimals).CompareTo(Math.Round(CDbl(tParams.fIVA), nDecimals))
            If nResult <> 0 Then Return nResult
            nResult = Math.Round(CDbl(fIVB), nDecimals).CompareTo(Math.Round(CDbl(tParams.fIVB), nDecimals))
            If nResult <> 0 Then Return nResult
            nResult = Math.Round(CDbl(fIVC), nDecimals).CompareTo(Math.Round(CDbl(tParams.fIVC), nDecimals))
            If nResult <> 0 Then Return nResult
            nResult = Math.Round(CDbl(fIVD), nDecimals).CompareTo(Math.Round(CDbl(tParams.fIVD), nDecimals))
            If nResult <> 0 Then Return nResult
            nResult = Math.Round(CDbl(fIVE), nDecimals).CompareTo(Math.Round(CDbl(tParams.fIVE), nDecimals))
            If nResult <> 0 Then Return nResult
            nResult = Math.Round(CDbl(fIVAvg), nDecimals).CompareTo(Math.Round(CDbl(tParams.fIVAvg), nDecimals))
            If nResult <> 0 Then Return nResult
            ' The sums join the comparison only for the V2 type, which matches what ToBinary
            ' stores.
            If nPriceType = modNSDataStorage.enuPriceType.enuOptionableStatsV2 Then
                nResult = Math.Round(CDbl(fVolSum), nDecimals).CompareTo(Math.Round(CDbl(tParams.fVolSum), nDecimals))
                If nResult <> 0 Then Return nResult
                nResult = Math.Round(CDbl(fOISum), nDecimals).CompareTo(Math.Round(CDbl(tParams.fOISum), nDecimals))
                If nResult <> 0 Then Return nResult
            End If
            Return 0
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Compares raw Single values with no rounding and includes the two sums whatever price type
    ''' the record has. DirectCast unboxes obj, so an argument of another type raises
    ''' InvalidCastException, which is caught only if the filter accepts it. Single.CompareTo orders
    ''' NaN below every number and equal to another NaN.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nResult As Integer
            Dim tOther As TypeIVParams = DirectCast(obj, TypeIVParams)
            nResult = fIVA.CompareTo(tOther.fIVA)
            If nResult <> 0 Then Return nResult
            nResult = fIVB.CompareTo(tOther.fIVB)
            If nResult <> 0 Then Return nResult
            nResult = fIVC.CompareTo(tOther.fIVC)
            If nResult <> 0 Then Return nResult
            nResult = fIVD.CompareTo(tOther.fIVD)
            If nResult <> 0 Then Return nResult
            nResult = fIVE.CompareTo(tOther.fIVE)
            If nResult <> 0 Then Return nResult
            nResult = fIVAvg.CompareTo(tOther.fIVAvg)
            If nResult <> 0 Then Return nResult
            nResult = fVolSum.CompareTo(tOther.fVolSum)
            If nResult <> 0 Then Return nResult
            nResult = fOISum.CompareTo(tOther.fOISum)
            If nResult <> 0 Then Return nResult
            Return 0
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Each field is formatted with the general "G" pattern into the numbered slots of sFormat.
    ''' Strings.Format follows the current culture, so the decimal separator in the output can vary
    ''' between machines.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sFormat As String = "IVA={0},IVB={1},IVC={2},IVD={3},IVE={4},IVAvg={5},VolAvg={6},OIAvg={7}"
            ' An upper bound of 7 gives the eight elements that placeholders {0} to {7} need; with
            ' fewer, String.Format would raise FormatException.
            Dim aArgs(7) As Object
            aArgs(0) = Format(fIVA, "G")
            aArgs(1) = Format(fIVB, "G")
            aArgs(2) = Format(fIVC, "G")
            aArgs(3) = Format(fIVD, "G")
            aArgs(4) = Format(fIVE, "G")
            aArgs(5) = Format(fIVAvg, "G")
            aArgs(6) = Format(fVolSum, "G")
            aArgs(7) = Format(fOISum, "G")
            Return String.Format(sFormat, aArgs)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        ' Reached only when the filter catches an exception, so the caller gets Nothing instead of
        ' text.
        Return Nothing
    End Function
End Structure
