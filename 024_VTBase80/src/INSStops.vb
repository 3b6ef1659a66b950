<System.Runtime.InteropServices.Guid("FACF8ACA-6460-4E51-BF1C-8390F7368551")> _
Public Interface INSStops

    ''' <summary>
    ''' The members have no explicit values, so they number 0 to 3 in declaration order (enuHighLow
    ''' = 0, enuOpen = 3). Reordering or inserting members changes those numbers.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("503D84D8-C768-4348-BD2B-26D75FF56A70")> _
    Enum enuEntryCalcOptions
        enuHighLow
        enuClose
        enuEntry
        enuOpen
        ' The names the voting engine (018) uses for these values:
        ptCalcExitNextOpen = enuOpen
    End Enum
    <System.Runtime.InteropServices.Guid("FE4AB6A8-7DF4-4DC0-B1A0-F5845D096C56")> _
    Structure TypeExitInfo
        Dim nExitBar As Integer '(In Out) the current exit bar (advanced with bIncrementBar by the routine)
        Dim nSigExit As enuStops '(In Out) the current exit signal type (Only trailing, the other stops are set by analyze)
        Dim fCurrentLossLevel As Single '(Out) the current loss stop level
        Dim fNextLossLevel As Single '(In Out) the next stop level
        Dim fCurrentProfitLevel As Single '(Out) the current profit stop level
        Dim fNextProfitLevel As Single '(In Out) the next profit stop level
        Dim fThreshold As Single '(Out) the threshold level 
        Dim bActive As Boolean '(In Out) the active level
        Dim nActiveBar As Integer '(In) the active bar
        Dim bDirection As Boolean '(In) the direction
    End Structure

    ReadOnly Property StopLossType() As Boolean
    ''' <summary>
    ''' anLongAdvisor and anShortAdvisor are ByRef arrays, so the implementation may resize or
    ''' replace the caller's arrays.
    ''' </summary>
    Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As TypeExitInfo)

    Sub Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)

    ' Use Close Price
    Property UseClosePrice() As Boolean
    ' Scaling or Tick Price
    Property Unit() As enuPriceUnit
    ' Entry Calc Options Enum 
    Property EntryCalcOption() As INSStops.enuEntryCalcOptions
    ' Holds the name of the term for this Stop Structure
    Property Term() As enuTerm
    ' Returns True if this Structure Uses a Term
    ReadOnly Property TermUsed() As Boolean
    ' Returns True if this Structure Uses a Calc Option
    ReadOnly Property CalcOptionUsed() As Boolean
    ' Method that calculates the Value based on Entry Value and Price Unit
    Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
    ' Returns True if this Structure Uses the Unit 
    ReadOnly Property PriceBased() As Boolean
    ' This Property Get/Let returns/Sets an Active/Inactive state for Track Stop
    ReadOnly Property ActiveOptionUsed() As Boolean
    Property Active() As Boolean
    ' Always Below and Above Read-Only Properties. Used to Process the Stops in the Right Order Qty Short-Loss-Profit-Long
    ReadOnly Property AlwaysBelow() As Boolean
    ReadOnly Property AlwaysAbove() As Boolean

End Interface
