' Sets up and tears down process-level services for COM clients. Init opens the COT and
' seasonality databases under the application's Database folder, makes sure a security object
' exists and initializes it, and names the calling thread. Dispose disposes both databases and
' clears their globals, and ReInitialize repeats only the security initialization. The other
' methods forward to VTBase80.modOTError so a client can set up the error log, poll and reset the
' error state, and raise a test error that goes through the same logging path.
Option Strict Off
Option Explicit On
Imports VTUtility80
Imports VTWeb80
Imports VTBase80

<ComClass("6B5586E9-EADC-4F77-B6D3-B6937C349687", "10DC8897-0E63-475B-AA77-B97F135AA9BA")> Public Class CProcessLib
	Implements System.IDisposable
	Public Sub Init()
		
		Dim sNativeInfo As String = String.Empty
		Try
            ' Both data objects are built from AppPath plus a fixed file name. For example, with
            ' an AppPath of C:\App, the COT file is C:\App\Database\cot32.otd.
            VTProcess80.modMain.goCOTData = New CCOTData(VTUtility80.modAppUtils.AppPath & "\Database\cot32.otd", True)
            VTProcess80.modMain.goSeasonality = New CSeasonality(VTUtility80.modAppUtils.AppPath & "\Database\season32.otd", True)
            ' The program's licence object is the one the brokerage engine made at its start.
            If VTProcess80.modMain.goSecurity Is Nothing Then VTProcess80.modMain.goSecurity = If(VTBrokerageEngine80.modBrokerageEngine.goSecurity, New CSecurity)
            ' Initialize runs on every Init call, including when the object was taken from the
            ' brokerage engine and may already have been initialized there.
            VTProcess80.modMain.goSecurity.Initialize()

            ' A thread's Name can be set only once, and setting it again throws
            ' InvalidOperationException. The check lets Init run on a thread the host has already
            ' named.
            If System.Threading.Thread.CurrentThread.Name Is Nothing Then
                System.Threading.Thread.CurrentThread.Name = "Main Thread"
            End If
		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub
	
	''' <summary>
	''' Only security is set up again here; the COT and seasonality objects are left as they are. If
	''' Init has never assigned goSecurity, the method does nothing.
	''' </summary>
	Public Sub ReInitialize()
		
		Dim sNativeInfo As String = String.Empty
		Try
			If Not (VTProcess80.modMain.goSecurity Is Nothing) Then
                VTProcess80.modMain.goSecurity.Initialize()
            End If
		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub
	
	''' <summary>
	''' goSecurity is neither disposed nor cleared here. Each database is set to Nothing after
	''' Dispose, so a second call to this method skips it.
	''' </summary>
	Public Sub Dispose()
		
		Dim sNativeInfo As String = String.Empty
		Try
            If Not (VTProcess80.modMain.goCOTData Is Nothing) Then
                VTProcess80.modMain.goCOTData.Dispose()
                VTProcess80.modMain.goCOTData = Nothing
            End If

            If Not (VTProcess80.modMain.goSeasonality Is Nothing) Then
                VTProcess80.modMain.goSeasonality.Dispose()
                VTProcess80.modMain.goSeasonality = Nothing
            End If
		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub
	
	Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
		
		Dim sNativeInfo As String = String.Empty
		Try
			Call VTBase80.modOTError.InitError(sPath, sLogFileName)
		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub
	
	''' <summary>
	''' If the forwarded call throws and the filter accepts the exception, no value is assigned and
	''' the function returns False.
	''' </summary>
	Function ErrorOccurred() As Boolean
		
		Dim sNativeInfo As String = String.Empty
		Try
            ErrorOccurred = VTBase80.modOTError.ErrorOccurred()
		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function
	
	Sub ResetError()
		
		Dim sNativeInfo As String = String.Empty
		Try
            VTBase80.modOTError.ResetError()
		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub
	
	''' <summary>
	''' The error is raised inside the Try, so it reaches FilterNativeException and, if accepted,
	''' LogError, exactly as a real failure would. For example, TestErrorHandling(True) raises error
	''' number -1 and TestErrorHandling(False) raises -2.
	''' </summary>
	Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
		
		Dim sNativeInfo As String = String.Empty
		Try
			' IIf always evaluates both branches and returns Object, so CInt converts the chosen
			' number to the Integer that Err.Raise expects.
			Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CProcessLib.TestErrorHandling", "Testing error handling")
		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub

    ''' <summary>
    ''' Using blocks and other IDisposable callers are routed to the public Dispose, so both paths
    ''' release the same two databases.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements System.IDisposable.Dispose
        Dispose()
    End Sub
End Class
