Imports System.Runtime.InteropServices

Namespace AssemblyCache
    Public Class Controllers
        ''' <summary>
        ''' Returns an HRESULT: zero means ppAsmCache holds a usable enumerator. Fusion.dll must be
        ''' loadable.
        ''' </summary>
        <DllImport("Fusion.dll", EntryPoint:="CreateAssemblyEnum", CharSet:=CharSet.Auto, SetLastError:=True)>
        Public Shared Function GetEnumerator(ByRef ppAsmCache As IAssemblyEnum, ByVal pAppCtx As IntPtr, ByVal pName As IntPtr, ByVal dwFlags As CacheFlags, ByVal pvReserved As IntPtr) As Integer
        End Function
    End Class
End Namespace
