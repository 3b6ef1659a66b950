Partial Public MustInherit Class COTDPBase
    ''' <summary>Each record's period number on the calendar: consecutive periods differ by 1.</summary>
    Public MustOverride ReadOnly Property ArrTBO() As Integer()
End Class
