' IVTControlsClient lists the callbacks a host implements and passes to a control through
' IVTControls.Advise. They cover tooltips, clock clicks, named clicks and drag starts.
Imports System.Runtime.InteropServices
Imports VTBase80.enuMouseButtons
Imports VTBase80.enuKeyMasks

<Guid("06D99490-51B0-4DCF-8BAA-99E67ECC3481")> _
Public Interface IVTControlsClient
    Sub ShowToolTip(ByVal sToolTipText As String, ByVal fX As Single, ByVal fY As Single)
    Sub HideToolTip(ByVal oControl As IVTControls)
    ''' <summary>
    ''' This passes the clicked button, the modifier keys and several alert and chart flags.
    ''' </summary>
    Sub SetClickedClock(ByVal nButton As VTBase80.enuMouseButtons, ByVal nShift As VTBase80.enuKeyMasks, ByVal sName As String, ByVal bAlertActive As Boolean, ByVal bAlertsEnabled As Boolean, ByVal bAlertsVisible As Boolean, ByVal bShowChart As Boolean)
    Sub Click(sName As String)
    Sub Slience(sName As String)
    Sub DragDropStart(ByVal sName As String)
End Interface
