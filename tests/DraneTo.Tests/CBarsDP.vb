''' The shared test data pack, read bar by bar as the paper broker reads it.
Public Class CBarsDP
    Inherits CTestDP

    Public Sub New(ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single)
        MyBase.New(adDate, afOpen, afHigh, afLow, afClose, New Single(adDate.Length - 1) {}, enuPeriodicity.enuPeriodDaily, 0.01)
    End Sub

    Public Overrides ReadOnly Property Open(ByVal lRec As Integer) As Single
        Get
            Return ArrOpen()(lRec)
        End Get
    End Property
    Public Overrides ReadOnly Property High(ByVal lRec As Integer) As Single
        Get
            Return ArrHigh()(lRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Low(ByVal lRec As Integer) As Single
        Get
            Return ArrLow()(lRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Close(ByVal lRec As Integer) As Single
        Get
            Return ArrClose()(lRec)
        End Get
    End Property
    Public Overrides ReadOnly Property [Date](ByVal lRec As Integer) As Date
        Get
            Return ArrDate()(lRec)
        End Get
    End Property
End Class
