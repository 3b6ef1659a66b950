''' <summary>
''' Abstract base for stop-info classes that fulfil INSStopInfo: derived classes supply the per-stop
''' queries and the typed AddStop, and the interface's AddStop is routed to that typed overload.
''' </summary>
Public MustInherit Class CStopInfoBase : Implements INSStopInfo

    Public MustOverride Sub Dispose()
    Public MustOverride Sub AddStop ( oStop As CStopBase )
    Public MustOverride ReadOnly Property NumStops As Integer Implements INSStopInfo.NumStops
    Public MustOverride ReadOnly Property Unit(nStop As Integer) As enuPriceUnit Implements INSStopInfo.Unit
    Public MustOverride ReadOnly Property UsesClose(nStop As Integer) As Boolean Implements INSStopInfo.UsesClose
    Public MustOverride ReadOnly Property EntryCalcOption(nStop As Integer) As INSStops.enuEntryCalcOptions Implements INSStopInfo.EntryCalcOption
    Public MustOverride ReadOnly Property NumParams(nStop As Integer) As Integer Implements INSStopInfo.NumParams
    Public MustOverride ReadOnly Property ParamValue(nStop As Integer, nParam As Integer) As Single Implements INSStopInfo.ParamValue

    ''' <summary>
    ''' CType throws InvalidCastException unless the plottable object is a CStopBase or derives from
    ''' it.
    ''' </summary>
    Private Function INSStopInfo_AddStop(oStop As INSPlottable) As Integer Implements INSStopInfo.AddStop
        AddStop(CType(oStop, CStopBase))
    End Function

End Class
