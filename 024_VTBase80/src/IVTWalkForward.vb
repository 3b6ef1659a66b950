Option Strict On
Option Explicit On
<System.Runtime.InteropServices.Guid("E4EADC6E-6EB4-4727-997F-CDE078DCF482")> _
Public Interface IVTWalkForward

	''' <summary>
	''' Both status flags come back through ByRef arguments rather than a return value.
	''' </summary>
	Sub VTStatus(ByRef bInitialized As Boolean, ByRef bExiting As Boolean)
	
	Sub CloseVT(ByVal nMethod As enumShutdownMethod)
	
	''' <summary>
	''' The Boolean result gives the outcome, and the message and run time come back ByRef.
	''' </summary>
	Function RunSmokeTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean
	
	'2.25.2013 - for reversing trader - we have to have a way to terminate a test "no matter what"
	'implement a hook to do this...
	Function RunFullTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single, ByRef sCulpritsEmails As String) As Boolean
	
End Interface
