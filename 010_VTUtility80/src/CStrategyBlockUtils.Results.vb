Imports VTBase80

''' <summary>
''' The optimized parameters a block keeps in a symbol's results: under a timeframe and backtest
''' end date, one item per rule ("Kind:Name", the values as Singles) or one item per kind holding
''' the parameters of every rule by name.
''' </summary>
Partial Public Class CStrategyBlockUtils

    Private Shared Function ToBytes(ByVal afValues() As Single) As Byte()
        Dim oStream As New IO.MemoryStream
        Dim oWriter As New IO.BinaryWriter(oStream)
        oWriter.Write(afValues.Length)
        For Each fValue As Single In afValues
            oWriter.Write(fValue)
        Next
        oWriter.Flush()
        Return oStream.ToArray()
    End Function

    Private Shared Function FromReader(ByVal oReader As IO.BinaryReader) As Single()
        Dim afValues(oReader.ReadInt32() - 1) As Single
        For i As Integer = 0 To afValues.Length - 1
            afValues(i) = oReader.ReadSingle()
        Next i
        Return afValues
    End Function

    ''' <summary>The parameters stored for one rule; False (afParams unchanged) when there are none.</summary>
    Public Shared Function LoadResult(ByVal oResult As CVotingResultBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dBTEndDate As Date, ByVal sKind As String, ByVal sName As String, ByRef tSettings As TypeAnalyzeSettings, ByRef afParams() As Single) As Boolean
        If oResult Is Nothing Then Return False
        Dim abData() As Byte = oResult.LoadBinary(nPeriodicity, nCompression, dBTEndDate, sKind & ":" & sName)
        If abData Is Nothing OrElse abData.Length = 0 Then Return False
        afParams = FromReader(New IO.BinaryReader(New IO.MemoryStream(abData)))
        Return True
    End Function

    Public Shared Sub SaveResult(ByVal oResult As CVotingResultBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dBTEndDate As Date, ByVal sKind As String, ByVal sName As String, ByRef tSettings As TypeAnalyzeSettings, ByVal afParams() As Single)
        If oResult Is Nothing OrElse afParams Is Nothing Then Exit Sub
        oResult.SaveBinary(nPeriodicity, nCompression, dBTEndDate, sKind & ":" & sName, ToBytes(afParams))
    End Sub

    ''' <summary>
    ''' The parameters of every rule of a kind, by rule name (an empty list when there are none).
    ''' </summary>
    Public Shared Function LoadResults(ByVal oResult As CVotingResultBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dBTEndDate As Date, ByVal sKind As String, ByRef tSettings As TypeAnalyzeSettings, ByRef colParams As SortedList) As Boolean
        colParams = New SortedList
        If oResult Is Nothing Then Return False
        Dim abData() As Byte = oResult.LoadBinary(nPeriodicity, nCompression, dBTEndDate, sKind)
        If abData Is Nothing OrElse abData.Length = 0 Then Return False
        Dim oReader As New IO.BinaryReader(New IO.MemoryStream(abData))
        For i As Integer = 1 To oReader.ReadInt32()
            Dim sName As String = oReader.ReadString()
            colParams(sName) = FromReader(oReader)
        Next i
        Return True
    End Function

    Public Shared Sub SaveResults(ByVal oResult As CVotingResultBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dBTEndDate As Date, ByVal sKind As String, ByRef tSettings As TypeAnalyzeSettings, ByVal colParams As SortedList)
        If oResult Is Nothing OrElse colParams Is Nothing Then Exit Sub
        Dim oStream As New IO.MemoryStream
        Dim oWriter As New IO.BinaryWriter(oStream)
        oWriter.Write(colParams.Count)
        For i As Integer = 0 To colParams.Count - 1
            oWriter.Write(CStr(colParams.GetKey(i)))
            Dim afValues() As Single = CType(colParams.GetByIndex(i), Single())
            oWriter.Write(afValues.Length)
            For Each fValue As Single In afValues
                oWriter.Write(fValue)
            Next
        Next i
        oWriter.Flush()
        oResult.SaveBinary(nPeriodicity, nCompression, dBTEndDate, sKind, oStream.ToArray())
    End Sub

    ''' <summary>
    ''' True when a block has to optimize again: forced, a full run, or optimizing as needed with
    ''' settings newer than the last optimization.
    ''' </summary>
    Public Shared Function NeedToOptimize(ByRef tSettings As TypeAnalyzeSettings, ByVal dSettingsDate As Date, ByVal bForce As Boolean) As Boolean
        Return bForce OrElse tSettings.bFullRun OrElse (tSettings.bOptimizeAsNeeded AndAlso dSettingsDate > tSettings.dLastOptimized)
    End Function

    ''' <summary>The last record of the data pack on the same day as record nRec.</summary>
    Public Shared Function MoveRecordToLastOfSameDate(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Integer
        If nRec < 0 Then Return nRec
        Do While nRec + 1 < oDP.NumRec AndAlso oDP.Date(nRec + 1).Date = oDP.Date(nRec).Date
            nRec += 1
        Loop
        Return nRec
    End Function

End Class
