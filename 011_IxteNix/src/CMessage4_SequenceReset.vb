' Builds a sequence reset to send, or wraps a received one. The sending constructor writes tags
' 123 and 36, and GapFill and NewSeqNumber read those same tags back from the parsed fields.
Option Explicit On

Imports VTBase80.modOTError

''' <summary>
''' Sequence reset (35=4): the next message will be number tag 36. A gap fill (123=Y) stands for
''' messages that are not sent again.
''' </summary>
Public Class CMessage4_SequenceReset
    Inherits CMessage

    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal bGapFill As Boolean, ByVal nNewSeqNumber As Integer)
        ' Tag 123 is always written, as N when bGapFill is False, so a built reset carries it
        ' either way.
        MyBase.New(nSendToType, sSendTo, Field("123", If(bGapFill, "Y", "N")) & Field("36", CStr(nNewSeqNumber)))
    End Sub

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "4"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "4-SequenceReset"
        End Get
    End Property

    Public ReadOnly Property GapFill() As Boolean
        Get
            ' Only an exact upper-case Y counts, so a missing tag or a lower-case y gives False.
            Return GetField("123") = "Y"
        End Get
    End Property

    Public ReadOnly Property NewSeqNumber() As Integer
        Get
            Dim sError As String = String.Empty
            Try
                ' CInt rounds decimal text to the nearest even number, so "2.5" gives 2. Text that
                ' is not a number throws; when the filter lets the Catch run, the getter logs and
                ' ends without a Return, which yields 0.
                Return CInt(GetField("36", "0"))
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

End Class
