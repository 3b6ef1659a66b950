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

    ''' <summary>
    ''' A received message for the connection it came in on.
    ''' </summary>
    Public Sub New(ByVal oConnection As CFixConnection, ByVal oMsg As CMessage)
        Connection = oConnection
        Msg = oMsg
    End Sub

    ''' <summary>
    ''' The bytes of a message to write to the socket, with what its log line needs.
    ''' </summary>
    Public Sub New(ByVal abDataBytes() As Byte, ByVal sAccount As String, ByVal sUserID As String, ByVal bLogInMainAccountFile As Boolean, ByVal bIsOrderFlow As Boolean, ByVal oMsg As CMessage)
        DataBytes = abDataBytes
        Account = sAccount
        UserID = sUserID
        LogInMainAccountFile = bLogInMainAccountFile
        IsOrderFlow = bIsOrderFlow
        Msg = oMsg
    End Sub
End Class
