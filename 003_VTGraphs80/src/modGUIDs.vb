' Holds the fixed identifiers of the graph library as string constants in hyphenated GUID form
' without braces: one for the assembly, then a class id and an interface id for each drawing or
' plot type. Nothing here runs; the values are only read where other code names them. Being Const,
' they can be used in attribute arguments, which accept only constant expressions. All are Friend,
' so they are visible only inside this assembly.
Option Strict On


''' <summary>
''' Members of a module need no qualification by the module name, so other files can write
''' CDrawTextClassId directly.
''' </summary>
Friend Module modGUIDs
    ''' <summary>
    ''' The assembly identifier stands apart from the pairs below; each following pair shares a name
    ''' prefix and differs only in the ClassId or InterfaceId suffix.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "5955E1F7-3F06-46E4-BBDC-3A077A83CD3E"

    ''' <summary>
    ''' Each value must keep the 8-4-4-4-12 hex layout to parse as a GUID, and a value repeated
    ''' across two constants would give two types the same identifier.
    ''' </summary>
    Friend Const CDrawAlertClassId As String = "BCD99CDC-9365-4BC8-B6DE-545C5BEB2682"
    Friend Const CDrawAlertInterfaceId As String = "5E8A7F69-E536-4EFA-9014-97EA22A3CE6A"

    Friend Const CDrawEightsClassId As String = "816E096A-EBF3-4E51-8FAB-15E23F87F63B"
    Friend Const CDrawEightsInterfaceId As String = "14DEFFE3-C06D-457A-A891-C5D33A61EB0C"

    Friend Const CDrawEquityCurveClassId As String = "CBFDAABB-3883-4D72-9D8D-1772C05386D7"
    Friend Const CDrawEquityCurveInterfaceId As String = "79798FEA-82C0-472A-B68E-7D88D5E9C7CD"

    Friend Const CDrawFulcrumClassId As String = "35D96261-1CB5-4B83-8D5F-67281206DBDD"
    Friend Const CDrawFulcrumInterfaceId As String = "52501D18-7DA8-49C4-94F7-3132E883147D"

    Friend Const CDrawRewardRiskClassId As String = "ADAD3C6A-307C-49F9-899E-03E3148229C1"
    Friend Const CDrawRewardRiskInterfaceId As String = "0C4E587E-0F48-4B0C-878C-4749A3257D18"

    Friend Const CDrawSignalClassId As String = "085B28D5-8F7C-46E1-B78F-4E3E3E64FE58"
    Friend Const CDrawSignalInterfaceId As String = "FE419EBC-4DD4-47A2-A047-CF2226FA30BF"

    Friend Const CDrawTrendlineClassId As String = "C0DA572E-FBF7-440D-9D6D-E89888680BC9"
    Friend Const CDrawTrendlineInterfaceId As String = "F61FC753-8A14-45AC-9AB6-6D88DA5E3670"

    Friend Const COTGraphsLibClassId As String = "25ECED01-6A4A-4C29-BB04-3E23858F9AFA"
    Friend Const COTGraphsLibInterfaceId As String = "1700091A-1853-4AD5-BF7F-909AC47025F7"

    Friend Const CSystemPlotClassId As String = "37A7C868-D889-4CAE-B592-9D15B96AECC9"
    Friend Const CSystemPlotInterfaceId As String = "2F13C7CD-4E1C-4650-B879-63A798491EC2"

    ''' <summary>
    ''' CSystemPlot and CSystemPlotObj are separate pairs with distinct values, so the two names
    ''' identify different types even though one prefix contains the other.
    ''' </summary>
    Friend Const CSystemPlotObjClassId As String = "CE10CEFB-9429-4CD6-AC59-BA06374C2D1B"
    Friend Const CSystemPlotObjInterfaceId As String = "D426CD3A-A2EA-4266-A02F-3D1C7CCC3FD8"

    ''' <summary>
    ''' From here several names end in ID rather than Id; Visual Basic identifiers are
    ''' case-insensitive, so references resolve whatever the casing, but two names differing only in
    ''' case would clash as duplicates.
    ''' </summary>
    Friend Const CDrawOutsideRangeClassID As String = "660365DA-DA39-4D19-A0A6-CF0A9B8E0B49"
    Friend Const CDrawOutsideRangeInterfaceID As String = "55AE3967-DA26-4155-8A02-9F60C1189655"

    Friend Const CDrawTargetClassID As String = "3A55FBAC-3EFD-4B01-A8DF-593ECC81C398"
    Friend Const CDrawTargetInterfaceID As String = "832929BF-F852-464B-9E53-62449EC0051D"

    Friend Const CDrawRectangleClassID As String = "B61825C5-9562-417E-862F-9CBC00054EE8"
    Friend Const CDrawRectangleInterfaceID As String = "E0F4EDBC-02AA-4D62-84B6-F92DE38820FE"

    Friend Const CDrawArrowClassId As String = "E0259C03-C07C-43EE-9C43-3141FF2ADA02"
    Friend Const CDrawArrowInterfaceId As String = "694ADEE2-9F5B-419A-9FD3-D7E24A8AACB0"

    Friend Const CDrawCycleLinesClassID As String = "613F61F2-0BA0-41E9-83AA-633C243FE88F"
    Friend Const CDrawCycleLinesInterfaceId As String = "7CDEC57A-6216-4251-ACBB-5423443D95F9"

    Friend Const CDrawEllipseClassID As String = "ACD6F979-0AD5-4D0C-B60F-7A6A597310DB"
    Friend Const CDrawEllipseInterfaceID As String = "346E3326-8E7D-4AA5-8E5F-31E5FCCADA03"

    Friend Const CDrawFibonacciArcClassID As String = "0882D330-E16D-4EAE-A7A9-132BF6138BCB"
    Friend Const CDrawFibonacciArcInterfaceID As String = "57F2DB5A-B40C-43AA-A9E3-A292DE5E2393"

    ''' <summary>
    ''' CDrawFibonacciExtClassiD is used as it stands; through case-insensitivity it can equally be
    ''' referenced as CDrawFibonacciExtClassId.
    ''' </summary>
    Friend Const CDrawFibonacciExtClassiD As String = "27250659-E2BB-4745-A771-8C64F0B7EB53"
    Friend Const CDrawFibonacciExtInterfaceID As String = "43B9E68E-63CC-4960-A7EA-187C8DD55E26"

    Friend Const CDrawGannFanClassId As String = "2FE1A41D-F4E8-4FF2-96A1-F27878821311"
    Friend Const CDrawGannFanInterfaceId As String = "C49855ED-9C79-4849-8B3C-B422D92C4E48"

    Friend Const CDrawParallelLinesClassID As String = "0E769545-D195-4B04-9ED9-E1958AB41003"
    Friend Const CDrawParallelLinesInterfaceID As String = "5A8FFC1D-59D1-423E-A464-7AB07CC21ADF"

    Friend Const CDrawPitchforkClassId As String = "97D93924-D074-4E92-8493-F1CC938D8005"
    Friend Const CDrawPitchforkInterfaceId As String = "2BC83B8E-DA9C-4A55-8D95-96B1DDFA49CD"

    Friend Const CDrawRegressChannelClassID As String = "8662DC5C-75DA-4C39-ADB7-97A610C7EFFB"
    Friend Const CDrawRegressChannelInterfaceID As String = "382BFF20-5966-44B1-8081-F73FE82AF755"

    Friend Const CDrawStrategyFinderCurveClassId As String = "5980B4C1-8626-4AE5-AD5A-56AAFEACF716"
    Friend Const CDrawStrategyFinderCurveInterfaceId As String = "C48FA283-6D9F-4D3D-A701-5FD84CE49EB8"

    Friend Const CDrawTironeLevelsClassID As String = "618F66F0-5982-4DB8-BD32-8D991D3134B3"
    Friend Const CDrawTironeLevelsInterfaceID As String = "66C80CC5-5952-4968-B60D-9CD2EC65389D"

    Friend Const CDrawVLineClassID As String = "602E8950-BE62-42F7-B6DF-742E67E8E79D"
    Friend Const CDrawVLineInterfaceID As String = "568B3F6A-F581-4414-BD3A-8ACAB261248F"

    ''' <summary>
    ''' CDrawFibonacci is its own pair, separate from CDrawFibonacciArc and CDrawFibonacciExt, each
    ''' with its own values.
    ''' </summary>
    Friend Const CDrawFibonacciClassId As String = "88816EE0-FC94-40B5-8A4F-475CB1FCE5B7"
    Friend Const CDrawFibonacciInterfaceId As String = "707BF6AD-B259-4B01-BBD3-716B99D14D92"

    Friend Const CDrawTextClassId As String = "1A6230BA-7377-47A9-8048-3269DF45FDB5"
    Friend Const CDrawTextInterfaceId As String = "51379480-2801-45BF-92C5-FBF2A6F7EBE3"

End Module
