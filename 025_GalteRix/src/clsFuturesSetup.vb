' Prepares the futures installer and exposes the two values that preparation produces. Setup must
' run first: it records the local free space as InstallData, builds the base command line, and
' hands that line to a side-by-side installer object. Until Setup runs, InstallData is zero and
' CommandLine returns an empty base. Each read of CommandLine rechecks the current module
' authorization rather than caching it.
Option Explicit On

Friend Class clsFuturesSetup
	
	Private msSetupCommandLine As String
	Private mnSetupData As Long
	
	Public ReadOnly Property CommandLine() As String
		Get
            ' Each branch is taken by its authorization pair. With both modules or neither, the
            ' line is returned unchanged. With only one module, a second line is added carrying
            ' that module's marker.
            If goSecurity.AuthorizedFuturesFullModule And goSecurity.AuthorizedFuturesHistoryModule Then
                CommandLine = msSetupCommandLine
            ElseIf goSecurity.AuthorizedFuturesFullModule Then
                CommandLine = msSetupCommandLine & vbCrLf & vbFullOnly
            ElseIf goSecurity.AuthorizedFuturesHistoryModule Then
                CommandLine = msSetupCommandLine & vbCrLf & vbHistoryOnly
            Else
                CommandLine = msSetupCommandLine
            End If
		End Get
	End Property
	
	'********************************************************************************
	'*   Data required to download and install Value Trend Systems
	'********************************************************************************
	Public ReadOnly Property InstallData() As Long
		Get
			InstallData = mnSetupData
		End Get
	End Property
	
	'*********************************************************************************
	'*   Setup to download/install Value Trend Systems.
	'********************************************************************************
	Public Function Setup() As Data.clsInstallerSidebySide
		mnSetupData = goSecurity.LocalFreeSpace()
        ' The source path is quoted so that spaces inside it survive as one argument. The
        ' installer receives this base line, never the suffixed form that CommandLine builds.
        msSetupCommandLine = String.Format("/auto {0}""{1}""", VTBase80.vbInstallParam, modFiles.FullFuturesUpdateSource(True))
        Setup = New Data.clsInstallerSidebySide(msSetupCommandLine, goSecurity.AuthorizedFuturesFullModule, goSecurity.AuthorizedFuturesModule)
	End Function
	
	
	
	Public Sub New()
		
	End Sub
End Class
