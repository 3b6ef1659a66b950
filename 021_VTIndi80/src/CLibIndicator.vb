Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>
''' Base of the indicators this library implements (the classes the script functions name). Each
''' names its parameters with their defaults and computes its lines for a data pack through the
''' indicator library: GetEntryFilterData gives the line for long entries and, for indicators with
''' two lines (bands, channels, oscillator and trigger), the one for short entries.
''' </summary>
Public MustInherit Class CLibIndicator
    Inherits CIndicatorBase

    ''' <summary>A parameter given as text (a reference symbol) is named with a trailing "$".</summary>
    Protected Sub New(ByVal sName As String, ByVal asParamName() As String, ByVal afParamValue() As Single)
        msName = sName
        ' Declared one by one, so every parameter also has its range, step and fixed value.
        For i As Integer = 0 To asParamName.Length - 1
            AddParameter(asParamName(i), If(asParamName(i).EndsWith("$"), enuParamType.enuParamTypeString, enuParamType.enuParamTypeInteger), afParamValue(i))
            masParamValueString(i) = ""
        Next
    End Sub

    ''' <summary>Parameter nIndex as a whole number.</summary>
    Protected Function P(ByVal nIndex As Integer) As Integer
        Return CInt(mafParamValue(nIndex))
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        afLongIndicator = Nothing
        afShortIndicator = Nothing
        If Not Compute(oDP, oIndicators, oDP.NumRec, afLongIndicator, afShortIndicator) Then Return False
        bSeperateArrays = afShortIndicator IsNot Nothing
        If afShortIndicator Is Nothing Then afShortIndicator = afLongIndicator
        Return True
    End Function

    ''' <summary>Computes the nNum bars of oDP into afLong (and afShort for a second line).</summary>
    Protected MustOverride Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean

    ''' <summary>The closes of the symbol named by text parameter nIndex, in oDP's time frame; Nothing when it has none.</summary>
    Protected Function ReferenceClose(ByVal oDP As CNSDPBase, ByVal nIndex As Integer) As Single()
        If masParamValueString(nIndex).Length = 0 Then Return Nothing
        Dim oRef As CNSDPBase = oDP.GetDPEx(masParamValueString(nIndex), oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
        If oRef Is Nothing OrElse oRef.NumRec = 0 Then Return Nothing
        Return oRef.ArrClose()
    End Function

End Class
