''' <summary>
''' Translation of a data vendor's or broker's symbols (a statement's, a feed's) into the
''' program's symbols, from the vendor symbol database (Dlls\Vendors.otd, table VendorSymbols:
''' VendorID, VendorSymbol, VendorExchange, Symbol). One instance serves the program; each use
''' opens the database (InitDatabase) and closes it again (Dispose).
''' </summary>
Public Class CVendorsUtils
    Implements IDisposable

    Private Const VENDOR_SYMBOLS_TABLE As String = "VendorSymbols"

    Private Shared moInstance As CVendorsUtils
    Private moDB As dao.Database

    Private Sub New()
    End Sub

    Public Shared Function GetInstance() As CVendorsUtils
        If moInstance Is Nothing Then moInstance = New CVendorsUtils
        Return moInstance
    End Function

    ''' <summary>
    ''' Opens the vendor symbol database at sPath; without the file nothing is translated.
    ''' </summary>
    Public Sub InitDatabase(ByVal sPath As String)
        Dispose()
        If IO.File.Exists(sPath) Then moDB = VCheck.modGlobals.goDBEngine.OpenDatabase(sPath)
    End Sub

    ''' <summary>
    ''' The program's symbol for vendor nVendorID's symbol (on sVendorExchange, when one is
    ''' given); the vendor's symbol itself when the database has no translation for it. The
    ''' table keeps no country or type, so sVendorCountry, sVendorType and nSymbolType narrow
    ''' nothing.
    ''' </summary>
    Public Function NirvSymbol(ByVal nVendorID As Integer, ByVal sVendorExchange As String, ByVal sVendorSymbol As String, ByVal sVendorCountry As String, ByVal sVendorType As String, ByVal nSymbolType As enuSymbolType) As String
        Dim oRS As dao.Recordset

        If moDB Is Nothing OrElse Not TableExists(VENDOR_SYMBOLS_TABLE) Then Return sVendorSymbol
        oRS = moDB.OpenRecordset(VENDOR_SYMBOLS_TABLE)
        Try
            Do While Not oRS.EOF
                If CInt(oRS.Fields("VendorID").Value) = nVendorID AndAlso StrComp(CStr(oRS.Fields("VendorSymbol").Value), sVendorSymbol, CompareMethod.Text) = 0 AndAlso _
                   (String.IsNullOrEmpty(sVendorExchange) OrElse StrComp(CStr(oRS.Fields("VendorExchange").Value), sVendorExchange, CompareMethod.Text) = 0) Then
                    Return CStr(oRS.Fields("Symbol").Value)
                End If
                oRS.MoveNext()
            Loop
        Finally
            oRS.Close()
        End Try
        Return sVendorSymbol
    End Function

    Private Function TableExists(ByVal sTable As String) As Boolean
        For Each oTable As dao.TableDef In moDB.TableDefs
            If StrComp(oTable.Name, sTable, CompareMethod.Text) = 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Closes the vendor symbol database.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If moDB IsNot Nothing Then moDB.Close()
        moDB = Nothing
    End Sub

End Class
