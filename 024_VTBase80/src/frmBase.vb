''' <summary>
''' Base of the program's forms (frmDirectX and the dialogs of the libraries). When the form loads
''' it first places its non-singleton components (InitializeNSComponents) and then translates its
''' captions (TranslateForm); derived forms override either. It also describes the window to the
''' core through IWindowInfo, under the window id the core gave it.
''' </summary>
Public Class frmBase
    Inherits System.Windows.Forms.Form
    Implements IWindowInfo

    ''' <summary>
    ''' Id the core gave this window (IWindowInfo.WindowID); every event the window forwards carries it.
    ''' </summary>
    Protected mnWindowID As Short
    Private mbFormClosed As Boolean
    Private mbLoadRaised As Boolean

    Protected Overridable Sub InitializeNSComponents()
    End Sub

    Protected Overridable Sub TranslateForm()
    End Sub

    ''' <summary>
    ''' Load comes once, as in .NET: Mono raises it again when a Load handler hides and shows the
    ''' form (mdiMain does).
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If mbLoadRaised Then Exit Sub
        mbLoadRaised = True
        InitializeNSComponents()
        TranslateForm()
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        mbFormClosed = True
        MyBase.OnFormClosed(e)
    End Sub

    Public ReadOnly Property ScaleLeft() As Integer Implements IWindowInfo.ScaleLeft
        Get
            Return ClientRectangle.Left
        End Get
    End Property

    Public ReadOnly Property ScaleTop() As Integer Implements IWindowInfo.ScaleTop
        Get
            Return ClientRectangle.Top
        End Get
    End Property

    Public ReadOnly Property ScaleWidth() As Integer Implements IWindowInfo.ScaleWidth
        Get
            Return ClientRectangle.Width
        End Get
    End Property

    Public ReadOnly Property ScaleHeight() As Integer Implements IWindowInfo.ScaleHeight
        Get
            Return ClientRectangle.Height
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Handle() As Integer Implements IWindowInfo.Handle
        Get
            Return Handle.ToInt32
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Left() As Integer Implements IWindowInfo.Left
        Get
            Return Left
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Top() As Integer Implements IWindowInfo.Top
        Get
            Return Top
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Width() As Integer Implements IWindowInfo.Width
        Get
            Return Width
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Height() As Integer Implements IWindowInfo.Height
        Get
            Return Height
        End Get
    End Property

    Private Sub IWindowInfo_MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) Implements IWindowInfo.MoveIt
        SetBounds(nLeft, nTop, nWidth, nHeight)
    End Sub

    Private Sub IWindowInfo_Refresh() Implements IWindowInfo.Refresh
        Refresh()
    End Sub

    Private Sub IWindowInfo_Close() Implements IWindowInfo.Close
        Close()
    End Sub

    Private Property IWindowInfo_WindowState() As Short Implements IWindowInfo.WindowState
        Get
            Return CShort(WindowState)
        End Get
        Set(ByVal nValue As Short)
            WindowState = CType(nValue, System.Windows.Forms.FormWindowState)
        End Set
    End Property

    Private Property IWindowInfo_WindowID() As Short Implements IWindowInfo.WindowID
        Get
            Return mnWindowID
        End Get
        Set(ByVal nValue As Short)
            mnWindowID = nValue
        End Set
    End Property

    Private ReadOnly Property IWindowInfo_IsFormClosed() As Boolean Implements IWindowInfo.IsFormClosed
        Get
            Return mbFormClosed
        End Get
    End Property

End Class
