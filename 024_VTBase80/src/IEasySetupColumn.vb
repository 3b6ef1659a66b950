' A setup column with an ordinal and a timeframe; GetColor reports success and writes the
' triggered rule and color index for one record.
Imports System.Runtime.InteropServices

<Guid("633836B8-7B4A-4E99-9BA6-C585E680ED8F")> _
Public Interface IEasySetupColumn

    Property Ordinal() As Int32
    ' valid values are enuPeriodicity * 1000 + nCompression
    Property Timeframe() As Int32

    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Int32, ByRef nRuleTriggered As Int32, ByRef nColorIndex As Int32) As Boolean

End Interface
