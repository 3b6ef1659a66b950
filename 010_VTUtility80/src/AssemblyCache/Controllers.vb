Imports System.Runtime.InteropServices

Namespace AssemblyCache
''' <summary>
''' Holds Fusion.dll declarations; GetEnumerator binds to CreateAssemblyEnum, whose Integer result
''' is an HRESULT where zero means success.
''' </summary>
Public Class Controllers
    ''' <summary>
    ''' Create an IAssemblyEnum object which can be used to enumerate over all the assemblies.
    ''' </summary>
    <DllImport("Fusion.dll", EntryPoint:="CreateAssemblyEnum", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function GetEnumerator(ByRef ppAsmCache As IAssemblyEnum, ByVal pAppCtx As IntPtr, ByVal pName As IntPtr, ByVal dwFlags As CacheFlags, _
                                         ByVal pvReserved As IntPtr) As Integer
    End Function 'CreateAssemblyEnum
End Class
End Namespace
