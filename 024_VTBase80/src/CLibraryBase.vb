''' <summary>
''' The library object of a plug-in file: the loader creates the first one it finds in a file,
''' tells it the program's folder and log file, and hands it to that file's plottables.
''' </summary>
Public MustInherit Class CLibraryBase

    Private msAppPath As String

    ''' <summary>
    ''' The name shown when the library fails its licence check.
    ''' </summary>
    Public MustOverride ReadOnly Property Name() As String

    Public Property AppPath() As String
        Get
            Return msAppPath
        End Get
        Set(ByVal Value As String)
            msAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' The library logs its errors to the program's log file.
    ''' </summary>
    Public Overridable Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
    End Sub

End Class
