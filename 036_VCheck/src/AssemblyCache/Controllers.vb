Imports System.Runtime.InteropServices

Namespace AssemblyCache
    Public Class Controllers
        ''' <summary>
        ''' Returns an HRESULT: zero means ppAsmCache holds a usable enumerator. Fusion.dll's
        ''' CreateAssemblyEnum is Windows-only, so the enumerator reads the cache folders itself.
        ''' </summary>
        Public Shared Function GetEnumerator(ByRef ppAsmCache As IAssemblyEnum, ByVal pAppCtx As IntPtr, ByVal pName As IntPtr, ByVal dwFlags As CacheFlags, ByVal pvReserved As IntPtr) As Integer
            ppAsmCache = New CAssemblyEnum(dwFlags)
            Return 0
        End Function
    End Class
End Namespace
