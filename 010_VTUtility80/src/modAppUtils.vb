Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The program's folder, its name and versions, and file helpers.
''' </summary>
Public Module modAppUtils

    ''' <summary>
    ''' The folder the program runs from, without a trailing separator (VB6's App.Path): the one the
    ''' program set in gsAppPath at its start, else this process's folder.
    ''' </summary>
    Public Function AppPath() As String
        If Not String.IsNullOrEmpty(VCheck.modGlobals.gsAppPath) Then Return VCheck.modGlobals.gsAppPath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
    End Function

    Public Function FileExists(ByVal sPath As String) As Boolean
        Return File.Exists(sPath)
    End Function

    ''' <summary>
    ''' A name made safe as a file name: each character a file name cannot hold becomes "_".
    ''' </summary>
    Public Function FileNameFixup(ByVal sName As String) As String
        Dim sResult As String = sName
        For Each chInvalid As System.Char In Path.GetInvalidFileNameChars().Concat(New System.Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c})
            sResult = sResult.Replace(chInvalid, "_"c)
        Next
        Return sResult
    End Function

    ''' <summary>
    ''' Renames sOldFile to sNewFile (replacing it), trying up to nRetries times half a second
    ''' apart while the file is in use. True when it was renamed.
    ''' </summary>
    Public Function RenameFile(ByVal sOldFile As String, ByVal sNewFile As String, ByVal nRetries As Integer) As Boolean
        Dim nTry As Integer
        For nTry = 1 To Math.Max(1, nRetries)
            Try
                If File.Exists(sNewFile) Then File.Delete(sNewFile)
                File.Move(sOldFile, sNewFile)
                Return True
            Catch ex As IOException
                If nTry < nRetries Then Threading.Thread.Sleep(500)
            Catch ex As UnauthorizedAccessException
                If nTry < nRetries Then Threading.Thread.Sleep(500)
            End Try
        Next
        Return False
    End Function

    Public Sub ForceGC()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    ''' <summary>
    ''' The height a form of that border style adds above and below its client area: caption bar
    ''' and top and bottom frame.
    ''' </summary>
    Public Function GetCaptionHeight(ByVal nBorderStyle As FormBorderStyle) As Integer
        Select Case nBorderStyle
            Case FormBorderStyle.None
                Return 0
            Case FormBorderStyle.FixedToolWindow
                Return SystemInformation.ToolWindowCaptionHeight + 2 * SystemInformation.FixedFrameBorderSize.Height
            Case FormBorderStyle.SizableToolWindow
                Return SystemInformation.ToolWindowCaptionHeight + 2 * SystemInformation.FrameBorderSize.Height
            Case FormBorderStyle.Sizable
                Return SystemInformation.CaptionHeight + 2 * SystemInformation.FrameBorderSize.Height
            Case Else
                Return SystemInformation.CaptionHeight + 2 * SystemInformation.FixedFrameBorderSize.Height
        End Select
    End Function

    Private Function MainAssembly() As Assembly
        Dim oAssembly As Assembly = Assembly.GetEntryAssembly()
        If oAssembly Is Nothing Then oAssembly = GetType(modAppUtils).Assembly
        Return oAssembly
    End Function

    Public Function GetProductName() As String
        Dim oAttribute As AssemblyProductAttribute = CType(Attribute.GetCustomAttribute(MainAssembly(), GetType(AssemblyProductAttribute)), AssemblyProductAttribute)
        If oAttribute Is Nothing Then Return MainAssembly().GetName().Name
        Return oAttribute.Product
    End Function

    ''' <summary>
    ''' The program file's version (its file version, else its assembly version).
    ''' </summary>
    Public Function GetEXEVersion() As String
        Dim oAttribute As AssemblyFileVersionAttribute = CType(Attribute.GetCustomAttribute(MainAssembly(), GetType(AssemblyFileVersionAttribute)), AssemblyFileVersionAttribute)
        If oAttribute Is Nothing Then Return MainAssembly().GetName().Version.ToString
        Return oAttribute.Version
    End Function

    Public Function GetAssemblyVersion() As String
        Return MainAssembly().GetName().Version.ToString
    End Function

End Module
