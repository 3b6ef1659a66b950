''' <summary>
''' Read-only description of one commodity, made up of its name, exchange and description strings.
''' </summary>
<System.Runtime.InteropServices.Guid("D30E665C-69B8-4B5B-B450-AE80EFBD3C6B")> _
Public Interface IOTCOTCommodityData

    ' Name of the Commodity
    ReadOnly Property Commodity() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Description() As String


End Interface
