' One test at a time: Mono's runtime has been seen to crash loading these parts on parallel test threads.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh folder under the temp folder for one test's files.
''' </summary>
Friend Module TestDir
    Friend Function NewTempDir() As String
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "VTUtility80.Tests", Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Return sDir
    End Function
End Module
