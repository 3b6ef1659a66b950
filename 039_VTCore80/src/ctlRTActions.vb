''' <summary>
''' The real-time actions of the To-Do list: the profile's status and training the strategies.
''' </summary>
Friend Class ctlRTActions
    Inherits VTBase80.ctlBase

    Public Event Train()

    ''' <summary>
    ''' Fixed locations stack the title, the two status lines, the training date and the button down
    ''' the left edge, 8 pixels in.
    ''' </summary>
    Private ReadOnly lblTitle As New Label With {.AutoSize = True, .Location = New Point(8, 8), .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
    Private ReadOnly lblStatusLeft As New Label With {.AutoSize = True, .Location = New Point(8, 32)}
    Private ReadOnly lblStatusRight As New Label With {.AutoSize = True, .Location = New Point(8, 52)}
    Private ReadOnly lblTraining As New Label With {.AutoSize = True, .Location = New Point(8, 84)}
    Private WithEvents cmdTrain As New Button With {.AutoSize = True, .Location = New Point(8, 104)}

    Public Sub New()
        Controls.AddRange(New Control() {lblTitle, lblStatusLeft, lblStatusRight, lblTraining, cmdTrain})
    End Sub

    Protected Overrides Sub TranslateForm()
        cmdTrain.Text = TL("&Train")
    End Sub

    ''' <summary>
    ''' Title and status texts arrive already worded from the caller. Only the training line is
    ''' built here: Date.MinValue shows as never, and any other date is formatted with "g" and
    ''' passed to TL as the %1 argument.
    ''' </summary>
    Public Sub Initialize(ByVal sTitle As String, ByVal sStatusLeft As String, ByVal sStatusRight As String, ByVal bTrainable As Boolean, ByVal dTrainingDate As Date)
        lblTitle.Text = sTitle
        lblStatusLeft.Text = sStatusLeft
        lblStatusRight.Text = sStatusRight
        lblTraining.Text = TL("Last trained: %1", IIf(dTrainingDate = Date.MinValue, TL("never"), Format(dTrainingDate, "g")))
        ' Disabled rather than hidden, so the button keeps its place when training isn't possible.
        cmdTrain.Enabled = bTrainable
    End Sub

    Private Sub cmdTrain_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTrain.Click
        RaiseEvent Train()
    End Sub

End Class
