Option Strict Off
Option Explicit On
Imports VTBase80

''' <summary>
''' The chart's view of the data: the time frame it shows and, while a chart replays the past, the
''' date it stands at (the analysis then votes as of that date).
''' </summary>
<ComClass(CTransform.ClassId, CTransform.InterfaceId)> _
Public Class CTransform

    Public Const ClassId As String = "0BA8ECB5-4D4F-4873-97C8-6FF734399CDF"
    Public Const InterfaceId As String = "299D5A0A-BC1B-4FD3-8556-72518C666E45"

    Public Property Periodicity As enuPeriodicity = enuPeriodicity.Daily
    Public Property Compression As Short = 1
    Public Property OffsetEnabled As Boolean
    Public Property OffsetDate As Date

End Class
