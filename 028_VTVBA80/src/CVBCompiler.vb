Option Strict On

Imports System.Reflection
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic

''' <summary>
''' Compiles one project of parsed scripts into a numbered DLL (with the Roslyn VB compiler, which
''' works under Mono), loads it, and hands out its script functions. CIDE keeps one compiler a
''' project, keyed by NameSpaceName, the root namespace of the project's DLL.
''' </summary>
Public Class CVBCompiler

    Private ReadOnly msNameSpaceName As String
    Private ReadOnly mnCompileType As enuVBACompileProject
    Private moAssembly As Reflection.Assembly
    Private msDLLPath As String = ""
    Private msCompileErrorString As String = ""

    Public Sub New(ByVal sNameSpace As String, ByVal nCompileType As enuVBACompileProject)
        msNameSpaceName = SafeNameSpaceName(sNameSpace)
        mnCompileType = nCompileType
    End Sub

    ''' <summary>
    ''' The namespace (and compiler key) for a project root; the same rule as CIDE.ScriptNameFix,
    ''' which CIDE uses to find the Global compiler.
    ''' </summary>
    Public Shared Function SafeNameSpaceName(ByVal sNameSpace As String) As String
        Return CIDE.ScriptNameFix(sNameSpace)
    End Function

    Public ReadOnly Property NameSpaceName() As String
        Get
            Return msNameSpaceName
        End Get
    End Property

    Public ReadOnly Property CompileType() As enuVBACompileProject
        Get
            Return mnCompileType
        End Get
    End Property

    ''' <summary>The DLL loaded last ("" before any).</summary>
    Public ReadOnly Property DLLPath() As String
        Get
            Return msDLLPath
        End Get
    End Property

    ''' <summary>True once a build of the project is loaded.</summary>
    Public Function Compiled() As Boolean
        Return moAssembly IsNot Nothing
    End Function

    ''' <summary>The errors of the last build that failed ("" after one that succeeded).</summary>
    Public Function CompileErrorString() As String
        Return msCompileErrorString
    End Function

    ''' <summary>
    ''' Loads an earlier build; False when it is missing or can't be loaded.
    ''' </summary>
    Public Function LoadAssembly(ByVal sDLLPath As String) As Boolean
        If sDLLPath Is Nothing OrElse Not IO.File.Exists(sDLLPath) Then Return False
        Try
            moAssembly = Reflection.Assembly.LoadFrom(sDLLPath)
            msDLLPath = sDLLPath
            Return True
        Catch ex As Exception
            Log("Failed to load " & sDLLPath & ": " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True for the loaded DLL and its PDB (the files of the build in use).
    ''' </summary>
    Public Function DLLInUse(ByVal sPath As String) As Boolean
        If msDLLPath.Length = 0 Then Return False
        Return String.Equals(IO.Path.ChangeExtension(IO.Path.GetFullPath(sPath), Nothing), IO.Path.ChangeExtension(IO.Path.GetFullPath(msDLLPath), Nothing), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Builds the parsed scripts into sAssemblyPath (with its PDB), referencing the DLLs named in
    ''' sLinkedAssemblyNames (found in asLocalPaths, the framework's folder or beside the program's
    ''' loaded assemblies) and importing sNewNamespaces. Errors come back in sErrorMessage, one line
    ''' each, "FileName: x; Line: n; description", the line being the script's own (colLineTable maps
    ''' the parsed file's lines). On success the build is loaded when bLoad.
    ''' </summary>
    Public Function Compile(ByVal bLoad As Boolean, ByVal asParsedPaths() As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, _
                            ByVal sLinkedAssemblyNames As String, ByVal sNewNamespaces As String, ByVal asLocalPaths() As String, _
                            ByVal sAssemblyPath As String, ByRef sCompileOutput As String, ByRef sErrorMessage As String, _
                            ByVal colLineTable As Dictionary(Of String, SortedList(Of Integer, Integer))) As Boolean
        Dim colTrees As New List(Of SyntaxTree)
        Dim colReferences As New List(Of MetadataReference)
        Dim sbErrors As New System.Text.StringBuilder
        Dim sbOutput As New System.Text.StringBuilder

        sErrorMessage = ""
        sCompileOutput = ""

        For Each sParsedPath As String In asParsedPaths
            colTrees.Add(VisualBasicSyntaxTree.ParseText(Microsoft.CodeAnalysis.Text.SourceText.From(CFile.Load(sParsedPath), System.Text.Encoding.UTF8), path:=IO.Path.GetFileName(sParsedPath)))
        Next

        colReferences.Add(MetadataReference.CreateFromFile(GetType(Object).Assembly.Location))
        For Each sName As String In sLinkedAssemblyNames.Split(","c)
            If sName.Trim.Length = 0 Then Continue For
            Dim sReference As String = FindReference(sName.Trim, asLocalPaths)
            If sReference Is Nothing Then
                sbErrors.Append(CIDE.sERRORFILENAME & CIDE.sERRORVALUESEP & " " & sName.Trim & CIDE.sERRORITEMSEP & " " & CIDE.sERRORLINE & CIDE.sERRORVALUESEP & " 0" & CIDE.sERRORITEMSEP & " " & TL("Referenced assembly not found.") & vbCrLf)
            Else
                colReferences.Add(MetadataReference.CreateFromFile(sReference))
            End If
        Next

        Dim colImports As New List(Of GlobalImport)
        For Each sNamespace As String In sNewNamespaces.Split(","c)
            If sNamespace.Trim.Length > 0 Then colImports.Add(GlobalImport.Parse(sNamespace.Trim))
        Next

        Dim oOptions As New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary, _
                rootNamespace:=msNameSpaceName, globalImports:=colImports, _
                optionStrict:=If(bStrict, OptionStrict.On, OptionStrict.Off), optionExplicit:=True, optionInfer:=True, _
                optimizationLevel:=If(bDebug, OptimizationLevel.Debug, OptimizationLevel.Release))
        Dim oCompilation As VisualBasicCompilation = VisualBasicCompilation.Create(IO.Path.GetFileNameWithoutExtension(sAssemblyPath), colTrees, colReferences, oOptions)

        Dim sPdbPath As String = IO.Path.ChangeExtension(sAssemblyPath, ".pdb")
        Dim oResult As Emit.EmitResult
        Using oDll As IO.FileStream = IO.File.Create(sAssemblyPath), oPdb As IO.FileStream = IO.File.Create(sPdbPath)
            oResult = oCompilation.Emit(oDll, oPdb, options:=New Emit.EmitOptions(debugInformationFormat:=Emit.DebugInformationFormat.PortablePdb))
        End Using

        For Each oDiagnostic As Diagnostic In oResult.Diagnostics
            sbOutput.Append(oDiagnostic.ToString).Append(vbCrLf)
            If oDiagnostic.Severity <> DiagnosticSeverity.Error Then Continue For
            Dim sFile As String = ""
            Dim nLine As Integer = 0
            If oDiagnostic.Location.IsInSource Then
                Dim oSpan As FileLinePositionSpan = oDiagnostic.Location.GetLineSpan
                sFile = oSpan.Path
                nLine = oSpan.StartLinePosition.Line + 1
                If colLineTable IsNot Nothing AndAlso colLineTable.ContainsKey(sFile) AndAlso colLineTable(sFile) IsNot Nothing AndAlso colLineTable(sFile).ContainsKey(nLine) Then
                    nLine = colLineTable(sFile)(nLine)
                End If
            End If
            sbErrors.Append(CIDE.sERRORFILENAME & CIDE.sERRORVALUESEP & " " & sFile & CIDE.sERRORITEMSEP & " " & CIDE.sERRORLINE & CIDE.sERRORVALUESEP & " " & nLine & CIDE.sERRORITEMSEP & " " & oDiagnostic.Id & ": " & oDiagnostic.GetMessage & vbCrLf)
        Next
        sCompileOutput = sbOutput.ToString

        If Not oResult.Success OrElse sbErrors.Length > 0 Then
            ' A failed build leaves nothing behind; the build in use stays loaded.
            IO.File.Delete(sAssemblyPath)
            IO.File.Delete(sPdbPath)
            sErrorMessage = sbErrors.ToString
            msCompileErrorString = sErrorMessage
            Return False
        End If

        msCompileErrorString = ""
        If bLoad Then Return LoadAssembly(sAssemblyPath)
        Return True
    End Function

    ''' <summary>
    ''' A delegate of type typeDelegate to the script function sMethodName of module sModuleName
    ''' whose parameter and return types are those given; Nothing when this build has none.
    ''' </summary>
    Public Function GetDelegateFromAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByVal atParamType() As Type, ByVal tReturnType As Type) As [Delegate]
        Dim tModule As Type = GetModule(sModuleName)
        If tModule Is Nothing Then Return Nothing
        Dim oMethod As MethodInfo = tModule.GetMethod(sMethodName, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.IgnoreCase, Nothing, atParamType, Nothing)
        If oMethod Is Nothing OrElse oMethod.ReturnType IsNot tReturnType Then Return Nothing
        Return [Delegate].CreateDelegate(typeDelegate, oMethod)
    End Function

    ''' <summary>
    ''' The parameter and return types of the script function sFuncName taking nNumArgs arguments.
    ''' bFoundMethod is True when the build has a function of that name at all.
    ''' </summary>
    Public Function MethodInfoFromAssembly(ByVal sModuleName As String, ByVal sFuncName As String, ByVal nNumArgs As Integer, ByRef aoArgTypes() As Type, ByRef oReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
        bFoundMethod = False
        Dim tModule As Type = GetModule(sModuleName)
        If tModule Is Nothing Then Return False
        For Each oMethod As MethodInfo In tModule.GetMethods(BindingFlags.Public Or BindingFlags.Static)
            If Not String.Equals(oMethod.Name, sFuncName, StringComparison.OrdinalIgnoreCase) Then Continue For
            bFoundMethod = True
            Dim aoParams() As ParameterInfo = oMethod.GetParameters
            Dim bParamArray As Boolean = aoParams.Length > 0 AndAlso aoParams(aoParams.Length - 1).IsDefined(GetType(ParamArrayAttribute), False)
            If aoParams.Length = nNumArgs OrElse (bParamArray AndAlso nNumArgs >= aoParams.Length - 1) Then
                ReDim aoArgTypes(nNumArgs - 1)
                For nArg As Integer = 0 To nNumArgs - 1
                    If bParamArray AndAlso nArg >= aoParams.Length - 1 Then
                        aoArgTypes(nArg) = aoParams(aoParams.Length - 1).ParameterType.GetElementType
                    Else
                        aoArgTypes(nArg) = aoParams(nArg).ParameterType
                    End If
                Next
                oReturnType = oMethod.ReturnType
                Return True
            End If
        Next
        Return False
    End Function

    Private Function GetModule(ByVal sModuleName As String) As Type
        If moAssembly Is Nothing Then Return Nothing
        Return moAssembly.GetType(msNameSpaceName & "." & sModuleName, False, True)
    End Function

    ''' <summary>
    ''' Where a referenced DLL is: in one of asLocalPaths, in the framework's folder, or beside the
    ''' loaded assembly of that file name (the program's own parts); case is ignored.
    ''' </summary>
    Private Shared Function FindReference(ByVal sName As String, ByVal asLocalPaths() As String) As String
        Dim colFolders As New List(Of String)
        If asLocalPaths IsNot Nothing Then colFolders.AddRange(asLocalPaths)
        colFolders.Add(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory())
        colFolders.Add(IO.Path.GetDirectoryName(GetType(Object).Assembly.Location))
        For Each sFolder As String In colFolders
            If sFolder Is Nothing OrElse Not IO.Directory.Exists(sFolder) Then Continue For
            For Each sFile As String In IO.Directory.GetFiles(sFolder, "*.dll")
                If String.Equals(IO.Path.GetFileName(sFile), sName, StringComparison.OrdinalIgnoreCase) Then Return sFile
            Next
        Next
        For Each oAssembly As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies
            If oAssembly.IsDynamic OrElse oAssembly.Location.Length = 0 Then Continue For
            If String.Equals(IO.Path.GetFileName(oAssembly.Location), sName, StringComparison.OrdinalIgnoreCase) Then Return oAssembly.Location
        Next
        Dim sBeside As String = IO.Path.Combine(AppPath(), sName)
        If IO.File.Exists(sBeside) Then Return sBeside
        Return Nothing
    End Function

End Class
