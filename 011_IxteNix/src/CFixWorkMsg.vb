Option Explicit On
Option Strict On

Imports VTBrokerageUtility80.Fix


''' <summary>
''' Plain data holder; unset fields stay Nothing and both flags default False.
''' </summary>
Public Class CFixWorkMsg
    Public Connection As CFixConnection

    Public Msg As CMessage
    Public DataBytes() As Byte
    Public Account As String
    Public UserID As String
    Public LogInMainAccountFile As Boolean
    Public IsOrderFlow As Boolean
End Class
