Option Explicit On

''' <summary>
''' Routes (35=Xa), sent by the server after logon: the routes the user may send orders to, each
''' comma-separated list under its kind. The XML in tag 213 is a Routes element holding one Route
''' element for each list, the kind in its Name attribute.
''' </summary>
Public Class CMessageXa_Routes
    Inherits CMessage

    Private ReadOnly mcolRoutes As New SortedList(Of String, String)

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
        For Each oRoute As System.Xml.XmlElement In XmlData().SelectNodes("Route")
            mcolRoutes(oRoute.GetAttribute("Name")) = oRoute.InnerText
        Next
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "Xa"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Xa-Routes"
        End Get
    End Property

    Public Function GetRoutes() As SortedList(Of String, String)
        Return mcolRoutes
    End Function

End Class
