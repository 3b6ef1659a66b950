' Wraps an execution report received from the server and reads its order fields on demand from the
' parsed message, parsing the numbers again on every read. The overrides ask for the report to be
' stored for resending and logged in the account's main file and for OATS. ToStringFixViewer joins
' the read values into one line.
Option Explicit On

Imports VTBase80.modOTError

''' <summary>
''' Execution report (35=8): the state of an order the server holds. Tag 11 is the client order
''' number the report is for, tag 39 the order status, tags 14 and 151 the quantity filled so far
''' and the quantity left, tag 6 the average fill price and tag 58 the server's text.
''' </summary>
Public Class CMessage8_ExecutionReport
    Inherits CMessage

    ''' <summary>
    ''' This is the only constructor and it takes a message string, so this class only parses
    ''' reports and never builds them.
    ''' </summary>
    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "8"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "8-ExecutionReport"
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

    Public Overrides Function ToStringFixViewer(ByVal bVerbose As Boolean) As String
        ' The Filled part shows QuantityFilled (tag 14) followed by FillPrice (tag 6), for example
        ' "Filled: 300 at 12.5". bVerbose decides whether the tag 58 text follows on a new line.
        Return ToStringBase("Account: " & Account & "; OrderID: " & OrderIDClient & "; Status: " & OrderStatus & "; Filled: " & QuantityFilled & " at " & FillPrice & TIIf(bVerbose, vbCrLf & OrderMessage, ""))
    End Function

    Public ReadOnly Property OrderIDClient() As String
        Get
            Return GetField("11")
        End Get
    End Property

    ''' <summary>
    ''' The FIX order status, for example "0" new, "1" partly filled, "2" filled, "4" cancelled,
    ''' "8" rejected.
    ''' </summary>
    Public ReadOnly Property OrderStatus() As Char
        Get
            Dim sError As String = String.Empty
            Try
                ' CChar keeps only the first character, so a status "AB" reads as "A". After a
                ' caught exception the getter returns the Char default.
                Return CChar(GetField("39", " "))
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property QuantityFilled() As Double
        Get
            Dim sError As String = String.Empty
            Try
                ' Parsing with goUSCulture instead of the machine's culture makes the result the
                ' same on every computer. Text that fails to parse throws; after LogError the
                ' getter returns 0.
                Return Double.Parse(GetField("14", "0"), VCheck.modConstants.goUSCulture)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property QuantityRemaining() As Double
        Get
            Dim sError As String = String.Empty
            Try
                ' Tag 151 is parsed the same way as QuantityFilled, and bad text likewise ends as
                ' 0 once the Catch has run.
                Return Double.Parse(GetField("151", "0"), VCheck.modConstants.goUSCulture)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property FillPrice() As Double
        Get
            Dim sError As String = String.Empty
            Try
                ' Tag 6 is parsed the same way, and ToStringFixViewer shows it after "at".
                Return Double.Parse(GetField("6", "0"), VCheck.modConstants.goUSCulture)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property OrderMessage() As String
        Get
            Return GetField("58")
        End Get
    End Property

End Class
