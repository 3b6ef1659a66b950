Option Explicit On

Imports System.Xml

''' <summary>
''' Reads the values of the XML that the server sends for accounts, positions and orders: one
''' child element for each value, numbers with a decimal point and dates as
''' yyyy-MM-ddTHH:mm:ss. A missing element reads as empty, 0 or the date's default.
''' </summary>
Friend Module modGXTXml

    Friend Function XmlText(ByVal oNode As XmlNode, ByVal sName As String) As String
        Dim oChild As XmlNode = oNode.SelectSingleNode(sName)
        If oChild Is Nothing Then Return ""
        Return oChild.InnerText
    End Function

    Friend Function XmlNumber(ByVal oNode As XmlNode, ByVal sName As String) As Double
        Dim sText As String = XmlText(oNode, sName)
        If sText.Length = 0 Then Return 0
        Return Double.Parse(sText, VCheck.modConstants.goUSCulture)
    End Function

    Friend Function XmlDate(ByVal oNode As XmlNode, ByVal sName As String) As Date
        Dim sText As String = XmlText(oNode, sName)
        If sText.Length = 0 Then Return Nothing
        Return Date.ParseExact(sText, "yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
