' Checks every concrete CMeasurementBase in VTMeasure80.dll against hand-worked values on an
' eight-bar series, and checks that a failing measurement logs and answers False. MakeDP builds a
' fresh series on each call. mcolExpected maps each measurement's Name to its parameters and
' expected values, and the first test requires the table and the loaded classes to match one for
' one.
Imports VTBase80

Public Class MeasureTests

    ' Eight daily bars; high and low are the larger and smaller of open and close.
    Private Shared Function MakeDP() As CSeriesDP
        ' Expected values follow from these closes, e.g. Velocity at bar 1 is 12 − 10 = 2, and Net
        ' Percent Bar at bar 1 is (12 − 11) / 11 = 9.09%.
        Dim afOpen() As Single = {10, 11, 12, 12, 14, 16, 14, 12}
        Dim afClose() As Single = {10, 12, 11, 13, 16, 15, 12, 11}
        ' Volume Change in the table is a percent change, e.g. bar 3 is (300 − 100) / 100 = 200.
        Dim afVolume() As Single = {100, 200, 100, 300, 300, 150, 150, 300}
        Dim adDate(7) As Date
        Dim afHigh(7), afLow(7) As Single
        For i As Integer = 0 To 7
            adDate(i) = #1/1/2024#.AddDays(i)
            ' Taking the larger and smaller of open and close makes every bar's range exactly its
            ' body.
            afHigh(i) = Math.Max(afOpen(i), afClose(i))
            afLow(i) = Math.Min(afOpen(i), afClose(i))
        Next
        Return New CSeriesDP(adDate, afOpen, afHigh, afLow, afClose, afVolume, enuPeriodicity.enuPeriodDaily, 0.01)
    End Function

    ' Name: parameters (short term 2, mid 3, long 4 records), then the values worked by hand.
    Private Shared ReadOnly mcolExpected As New Dictionary(Of String, Single()()) From {
        {"Velocity", {New Single() {}, New Single() {0, 2, -1, 2, 3, -1, -3, -1}}},
        {"Acceleration", {New Single() {}, New Single() {0, 0, -3, 3, 1, -4, -2, 2}}},
        {"Net Percent", {New Single() {}, New Single() {0, 20, -8.33, 18.18, 23.08, -6.25, -20, -8.33}}},
        {"Net Percent Bar", {New Single() {}, New Single() {0, 9.09, -8.33, 8.33, 14.29, -6.25, -14.29, -8.33}}},
        {"Net Percent Session", {New Single() {}, New Single() {0, 20, -8.33, 18.18, 23.08, -6.25, -20, -8.33}}},
        {"Volume Change", {New Single() {}, New Single() {0, 100, -50, 200, 0, -50, 0, 100}}},
        {"Direction ST", {New Single() {2}, New Single() {0, 0, 1, 1, 1, 1, -1, -1}}},
        {"Direction MT", {New Single() {3}, New Single() {0, 0, 0, 1, 1, 1, -1, -1}}},
        {"Direction LT", {New Single() {4}, New Single() {0, 0, 0, 0, 1, 1, 1, -1}}},
        {"Reversal ST", {New Single() {2}, New Single() {0, 0, 0, 0, 0, 0, -1, 0}}},
        {"Reversal MT", {New Single() {3}, New Single() {0, 0, 0, 0, 0, 0, -1, 0}}},
        {"Reversal LT", {New Single() {4}, New Single() {0, 0, 0, 0, 0, 0, 0, -1}}},
        {"Trend ST", {New Single() {2}, New Single() {0, 0, 0, 1, 1, 0, -1, -1}}},
        {"Trend MT", {New Single() {3}, New Single() {0, 0, 0, 1, 1, 1, -1, -1}}},
        {"Trend LT", {New Single() {4}, New Single() {0, 0, 0, 0, 1, 1, 0, -1}}},
        {"Trend", {New Single() {2, 3, 4}, New Single() {0, 0, 0, 2, 3, 2, -2, -3}}},
        {"Volatility Break", {New Single() {2}, New Single() {0, 0, 0, 1, 1, 0, -1, 0}}}}

    ''' As the voting engine loads Dlls\VTMeasure80.dll: every CMeasurementBase type in the file,
    ''' created from the file by its name; each computes its value on the data pack.
    <Fact>
    Public Sub EachMeasurementInTheDllComputes()
        ' The DLL must sit in the test output folder next to the test assembly.
        Dim sPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VTMeasure80.dll")
        ' Abstract types are excluded because they cannot be instantiated; FullName is what
        ' CreateInstanceFrom needs.
        Dim asNames() As String = (From oType In Reflection.Assembly.LoadFrom(sPath).GetTypes
                                   Where oType.IsSubclassOf(GetType(CMeasurementBase)) AndAlso Not oType.IsAbstract
                                   Select oType.FullName).ToArray
        Dim colComputed As New List(Of String)

        For Each sName As String In asNames
            Dim oMeasurement As CMeasurementBase = CType(Activator.CreateInstanceFrom(sPath, sName).Unwrap, CMeasurementBase)
            ' A measurement whose Name is missing from the table throws KeyNotFoundException here,
            ' failing the test.
            Dim afParams() As Single = mcolExpected(oMeasurement.Name)(0)
            Assert.Equal(afParams.Length, oMeasurement.NumParameters)
            For i As Integer = 0 To afParams.Length - 1
                oMeasurement.ParameterValue(i) = afParams(i)
            Next
            ' bSeperate starts True so that the later assert proves the measurement set it to
            ' False.
            Dim afLong() As Single = Nothing, afShort() As Single = Nothing, bSeperate As Boolean = True
            ' A fresh series per measurement keeps one measurement from changing the data the next
            ' one sees.
            Assert.True(oMeasurement.GetEntryFilterData(MakeDP(), Nothing, afLong, afShort, bSeperate), oMeasurement.Name)
            Assert.False(bSeperate)
            ' The rounding matches the table's two decimals, e.g. (11 − 12) / 12 gives −8.33.
            ' Trend's row is the sum of the ST, MT and LT trend rows, e.g. bar 4 is 1 + 1 + 1 = 3.
            Assert.Equal(mcolExpected(oMeasurement.Name)(1), afLong.Select(Function(f) CSng(Math.Round(f, 2))).ToArray)
            Assert.Same(afLong, afShort)
            colComputed.Add(oMeasurement.Name)
        Next

        ' Sorting both lists makes order irrelevant. Equality means each table entry was computed
        ' exactly once, so a duplicate or missing name fails.
        Assert.Equal(mcolExpected.Keys.OrderBy(Function(s) s), colComputed.OrderBy(Function(s) s))
    End Sub

    ''' A data pack that lacks records fails the measurement, which logs the error and answers False.
    <Fact>
    Public Sub FailureIsLoggedAndAnsweredFalse()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        ' The log goes to sDir\Measure.Log, which is read back at the end.
        modOTError.InitError(sDir, "Measure.Log")
        Dim afLong() As Single = Nothing, afShort() As Single = Nothing
        Dim oDP As New CShortDP
        ' Two closes are added, but NumRec reports 2 + 3 = 5, so reading past index 1 throws.
        oDP.AddClose(10) : oDP.AddClose(12)
        Assert.False(New VTMeasure80.CMeasureVelocity().GetEntryFilterData(oDP, Nothing, afLong, afShort, False))
        ' Only the exception's type name is matched, not its message.
        Assert.Contains("IndexOutOfRangeException", IO.File.ReadAllText(IO.Path.Combine(sDir, "Measure.Log")))
    End Sub

    ''' A data pack that counts three records more than it holds.
    Private Class CShortDP
        Inherits CSeriesDP
        Public Overrides ReadOnly Property NumRec() As Integer
            Get
                Return MyBase.NumRec + 3
            End Get
        End Property
    End Class

End Class
