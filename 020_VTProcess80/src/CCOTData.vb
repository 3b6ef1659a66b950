' Reads Commitments of Traders rows from a DAO database and caches them per commodity. The Item
' property loads a commodity on first request with a parameterized query ordered by date, hands
' the recordset to CCOTCommodityData, and stores the result (even Nothing) in a case-insensitive
' dictionary under a lock. CCOTCommodityData copies the header fields from the first row, then
' every row's date and six position columns into arrays that its properties index by record.
' Dispose closes the database and empties the cache, after which Item returns Nothing for every
' commodity.
Option Strict Off
Option Explicit On
Imports VTBase80

''' <summary>
''' The Commitments of Traders reports of the commodities, from the COT database (table "COT": one
''' row for each commodity and report date). Without the database there is no COT data.
''' </summary>
<ComClass(CCOTData.ClassId, CCOTData.InterfaceId)> _
Public Class CCOTData
    Implements IDisposable

    Public Const ClassId As String = "271BE5AA-13FD-4DFE-A582-96AD123CC57D"
    Public Const InterfaceId As String = "2CBB38A9-4FF3-488F-9E4A-4B2330B2450E"

    Private moDB As dao.Database
    Private ReadOnly mcolCommodities As New Dictionary(Of String, CCOTCommodityData)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal sPath As String, ByVal bReadOnly As Boolean)
        ' When the file is missing, moDB stays Nothing and Item returns Nothing for every
        ' commodity.
        If System.IO.File.Exists(sPath) Then moDB = goDBEngine.OpenDatabase(sPath, False, bReadOnly)
    End Sub

    ''' <summary>
    ''' The reports of a commodity, oldest first; Nothing when there are none. bLoad False: only
    ''' when they are loaded already.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sCommodity As String, Optional ByVal bLoad As Boolean = True) As CCOTCommodityData
        Get
            Dim oData As CCOTCommodityData = Nothing
            If moDB Is Nothing OrElse Len(sCommodity) = 0 Then Return Nothing
            SyncLock mcolCommodities
                ' A cached Nothing also counts as a hit, so a commodity without rows is queried
                ' only once.
                If mcolCommodities.TryGetValue(sCommodity, oData) Then Return oData
                If Not bLoad Then Return Nothing
                ' The name is passed as a parameter rather than spliced into the SQL, and ordering
                ' by date makes record 0 the oldest report.
                Dim oQuery As dao.QueryDef = moDB.CreateQueryDef("", "PARAMETERS [parCOMMODITY] Text; SELECT * FROM COT WHERE Commodity=[parCOMMODITY] ORDER BY [Date]")
                oQuery.Parameters("parCOMMODITY").Value = sCommodity
                Dim rs As dao.Recordset = oQuery.OpenRecordset()
                Try
                    If Not rs.EOF Then oData = New CCOTCommodityData(rs)
                Finally
                    ' Runs even when the constructor throws; that exception then leaves the
                    ' property and nothing is cached.
                    rs.Close()
                End Try
                ' Stores Nothing too when the query returned no rows.
                mcolCommodities(sCommodity) = oData
            End SyncLock
            Return oData
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If moDB IsNot Nothing Then moDB.Close()
        ' With moDB cleared, later Item calls return Nothing instead of querying a closed
        ' database.
        moDB = Nothing
        mcolCommodities.Clear()
    End Sub

End Class

''' <summary>
''' One commodity's COT reports: the long and short positions of the commercial, non-commercial
''' and non-reportable traders at each report date.
''' </summary>
<ComClass(CCOTCommodityData.ClassId, CCOTCommodityData.InterfaceId)> _
Public Class CCOTCommodityData
    Inherits CCOTCommodityDataBase

    Public Const ClassId As String = "9F3BAB4E-70E5-47B6-8887-BCAF28EF26C7"
    Public Const InterfaceId As String = "7861F365-EEA9-4D9D-9021-F244CB9AD91E"

    Private ReadOnly msCommodity As String
    Private ReadOnly msExchange As String
    Private ReadOnly msDescription As String
    Private ReadOnly madDate() As Date
    Private ReadOnly mafValues(,) As Single

    Friend Sub New(ByVal rs As dao.Recordset)
        Dim colDates As New List(Of Date)
        Dim colValues As New List(Of Single())
        ' The order of these columns fixes the second index of mafValues: 0 CommercialLong through
        ' 5 UnreportableShort, as the properties below read them.
        Dim asFields() As String = {"CommercialLong", "CommercialShort", "NonCommercialLong", "NonCommercialShort", "UnreportableLong", "UnreportableShort"}

        ' The caller passes a recordset that is not at EOF, so these header values come from the
        ' first (oldest) row; Null becomes an empty string.
        msCommodity = ScreenForNull(rs.Fields("Commodity").Value, "")
        msExchange = ScreenForNull(rs.Fields("Exchange").Value, "")
        msDescription = ScreenForNull(rs.Fields("Description").Value, "")
        Do While Not rs.EOF
            Dim afRow(asFields.Length - 1) As Single
            For i As Integer = 0 To asFields.Length - 1
                ' A Null position is stored as 0.
                afRow(i) = ScreenForNull(rs.Fields(asFields(i)).Value, 0)
            Next
            colDates.Add(rs.Fields("Date").Value)
            colValues.Add(afRow)
            rs.MoveNext()
        Loop
        madDate = colDates.ToArray()
        ' ReDim takes upper bounds: 3 rows give mafValues(2, 5), which is 3 by 6.
        ReDim mafValues(madDate.Length - 1, asFields.Length - 1)
        For n As Integer = 0 To madDate.Length - 1
            For i As Integer = 0 To asFields.Length - 1
                mafValues(n, i) = colValues(n)(i)
            Next
        Next
    End Sub

    Public Overrides ReadOnly Property Commodity() As String
        Get
            Return msCommodity
        End Get
    End Property

    Public Overrides ReadOnly Property Exchange() As String
        Get
            Return msExchange
        End Get
    End Property

    Public Overrides ReadOnly Property Description() As String
        Get
            Return msDescription
        End Get
    End Property

    Public Overrides ReadOnly Property NumRecs() As Integer
        Get
            Return madDate.Length
        End Get
    End Property

    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            ' nRec is 0-based up to NumRecs - 1; anything outside that range throws.
            Return madDate(nRec)
        End Get
    End Property

    Public Overrides ReadOnly Property CommercialLong(ByVal nRec As Integer) As Single
        Get
            Return mafValues(nRec, 0)
        End Get
    End Property

    Public Overrides ReadOnly Property CommercialShort(ByVal nRec As Integer) As Single
        Get
            Return mafValues(nRec, 1)
        End Get
    End Property

    Public Overrides ReadOnly Property NonCommercialLong(ByVal nRec As Integer) As Single
        Get
            Return mafValues(nRec, 2)
        End Get
    End Property

    Public Overrides ReadOnly Property NonCommercialShort(ByVal nRec As Integer) As Single
        Get
            Return mafValues(nRec, 3)
        End Get
    End Property

    Public Overrides ReadOnly Property UnreportableLong(ByVal nRec As Integer) As Single
        Get
            Return mafValues(nRec, 4)
        End Get
    End Property

    Public Overrides ReadOnly Property UnreportableShort(ByVal nRec As Integer) As Single
        Get
            Return mafValues(nRec, 5)
        End Get
    End Property

End Class
