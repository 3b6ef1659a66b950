' Lists the assemblies of the global assembly cache, in the shape of Fusion's IAssemblyEnum, by
' reading the cache folders on disk. On the first GetNextAssembly call, and only when the GAC flag
' is set, it collects each .dll and .exe path two folders below each cache folder. Each later call
' returns one parsed AssemblyName and moves a cursor through that list; Reset rewinds the cursor
' and Clone copies it.
Imports System.IO
Imports System.Reflection

Namespace AssemblyCache
    ''' <summary>
    ''' Which caches CreateAssemblyEnum walks (Fusion's ASM_CACHE_FLAGS).
    ''' </summary>
    <Flags()> Public Enum CacheFlags
        ZAP = &H1
        GAC = &H2
        DOWNLOAD = &H4
    End Enum

    ''' <summary>
    ''' Fusion's assembly enumerator: GetNextAssembly returns 0 and the next name, or 1 (S_FALSE)
    ''' with Nothing once every assembly has been given.
    ''' </summary>
    Public Interface IAssemblyEnum
        Function GetNextAssembly(ByVal pvReserved As IntPtr, ByRef ppName As AssemblyName, ByVal dwFlags As Integer) As Integer
        Function Reset() As Integer
        Function Clone(ByRef ppEnum As IAssemblyEnum) As Integer
    End Interface

    ''' <summary>
    ''' Walks the global assembly cache folders (Mono's lib/mono/gac, or the Windows GAC_* folders)
    ''' and reads each assembly's name from its metadata. Only the GAC has assemblies here; the
    ''' native image and download caches give none.
    ''' </summary>
    Friend Class CAssemblyEnum
        Implements IAssemblyEnum

        Private ReadOnly mnFlags As CacheFlags
        Private masFiles As List(Of String)
        Private mnNext As Integer

        Public Sub New(ByVal nFlags As CacheFlags)
            mnFlags = nFlags
        End Sub

        Private Shared Function CacheFolders() As List(Of String)
            Dim asFolders As New List(Of String)
            Dim sRuntime As String = Path.GetDirectoryName(GetType(Object).Assembly.Location)
            Dim sWinDir As String = Environment.GetEnvironmentVariable("WINDIR")

            ' The core library sits in the runtime's folder, and that folder's parent plus gac is
            ' the Mono cache root; Fill skips this path where it does not exist.
            asFolders.Add(Path.Combine(Path.GetDirectoryName(sRuntime), "gac"))
            If Not String.IsNullOrEmpty(sWinDir) Then
                For Each sRoot As String In New String() {Path.Combine(sWinDir, "assembly"), Path.Combine(sWinDir, "Microsoft.NET\assembly")}
                    If Directory.Exists(sRoot) Then
                        ' The GAC* pattern picks GAC, GAC_32, GAC_64 and GAC_MSIL and leaves the
                        ' other folders of these roots out.
                        asFolders.AddRange(Directory.GetDirectories(sRoot, "GAC*"))
                    End If
                Next
            End If
            Return asFolders
        End Function

        Private Sub Fill()
            masFiles = New List(Of String)
            ' The list is left empty rather than Nothing, so the lazy check in GetNextAssembly
            ' does not rescan on every call.
            If (mnFlags And CacheFlags.GAC) = 0 Then Exit Sub
            For Each sFolder As String In CacheFolders()
                If Directory.Exists(sFolder) Then
                    ' gac\Name\Version_Culture_Token\Name.dll
                    For Each sNameDir As String In Directory.GetDirectories(sFolder)
                        For Each sVersionDir As String In Directory.GetDirectories(sNameDir)
                            For Each sFile As String In Directory.GetFiles(sVersionDir)
                                If sFile.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) OrElse sFile.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
                                    masFiles.Add(sFile)
                                End If
                            Next
                        Next
                    Next
                End If
            Next
        End Sub

        Public Function GetNextAssembly(ByVal pvReserved As IntPtr, ByRef ppName As AssemblyName, ByVal dwFlags As Integer) As Integer Implements IAssemblyEnum.GetNextAssembly
            ' The folders are scanned on the first call only; after that the list is reused, also
            ' after Reset.
            If masFiles Is Nothing Then Fill()
            Do While mnNext < masFiles.Count
                ' The cursor moves before the file is read, so a file that is not an assembly is
                ' passed over once and never retried.
                mnNext += 1
                Try
                    ppName = AssemblyName.GetAssemblyName(masFiles(mnNext - 1))
                    Return 0
                Catch ex As BadImageFormatException
                    ' not an assembly: skipped
                End Try
            Loop
            ppName = Nothing
            Return 1
        End Function

        Public Function Reset() As Integer Implements IAssemblyEnum.Reset
            mnNext = 0
            Return 0
        End Function

        Public Function Clone(ByRef ppEnum As IAssemblyEnum) As Integer Implements IAssemblyEnum.Clone
            Dim oCopy As New CAssemblyEnum(mnFlags)
            ' The clone shares the list itself and copies only the position, so the two walk the
            ' same files independently; if nothing is filled yet, each fills its own list on first
            ' use.
            oCopy.masFiles = masFiles
            oCopy.mnNext = mnNext
            ppEnum = oCopy
            Return 0
        End Function
    End Class
End Namespace
