' Declares a pollable, cancelable operation: a pending check, Cancel, a result typed Object and a
' Short percent done.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

<Guid("4CB28427-5CAD-4557-B4D5-CA248E905530")> _
Public Interface IOTProcess
    Function ProcessIsPending() As Boolean
    Sub Cancel()
    ReadOnly Property ProcessResult() As Object
    ReadOnly Property PercentDone() As Short
End Interface
