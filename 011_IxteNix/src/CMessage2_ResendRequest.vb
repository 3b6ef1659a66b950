' Builds and reads a FIX resend request whose body holds only the start and end sequence numbers
' in tags 7 and 16; the two read-back properties parse those tags and treat a missing tag as 0.
Option Explicit On

Imports VTBase80.modOTError

''' <summary>
''' Resend request (35=2): the messages numbered from tag 7 to tag 16 are to be sent again. An end
''' of 0 means up to the last one sent.
''' </summary>
Public Class CMessage2_ResendRequest
    Inherits CMessage

    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal nSeqenceIDStart As Integer, ByVal nSeqenceIDEnd As Integer)
        ' CStr writes the numbers as plain digits, so a start of 5 and an end of 0 give the body
        ' 7=5 then 16=0, each followed by Chr(1).
        MyBase.New(nSendToType, sSendTo, Field("7", CStr(nSeqenceIDStart)) & Field("16", CStr(nSeqenceIDEnd)))
    End Sub

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "2"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "2-ResendRequest"
        End Get
    End Property

    ''' <summary>
    ''' Shows the range whatever bVerbose is, for example "2-ResendRequest: 5 -&gt; 0".
    ''' </summary>
    Public Overrides Function ToStringFixViewer(ByVal bVerbose As Boolean) As String
        Return ToStringBase(SeqenceIDStart & " -> " & SeqenceIDEnd)
    End Function

    Public ReadOnly Property SeqenceIDStart() As Integer
        Get
            Dim sError As String = String.Empty
            Try
                ' A missing tag reads as "0". If CInt fails on the text and the filter lets the
                ' catch run, the getter ends without a Return and yields 0, the Integer default.
                Return CInt(GetField("7", "0"))
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property SeqenceIDEnd() As Integer
        Get
            Dim sError As String = String.Empty
            Try
                Return CInt(GetField("16", "0"))
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

End Class
