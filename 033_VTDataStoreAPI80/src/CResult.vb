' Reads and writes the binary items of one strategy's results for one symbol. An item is
' identified by periodicity, compression, date and item name, added to the symbol fields fixed at
' construction. LoadBinary and SaveBinary build the same cache key and seek the same index values,
' so a value written by SaveBinary is what LoadBinary returns next, taken from the shared cache
' while it is still held there. The recordset is handed in by the manager but is closed here on
' Dispose.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTBase80.modOTError
Imports dao

''' <summary>
''' The results of one strategy for one symbol (CResultsMgr.GetResult): each item is a row of the
''' strategy's Results_ table, found through the table's seek index by UniqueID, symbol, time frame,
''' date and item name, its data in DataBlob. Reads and writes go through the manager's cache.
''' </summary>
Friend Class CResult
    Inherits CVotingResultBase

    ''' <summary>
    ''' Its cache is shared by every result of the manager, which is why CacheKey names the table as
    ''' well.
    ''' </summary>
    Private moMgr As CResultsMgr
    Private msUniqueID As String
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private msTableName As String
    ''' <summary>
    ''' Opened elsewhere and handed in; this object closes it in Dispose.
    ''' </summary>
    Private moRS As Recordset

    Friend Sub New(ByVal oMgr As CResultsMgr, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, ByVal sTableName As String, ByVal oRS As Recordset)
        moMgr = oMgr
        msUniqueID = sUniqueID
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        msTableName = sTableName
        moRS = oRS
    End Sub

    ''' <summary>
    ''' Each part of the item's identity is joined with semicolons, the table first because the
    ''' cache spans tables. The date enters as ticks, so 9:30 and 9:31 on one day make separate
    ''' keys.
    ''' </summary>
    Private Function CacheKey(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String) As String
        Return msTableName & ";" & msUniqueID & ";" & msSymbol & ";" & msCountry & ";" & msExchange & ";" & CInt(mnSymbolType) & ";" & _
               CInt(nPeriodicity) & ";" & nCompression & ";" & dDate.Ticks & ";" & sItem
    End Function

    Private Sub SeekItem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String)
        ' The values follow the seek index's key order. The trailing 0 is ItemNr, the only value
        ' SaveBinary writes, so a row with another ItemNr is never found here.
        moRS.Seek("=", msUniqueID, msSymbol, msCountry, msExchange, CInt(mnSymbolType), CInt(nPeriodicity), CInt(nCompression), dDate, sItem, 0)
    End Sub

    Public Overrides Function LoadBinary(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String) As Byte()
        Dim sAns As String = String.Empty

        Try
            Dim sKey As String
            Dim abData() As Byte = Nothing

            sKey = CacheKey(nPeriodicity, nCompression, dDate, sItem)
            ' A hit returns at once, even when the cached value is Nothing, so an item known to be
            ' absent is not sought again.
            If moMgr.Cache.TryGetItem(sKey, abData) Then Return abData

            SeekItem(nPeriodicity, nCompression, dDate, sItem)
            If Not moRS.NoMatch AndAlso Not IsDBNull(moRS("DataBlob").Value) Then abData = moRS("DataBlob").Value
            ' A missing row or a NULL DataBlob is cached as Nothing.
            moMgr.Cache.SetItem(sKey, abData)
            Return abData

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            ' After logging, the function ends without a Return and so yields Nothing.
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Function

    Public Overrides Sub SaveBinary(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal abBuffer() As Byte)
        Dim sAns As String = String.Empty

        Try
            SeekItem(nPeriodicity, nCompression, dDate, sItem)
            If moRS.NoMatch Then
                moRS.AddNew()
                moRS("UniqueID").Value = msUniqueID
                moRS("Symbol").Value = msSymbol
                moRS("Country").Value = msCountry
                moRS("Exchange").Value = msExchange
                moRS("SymbolType").Value = CInt(mnSymbolType)
                moRS("Periodicity").Value = CInt(nPeriodicity)
                moRS("Compression").Value = CInt(nCompression)
                moRS("Date").Value = dDate
                moRS("Item").Value = sItem
                moRS("ItemNr").Value = 0
            Else
                moRS.Edit()
            End If
            moRS("DataBlob").Value = abBuffer
            ' Update commits the new or edited row. The cache below is refreshed only after Update
            ' succeeds, so a failed write leaves the previous cached value.
            moRS.Update()

            moMgr.Cache.SetItem(CacheKey(nPeriodicity, nCompression, dDate, sItem), abBuffer)

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Sub

    Public Overrides Sub Dispose()
        If Not moRS Is Nothing Then moRS.Close()
        ' Cleared so that a second Dispose does nothing.
        moRS = Nothing
    End Sub

End Class
