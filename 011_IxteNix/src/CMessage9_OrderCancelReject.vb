Option Explicit On

Imports VTBase80.modOTError

''' <summary>
''' Order cancel reject (35=9): a cancel or replace of order tag 41 was refused. Tag 11 is the
''' number the client gave the cancel or replace, tag 434 what was refused (1 cancel, 2 replace, 0
''' refused by the server itself) and tag 58 why.
''' </summary>
Public Class CMessage9_OrderCancelReject
    Inherits CMessage

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "9"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "9-OrderCancelReject"
        End Get
    End Property

    Public Overrides ReadOnly Property StoreForResend() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property LogInMainAccountFile() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property LogForOATS() As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property OrderIDClient() As String
        Get
            Return GetField("11")
        End Get
    End Property

    Public ReadOnly Property RejectType() As Integer
        Get
            Dim sError As String = String.Empty
            Try
                Return CInt(GetField("434", "0"))
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Details() As String
        Get
            Return GetField("58")
        End Get
    End Property

End Class
