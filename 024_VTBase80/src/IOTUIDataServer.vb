' Defines user-interface services: message boxes, a real-time login retry prompt, logging, and
' turning animation on or off.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System
Imports System.Windows.Forms

<Guid("CE43BEFE-EBE0-4C87-8202-6F5611255E31")> _
Public Interface IOTUIDataServer

   Function RetryRTLogin(ByVal sMessage As String, ByVal sTitle As String, ByVal bModifySettings As Boolean) As Boolean

   Function ShowMsgBox(ByVal sPrompt As String, ByVal nButtons As Integer, ByVal sTitle As String) As Integer
   Sub Log(ByVal sMessage As String)

   Sub EnableAnimation(ByVal bEnabled As Boolean)

End Interface
