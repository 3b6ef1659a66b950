' Abstract base for application exceptions that exposes a stored integer error code and offers a
' shared helper that follows InnerException links down to the deepest cause. Errors raised inside
' either member are logged through modOTError only when its filter accepts them. Otherwise they
' propagate to the caller.
Imports System.Runtime.InteropServices

Public MustInherit Class CExceptionBase
   Inherits System.ApplicationException

   Public Const ERROR_CODE_BASE As Integer = -2147211504

   Private mnErrorCode As Integer

   '***********************************************************
   Public ReadOnly Property ErrorCode As Integer
      Get
         Dim sExceptionInfo As String = String.Empty
         Try
            ErrorCode = mnErrorCode
         Catch e As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
         End Try
      End Get
   End Property


   '***********************************************************
   Public Shared Function GetInnerException(e As Exception) As Exception
      Dim sExceptionInfo As String = String.Empty
      Try
         ' Recursion stops at the first exception with no InnerException. For A wrapping B
         ' wrapping C, the calls return C.
         If e.InnerException Is Nothing Then
            GetInnerException = e
            Exit Function
         End If
         GetInnerException = GetInnerException(e.InnerException)
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sExceptionInfo)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
      End Try
   End Function
End Class
