' Builds an order cancel request to send and reads back its order numbers and symbol, whether the
' request was built here or received. The public constructor hands its values to the shared
' CreateMsg, which turns the direction into tags 54 and 77 and lays out the fields in a fixed
' order. The overrides ask for the message to be stored for resending, handled again when it
' arrives as a possible duplicate, and logged. UniquePossibleDupeKey tells such duplicates apart.
Option Explicit On

Imports VTBase80.modOTError

''' <summary>
''' Order cancel request (35=F): cancel order tag 41. Tag 11 is a new client number for the
''' cancel itself; the server's answer carries it.
''' </summary>
Public Class CMessageF_OrderCancel
    Inherits CMessage

    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal sCustomerAccount As String, ByVal sOrderID As String, ByVal sOrderIDToCancel As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sSecurityType As String, ByVal sOrderDirection As String, ByVal dUTCTransactionTime As Date)
        ' CreateMsg runs before the base constructor. If it catches and logs an exception,
        ' MyBase.New receives Nothing as the body.
        MyBase.New(nSendToType, sSendTo, CreateMsg(sCustomerAccount, sOrderID, sOrderIDToCancel, sSymbol, sCountry, sExchange, sSecurityType, sOrderDirection, dUTCTransactionTime))
    End Sub

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "F"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "F-OrderCancel"
        End Get
    End Property

    Public Overrides ReadOnly Property StoreForResend() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A cancel sent again after a reconnect is answered again.
    ''' </summary>
    Public Overrides ReadOnly Property ReProcessPossibleDupes() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function UniquePossibleDupeKey() As String
        ' The key joins the account, the symbol and both order numbers. For account A1, symbol
        ' XYZ, cancel number C2 and target O1 it reads "F-A1-XYZ-C2-O1".
        Return MsgType & "-" & Account & "-" & GetField("55") & "-" & OrderID & "-" & OrderIDToCancel
    End Function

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

    Public Overrides Function ToString() As String
        ' For the same values this gives "Account: A1; OrderID: C2: cancel O1 (XYZ)" inside
        ' ToStringBase.
        Return ToStringBase("Account: " & Account & "; OrderID: " & OrderID & ": cancel " & OrderIDToCancel & " (" & GetField("55") & ")")
    End Function

    Public ReadOnly Property OrderID() As String
        Get
            Return GetField("11")
        End Get
    End Property

    Public ReadOnly Property OrderIDToCancel() As String
        Get
            Return GetField("41")
        End Get
    End Property

    ''' <summary>
    ''' The side is written as in a new order: tag 54 and the open/close tag 77.
    ''' </summary>
    Public Shared Function CreateMsg(ByVal sCustomerAccount As String, ByVal sOrderID As String, ByVal sOrderIDToCancel As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sSecurityType As String, ByVal sOrderDirection As String, ByVal dUTCTransactionTime As Date) As String
        Dim sError As String = String.Empty
        Try
            Dim sSide As String
            ' ToUpper makes the match case-blind, so "Sell" gives 54=2 with 77=C. A Nothing
            ' direction throws here.
            Select Case sOrderDirection.ToUpper
                Case "BUY" : sSide = "54=1" & Chr(1) & "77=O"
                Case "SELL" : sSide = "54=2" & Chr(1) & "77=C"
                Case "SHORT" : sSide = "54=5" & Chr(1) & "77=O"
                Case "COVER" : sSide = "54=1" & Chr(1) & "77=C"
                ' An unknown direction still produces a message, with ? in both tags.
                Case Else : sSide = "54=?" & Chr(1) & "77=?"
            End Select
            ' sSide is raw tag text, so the Chr(1) FIX field separator after it is added by hand.
            ' Tag 60 takes the date as given (year, month and day, a dash, then 24-hour time with
            ' milliseconds) and does no conversion to UTC here. The security type is upper-cased,
            ' so "opt" goes as "OPT".
            Return Field("9755", sCountry) & Field("9756", sExchange) & Field("1", sCustomerAccount) & Field("11", sOrderID) & Field("41", sOrderIDToCancel) & _
                   sSide & Chr(1) & Field("55", sSymbol) & Field("167", sSecurityType.ToUpper) & Field("60", Format(dUTCTransactionTime, "yyyyMMdd-HH:mm:ss.fff"))
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            ' After logging, the function ends without a Return, so CreateMsg returns Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

End Class
