Imports System.Reflection
Imports System.Runtime.Serialization

''' <summary>
''' Lets BinaryFormatter read data written by another build of the program: a type is looked up by
''' its full name among the loaded assemblies, whatever the version recorded in the data.
''' </summary>
Public Class CDeserializationBinder
    Inherits SerializationBinder

    Public Overrides Function BindToType(ByVal sAssemblyName As String, ByVal sTypeName As String) As Type
        Dim oType As Type
        Dim sShortName As String = New AssemblyName(sAssemblyName).Name

        For Each oAssembly As Assembly In AppDomain.CurrentDomain.GetAssemblies()
            If String.Compare(oAssembly.GetName().Name, sShortName, StringComparison.OrdinalIgnoreCase) = 0 Then
                oType = oAssembly.GetType(sTypeName)
                If Not (oType Is Nothing) Then Return oType
            End If
        Next
        Return Type.GetType(sTypeName & ", " & sAssemblyName)
    End Function
End Class
