Option Strict On

''' <summary>
''' Writes the script function that stands for one SDK plug-in indicator: a function named as the
''' indicator, one Single argument per parameter, that hands the plug-in's ProgId and the argument
''' values to SDKIndicator and returns its series. The voting engine (018) calls it for each
''' indicator it registers from AppPath\SDK and adds the text to modSDKWrapper.
''' </summary>
Public Class CCreateWrapper

    Private Shared moInstance As CCreateWrapper

    Private moIndicator As CIndicatorBase
    Private msProgID As String = ""
    Private msWrapper As String = ""

    ''' <summary>The one instance.</summary>
    Public Shared Function GetInstance() As CCreateWrapper
        If moInstance Is Nothing Then moInstance = New CCreateWrapper
        Return moInstance
    End Function

    ''' <summary>The indicator and ProgId the next GenerateWrapper writes for.</summary>
    Public Sub Init(ByVal oIndicator As CIndicatorBase, ByVal sProgID As String)
        moIndicator = oIndicator
        msProgID = sProgID
        msWrapper = ""
    End Sub

    ''' <summary>Writes the function's text (GetWrapper gives it).</summary>
    Public Sub GenerateWrapper()
        Dim oCode As New System.Text.StringBuilder
        Dim asParams As New List(Of String)
        Dim nIndex As Integer
        Dim sName As String

        If moIndicator Is Nothing Then Exit Sub

        For nIndex = 1 To moIndicator.NumParameters
            sName = CVBCompiler.SafeNameSpaceName(moIndicator.ParameterName(nIndex))
            If sName.Length = 0 OrElse Char.IsDigit(sName(0)) Then sName = "P" & nIndex & sName
            asParams.Add(sName)
        Next nIndex

        oCode.Append("    Public Function ").Append(CVBCompiler.SafeNameSpaceName(moIndicator.Name)).Append("(")
        For nIndex = 0 To asParams.Count - 1
            If nIndex > 0 Then oCode.Append(", ")
            oCode.Append("ByVal ").Append(asParams(nIndex)).Append(" As Single")
        Next nIndex
        oCode.AppendLine(") As Single()")
        oCode.Append("        Return SDKIndicator(""").Append(msProgID).Append(""", New Single() {")
        oCode.Append(String.Join(", ", asParams.ToArray)).AppendLine("})")
        oCode.AppendLine("    End Function")
        msWrapper = oCode.ToString
    End Sub

    ''' <summary>The text GenerateWrapper wrote ("" before).</summary>
    Public Function GetWrapper() As String
        Return msWrapper
    End Function

End Class
