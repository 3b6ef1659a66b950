Option Explicit On

Imports VTBase80.INIFile

Friend Class clsSetup


    Private mnSetupData As Long

    ''' <summary>
    ''' Data required to download and install Value Trend Systems
    ''' </summary>
    Public ReadOnly Property InstallData() As Long
        Get
            InstallData = mnSetupData
        End Get
    End Property

    ''' <summary>
    ''' Setup to download/install Value Trend Systems.
    ''' </summary>
    Public Function Setup() As Object
        ' InstallData holds the free space read here and stays 0 until Setup has run.
        mnSetupData = goSecurity.LocalFreeSpace()
        ' The path is quoted so spaces keep it one argument.
        Setup = New Data.clsInstallerSidebySide("""" & FullSetupSource(True) & """", False)
    End Function

	Public Sub New()
		
	End Sub
End Class
