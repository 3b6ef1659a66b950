' Exposes the shared error-tracking module to COM clients. InitError stores the application path
' and settings file in globals and starts the module's log, ErrorOccurred and ResetError pass
' straight through to the module, and TestErrorHandling raises a simulated error to exercise
' logging. Every method wraps its work in a Try whose Catch is filtered by FilterNativeException,
' and logs what it catches along with the native information gathered.
Option Strict Off
Option Explicit On

Imports VTBase80.modOTError
Imports VTUtility80.modUtility
Imports VTBase80.modImportExcel
Imports VTBase80.modImportToDB
Imports VTBase80.modAllImportProcedures
Imports VTBase80.modTempDBProcedures
Imports VTBase80.modVTDBProcedures
Imports VTBase80.modMap
Imports VTBase80.modHTML
Imports VTBase80.modGlobal
Imports VTBase80.modDBHelper
Imports VTUtility80.modVTCommonConst
Imports VTBase80.modVTDBConst
Imports VTBase80.modVTBaseConst
Imports VTBase80.modAllImportConst
Imports VTBase80.modAllImportAITOC
Imports VTBase80.modAllImportAEMO
Imports VTBase80.modAllImportBlueNet
Imports VTUtility80.modDateTimeFormat
Imports VTBase80.modTempDbIndexes
Imports VTUtility80.modVTUtilityConst
Imports VTBase80.modDBUtility
Imports VTUtility80.modArrays
Imports VTUtility80.modLogFile

Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports VTUtility80.modNotesFiles
Imports VTUtility80.modDateTime
Imports VTBase80.modTradePeriod
Imports VTBase80.modAllImportExchange
Imports VTBase80.modAllImportCPT
Imports VTBase80.modExportBillingTeam
Imports VTBase80.modVTBill

''' <summary>
''' The two GUIDs are the COM class and interface IDs that registered clients bind to; changing
''' either breaks existing callers.
''' </summary>
<ComClass("471F82A4-8902-453B-B88F-3EC4F1433FFC", "CD3B7FD9-BF6C-40A0-B423-3A0F63EAC76A")>
Public Class CExchangeMgrLib

  Public Sub InitError(ByVal sAppPath As String, ByVal sSettingsFile As String, ByVal sLogFileName As String)
    ' The filter runs before the stack unwinds: only exceptions for which FilterNativeException
    ' returns True are caught and logged, and any other propagates to the caller. The string
    ' starts empty so the native section stays empty if nothing is written to it.
    Dim sNativeExcInfo As String = String.Empty
    Try
      ' The globals are set before the module is initialised, so they keep the new values even if
      ' that call throws.
      gsAppPath = sAppPath
      gsSettingsFile = sSettingsFile

      ' The module qualifier is required: inside this class an unqualified InitError binds to this
      ' three-argument method, not the module's. The same holds in ErrorOccurred and ResetError.
      VTBase80.modOTError.InitError(sAppPath, sLogFileName)
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExcInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExcInfo, False)
    End Try
  End Sub

  Function ErrorOccurred() As Boolean
    Dim sNativeExcInfo As String = String.Empty
    Try
      ' If an exception is caught and logged here, the function returns False, the Boolean
      ' default.
      ErrorOccurred = VTBase80.modOTError.ErrorOccurred()
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExcInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExcInfo, False)
    End Try
  End Function

  Public Sub ResetError()
    Dim sNativeExcInfo As String = String.Empty
    Try
      VTBase80.modOTError.ResetError()
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExcInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExcInfo, False)
    End Try
  End Sub

  Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
    Dim sNativeExcInfo As String = String.Empty
    Try
      Try
        ' A solved case raises error -1 and an unsolved case raises -2.
        Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CExchangeMgrLib.TestErrorHandling", "Testing error handling") 'Simulate an "red" error
        Exit Sub
      Catch ex As Exception
        ' Err still holds the raised values here, for example -1 and "Testing error handling" when
        ' bErrorHasBeenSolved is True. This handler passes True as the last argument, where the
        ' outer handlers pass False.
        LogError(ex, Err.Number, Err.Description, True)
      End Try
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExcInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExcInfo, False)
    End Try

  End Sub

End Class
