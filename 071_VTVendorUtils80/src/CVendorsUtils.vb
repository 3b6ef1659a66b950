''' <summary>
''' Translation between the program's symbols and a data vendor's, by translation ID, as the
''' vendors database (Dlls\Vendors.otd, INI table "INI") keeps them: section "Symbol Translation
''' &lt;id&gt;" maps a program symbol to the vendor's. A symbol without an entry is the same for
''' both.
''' </summary>
Public Class CVendorsUtils
    Implements IDisposable

    Private Const INI_TABLE As String = "INI"
    Private Const INI_SECTION_TRANSLATION As String = "Symbol Translation "

    Private Shared moInstance As CVendorsUtils
    Private moIni As VCheck.CIni

    ''' <summary>The program's one vendor translation object.</summary>
    Public Shared Function GetInstance() As CVendorsUtils
        If moInstance Is Nothing Then moInstance = New CVendorsUtils
        Return moInstance
    End Function

    ''' <summary>Opens the vendors database (closing one opened before).</summary>
    Public Sub InitDatabase(ByVal sPath As String)
        Dispose()
        moIni = New VCheck.CIni(sPath, INI_TABLE)
    End Sub

    ''' <summary>
    ''' The vendor's symbol for a program symbol: futures through the futures translation,
    ''' indexes through the index translation, other types unchanged.
    ''' </summary>
    Public Function VendorSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFuturesTranslationID As Integer, ByVal nIndexTranslationID As Integer) As String
        If moIni Is Nothing Then Return sSymbol
        Select Case nSymbolType
            Case enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeFutureSpread, enuSymbolType.enuSymbolTypeCommodity
                Return moIni.LoadData(INI_SECTION_TRANSLATION & nFuturesTranslationID, sSymbol, sSymbol)
            Case enuSymbolType.enuSymbolTypeIndex
                Return moIni.LoadData(INI_SECTION_TRANSLATION & nIndexTranslationID, sSymbol, sSymbol)
            Case Else
                Return sSymbol
        End Select
    End Function

    ''' <summary>
    ''' The program's symbol for a vendor's symbol under the translation (sCountry and sExchange
    ''' narrow nothing: a translation is one per vendor).
    ''' </summary>
    Public Function NirvSymbol(ByVal nTranslationID As Integer, ByVal sCountry As String, ByVal sVendorSymbol As String, ByVal sExchange As String, ByVal sContributor As String, ByVal nSymbolType As enuSymbolType) As String
        Dim colSection As SortedList = Nothing
        If moIni IsNot Nothing AndAlso moIni.GetItemListInSection(INI_SECTION_TRANSLATION & nTranslationID, colSection) Then
            For Each oEntry As DictionaryEntry In colSection
                If StrComp(CStr(oEntry.Value), sVendorSymbol, CompareMethod.Text) = 0 Then Return CStr(oEntry.Key)
            Next
        End If
        Return sVendorSymbol
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If moIni IsNot Nothing Then
            moIni.Dispose()
            moIni = Nothing
        End If
    End Sub

End Class
