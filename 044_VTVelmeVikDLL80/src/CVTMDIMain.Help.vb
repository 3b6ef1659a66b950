''' <summary>
''' The help documents and web pages of the Help menu open through the system's opener (the shell
''' on Windows, xdg-open elsewhere). Their addresses are the program's web settings (web.ini of the
''' program's folder, section [WebPages]): a web address, or a file of the program's folder.
''' </summary>
Partial Public Class CVTMDIMain

    Private Const WEB_INI As String = "web.ini"
    Private Const INI_SECT_WEB_PAGES As String = "WebPages"
    Private Const INI_ITEM_MESSAGE_CENTER As String = "MessageCenter"
    Private Const UNIX_OPENER As String = "xdg-open"

    ''' <summary>
    ''' The page web.ini [WebPages] names under sPage; the user is told when none is set.
    ''' </summary>
    Private Sub OpenWebPage(ByVal sPage As String)
        Dim sAddress As String = WebPage(sPage)
        If sAddress.Length = 0 Then
            Log("[Info] No address is set for the web page {0} (web.ini [{1}])", sPage, INI_SECT_WEB_PAGES)
            MsgBox(TL("No address is set for this page (%1 in [%2] of %3).", sPage, INI_SECT_WEB_PAGES, WEB_INI), MsgBoxStyle.Information)
            Exit Sub
        End If
        If Not sAddress.Contains("://") Then sAddress = IO.Path.Combine(msAppPath, sAddress)
        OpenDocument(sAddress)
    End Sub

    Private Function WebPage(ByVal sPage As String) As String
        Return CIni.LoadStringFromIni(IO.Path.Combine(msAppPath, WEB_INI), INI_SECT_WEB_PAGES, sPage, "").Trim
    End Function

    ''' <summary>
    ''' A web address or a document, handed to the system's opener.
    ''' </summary>
    Private Sub OpenDocument(ByVal sTarget As String)
        Dim bUnix As Boolean = Environment.OSVersion.Platform = PlatformID.Unix OrElse Environment.OSVersion.Platform = PlatformID.MacOSX
        ' A file of the program's folder may be written with Windows separators (AppPath & "\...").
        If bUnix AndAlso Not sTarget.Contains("://") Then sTarget = sTarget.Replace("\"c, IO.Path.DirectorySeparatorChar)
        Log("Opening {0}", sTarget)
        If bUnix Then
            Process.Start(UNIX_OPENER, """" & sTarget & """")
        Else
            Process.Start(sTarget)
        End If
    End Sub

    ''' <summary>
    ''' Once the main window shows: the new messages of the message center (023 CWebComm, at the
    ''' address of web.ini [WebPages] MessageCenter, with the customer's number) are told in a notice
    ''' beside the main window. Nothing is asked while no message center is set.
    ''' </summary>
    Private Sub CheckForNewMessages()
        Dim sMessageCenter As String = WebPage(INI_ITEM_MESSAGE_CENTER)
        If sMessageCenter.Length = 0 OrElse Security Is Nothing Then Exit Sub
        Using oWebComm As New VTWeb80.CWebComm
            oWebComm.CheckForNewMessages(Me, goGlobals.ConfigDatabasePath, sMessageCenter, Security.CustomerNumber)
        End Using
    End Sub

End Class
