' Declares an indicator that draws onto a system plot from a data provider, an indicator library
' and a vote line, and can return long and short arrays for entry filtering.
Imports System.Runtime.InteropServices

<Guid("F2D1CDE9-A4A9-4BCB-B962-87A2D24ED8B1")> _
Public Interface INSIndicator

#Region "Needs Implementation and is Used by Container"

    ReadOnly Property IndicatorType() As enuIndicatorType

    Sub Plot(ByVal oDP As INSDP, _
             ByVal oIndicators As INSIndicatorLib, _
             ByVal oPlot As IOTSystemPlot, _
             ByVal oSignals As INSVoteLine)

    ''' <summary>
    ''' Both arrays and the flag are ByRef, so an implementation can replace the caller's array
    ''' references and set the flag.
    ''' </summary>
    Function GetEntryFilterData(ByVal oDP As INSDP, _
                                ByVal oIndicators As INSIndicatorLib, _
                                ByRef afLongIndicator As Single(), _
                                ByRef afShortIndicator As Single(), _
                                ByRef bSeperateArrays As Boolean) As Boolean

#End Region

End Interface
