' Defines text alignment and text formatting flags for drawing, where horizontal and vertical
' choices combine with Or into one value.
Imports VB = Microsoft.VisualBasic
'--------------------------------------------------------------------------------------------------
<Global.System.Runtime.InteropServices.Guid("297EAEE2-34D8-4D85-AD5C-E622A845E5EF")> Public Enum enuTextAlign As Integer
    ''' <summary>
    ''' Left, top and no-update all share 0, so they apply when no other bit is set. For example,
    ''' right bottom is 2 Or 8 = 10.
    ''' </summary>
    enuTextAlignLeft = &H0
    enuTextAlignRight = &H2
    enuTextAlignCenter = &H6
    enuTextAlignTop = &H0
    enuTextAlignBottom = &H8
    ''' <summary>
    ''' BaseLine is &amp;H18, which includes the bottom bit &amp;H8, so an And test against Bottom
    ''' also matches BaseLine.
    ''' </summary>
    enuTextAlignBaseLine = &H18
    enuTextAlignNoUpdateCP = &H0
    enuTextAlignUpdateCP = &H1
End Enum

<Global.System.Runtime.InteropServices.Guid("7D52524A-93C5-4FB8-AAD1-D2FB6242A8FF")> Public Enum enuTextFormat
    ''' <summary>
    ''' The corner members are precombined: RightBottom 10 equals Right 2 Or Bottom 8.
    ''' </summary>
    enuTextFormatLeftTop = 0
    enuTextFormatLeftBottom = 8
    enuTextFormatLeft = 0
    enuTextFormatTop = 0
    enuTextFormatRightTop = 2
    enuTextFormatRightBottom = 10
    enuTextFormatRight = 2
    enuTextFormatBottom = 8
    enuTextFormatHCenter = 1
    enuTextFormatVCenter = 4
    ''' <summary>
    ''' VCenter 4 Or HCenter 1 gives 5.
    ''' </summary>
    enuTextFormatCenter = enuTextFormatVCenter Or enuTextFormatHCenter
    enuTextFormatWordBreak = 16
    enuTextFormatSingleLine = 32
    enuTextFormatExpandTabs = 64
    enuTextFormatTabStop = 128
    enuTextFormatNoClip = 256
    enuTextFormatExternalLeading = 512
    enuTextFormatCalcRect = 1024
    enuTextFormatNoPrefix = 2048
    enuTextFormatPathEllipsis = 16384
    enuTextFormatEndEllipsis = 32768
    enuTextFormatWordEllipsis = 262144
    ' The names the other parts use for these values:
    ALIGN_CENTER = enuTextFormatHCenter
    ALIGN_RIGHT = enuTextFormatRight
    ALIGN_VCENTER = enuTextFormatVCenter
    ALIGN_BOTTOM = enuTextFormatBottom
    DT_SINGLELINE = enuTextFormatSingleLine
    DT_NOPREFIX = enuTextFormatNoPrefix
    TRIM_PATH = enuTextFormatPathEllipsis
    TRIM_CHARACTER = enuTextFormatEndEllipsis
    TRIM_WORD = enuTextFormatWordEllipsis
    ' The names the chart core (039) uses for these values:
    enuBottom = enuTextFormatBottom
    eCenter = enuTextFormatCenter
End Enum
