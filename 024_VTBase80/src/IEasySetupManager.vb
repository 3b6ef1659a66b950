' Manages the named easy setups: the default setup, lookup by name, and loading from a path,
' saving, compiling and editing. Save takes no path, so where it writes comes from state the
' manager holds. CodeTimeframe and DecodeTimeframe convert a periodicity and compression to and
' from a string code. The color members map between color values and indexes.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("9D26B503-7EEC-4D32-8F45-C6B7A8928B73")> _
Public Interface IEasySetupManager

    Property DefaultSetup() As String
    Property UseDefaultSetupWhenNoSignal() As Boolean
    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup
    ReadOnly Property NumSquaresDefined() As Int32
    ReadOnly Property Setups() As IList(Of IEasySetup)

    Sub Load(ByVal sPath As String)
    Sub Save()
    Sub Compile()
    ''' <summary>
    ''' Declared as a plain method: the interface does not inherit IDisposable, so a Using block
    ''' cannot take an IEasySetupManager.
    ''' </summary>
    Sub Dispose()
    Function Edit() As Boolean
    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean

    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
    Function GetColorIndex(ByVal nColor As Int32) As Int32
    Function GetColor(ByVal nColorIndex As Int32) As Int32
    Function GetColorGDI(ByVal nColorIndex As Int32) As Int32

    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Int32, ByVal nRulePriority As Int32, ByRef sFormula As String) As Boolean

    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Int32, ByVal sSetupData As String, ByRef anColors() As Int32, ByRef abCurrentTimeframe() As Boolean) As Int32
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Int32, ByVal sSetupData As String, ByVal nSubColIndex As Int32) As String

End Interface
