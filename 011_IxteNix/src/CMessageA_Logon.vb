Option Explicit On

Imports VTBase80.modOTError

''' <summary>
''' Logon (35=A). The client's logon carries the heartbeat interval (108), whether both sides start
''' again from number 1 (141=Y), the user and password (553, 554) and, in tags 9770 to 9775, the
''' session password, the program's name, build time and build number, the computer's name and
''' the server's public key the client encrypts with. A gateway answers a logon with a logon whose
''' tag 9780 is Y: tags 9781 and 9782 then name the server to use, 9783 whether one is
''' available and 9784 the gateway's text.
''' </summary>
Public Class CMessageA_Logon
    Inherits CMessage

    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal sSessionPassword As String, ByVal sUserID As String, ByVal sPassword As String, ByVal bResetSeqNumbers As Boolean, ByVal nHeartBtInt As Integer, ByVal sProductName As String, ByVal sBuildTime As String, ByVal sComputerName As String, ByVal nBuildNumber As Integer, ByVal abRSAPublicKey() As Byte)
        MyBase.New(nSendToType, sSendTo, Field("98", "0") & Field("108", CStr(nHeartBtInt)) & Field("141", If(bResetSeqNumbers, "Y", "N")) & _
                   Field("553", sUserID) & Field("554", sPassword) & _
                   If(String.IsNullOrEmpty(sSessionPassword), "", Field("9770", sSessionPassword)) & _
                   Field("9771", sProductName) & Field("9772", sBuildTime) & Field("9773", sComputerName) & Field("9774", CStr(nBuildNumber)) & _
                   If(abRSAPublicKey Is Nothing, "", Field("9775", Convert.ToBase64String(abRSAPublicKey))))
    End Sub

    ''' <summary>
    ''' A logon that only carries the session values and a text, such as a policy request read
    ''' from a connection that speaks no FIX.
    ''' </summary>
    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal bResetSeqNumbers As Boolean, ByVal nHeartBtInt As Integer, ByVal sText As String)
        MyBase.New(nSendToType, sSendTo, Field("98", "0") & Field("108", CStr(nHeartBtInt)) & Field("141", If(bResetSeqNumbers, "Y", "N")) & Field("58", sText))
    End Sub

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "A"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "A-Logon"
        End Get
    End Property

    ''' <summary>
    ''' The password is not shown.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ToStringBase("User: " & GetField("553") & "; Computer: " & GetField("9773") & "; Reset: " & GetField("141"))
    End Function

    Public ReadOnly Property ResetSeqNumbers() As Boolean
        Get
            Return GetField("141") = "Y"
        End Get
    End Property

    Public ReadOnly Property IsGateway() As Boolean
        Get
            Return GetField("9780") = "Y"
        End Get
    End Property

    Public ReadOnly Property GateWayResponse_IPAddress() As String
        Get
            Return GetField("9781")
        End Get
    End Property

    Public ReadOnly Property GateWayResponse_Port() As Integer
        Get
            Dim sError As String = String.Empty
            Try
                Return CInt(GetField("9782", "0"))
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property GateWayResponse_Available() As Boolean
        Get
            Return GetField("9783") = "Y"
        End Get
    End Property

    Public ReadOnly Property GateWayResponse_Msg() As String
        Get
            Return GetField("9784")
        End Get
    End Property

End Class
