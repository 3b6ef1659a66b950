' Exposes the error-state routines of modOTError to COM clients through one class, with each
' public member forwarding a single call. Every member wraps that call in a Try whose Catch runs
' only when FilterNativeException returns True. The logged text joins the managed stack trace with
' the native info string that was handed to that filter.
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80

''' <summary>
''' The two GUIDs are the class and interface IDs that COM clients bind to, so changing them breaks
''' existing registrations.
''' </summary>
<ComClass("25ECED01-6A4A-4C29-BB04-3E23858F9AFA", "1700091A-1853-4AD5-BF7F-909AC47025F7")> _
Public Class COTGraphsLib

    Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)

        Const sPROC As String = "InitError"

        ' Passed to FilterNativeException in the Catch filter and then appended to the logged
        ' stack text; it starts empty on each call.
        Dim sNativeExceptionInfoAndStack As String = String.Empty
            
        Try

            Call modOTError.InitError(sPath, sLogFileName)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfoAndStack)
            ' If the filter returns False, the exception is not caught here and propagates to the
            ' caller.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfoAndStack, False)
        End Try

    End Sub

    Function ErrorOccurred() As Boolean

        Const sPROC As String = "InitError"

        Dim sNativeExceptionInfoAndStack As String = String.Empty
            
        Dim bErrorOccurred As Boolean
            
        Try

            bErrorOccurred = modOTError.ErrorOccurred()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfoAndStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfoAndStack, False)
        End Try

        ' When an exception was caught and logged, bErrorOccurred keeps its default of False, so a
        ' failed check reports no error.
        ErrorOccurred = bErrorOccurred

    End Function

    Sub ResetError()

        Const sPROC As String = "InitError"

        Dim sNativeExceptionInfoAndStack As String = String.Empty
            
        Try

            Call modOTError.ResetError()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfoAndStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfoAndStack, False)
        End Try

    End Sub

    Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Const sPROC As String = "TestErrorHandling"

        Dim sNativeExceptionInfoAndStack As String = String.Empty
            
        Try

            ' Raises error number -1 when bErrorHasBeenSolved is True and -2 otherwise, giving the
            ' logging path a known error number.
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "COTGraphsLib.TestErrorHandling", "Testing error handling")

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfoAndStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfoAndStack, False)
        End Try

    End Sub

End Class
