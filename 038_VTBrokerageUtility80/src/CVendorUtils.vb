Imports VTBase80

''' <summary>
''' Translation between the program's symbols and a broker's (vendor's) symbols, and the forex
''' rate codes and contributors a forex connection may use. Translations and lists are kept in
''' the brokerage settings: section "Symbol Translation &lt;id&gt;" maps a program symbol to the
''' vendor's, and sections "Forex Spot Codes" and "Forex Contributors" list code = description.
''' A symbol with no translation is the same for both.
''' </summary>
Public Class CVendorUtils
    Implements IDisposable

    Private Const INI_SECTION_TRANSLATION As String = "Symbol Translation "
    Private Const INI_SECTION_FOREX_CODES As String = "Forex Spot Codes"
    Private Const INI_SECTION_FOREX_CONTRIBUTORS As String = "Forex Contributors"

    Private moIni As VCheck.CIni

    Public Sub New()
        moIni = New VCheck.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
    End Sub

    ''' <summary>
    ''' The vendor's symbol for a program symbol. Futures use the futures translation, indexes
    ''' the index translation; other types are not translated.
    ''' </summary>
    Public Function VendorSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFuturesTranslationID As Integer, ByVal nIndexTranslationID As Integer) As String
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
    ''' The program's symbol for a vendor symbol under the given translation. A forex symbol is
    ''' the vendor symbol itself: the spot code and contributor only say who quotes it and are not
    ''' part of the symbol.
    ''' </summary>
    Public Function NirvSymbol(ByVal nTranslationID As Integer, ByVal sVendorSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sForexSpotCode As String, ByVal sForexContributor As String) As String
        Dim colSection As SortedList = Nothing

        If nSymbolType = enuSymbolType.enuSymbolTypeForex Then Return sVendorSymbol
        If moIni.GetItemListInSection(INI_SECTION_TRANSLATION & nTranslationID, colSection) Then
            For Each oEntry As DictionaryEntry In colSection
                If StrComp(CStr(oEntry.Value), sVendorSymbol, CompareMethod.Text) = 0 Then Return CStr(oEntry.Key)
            Next
        End If
        Return sVendorSymbol
    End Function

    ''' <summary>
    ''' Code to description, sorted by code; empty when none is set up.
    ''' </summary>
    Public Function GetForexSpotForwardRateCodes() As SortedList
        Return LoadList(INI_SECTION_FOREX_CODES)
    End Function

    Public Function GetForexContributors() As SortedList
        Return LoadList(INI_SECTION_FOREX_CONTRIBUTORS)
    End Function

    Private Function LoadList(ByVal sSection As String) As SortedList
        Dim colSection As SortedList = Nothing
        Dim colRet As New SortedList

        If moIni.GetItemListInSection(sSection, colSection) Then
            For Each oEntry As DictionaryEntry In colSection
                colRet.Add(oEntry.Key, CStr(oEntry.Value))
            Next
        End If
        Return colRet
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If moIni IsNot Nothing Then
            moIni.Dispose()
            moIni = Nothing
        End If
    End Sub

End Class
