Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' Starts the program once for all tests, as its start command does (Application.Run of mdiMain on
''' its own thread), from a copy of VelmeVik80.exe in a temp folder: the program's folder, where
''' its log, settings (VelmeVik.otd) and PROFILES go, is that temp folder.
''' </summary>
Public Class ProgramFixture
    Implements IDisposable

    Public ReadOnly AppDir As String
    Public ReadOnly Program As Assembly
    Public Main As Form
    Private ReadOnly moThread As Thread

    Public Sub New()
        AppDir = IO.Path.Combine(IO.Path.GetTempPath(), "VelmeVik80.Tests." & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(AppDir)
        ' The machine's shared data folder (DALRIZA.INI, the data library's settings) is the temp folder too.
        Environment.SetEnvironmentVariable("XDG_DATA_DIRS", AppDir)
        ' The web service (data corrections when a profile opens) is on this machine, where none answers.
        IO.File.WriteAllText(IO.Path.Combine(AppDir, "web.ini"), "[WebService]" & vbCrLf & "URL=http://127.0.0.1:9/Service.asmx" & vbCrLf)
        ' A manual as installed in AppPath\Manuals, which Help > Manuals lists.
        IO.Directory.CreateDirectory(IO.Path.Combine(AppDir, "Manuals"))
        IO.File.WriteAllText(IO.Path.Combine(AppDir, "Manuals", "Guide.pdf"), "%PDF-1.4")
        ' A script as shipped in AppPath\VBA, which the script IDE builds at the program's start.
        IO.Directory.CreateDirectory(IO.Path.Combine(AppDir, "VBA", "Indicators"))
        IO.File.WriteAllText(IO.Path.Combine(AppDir, "VBA", "Indicators", "Range.txt"), "#Indicator" & vbCrLf & "Return High - Low")
        ' A symbol list as shipped in AppPath\Lists\US, which File > Import Symbols lists.
        IO.Directory.CreateDirectory(IO.Path.Combine(AppDir, "Lists", "US"))
        Dim oList As DAO.Database = VCheck.modGlobals.goDBEngine.CreateDatabase(IO.Path.Combine(AppDir, "Lists", "US", "Dow.vtp"), ";LANGID=0x0409;CP=1252;COUNTRY=0")
        oList.Execute("CREATE TABLE [FocusList] ([Symbol] TEXT(20), [Country] TEXT(5), [ExchangeName] TEXT(20), [Type] SHORT)")
        oList.Execute("INSERT INTO [FocusList] VALUES ('DD', 'US', 'NYSE', 1)")
        oList.Close()
        ' The pattern classifications shipped in AppPath\Database (a gap down's hits and average profit).
        IO.Directory.CreateDirectory(IO.Path.Combine(AppDir, "Database"))
        Dim oPatterns As DAO.Database = VCheck.modGlobals.goDBEngine.CreateDatabase(IO.Path.Combine(AppDir, "Database", "Assistants.otd"), ";LANGID=0x0409;CP=1252;COUNTRY=0")
        oPatterns.Execute("CREATE TABLE [Classifications] ([PatternName] TEXT(50), [PatternKey] TEXT(50), [Hits] LONG, [AvgProfit] SINGLE)")
        oPatterns.Execute("INSERT INTO [Classifications] VALUES ('Gap', '-_D_0_0', 12, 9)")
        oPatterns.Close()
        ' The launcher's part is loaded first, so that CreateObject finds CVTLaunch among the loaded parts.
        Dim tLauncher As Type = GetType(VTVelmeVikDLL80.CVTLaunch)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VelmeVik80.exe"), IO.Path.Combine(AppDir, "VelmeVik80.exe"))
        ' The plug-ins the voting engine loads at start, in the program's Dlls and Plugins folders,
        ' and the strategy template.
        For Each sFolder As String In {"Dlls", "Plugins", IO.Path.Combine("Strategies", "Template")}
            IO.Directory.CreateDirectory(IO.Path.Combine(AppDir, sFolder))
            For Each sFile As String In IO.Directory.GetFiles(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sFolder))
                IO.File.Copy(sFile, IO.Path.Combine(AppDir, sFolder, IO.Path.GetFileName(sFile)))
            Next
        Next
        Program = Assembly.LoadFrom(IO.Path.Combine(AppDir, "VelmeVik80.exe"))

        Dim oCreated As New ManualResetEvent(False)
        moThread = New Thread(Sub()
                                  Main = CType(Activator.CreateInstance(Program.GetType("VelmeVik80.mdiMain")), Form)
                                  oCreated.Set()
                                  Application.Run(Main)
                              End Sub)
        moThread.SetApartmentState(ApartmentState.STA)
        moThread.IsBackground = True
        moThread.Start()
        oCreated.WaitOne()

        Dim dEnd As Date = Now.AddSeconds(60)
        Do
            Dim bInitialized, bExiting As Boolean
            If Core IsNot Nothing Then Core.VTStatus(bInitialized, bExiting)
            If bInitialized Then Exit Do
            If Now > dEnd Then Throw New TimeoutException("The program did not start.")
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' The core the launcher joined to the main window (mdiMain's goConverted).
    ''' </summary>
    Public ReadOnly Property Core() As IVTMDIMain
        Get
            Return CType(Program.GetType("VelmeVik80.modMain").GetField("goConverted").GetValue(Nothing), IVTMDIMain)
        End Get
    End Property

    ''' <summary>
    ''' Runs on the program's window thread; a message box there would hang it, so it fails after 30 s.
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
    ''' A field of the main window (menu items are Friend or Public fields of mdiMain).
    ''' </summary>
    Public Function Field(Of T)(ByVal sName As String) As T
        Const FLAGS As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim tType As Type = Main.GetType()
        Do While tType IsNot Nothing
            ' A WithEvents field is a property over a hidden field.
            Dim oProperty As PropertyInfo = tType.GetProperty(sName, FLAGS Or BindingFlags.DeclaredOnly)
            If oProperty IsNot Nothing Then Return CType(oProperty.GetValue(Main), T)
            Dim oField As FieldInfo = tType.GetField(sName, FLAGS Or BindingFlags.DeclaredOnly)
            If oField IsNot Nothing Then Return CType(oField.GetValue(Main), T)
            tType = tType.BaseType
        Loop
        Throw New MissingMemberException(sName)
    End Function

    ''' <summary>
    ''' True once the program's message loop (its window thread) has ended, waiting up to nWait ms.
    ''' </summary>
    Public Function Ended(ByVal nWait As Integer) As Boolean
        Return moThread.Join(nWait)
    End Function

    Public Function ProfilePath(ByVal sName As String) As String
        Return IO.Path.Combine(IO.Path.Combine(AppDir, "PROFILES"), sName & ".vtp")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            IO.Directory.Delete(AppDir, True)
        Catch ex As IO.IOException
        End Try
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ProgramFixture)
End Class

''' <summary>
''' The program is started once; the tests run in name order, and the Exit test, which ends the
''' program, last.
''' </summary>
Public Class ExitLastOrderer
    Implements Xunit.Sdk.ITestCaseOrderer

    Public Function OrderTestCases(Of TTestCase As Xunit.Abstractions.ITestCase)(ByVal testCases As IEnumerable(Of TTestCase)) As IEnumerable(Of TTestCase) Implements Xunit.Sdk.ITestCaseOrderer.OrderTestCases
        Return testCases.OrderBy(Function(t) If(t.TestMethod.Method.Name.StartsWith("Exit"), 1, 0)).ThenBy(Function(t) t.TestMethod.Method.Name)
    End Function
End Class
