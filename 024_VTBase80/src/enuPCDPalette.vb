''' <summary>
''' Values are implicit and run from 0 in declaration order, so inserting or reordering a member
''' changes the number of every palette after it, including any number already stored or passed
''' across COM.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("099F6167-3830-4981-893C-F81886242752")> Public Enum enuPCDPalette
    enuPalPrice              ' Palette for price, also modifies volume/and paint chart objects
    enuPalVolume             ' Palette for volume     
    enuPalScale              ' Palette for left and top scales, also disk utility lists
    enuPalScaleText          ' Palette for the scale text that will appear on a white background
    enuPalBackground         ' Palette for the border
    enuPalGridlines          ' Palette for the gridlines
    enuPalAsstlines          ' Palette for crosshairs and hilite lines
    enuPalAsstbuytag
    enuPalAsstselltag        ' Palette for the selltag
    enuPalOverlayplot        ' Palette for primary plot of overlay
    enuPalSysplot1           ' Palette for system plot 1 (the primary plot)
    enuPalSysplot2           ' Palette for system plot 2 (first secondary plot)
    enuPalSysplot3           ' Palette for system plot 3 (second secondary plot)
    enuPalSysplot4           ' Palette for system plot 4 (third secondary plot)
    enuPalSysplot5           ' Palette for system plot 5
    enuPalBorder             ' Palette for the outside border lines
    enuPalSigLong            ' Palette for long signals
    enuPalSigShort           ' Palette for short signals
    enuPalSigExit            ' Palette for exit markers
    enuPalSidTxt             ' Palette for Subindicator
    enuPalSidTxtSel          ' Palette for selected subindicator
    enuPalPcdMarkBT          ' Palette for back test marker
    enuPalGraphText          ' Palette for all graph text
    enuPalGraphLine          ' Palette for all graph lines except alerts which have special priority
    enuPalGraphAlert         ' Palette for all alerts
    enuPalGraphEights        ' Palette for drawing eights on Equity chart
    enuPalSysGenEntry        ' Palette for drawing Systems entry line
    enuPalSysGenExit         ' Palette for drawing Systems exit line
    enuPalSysConfirmEntry    ' Palette for drawing System's confirmation line for 3+ plot entries
    enuPalSysConfirmExit     ' Palette for drawing System's confirmation line for 3+ plot exits
    ''' <summary>
    ''' Last member, value 30; new palettes go below it to keep the existing numbers.
    ''' </summary>
    enuPalSysBlue            ' For blue barcount plots
    ' The names the chart core (039) uses for these values:
    enuPCDPColorLineUp = 100
    enuPCDPColorLineDown
    enuPCDPColorLineHighlight
    enuPCDPColorLineQuote
    enuPCDPColorBack
    enuPCDPColorAxisScale
    enuPCDPColorGridLine
    enuPCDPColorLineBoxWhisker
    enuPCDPColorChartText
End Enum
