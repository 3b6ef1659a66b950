''' <summary>
''' The machine's folders that CUtility gives the parts.
''' </summary>
Partial Public Class CUtility

    ''' <summary>
    ''' The folder of the data all users of the machine share (ProgramData on Windows). Under Mono
    ''' on Unix it is the first folder of $XDG_DATA_DIRS when that is set (the XDG rule for shared
    ''' data), else Mono's own (/usr/share).
    ''' </summary>
    Public Function GetDirectoryCommonApplicationData() As String
        Dim sFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Dim sXdgDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
            If Not String.IsNullOrEmpty(sXdgDirs) Then sFolder = sXdgDirs.Split(":"c)(0)
        End If
        Return sFolder
    End Function

End Class
