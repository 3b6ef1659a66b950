Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>
''' The assistant of a block: what it is (sDescription), its long and short rules, the details of
''' its settings and parameters, and notes, each section shown when it has text, in one read-only
''' text box. oSystem is the plug-in described (Nothing for a block); nClass the kind of block.
''' </summary>
Public Class FrmSystemAssistant
    Inherits VTBase80.frmBase

    Friend txtAssistant As New TextBox
    Friend cmdClose As New Button

    Private ReadOnly moSystem As Object
    Private ReadOnly mnClass As enuSystemClass
    Private ReadOnly mbPerformance As Boolean

    Public Sub New(ByVal sTitle As String, ByVal oSystem As Object, ByVal sDescription As String, ByVal sLongRules As String, ByVal sShortRules As String, _
                   ByVal sDetails As String, ByVal sNotes As String, ByVal bShowPerformance As Boolean, ByVal nClass As enuSystemClass)
        MyBase.New()
        Dim oText As New System.Text.StringBuilder

        moSystem = oSystem
        mnClass = nClass
        mbPerformance = bShowPerformance

        Text = sTitle
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        MinimizeBox = False
        ClientSize = New Size(480, 400)
        txtAssistant.Multiline = True
        txtAssistant.ReadOnly = True
        txtAssistant.ScrollBars = ScrollBars.Both
        txtAssistant.WordWrap = False
        txtAssistant.Font = New Font(FontFamily.GenericMonospace, 9)
        txtAssistant.SetBounds(8, 8, 464, 348)
        txtAssistant.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        cmdClose.SetBounds(397, 366, 75, 25)
        cmdClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdClose.DialogResult = DialogResult.Cancel
        CancelButton = cmdClose
        Controls.AddRange(New Control() {txtAssistant, cmdClose})

        AddSection(oText, "", sDescription)
        AddSection(oText, TL("Long rules"), sLongRules)
        AddSection(oText, TL("Short rules"), sShortRules)
        AddSection(oText, TL("Details"), sDetails)
        AddSection(oText, TL("Notes"), sNotes)
        txtAssistant.Text = oText.ToString
        txtAssistant.Select(0, 0)
    End Sub

    Private Shared Sub AddSection(ByVal oText As System.Text.StringBuilder, ByVal sCaption As String, ByVal sSection As String)
        If String.IsNullOrEmpty(sSection) Then Exit Sub
        If oText.Length > 0 Then oText.Append(vbCrLf)
        If sCaption.Length > 0 Then oText.Append(sCaption).Append(":").Append(vbCrLf)
        oText.Append(sSection.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
        If Not sSection.EndsWith(vbLf) Then oText.Append(vbCrLf)
    End Sub

    Protected Overrides Sub TranslateForm()
        cmdClose.Text = TL("Close")
    End Sub

    ''' <summary>The text shown.</summary>
    Public ReadOnly Property AssistantText() As String
        Get
            Return txtAssistant.Text
        End Get
    End Property

    ''' <summary>The kind of block or plug-in described.</summary>
    Public ReadOnly Property SystemClass() As enuSystemClass
        Get
            Return mnClass
        End Get
    End Property

End Class
