' Repeats the members of IOTProcess in the same order and adds a StatusMessage string, under its
' own Guid.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

<Guid("8B44977D-B5DB-491D-8969-B462E207CB7F")> _
Public Interface IOTProcessV2
    Function ProcessIsPending() As Boolean
    Sub Cancel()
    ReadOnly Property ProcessResult() As Object
    ReadOnly Property PercentDone() As Short
    ReadOnly Property StatusMessage() As String
End Interface
