Option Strict On

Public Module modDLL
    Public Const GWW_HWNDPARENT As Integer = -8

    '--- System Metrics
    Public Const SM_CXVSCROLL As Integer = 2
    Public Const SM_CYHSCROLL As Integer = 3
    Public Const SM_CXDLGFRAME As Integer = 7
    Public Const SM_CYDLGFRAME As Integer = 8
    Public Const SM_CYCAPTION As Integer = 4
    ''' <summary>
    ''' Same index as SM_CYDLGFRAME, since Windows defines the fixed-frame metric as an alias of it.
    ''' </summary>
    Public Const SM_CYFIXEDFRAME As Integer = 8
    Public Const SM_CXBORDER As Integer = 5
    Public Const SM_CYBORDER As Integer = 6
    Public Const SM_CYMENU As Integer = 15
    Public Const SM_CXFRAME As Integer = 32
    Public Const SM_CYFRAME As Integer = 33

    ''' <summary>
    ''' The user32 window functions the forms call, done with Windows Forms (there is no user32
    ''' here): with nIndex GWW_HWNDPARENT (-8) they read or replace the owner window of a form.
    ''' </summary>
    Public Function SetWindowLong(ByVal hWnd As Integer, _
    ByVal nIndex As Integer, ByVal wNewWord As Integer) As Integer
        Dim oForm As Form = TryCast(Control.FromHandle(New IntPtr(hWnd)), Form)
        If oForm Is Nothing OrElse nIndex <> GWW_HWNDPARENT Then Return 0
        Dim nOld As Integer = GetWindowLong(hWnd, nIndex)
        oForm.Owner = TryCast(Control.FromHandle(New IntPtr(wNewWord)), Form)
        Return nOld
    End Function

    Public Function GetWindowLong(ByVal hWnd As Integer, _
    ByVal nIndex As Integer) As Integer
        Dim oForm As Form = TryCast(Control.FromHandle(New IntPtr(hWnd)), Form)
        If oForm Is Nothing OrElse nIndex <> GWW_HWNDPARENT OrElse oForm.Owner Is Nothing Then Return 0
        Return oForm.Owner.Handle.ToInt32()
    End Function

    ''' <summary>
    ''' Puts a window into another; returns the handle of its parent before.
    ''' </summary>
    Public Function SetParent(ByVal hWndChild As Integer, _
    ByVal hWndNewParent As Integer) As Integer
        Dim oChild As Control = Control.FromHandle(New IntPtr(hWndChild))
        If oChild Is Nothing Then Return 0
        Dim nOld As Integer = 0
        If oChild.Parent IsNot Nothing Then nOld = oChild.Parent.Handle.ToInt32()
        oChild.Parent = Control.FromHandle(New IntPtr(hWndNewParent))
        Return nOld
    End Function

    '--- pass in a system metric and get the pixel size back
    Public Function GetSystemMetrics(ByVal nIndex As Integer) As Integer
        Select Case nIndex
            Case SM_CXVSCROLL : Return SystemInformation.VerticalScrollBarWidth
            Case SM_CYHSCROLL : Return SystemInformation.HorizontalScrollBarHeight
            Case SM_CXDLGFRAME : Return SystemInformation.FixedFrameBorderSize.Width
            Case SM_CYDLGFRAME : Return SystemInformation.FixedFrameBorderSize.Height
            Case SM_CYCAPTION : Return SystemInformation.CaptionHeight
            Case SM_CXBORDER : Return SystemInformation.BorderSize.Width
            Case SM_CYBORDER : Return SystemInformation.BorderSize.Height
            Case SM_CYMENU : Return SystemInformation.MenuHeight
            Case SM_CXFRAME : Return SystemInformation.FrameBorderSize.Width
            Case SM_CYFRAME : Return SystemInformation.FrameBorderSize.Height
            Case Else : Return 0
        End Select
    End Function

End Module
