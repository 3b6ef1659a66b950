''' <summary>A data pack over bars a test builds, one bar a day from 2 Jan 2020.</summary>
Public Class CSeriesDP
    Inherits COTDPBase

    Private ReadOnly moOpen As New List(Of Single), moHigh As New List(Of Single), moLow As New List(Of Single)
    Private ReadOnly moClose As New List(Of Single), moVolume As New List(Of Single)

    Public Sub AddBar(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, Optional ByVal fVolume As Single = 1000)
        moOpen.Add(fOpen) : moHigh.Add(fHigh) : moLow.Add(fLow) : moClose.Add(fClose) : moVolume.Add(fVolume)
    End Sub

    ''' <summary>A bar that opens at the last close and closes at fClose, its range fSpread beyond both.</summary>
    Public Sub AddClose(ByVal fClose As Single, Optional ByVal fSpread As Single = 0.2F, Optional ByVal fVolume As Single = 1000)
        Dim fOpen As Single = If(moClose.Count = 0, fClose, moClose(moClose.Count - 1))
        AddBar(fOpen, Math.Max(fOpen, fClose) + fSpread, Math.Min(fOpen, fClose) - fSpread, fClose, fVolume)
    End Sub

    Public Overrides ReadOnly Property NumRec() As Integer
        Get
            Return moClose.Count
        End Get
    End Property
    Public Overrides ReadOnly Property Open(ByVal nRec As Integer) As Single
        Get
            Return moOpen(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property High(ByVal nRec As Integer) As Single
        Get
            Return moHigh(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Low(ByVal nRec As Integer) As Single
        Get
            Return moLow(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Close(ByVal nRec As Integer) As Single
        Get
            Return moClose(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Volume(ByVal nRec As Integer) As Single
        Get
            Return moVolume(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            Return #1/2/2020#.AddDays(nRec)
        End Get
    End Property
    Public Overrides Function ArrOpen() As Single()
        Return moOpen.ToArray
    End Function
    Public Overrides Function ArrHigh() As Single()
        Return moHigh.ToArray
    End Function
    Public Overrides Function ArrLow() As Single()
        Return moLow.ToArray
    End Function
    Public Overrides Function ArrClose() As Single()
        Return moClose.ToArray
    End Function
    Public Overrides Function ArrVolume() As Single()
        Return moVolume.ToArray
    End Function
    Public Overrides ReadOnly Property ArrTBO() As Integer()
        Get
            Return Enumerable.Range(0, moClose.Count).ToArray
        End Get
    End Property
    Public Overrides Function FindRecordByDate(ByVal dDate As Date) As Integer
        Dim nRec As Integer = CInt((dDate.Date - #1/2/2020#).TotalDays)
        Return If(nRec >= 0 And nRec < moClose.Count, nRec, -1)
    End Function
End Class
