Imports System.Runtime.InteropServices


''' <summary>
''' This inherits IDisposable, so a Using block can release an implementer.
''' </summary>
<Guid("72CCE91E-31FC-47D1-91C6-6EEEEBC40EB1")> _
Public Interface IGameControl
    Inherits System.IDisposable

    ''' <summary>
    ''' fQuantity is Single, like DefaultQuantity, so fractional quantities fit the type.
    ''' </summary>
    Sub StartGameSession(ByVal dGameDate As Date, _
            ByVal dStartingCapital As Double, ByVal fQuantity As Single, _
            ByVal bAutoTPExecution As Boolean)
    ' The parameters of the game session are initialized starting on the CurrentDate and
    ' will be progressed ahead the DaysPerAnalyze number of days.

    Sub EndGameSession()
    ' Deletes any game data in the game DB, creates a new game DB version as necessary and
    ' displays the session results for the current game mode sessions existing in the game DB.

    Sub MakeDeposit(ByVal dDeposit As Double)

    ''' <summary>
    ''' All five parameters are ByRef outputs. Pass variables, because a ByRef argument given as
    ''' an expression receives a temporary copy and the value is lost.
    ''' </summary>
    Sub GetAccountValues(ByRef dCash As Double, _
                              ByRef dLongs As Double, _
                              ByRef dShorts As Double, _
                              ByRef dMargin As Double, _
                              ByRef dEquity As Double)

    Sub ShowEndResults(ByVal sSymbol As String, _
                    ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType)
    ' Used by the ShowEndResults command to display the end results for the current game session.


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

    ReadOnly Property GameModeAccountName() As String
    Property DefaultQuantity() As Single
    Property AutoTPExecution() As Boolean

#Region " Compatibility Support for VB6 Interfacing "

    ' The following property is provided here for VB6 compatibility only, and
    ' would not be required for a c#, VB.Net (or managed C++) project targeting the
    ' .net framework

    ' Return the IBrokerClient object associated with the terminology base portfolio
    ' manager (accessed in .net through the NSThread.BrokerClient object; this works
    ' for both live (autonomous or assisted) and Game/Laboratory mode.
    ReadOnly Property Client() As IBrokerClient

#End Region

End Interface
