' Stores bars as comma-separated text files, one for each symbol, type, periodicity and
' compression. FileOf builds each path from the call's arguments and uses SafeName to make every
' part usable as a file or folder name. SaveData writes lines oldest first, can keep stored lines
' older than the new bars, and trims to a maximum count. LoadData reads lines back up to a cut-off
' time and keeps the newest requested number. Dates and numbers go through the invariant culture
' both ways, so files read the same under any locale.
Option Strict Off
Option Explicit On
Imports System.Globalization
Imports System.IO
Imports VTBase80
Imports VTUtility80

''' <summary>
''' The program's own data store ("Dalriza", goGlobals.goLoadSave): the bars of the symbols'
''' time frames as the real-time data saves them, one text file for each symbol and time frame
''' (&lt;data path&gt;\&lt;country&gt;\&lt;exchange&gt;\&lt;symbol&gt;_&lt;type&gt;_&lt;periodicity&gt;_&lt;compression&gt;.csv,
''' a line "date,open,high,low,close,volume,open interest" a bar, oldest first, dates as
''' yyyy-MM-dd HH:mm:ss). Without a data path the store keeps its files in AppPath\Data.
''' </summary>
Public Class CLSDalriza
    Implements INSLoadSave

    ''' <summary>
    ''' Fixed width of 19 characters: SaveData uses this length to cut the date from the front of a
    ''' stored line without splitting it.
    ''' </summary>
    Private Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss"
    ''' <summary>
    ''' Used whenever a call passes no data path, and the only folder IsInstalled searches.
    ''' </summary>
    Private ReadOnly msRootPath As String

    Public Sub New(ByVal sRootPath As String)
        msRootPath = sRootPath
    End Sub

    Public ReadOnly Property [ReadOnly]() As Boolean Implements INSLoadSave.ReadOnly
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property VendorName() As String Implements INSLoadSave.VendorName
        Get
            Return NATIVEDATASOURCE
        End Get
    End Property

    ''' <summary>
    ''' Data of a symbol type is there once one of its files is.
    ''' </summary>
    Public Function IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFullHistory As Boolean) As Boolean Implements INSLoadSave.IsInstalled
        If Not Directory.Exists(msRootPath) Then Return False
        ' The type number sits between underscores in the file name, so the wildcard finds that
        ' type in any country or exchange folder; bFullHistory plays no part.
        Return Directory.GetFiles(msRootPath, "*_" & CInt(nSymbolType) & "_*.csv", SearchOption.AllDirectories).Length > 0
    End Function

    Public Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean) Implements INSLoadSave.DeleteSymbol
        Dim sFile As String = FileOf(sSymbol, sCountry, sExchange, nSymbolType, sDataPath, nPeriodicity, nCompression)
        ' A file that is not there is not an error.
        If File.Exists(sFile) Then File.Delete(sFile)
    End Sub

    ''' <summary>
    ''' The last nNumRecsToLoad bars (all when 0 or less) up to dStartTime; dLastUpdated gets when the
    ''' file was saved. No file: no bars.
    ''' </summary>
    Public Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nNumRecsToLoad As Integer, ByVal dStartTime As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date) As Integer Implements INSLoadSave.LoadData
        Dim sFile As String = FileOf(sSymbol, sCountry, sExchange, nSymbolType, sDataPath, nPeriodicity, nCompression)
        Dim colBars As New List(Of String())

        If Not File.Exists(sFile) Then Return 0
        For Each sLine As String In File.ReadAllLines(sFile)
            Dim asField() As String = sLine.Split(","c)
            ' Lines with fewer than seven fields, such as a blank last line, are skipped.
            If asField.Length < 7 Then Continue For
            ' Lines are oldest first, so reading stops at the first bar after dStartTime; a bar
            ' exactly at dStartTime is kept. A malformed date throws out of the method.
            If Date.ParseExact(asField(0), DATE_FORMAT, CultureInfo.InvariantCulture) > dStartTime Then Exit For
            colBars.Add(asField)
        Next
        ' Trimming from the front keeps the newest bars: 500 read with nNumRecsToLoad 200 drops
        ' the first 300.
        If nNumRecsToLoad > 0 AndAlso colBars.Count > nNumRecsToLoad Then colBars.RemoveRange(0, colBars.Count - nNumRecsToLoad)

        Dim nNum As Integer = colBars.Count
        ' With no bars nNum - 1 is -1, so every array comes back empty and 0 is returned.
        ReDim adDate(nNum - 1), afOpen(nNum - 1), afHigh(nNum - 1), afLow(nNum - 1), afClose(nNum - 1), afVolume(nNum - 1), afOpenInt(nNum - 1)
        For i As Integer = 0 To nNum - 1
            adDate(i) = Date.ParseExact(colBars(i)(0), DATE_FORMAT, CultureInfo.InvariantCulture)
            afOpen(i) = Single.Parse(colBars(i)(1), CultureInfo.InvariantCulture)
            afHigh(i) = Single.Parse(colBars(i)(2), CultureInfo.InvariantCulture)
            afLow(i) = Single.Parse(colBars(i)(3), CultureInfo.InvariantCulture)
            afClose(i) = Single.Parse(colBars(i)(4), CultureInfo.InvariantCulture)
            afVolume(i) = Single.Parse(colBars(i)(5), CultureInfo.InvariantCulture)
            afOpenInt(i) = Single.Parse(colBars(i)(6), CultureInfo.InvariantCulture)
        Next
        dLastUpdated = File.GetLastWriteTime(sFile)
        Return nNum
    End Function

    ''' <summary>
    ''' Writes the first nNumRec bars (added after the stored ones that are older, with bAppend),
    ''' keeping the last nMaxRecs.
    ''' </summary>
    Public Sub SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal nNumRec As Integer, ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal nMaxRecs As Integer) Implements INSLoadSave.SaveData
        Dim sFile As String = FileOf(sSymbol, sCountry, sExchange, nSymbolType, sDataPath, nPeriodicity, nCompression)
        Dim colLines As New List(Of String)

        ' An empty save returns before the file is touched, so it never truncates stored data.
        If nNumRec <= 0 Then Exit Sub
        If bAppend AndAlso File.Exists(sFile) Then
            For Each sLine As String In File.ReadAllLines(sFile)
                ' Stored lines survive only when dated strictly before the first new bar, so the
                ' new bars replace everything from that date on: stored 09:00, 09:05 and 09:10
                ' with new bars from 09:05 keep only 09:00. Without bAppend, only the new bars are
                ' written.
                If sLine.Length >= DATE_FORMAT.Length AndAlso Date.ParseExact(sLine.Substring(0, DATE_FORMAT.Length), DATE_FORMAT, CultureInfo.InvariantCulture) < adDate(0) Then colLines.Add(sLine)
            Next
        End If
        ' Only the first nNumRec entries are read, so every array must hold at least that many;
        ' "R" writes each Single so it parses back to the same value.
        For i As Integer = 0 To nNumRec - 1
            colLines.Add(String.Join(",", adDate(i).ToString(DATE_FORMAT, CultureInfo.InvariantCulture), _
                afOpen(i).ToString("R", CultureInfo.InvariantCulture), afHigh(i).ToString("R", CultureInfo.InvariantCulture), _
                afLow(i).ToString("R", CultureInfo.InvariantCulture), afClose(i).ToString("R", CultureInfo.InvariantCulture), _
                afVolume(i).ToString("R", CultureInfo.InvariantCulture), If(afOpenInt Is Nothing, 0.0!, afOpenInt(i)).ToString("R", CultureInfo.InvariantCulture)))
        Next
        ' As in LoadData, trimming from the front keeps the newest nMaxRecs lines; 0 or less keeps
        ' them all.
        If nMaxRecs > 0 AndAlso colLines.Count > nMaxRecs Then colLines.RemoveRange(0, colLines.Count - nMaxRecs)
        ' Creates the country and exchange folders on the first save.
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.WriteAllLines(sFile, colLines.ToArray())
    End Sub

    Private Function FileOf(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sDataPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        Dim sRoot As String = IIf(String.IsNullOrEmpty(sDataPath), msRootPath, sDataPath)
        ' Symbol "ES$" with type 2, periodicity 3 and compression 5 gives "ES__2_3_5.csv".
        Dim sName As String = SafeName(sSymbol) & "_" & CInt(nSymbolType) & "_" & CInt(nPeriodicity) & "_" & nCompression & ".csv"
        Return Path.Combine(Path.Combine(Path.Combine(sRoot, SafeName(sCountry)), SafeName(sExchange)), sName)
    End Function

    ' A symbol or exchange as part of a file name ($, / and the like replaced).
    Private Shared Function SafeName(ByVal sName As String) As String
        ' Nothing becomes an empty string, and Path.Combine with an empty part adds no folder
        ' level.
        Dim sText As String = If(sName, "")
        For Each c As Char In Path.GetInvalidFileNameChars()
            sText = sText.Replace(c, "_"c)
        Next
        ' "$" is allowed in file names but is still replaced here.
        Return sText.Replace("$"c, "_"c)
    End Function

End Class
