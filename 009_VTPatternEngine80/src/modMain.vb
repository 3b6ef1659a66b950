' Holds the engine's shared module-level state and constants: namespace name strings, a public
' pattern manager reference, an assembly-wide sorted list of patterns, a security object, and
' fixed identifier strings. Friend members are visible only inside this assembly, while
' goPatternMgr is visible to other assemblies too.
Imports VTPatterns80
Imports VTBase80
Imports VTReportingEngine80

Public Module modMain
	
	'internal const variables.
	
	'this constant contains the Patterns namespace.
	Friend Const PATTERNS_NAMESPACE As String = "VTPatterns80"
	''' <summary>
	''' These two namespace names sit beside PATTERNS_NAMESPACE as further fixed strings.
	''' </summary>
	Friend Const PATTERNS3_NAMESPACE As String = "VTPatternsThree80"
	Friend Const PATTERNS4_NAMESPACE As String = "VTPatternsFour80"
	
	
	'external variables.
    Public goPatternMgr As CPatternManager
	
	'internal variables.
	Friend gcolPatterns As System.Collections.SortedList
	''' <summary>
	''' The module assigns none of its three variables, so each starts as Nothing and must be set
	''' elsewhere before use.
	''' </summary>
	Friend goSecurity As CSecurity
	
	'constants
	'globally Unique Identifiers.
	Friend Const CActivePatternClassID As String = "353C9CFE-E714-43E8-B83D-A490C9521F46"
	''' <summary>
	''' Ids come in class and interface pairs per type name, and security adds a third, event id.
	''' </summary>
	Friend Const CActivePatternInterfaceID As String = "7C34A240-53F0-452D-A2CD-8ADC7F0FCB10"
	Friend Const CPatternEngineLibClassId As String = "EEA139E2-4D80-431C-BDB1-4F0A2A5751FA"
	Friend Const CPatternEngineLibInterfaceId As String = "694010A0-54E1-40FF-BA3F-C31B4AF87C3F"
	Friend Const CPatternManagerClassId As String = "F81A0D17-C76C-46A6-8C7F-5FFFBF2EC372"
	Friend Const CPatternManagerInterfaceId As String = "19570BB5-2E47-4D1A-9BAD-4416DC900FDB"
	Friend Const CPatternToolClassId As String = "09AD9BBB-7F73-4B25-962A-66A15616BB51"
	Friend Const CPatternToolInterfaceId As String = "A6BD0324-0D53-4447-AA08-7450685E8E24"
	Friend Const CPatternInfoClassId As String = "6883AE46-F409-4471-AA15-25CEE8BE8FA6"
	Friend Const CPatternInfoInterfaceId As String = "BBDF75C9-86AB-4C01-8056-B3E0ABFCB8D2"
	Friend Const CSecurityClassID As String = "1741B120-7750-428E-82F5-B4F1E057E084"
	Friend Const CSecurityInterfaceId As String = "0C4CCBFB-BB77-4AE3-938C-39D2EFECEA76"
	Friend Const CSecurityEventID As String = "AEC4C617-853C-46F8-9EA8-FAEAAAEE8443"
	Friend Const CTestingClassId As String = "74ADF1B9-E1D7-4ECB-9D6D-E851194A6419"
	Friend Const CTestingInterfaceId As String = "34FD144C-DA1B-4C87-87D7-BC06F7A01B74"
	
	''' <summary>
	''' This identifier has no interface partner.
	''' </summary>
	Friend Const ListItem_GUID As String = "DCFC073F-71F5-4399-9465-2FAFC2D1B9DB"
	
End Module
