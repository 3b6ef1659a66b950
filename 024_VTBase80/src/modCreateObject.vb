' CreateObject asks FindProgIdType for a class and builds it with Activator. FindProgIdType
' searches the assemblies already in the AppDomain first and only on a miss loads every .dll and
' .exe in the base folder. FindIn matches either the ProgId attribute or the full type name,
' ignoring case, and returns the first fit in enumeration order. When nothing fits, the call falls
' back to the Visual Basic runtime's CreateObject.
Namespace Global
    ''' <summary>
    ''' There is no COM registry here: CreateObject("Library.Class") finds the program's own class whose
    ''' ProgId attribute or full name fits, among the loaded assemblies and those in the program's folder.
    ''' Declared in the global namespace so that it serves every part's CreateObject calls.
    ''' </summary>
    Public Module modCreateObject
        Public Function CreateObject(ByVal ProgId As String, Optional ByVal ServerName As String = "") As Object
            Dim oType As Type = FindProgIdType(ProgId)
            ' ServerName is used only on this fallback path; a class found by reflection ignores
            ' it.
            If oType Is Nothing Then Return Interaction.CreateObject(ProgId, ServerName)
            ' This needs a public parameterless constructor, or CreateInstance throws.
            Return Activator.CreateInstance(oType)
        End Function

        Public Function FindProgIdType(ByVal sProgId As String) As Type
            Dim oType As Type = FindIn(AppDomain.CurrentDomain.GetAssemblies(), sProgId)
            If oType IsNot Nothing Then Return oType
            Dim oLoaded As New List(Of Reflection.Assembly)
            ' Every call that misses the loaded assemblies scans the folder again. Files that are
            ' not .NET assemblies raise BadImageFormatException and are skipped, but any other
            ' load error propagates to the caller.
            For Each sFile As String In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
                If sFile.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) OrElse sFile.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
                    Try
                        oLoaded.Add(Reflection.Assembly.LoadFrom(sFile))
                    Catch ex As BadImageFormatException
                    End Try
                End If
            Next
            Return FindIn(oLoaded, sProgId)
        End Function

        Private Function FindIn(ByVal oAssemblies As IEnumerable(Of Reflection.Assembly), ByVal sProgId As String) As Type
            For Each oAssembly As Reflection.Assembly In oAssemblies
                Dim aoTypes() As Type
                Try
                    aoTypes = oAssembly.GetTypes()
                Catch ex As Reflection.ReflectionTypeLoadException
                    ' Types keeps the classes that did load and holds Nothing for those that
                    ' failed, so one bad type does not hide the rest.
                    aoTypes = ex.Types
                End Try
                For Each oType As Type In aoTypes
                    ' Skips the Nothing entries from a partial load, and anything Activator could
                    ' not instantiate.
                    If oType Is Nothing OrElse Not oType.IsClass OrElse oType.IsAbstract Then Continue For
                    Dim oProgId = CType(Attribute.GetCustomAttribute(oType, GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute)
                    If (oProgId IsNot Nothing AndAlso String.Equals(oProgId.Value, sProgId, StringComparison.OrdinalIgnoreCase)) OrElse String.Equals(oType.FullName, sProgId, StringComparison.OrdinalIgnoreCase) Then Return oType
                Next
            Next
            Return Nothing
        End Function
    End Module
End Namespace
