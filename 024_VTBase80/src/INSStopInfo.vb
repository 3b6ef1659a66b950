''' <summary>
''' AddStop takes a plottable stop and returns an Integer. The other members report, for each stop
''' number, its unit, whether it uses the close, its entry option and its parameter values.
''' </summary>
Public Interface INSStopInfo
    Function AddStop(oStop As INSPlottable) As Integer
    ReadOnly Property NumStops As Integer
    ReadOnly Property Unit(nStop As Integer) As enuPriceUnit
    ReadOnly Property UsesClose(nStop As Integer) As Boolean
    ReadOnly Property EntryCalcOption(nStop As Integer) As INSStops.enuEntryCalcOptions
    ReadOnly Property NumParams(nStop As Integer) As Integer
    ReadOnly Property ParamValue(nStop As Integer, nParam As Integer) As Single
End Interface
