Imports System.Xml
Imports VTCore80

Public Class TransformAndEasySetupTests

    ''' <summary>
    ''' A transform's settings report a change against the values it was given (and none once a
    ''' value is set back).
    ''' </summary>
    <Fact>
    Public Sub TransformMultiplierReportsChanges()
        Dim oTransform As New CTransformMultiplier
        oTransform.Initialize("Volume", 2.0F, 0.5F, &HFF, &HFF00)
        Assert.False(oTransform.Dirty)
        Assert.Equal("Volume", oTransform.ToString())
        oTransform.Height = 3.0F
        Assert.True(oTransform.Dirty)
        oTransform.Height = 2.0F
        oTransform.RoofColor = &HFF0000
        Assert.True(oTransform.Dirty)
        oTransform.RoofColor = &HFF00
        Assert.False(oTransform.Dirty)
    End Sub

    ''' <summary>
    ''' An easy setup's columns written with XMLNewLine: each level indented three spaces.
    ''' </summary>
    <Fact>
    Public Sub EasySetupColumnsAreIndentedByLevel()
        Dim oText As New IO.StringWriter
        Dim oWriter As New XmlTextWriter(oText)
        oWriter.WriteStartElement("EasySetup")
        modEasySetupUtils.XMLNewLine(oWriter, 1)
        oWriter.WriteStartElement("Columns")
        For Each sColumn As String In New String() {"Symbol", "Last"}
            modEasySetupUtils.XMLNewLine(oWriter, 2)
            oWriter.WriteElementString("Column", sColumn)
        Next
        modEasySetupUtils.XMLNewLine(oWriter, 1)
        oWriter.WriteEndElement()
        modEasySetupUtils.XMLNewLine(oWriter, 0)
        oWriter.WriteEndElement()
        oWriter.Flush()

        Assert.Equal("<EasySetup>" & vbCrLf & "   <Columns>" & vbCrLf & "      <Column>Symbol</Column>" & vbCrLf & "      <Column>Last</Column>" & vbCrLf & "   </Columns>" & vbCrLf & "</EasySetup>", oText.ToString())
        Dim oDoc As New XmlDocument
        oDoc.LoadXml(oText.ToString())
        Assert.Equal(2, oDoc.SelectNodes("/EasySetup/Columns/Column").Count)
    End Sub
End Class
