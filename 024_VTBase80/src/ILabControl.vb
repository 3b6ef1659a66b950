Imports System.Runtime.InteropServices

''' <summary>
''' This inherits IDisposable, so a Using block can release an implementer.
''' </summary>
<Guid("4E7A03B1-4309-4B30-B6AE-A39206B5826E")> _
Public Interface ILabControl
    Inherits System.IDisposable

    ''' <summary>
    ''' Unlike StartGameSession, this takes no quantity or auto-execution flag.
    ''' </summary>
    Sub StartLabSession(ByVal dStartDate As Date, _
            ByVal dStartingCapital As Double)
    Sub ContinueLabSession()

    Sub EndLabSession()
    ''' <summary>
    ''' Periodicity and compression are given on each call, so one session can advance on
    ''' different bar sizes.
    ''' </summary>
    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short)
    Sub ShowAccountInfo()
    ' Displays the commission info for the current account/broker

    Sub ShowPositionInfo()
    ' Displays the information about all positions currently open

    Sub ShowOrderInfo()
    ' Displays the information about all open orders.

    Sub ShowNotifications()
    ' Displays the information about the current set of notifications that have been
    ' enabled and the bar offset for those notifications that are "time", "periodicity",
    ' or "compressionBars" based.

    '========================================================================
    ' Compatibility Support for VB6 Interfacing
    '========================================================================
    ReadOnly Property Client() As IBrokerClient

End Interface
