Option Strict Off
Option Explicit On

Imports System.Reflection

''' <summary>
''' What the loader learns of a plug-in file: the types in it that derive from a base type. It reads
''' the assembly's own metadata (.NET reflection), which plays the part of the type library reader
''' (TLI.TLIApplication) of the COM plug-ins.
''' </summary>
Public Module modTypeLibUtils

    Private Const TLI_PROGID As String = "TLI.TLIApplication"

    ''' <summary>
    ''' The object of a class by its ProgID, or Nothing when none can be created. The type library
    ''' reader is always there: it is the reflection this module reads plug-ins with.
    ''' </summary>
    Public Function SafeGetObject(ByVal sPathName As String, ByVal sClass As String) As Object
        If StrComp(sClass, TLI_PROGID, CompareMethod.Text) = 0 Then Return GetType(modTypeLibUtils).Assembly
        Try
            If Len(sPathName) > 0 Then Return GetObject(sPathName, sClass)
            Return CreateObject(sClass)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The full names of the public, creatable classes in the assembly sPath that derive from
    ''' oBaseType. False when the file is no assembly this program can read (a missing file, an
    ''' older or foreign format, or types that need assemblies it doesn't have).
    ''' </summary>
    Public Function GetObjectsByBaseTypeNET(ByVal sPath As String, ByVal oBaseType As Type, ByRef asNames() As String, ByRef nCount As Short) As Boolean
        Dim colNames As New List(Of String)
        Dim aoTypes() As Type

        asNames = New String() {}
        nCount = 0
        Try
            aoTypes = Assembly.LoadFrom(sPath).GetTypes()
        Catch ex As ReflectionTypeLoadException
            VTBase80.modOTError.Log("GetObjectsByBaseTypeNET: " & sPath & ": " & ex.LoaderExceptions(0).Message)
            Return False
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is BadImageFormatException OrElse TypeOf ex Is TypeLoadException
            VTBase80.modOTError.Log("GetObjectsByBaseTypeNET: " & sPath & ": " & ex.Message)
            Return False
        End Try

        For Each oType As Type In aoTypes
            If oType.IsClass AndAlso oType.IsPublic AndAlso Not oType.IsAbstract AndAlso oBaseType.IsAssignableFrom(oType) _
               AndAlso oType.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                colNames.Add(oType.FullName)
            End If
        Next
        colNames.Sort(StringComparer.Ordinal)
        asNames = colNames.ToArray()
        nCount = CShort(asNames.Length)
        Return True
    End Function

End Module
