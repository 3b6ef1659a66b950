' Declares one read-only String property, Commodity, under a fixed Guid.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

<Guid("1665B88C-69A2-4718-BB0A-74837518D725")> _
Public Interface IOTSeasonalityData
    ReadOnly Property Commodity() As String
End Interface
