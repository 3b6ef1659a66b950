Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The web service stand-in on a free 127.0.0.1 port, serving the files of a temp folder, and the
''' program started once from a copy of VelmeVik80.exe in a temp folder (its program folder) whose
''' web.ini points [WebService] URL at the stand-in.
''' </summary>
Public Class WebFixture
    Implements IDisposable

    Public ReadOnly AppDir As String
    Public ReadOnly ServiceDir As String
    Public ReadOnly Service As OTWebServiceServer.OTWebServiceStandIn
    Public Main As Form
    Private ReadOnly moProgram As Assembly

    Public Sub New()
        AppDir = IO.Path.Combine(IO.Path.GetTempPath(), "VTWeb80.Tests." & Guid.NewGuid.ToString("N"))
        ServiceDir = IO.Path.Combine(AppDir, "Service")
        IO.Directory.CreateDirectory(ServiceDir)
        IO.File.WriteAllLines(IO.Path.Combine(ServiceDir, "messages.txt"), {
            "# custnum,type,status,subject",
            "1234,2,new,Your subscription renews",
            "1234,2,new,New data subscription",
            "1234,2,read,Old news",
            "1234,3,new,Maintenance on Sunday",
            "1234,4,new,Webinar",
            "1234,1,new,Offer of the week",
            "9999,3,new,Another customer's message"})
        IO.File.WriteAllLines(IO.Path.Combine(ServiceDir, "corrections.txt"), {
            "# posted,country,exchange,symboltype,symbol,periodicity,compression",
            "2024-03-01T10:00:00,US,NASDAQ,1,MSFT,2,1",
            "2024-03-05T16:30:00,US,NYSE,1,IBM,2,1"})
        Service = New OTWebServiceServer.OTWebServiceStandIn(ServiceDir)
        SetServiceUrl(Service.Url)

        ' The launcher's part is loaded first, so that CreateObject finds CVTLaunch among the loaded parts.
        Dim tLauncher As Type = GetType(VTVelmeVikDLL80.CVTLaunch)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VelmeVik80.exe"), IO.Path.Combine(AppDir, "VelmeVik80.exe"))
        moProgram = Assembly.LoadFrom(IO.Path.Combine(AppDir, "VelmeVik80.exe"))
        Dim oCreated As New ManualResetEvent(False)
        Dim oThread As New Thread(Sub()
                                      Main = CType(Activator.CreateInstance(moProgram.GetType("VelmeVik80.mdiMain")), Form)
                                      oCreated.Set()
                                      Application.Run(Main)
                                  End Sub)
        oThread.SetApartmentState(ApartmentState.STA)
        oThread.IsBackground = True
        oThread.Start()
        oCreated.WaitOne()

        Dim dEnd As Date = Now.AddSeconds(60)
        Do
            Dim bInitialized, bExiting As Boolean
            If Core IsNot Nothing Then Core.VTStatus(bInitialized, bExiting)
            If bInitialized Then Exit Do
            If Now > dEnd Then Throw New TimeoutException("The program did not start.")
            ' Another program on this machine may hold the remote control port: its message
            ' box is answered, and the program goes on without the channel.
            If Main.IsHandleCreated Then Main.BeginInvoke(New Action(Sub() AnswerOpenDialogs(New List(Of String), {}, 0)))
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' The address of the web service in the program's web settings (web.ini [WebService] URL).
    ''' </summary>
    Public Sub SetServiceUrl(ByVal sUrl As String)
        IO.File.WriteAllText(IO.Path.Combine(AppDir, "web.ini"), "[WebService]" & vbCrLf & "URL=" & sUrl & vbCrLf)
    End Sub

    Public ReadOnly Property Core() As IVTMDIMain
        Get
            Return CType(moProgram.GetType("VelmeVik80.modMain").GetField("goConverted").GetValue(Nothing), IVTMDIMain)
        End Get
    End Property

    Public ReadOnly Property Globals() As VTUtility80.CGlobals
        Get
            Return CType(Core.GetgoGlobals, VTUtility80.CGlobals)
        End Get
    End Property

    Public ReadOnly Property LogText() As String
        Get
            Return IO.File.ReadAllText(IO.Path.Combine(AppDir, "VelmeVik.Log"))
        End Get
    End Property

    ''' <summary>
    ''' Runs on the program's window thread; fails after 30 s if that thread is blocked.
    ''' </summary>
    Public Function UI(Of T)(ByVal fnWork As Func(Of T)) As T
        Dim oResult As IAsyncResult = Main.BeginInvoke(fnWork)
        If Not oResult.AsyncWaitHandle.WaitOne(30000) Then Throw New TimeoutException("The program's window thread is blocked.")
        Return CType(Main.EndInvoke(oResult), T)
    End Function

    Public Sub UI(ByVal oWork As Action)
        UI(Function()
               oWork()
               Return True
           End Function)
    End Sub

    ''' <summary>
    ''' Runs oWork on the program's window thread and answers its dialogs as a user would: an input
    ''' box gets the next of asInputs and OK, a message box OK. Returns the message boxes' texts.
    ''' </summary>
    Public Function AnswerDialogs(ByVal oWork As Action, ByVal ParamArray asInputs() As String) As List(Of String)
        Dim asMessages As New List(Of String)
        Dim nInput As Integer
        Dim oResult As IAsyncResult = Main.BeginInvoke(oWork)
        Dim dEnd As Date = Now.AddSeconds(60)
        Do Until oResult.IsCompleted
            If Now > dEnd Then Throw New TimeoutException("A dialog was not answered.")
            nInput = UI(Function() AnswerOpenDialogs(asMessages, asInputs, nInput))
            Thread.Sleep(100)
        Loop
        Main.EndInvoke(oResult)
        Return asMessages
    End Function

    Private Function AnswerOpenDialogs(ByVal asMessages As List(Of String), ByVal asInputs() As String, ByVal nInput As Integer) As Integer
        For Each oBox As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.Visible).ToList()
            Dim oText As TextBox = oBox.Controls.OfType(Of TextBox).FirstOrDefault()
            If oText IsNot Nothing Then
                oText.Text = asInputs(nInput)
                nInput += 1
            Else
                ' Mono's message box draws its text, kept in msgbox_text.
                asMessages.Add(CStr(oBox.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(oBox)))
            End If
            oBox.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
        Next
        Return nInput
    End Function

    ''' <summary>
    ''' A menu item of the main window (a Friend WithEvents field of mdiMain).
    ''' </summary>
    Public Function MenuItem(ByVal sName As String) As ToolStripMenuItem
        Return CType(Main.GetType().GetProperty(sName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(Main), ToolStripMenuItem)
    End Function

    Public Function ProfilePath(ByVal sName As String) As String
        Return IO.Path.Combine(IO.Path.Combine(AppDir, "PROFILES"), sName & ".vtp")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Service.Dispose()
        Try
            IO.Directory.Delete(AppDir, True)
        Catch ex As IO.IOException
        End Try
    End Sub
End Class

<CollectionDefinition("Web")>
Public Class WebCollection
    Implements ICollectionFixture(Of WebFixture)
End Class
