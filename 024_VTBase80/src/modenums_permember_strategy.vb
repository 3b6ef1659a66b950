Imports System.Runtime.InteropServices
<Global.System.Runtime.InteropServices.Guid("BF26217A-707F-4E1F-AC80-88BC73C77E73")> Public Enum enuUnitType
    ''' <summary>
    ''' No member is 0. In enuTradingSession, enuInvalid takes 0 and enuRTH is 1.
    ''' </summary>
    enuUnitPrice = 1
    enuUnitReturn = 2
End Enum

<Global.System.Runtime.InteropServices.Guid("F6D0BF45-C2C2-4AB0-831B-BFC44267FF09")> Public Enum enuTradingSession
    enuInvalid = 0
    enuRTH
    enuPreMarket
    enuPostMarket
    ' The same members under the names the data library (GalteRix) uses.
    enuTSRegularHours = enuRTH
    enuExtendedHours = enuPreMarket
    enuAfterHours = enuPostMarket
End Enum
