Option Explicit On

Imports VTBase80

''' <summary>
''' The plug-in indicators the script functions compute by name (PluginData, SDKData and the
''' seasonality functions of _modIndicators).
''' </summary>
Public Class CLanguageLib

  ''' <summary>
  ''' Indicator name (as the plug-in's Name gives it, e.g. "Money Zone") to its ProgID. The host
  ''' fills it from the plug-ins it loaded; a name that isn't here makes the function fail.
  ''' </summary>
  Public Shared mcolIndicators As New SortedList

End Class

Public Module modLanguage

  Public Delegate Function DelegateCreatePlottable(ByVal sProgID As String) As CPlottableBase

  ''' <summary>
  ''' Creates a plug-in from its ProgID. The host may hand in its own loader; by default the
  ''' class is found by its ProgId attribute or full name among the program's assemblies.
  ''' </summary>
  Public gdelCreatePlottable As DelegateCreatePlottable = AddressOf CreatePlottable

  Private Function CreatePlottable(ByVal sProgID As String) As CPlottableBase
    Return CType(CreateObject(sProgID), CPlottableBase)
  End Function

End Module
