' Acts as a COM-facing entry point for the reporting library. It starts or restarts the global
' goSecurity object and forwards error-log setup, error-state queries, resets and filter
' registrations to VTBase80.modOTError. It also relays vote line report requests to its host
' through an event. Every public method wraps its work in the same handler, which catches an
' exception only when FilterNativeException accepts it and then logs it with both managed and
' native stack text.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports System.Runtime.InteropServices


''' <summary>
''' The three GUIDs identify the class, its interface and its event interface; the third lets COM
''' clients handle GenerateVotingLineReportDB.
''' </summary>
<ComClass("9C749830-FEDB-4960-9CAA-6A6238B77C07", "C25B8875-CF7E-4872-B426-6588222CD306", "88686756-A0F7-4D72-B271-404A44E3E876")> _
Public Class CReportingEngineLib

    ''' <summary>
    ''' A handler receives exactly the arguments passed to GenerateVoteLineReportDB.
    ''' </summary>
    Public Event GenerateVotingLineReportDB(ByVal sSymbol As String, ByVal nReportType As enuReportTypes, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)


    Public Sub Initialize()
        Const sPROC_NAME As String = "Initialize"
        Dim sNativeStack As String = String.Empty


        Try
            ' Unlike ReInitialize, this does not check goSecurity for Nothing before calling it.
            goSecurity.Initialize()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            ' Err.Number and Err.Description are set from the caught exception when the Catch
            ' block is entered. The log text joins the managed stack trace with the contents of
            ' sNativeStack.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub


    Public Sub ReInitialize()
        Const sPROC_NAME As String = "ReInitialize"
        Dim sNativeStack As String = String.Empty


        Try
            ' Does nothing when goSecurity is Nothing, so calling it before Initialize has no
            ' effect.
            If Not (goSecurity Is Nothing) Then
                goSecurity.Initialize()
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub


    '--------------------------------------------------------------------------------
    ' Procedure:            InitError
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Const sPROC_NAME As String = "InitError"
        Dim sNativeStack As String = String.Empty


        Try
            ' Passes the log path and file name straight to modOTError; a failure there goes
            ' through the same filter and LogError path.
            VTBase80.modOTError.InitError(sPath, sLogFileName)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub


    '--------------------------------------------------------------------------------
    ' Procedure:            ErrorOccurred
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 07/10/06  Initial Code
    '--------------------------------------------------------------------------------
    Public Function ErrorOccurred() As Boolean
        Const sPROC_NAME As String = "ErrorOccurred"
        Dim sNativeStack As String = String.Empty


        Try
            ' If reading the flag throws and the filter accepts the exception, the function
            ' returns its default False.
            ErrorOccurred = VTBase80.modOTError.ErrorOccurred
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function


    '--------------------------------------------------------------------------------
    ' Procedure:            ResetError
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 07/10/06  Initial Code
    '--------------------------------------------------------------------------------
    Public Sub ResetError()
        Const sPROC_NAME As String = "ResetError"
        Dim sNativeStack As String = String.Empty


        Try
            VTBase80.modOTError.ResetError()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub


    '--------------------------------------------------------------------------------
    ' Procedure:            TestErrorHandling
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/04/06  Initial Code
    '--------------------------------------------------------------------------------
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Const sPROC_NAME As String = "TestErrorHandling"
        Dim sNativeStack As String = String.Empty


        Try
            ' IIf picks error number -1 when bErrorHasBeenSolved is True and -2 otherwise; with
            ' Option Strict Off, its Object result converts to Integer. The raised error becomes
            ' an exception, so LogError below records -1 or -2 when the filter accepts it.
            Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CReportingEngineLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub


    '--------------------------------------------------------------------------------
    ' Procedure:            AddFilterException
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        Const sPROC_NAME As String = "AddFilterException"
        Dim sNativeStack As String = String.Empty


        Try
            ' Registers only the exception type name with modOTError.
            VTBase80.modOTError.AddFilterException(sExceptionTypeName)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

    '--------------------------------------------------------------------------------
    ' Procedure:            AddFilterException
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Const sPROC_NAME As String = "AddFilterException"
        Dim sNativeStack As String = String.Empty


        Try
            ' Same as the one-argument overload, but it also hands nErrorNr to modOTError.
            VTBase80.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub


    Public Sub GenerateVoteLineReportDB(ByVal sSymbol As String, ByVal nReportType As enuReportTypes, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Const sPROC_NAME As String = "GenerateVoteLineReportDB"
        Dim sNativeStack As String = String.Empty


        Try
            ' Handlers run synchronously before RaiseEvent returns, so any exception they throw
            ' arrives at this Catch. With no handler attached, nothing happens.
            RaiseEvent GenerateVotingLineReportDB(sSymbol, nReportType, nPeriodicity, nCompression)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub


End Class
