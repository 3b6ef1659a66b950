Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>
''' The advisor's answer for one bar: an icon for the vote (long, short or none), the advisor's
''' value (ADV), and two columns, the captions of the entry and exit sections and their values.
''' </summary>
Public Class frmVotingAdvisor
    Inherits VTBase80.frmBase

    Friend picSignal As New PictureBox
    Friend lblADV As New Label
    Friend lblCaptions As New Label
    Friend lblValues As New Label
    Friend cmdOK As New Button

    Private ReadOnly mnSigSign As Short
    Private ReadOnly mnADV As Short
    Private ReadOnly moOrder As COrderStrategy
    Private ReadOnly moExitOrder As COrderStrategy
    Private ReadOnly moDP As CNSDPBase
    Private ReadOnly msCurrency As String

    ''' <summary>
    ''' sCaptions and sValues are the two columns (one line each); nSigSign the vote's sign (1 long,
    ''' -1 short, 0 none); oOrder the entry and oExitOrder the exit the sections describe.
    ''' </summary>
    Public Sub New(ByVal sTitle As String, ByVal sCaptions As String, ByVal sValues As String, ByVal nSigSign As Short, ByVal nADV As Short, _
                   ByVal oOrder As COrderStrategy, ByVal oExitOrder As COrderStrategy, ByVal oDP As CNSDPBase, ByVal sCurrency As String)
        MyBase.New()
        mnSigSign = nSigSign
        mnADV = nADV
        moOrder = oOrder
        moExitOrder = oExitOrder
        moDP = oDP
        msCurrency = sCurrency

        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = sTitle

        picSignal.SetBounds(12, 12, 32, 32)
        picSignal.SizeMode = PictureBoxSizeMode.StretchImage
        picSignal.Image = SignalIcon(nSigSign)
        lblADV.SetBounds(56, 20, 300, 20)
        lblCaptions.AutoSize = True
        lblCaptions.Location = New Point(12, 56)
        lblCaptions.Text = sCaptions
        lblValues.AutoSize = True
        lblValues.Location = New Point(160, 56)
        lblValues.Text = sValues
        Controls.AddRange(New Control() {picSignal, lblADV, lblCaptions, lblValues, cmdOK})

        ' The window is as high as the longer column.
        Dim nLines As Integer = Math.Max(sCaptions.Split(CChar(vbLf)).Length, sValues.Split(CChar(vbLf)).Length)
        ClientSize = New Size(460, 56 + nLines * 16 + 48)
        cmdOK.SetBounds(ClientSize.Width - 87, ClientSize.Height - 35, 75, 25)
        cmdOK.DialogResult = DialogResult.OK
        AcceptButton = cmdOK
        CancelButton = cmdOK
    End Sub

    Protected Overrides Sub TranslateForm()
        lblADV.Text = TL("Advisor value: %1", CStr(mnADV))
        cmdOK.Text = TL("OK")
    End Sub

    ''' <summary>The sign of the vote shown (1 long, -1 short, 0 none).</summary>
    Public ReadOnly Property SigSign() As Short
        Get
            Return mnSigSign
        End Get
    End Property

    ''' <summary>The advisor's value shown.</summary>
    Public ReadOnly Property ADV() As Short
        Get
            Return mnADV
        End Get
    End Property

    ''' <summary>The two columns as shown.</summary>
    Public ReadOnly Property Captions() As String
        Get
            Return lblCaptions.Text
        End Get
    End Property

    Public ReadOnly Property Values() As String
        Get
            Return lblValues.Text
        End Get
    End Property

    ''' <summary>The long, short or no-signal icon of VTVotingEngineResource80.</summary>
    Friend Shared Function SignalIcon(ByVal nSigSign As Integer) As Image
        Dim sName As String = "X.ico"
        If nSigSign > 0 Then
            sName = "Long.ico"
        ElseIf nSigSign < 0 Then
            sName = "Short.ico"
        End If
        Try
            Dim oAssembly As Reflection.Assembly = GetType(VTVotingEngineResource80.VotingEngineResource).Assembly
            Using oStream As IO.Stream = oAssembly.GetManifestResourceStream("VTVotingEngineResource80." & sName)
                If oStream Is Nothing Then Return Nothing
                Return New Icon(oStream).ToBitmap
            End Using
        Catch ex As Exception
            ' A picture that can't be read leaves the icon blank; the text says the same.
            Return Nothing
        End Try
    End Function

End Class
