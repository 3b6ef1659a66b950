' Holds one log entry: the constructor captures an account, message text, two flags and a user
' name, and read-only properties hand them back unchanged.
Option Strict On
Option Explicit On

Friend Class CFixLogMessage
    Private msAccount As String
    Private msMessage As String
    Private mbLogInMainFile As Boolean
    Private mbLogonMsg As Boolean
    ''' <summary>
    ''' The empty-string initializer is always overwritten by the only constructor, so this field
    ''' holds whatever the caller passes, Nothing included.
    ''' </summary>
    Private msGXTraderUserName As String = ""

    ''' <summary>
    ''' Every value must be given here, because no member of the class changes the fields afterward.
    ''' </summary>
    Sub New(ByVal sAccount As String, _
            ByVal sMessage As String, _
            ByVal bLogInMainFile As Boolean, _
            ByVal bLogonMsg As Boolean, _
            ByVal sGXTraderUserName As String)

        msAccount = sAccount
        msMessage = sMessage
        mbLogInMainFile = bLogInMainFile
        mbLogonMsg = bLogonMsg
        msGXTraderUserName = sGXTraderUserName
    End Sub
    Public ReadOnly Property Account() As String
        Get
            Account = msAccount
        End Get
    End Property
    Public ReadOnly Property Message() As String
        Get
            Message = msMessage
        End Get
    End Property
    Public ReadOnly Property LogInMainFile() As Boolean
        Get
            LogInMainFile = mbLogInMainFile
        End Get
    End Property
    Public ReadOnly Property LogonMsg() As Boolean
        Get
            LogonMsg = mbLogonMsg
        End Get
    End Property
    Public ReadOnly Property GXTraderUserName() As String
        Get
            GXTraderUserName = msGXTraderUserName
        End Get
    End Property


End Class
