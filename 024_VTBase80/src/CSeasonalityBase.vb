' Abstract base for seasonality data: subclasses supply a Single array, a record count, and the
' Commodity name that IOTSeasonalityData exposes.
Imports System.Math
Imports VTBase80.General
Imports VTBase80.COTMain


Public MustInherit Class CSeasonalityBase
    Implements VTBase80.IOTSeasonalityData

    Public MustOverride ReadOnly Property Data() As Single()
    Public MustOverride ReadOnly Property Commodity() As String Implements VTBase80.IOTSeasonalityData.Commodity
    Public MustOverride ReadOnly Property NumRecs() As Integer

End Class
