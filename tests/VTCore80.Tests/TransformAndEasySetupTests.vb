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

    ''' <summary>
    ''' A setup's column (read from the setups' file, its rules built by the script IDE) runs its
    ''' rules in priority order on a bar: the first that holds gives its priority and colour; when
    ''' none holds there is no colour.
    ''' </summary>
    <Fact>
    Public Sub EasySetupColumnTakesTheFirstRuleThatHolds()
        Dim sOldAppPath As String = VCheck.modGlobals.gsAppPath
        Dim sFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "EasySetups." & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sFolder)
        VCheck.modGlobals.gsAppPath = sFolder
        VTBase80.modMain.goProcess = New Moq.Mock(Of IOTProcessStatus)().Object
        IO.File.WriteAllText(IO.Path.Combine(sFolder, "EasySetups.xml"), "<EasySetups><Setup Name=""Swing Trade""><Column Ordinal=""3"" Timeframe=""-1""><Rule Color=""8"">Close &gt; 100</Rule><Rule Color=""9"">Close &gt; Close[1]</Rule></Column></Setup></EasySetups>")
        Dim oManager As New CEasySetupManager
        Try
            oManager.Load(sFolder)
            Dim oDP As New PatternSeries.CSeriesDP
            For Each fClose As Single In {98, 99, 101, 97}
                oDP.AddClose(fClose)
            Next
            Dim oColumn As IEasySetupColumn = Nothing
            Assert.True(oManager("swing trade").TryGetColumn(3, oColumn))
            Dim anRule(3) As Integer, anColor(3) As Integer, abFound(3) As Boolean
            For nRec As Integer = 1 To 3
                abFound(nRec) = oColumn.GetColor(oDP, nRec, anRule(nRec), anColor(nRec))
            Next
            Assert.Equal({False, True, True, False}, abFound)
            Assert.Equal({0, 2, 1, 0}, anRule)
            Assert.Equal({0, 9, 8, 0}, anColor)
        Finally
            oManager.Dispose()
            VTVBA80.goIDE.Dispose()
            VTVBA80.goIDE = Nothing
            VCheck.modGlobals.gsAppPath = sOldAppPath
            IO.Directory.Delete(sFolder, True)
        End Try
    End Sub
End Class
