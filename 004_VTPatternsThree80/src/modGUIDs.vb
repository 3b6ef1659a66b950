''' <summary>
''' Holds fixed GUID strings as Friend constants, so they are visible only inside this assembly: one
''' for the assembly itself and a ClassId/InterfaceId pair for each class named in the comments.
''' Because these are Const values, code that uses them gets the value built in at compile time, so
''' editing one changes the identifier every such use sees.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "C8403387-D22B-4975-B01A-D9614BC500B2"

    ' PatternsLib class
    Friend Const CPatternsLibClassId As String = "704EF913-CFFC-4150-A3DE-2566A1A186C2"
    ''' <summary>
    ''' Each InterfaceId goes with the ClassId declared just above it, under the same class comment.
    ''' </summary>
    Friend Const CPatternsLibInterfaceId As String = "75447A77-6FB9-4D17-A992-9ADCB6B79E41"

    ' PatternsLib.cPatternFibonacci3 class (Multiple)
    Friend Const CPatternFibonacci3ClassId As String = ""
    Friend Const CPatternFibonacci3InterfaceId As String = ""

    ' PatternsLib.cPatternGap3 class (Multiple)
    Friend Const CPatternGap3ClassId As String = "278AB71B-4D20-4C6E-85D8-B7739DD29394"
    ''' <summary>
    ''' The pattern classes below all repeat one naming form, the class name plus ClassId or
    ''' InterfaceId.
    ''' </summary>
    Friend Const CPatternGap3InterfaceId As String = "593B008B-B645-4D5F-B9A5-DE07E52C4C04"

    ' PatternsLib.cPatternSaucer3 class (Multiple)
    Friend Const CPatternSaucer3ClassId As String = "55DB053C-ED22-46CC-AF8F-08FF39B58C31"
    Friend Const CPatternSaucer3InterfaceId As String = "458AC4D7-2776-44B8-AB21-4B05A59ED03E"

    ' PatternsLib.cPatternVolume3 class (Multiple)
    Friend Const CPatternVolume3ClassId As String = "267A04CE-5C74-4CB8-AA5F-418920D642C0"
    Friend Const CPatternVolume3InterfaceId As String = "734C1BA7-5447-40D5-BD4D-F58C26D62CF3"

    ' PatternsLib.cPatternTrendlines3 class (Multiple)
    Friend Const CPatternTrendlines3ClassId As String = "BB1CA9D4-DDAB-4208-A014-381B8D6CCD05"
    Friend Const CPatternTrendlines3InterfaceId As String = "874093CD-8492-4C4A-9D10-C1E7FFE181B7"

    ' PatternsLib.cPatternConsolidations3 class (Multiple)
    Friend Const CPatternConsolidations3ClassId As String = "E050F755-6186-4C98-9FED-BFD17356F5F5"
    Friend Const CPatternConsolidations3InterfaceId As String = "9E283AE6-D1B8-40B2-9D44-394771892382"

    ' PatternsLib.cPatternSupportResistance3 class (Multiple)
    Friend Const CPatternSupportResistance3ClassId As String = "3AF67620-05AA-403F-9190-0A0659C337B2"
    Friend Const CPatternSupportResistance3InterfaceId As String = "5B17A9BF-DB5B-4F2B-8840-1F67DC8DD321"

End Module
