' Defines a log file name and nine pairs of GUID strings, one pair for the patterns library and
' one for each of eight pattern kinds. The module holds only constants, so it keeps no state and
' needs no order of calls.
Option Strict Off
Option Explicit On

Module modMain

    ''' <summary>
    ''' This is Public, unlike the Friend constants below, and it is a bare file name with no
    ''' directory.
    ''' </summary>
    Public Const LOGFILE As String = "VelmeVik.log"

    ''' <summary>
    ''' Each pair gives the class id first and the interface id second, written as hyphenated GUID
    ''' text without braces.
    ''' </summary>
    Friend Const CPatternsLibClassId As String = "B18FF652-CED2-4068-B47B-28F72FD144F3"
    Friend Const CPatternsLibInterfaceId As String = "4054F900-7034-4EA4-B243-C87AB4266FA2"
    Friend Const CPatternCandleClassId As String = "A6824F40-FC41-4F7E-8C50-E3B583C2D0CA"
    Friend Const CPatternCandleInterfaceId As String = "625D7CFA-7FE2-43AE-B58D-86A388A15377"
    Friend Const CPatternFibonacciClassId As String = "E12F327C-173B-4D19-AB73-954EA9B5A9B8"
    Friend Const CPatternFibonacciInterfaceId As String = "924CC85C-A590-4AF4-8553-5FCFCFF797A6"
    Friend Const CPatternGapClassId As String = "B2926639-0BF2-4199-ADBC-DEFAFE36825E"
    Friend Const CPatternGapInterfaceId As String = "C4DA1C6F-B7AA-473D-8CE8-C12FCF9FF58F"
    Friend Const CPatternSaucerClassId As String = "817223BA-1065-4A09-9D30-A423EFCC72D8"
    Friend Const CPatternSaucerInterfaceId As String = "B579953A-5707-4EA5-A30B-14DBCF48C885"
    Friend Const CPatternVolumeClassId As String = "D452CEA5-4CF4-4E5D-BA4D-01E32C49C5F3"
    Friend Const CPatternVolumeInterfaceId As String = "D25B9CAA-C24C-4136-A333-22946A42ED56"
    Friend Const CPatternTrendlinesClassId As String = "D3EDB6B0-B9F1-4AD2-AB14-7054072EF514"
    Friend Const CPatternTrendlinesInterfaceId As String = "7D3F8D60-8284-4CEA-8E7F-471DA4FE964E"
    Friend Const CPatternConsolidationsClassId As String = "91E5BDF0-4C03-4FED-A68F-D3A7E59F2DEB"
    Friend Const CPatternConsolidationsInterfaceId As String = "B629AB72-4488-4278-86CF-1BA4C1E9F8C4"
    Friend Const CPatternSupportResistanceClassId As String = "9B60D38C-8796-4104-9F04-1F875849CAE0"
    Friend Const CPatternSupportResistanceInterfaceId As String = "51595D0B-E4A6-44DB-B3EE-42AADD1C3CEF"

End Module
