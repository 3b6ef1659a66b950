Option Strict Off
Option Explicit On
Imports VTBase80

''' <summary>
''' The seasonal patterns of the commodities, from the seasonality database (table "Seasonality":
''' one row for each commodity and day of the year, 1 to 366, with the day's average move).
''' Without the database there is no seasonality data.
''' </summary>
<ComClass(CSeasonality.ClassId, CSeasonality.InterfaceId)> _
Public Class CSeasonality
    Implements IDisposable

    Public Const ClassId As String = "92487F78-7C9F-4A0F-9539-511FD1FE572A"
    Public Const InterfaceId As String = "B6272F6B-92B3-48D9-9D34-81A5C4A5D08B"

    Private moDB As dao.Database
    Private ReadOnly mcolCommodities As New Dictionary(Of String, CSeasonalityData)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal sPath As String, ByVal bReadOnly As Boolean)
        If System.IO.File.Exists(sPath) Then moDB = goDBEngine.OpenDatabase(sPath, False, bReadOnly)
    End Sub

    ''' <summary>
    ''' A commodity's pattern; Nothing when it has none. bLoad False: only when it is loaded already.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sCommodity As String, Optional ByVal bLoad As Boolean = True) As CSeasonalityData
        Get
            Dim oData As CSeasonalityData = Nothing
            If moDB Is Nothing OrElse Len(sCommodity) = 0 Then Return Nothing
            SyncLock mcolCommodities
                If mcolCommodities.TryGetValue(sCommodity, oData) Then Return oData
                If Not bLoad Then Return Nothing
                Dim oQuery As dao.QueryDef = moDB.CreateQueryDef("", "PARAMETERS [parCOMMODITY] Text; SELECT * FROM Seasonality WHERE Commodity=[parCOMMODITY] ORDER BY [Day]")
                oQuery.Parameters("parCOMMODITY").Value = sCommodity
                Dim rs As dao.Recordset = oQuery.OpenRecordset()
                Try
                    If Not rs.EOF Then
                        Dim afData(365) As Single
                        Do While Not rs.EOF
                            Dim nDay As Integer = rs.Fields("Day").Value
                            If nDay >= 1 AndAlso nDay <= 366 Then afData(nDay - 1) = ScreenForNull(rs.Fields("Value").Value, 0)
                            rs.MoveNext()
                        Loop
                        oData = New CSeasonalityData(sCommodity, afData)
                    End If
                Finally
                    rs.Close()
                End Try
                mcolCommodities(sCommodity) = oData
            End SyncLock
            Return oData
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If moDB IsNot Nothing Then moDB.Close()
        moDB = Nothing
        mcolCommodities.Clear()
    End Sub

End Class

''' <summary>
''' One commodity's seasonal pattern: a value for each day of the year.
''' </summary>
<ComClass(CSeasonalityData.ClassId, CSeasonalityData.InterfaceId)> _
Public Class CSeasonalityData
    Inherits CSeasonalityBase

    Public Const ClassId As String = "B46DCF62-6910-4D4C-B31C-1CCBCABF03EF"
    Public Const InterfaceId As String = "D5AA2236-9AA3-444B-9E1F-7C0E051C656D"

    Private ReadOnly msCommodity As String
    Private ReadOnly mafData() As Single

    Friend Sub New(ByVal sCommodity As String, ByVal afData() As Single)
        msCommodity = sCommodity
        mafData = afData
    End Sub

    Public Overrides ReadOnly Property Data() As Single()
        Get
            Return mafData
        End Get
    End Property

    Public Overrides ReadOnly Property Commodity() As String
        Get
            Return msCommodity
        End Get
    End Property

    Public Overrides ReadOnly Property NumRecs() As Integer
        Get
            Return mafData.Length
        End Get
    End Property

End Class
