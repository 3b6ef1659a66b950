' Keeps a named group of symbols in memory and mirrors it to a text file with one symbol per line.
' Either Initialize overload must run first: one builds the file name from path, symbol and name
' through ToFileName, and the other parses symbol and name back out of an existing file name
' through ParseFileName. Load, Save, Rename and Delete all work on that stored file name. Load
' fills a SortedList keyed by each symbol's Key, and Save writes the list back through
' SymbolToString in key order, in the colon-separated forms that ParseSymbol reads. Each public
' member logs exceptions that pass the FilterNativeException filter and then returns its type's
' default value instead of throwing.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTVBA80
Imports VTUtility80
Imports VTBase80.modOTError
Imports VTVBA80.modVBA

''' <summary>
''' The three GUIDs give the class, interface and events IDs under which ComClass exposes this class
''' to COM, so changing them changes its COM identity.
''' </summary>
<ComClass("F5B4F360-DB9F-4132-B0A0-02BBD88CAA6D", "2C9F8874-DBAB-4CEB-B85B-D6E1271493A0", "82E81C5C-E34F-474B-9E06-5778D48D43A6")> _
Public Class CCustomGroup
    ''**************************************************************************************
    ''Properties
    Private msPath As String
    Private msSymbol As String
    Private msName As String
    ''' <summary>
    ''' Full path of the group's file; every file operation uses it.
    ''' </summary>
    Private msFileName As String            'FQP
    ''' <summary>
    ''' Keyed by CNSSymbol.Key, so Save and GetSymbols produce symbols sorted by key, and callers
    ''' check Contains first so a key is stored at most once.
    ''' </summary>
    Private mcolSymbols As New SortedList
    ''**************************************************************************************
    Public Sub Initialize(ByVal sPath As String, ByVal sSymbol As String, ByVal sName As String)
        Const sPROC As String = "Initialize"
        Dim sCONTEXT As String = String.Empty

        Try

            msPath = sPath
            msSymbol = sSymbol
            msName = sName
            ' For example, path "Groups", symbol "ES" and name "Indexes" give
            ' "Groups\Indexes(ES).TXT", provided SymbolToFile leaves both parts unchanged.
            msFileName = CCustomGroup.ToFileName(sPath, sSymbol, sName)

            Exit Sub

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try

    End Sub
    ''' <summary>
    ''' The file name is stored and msPath is taken from its directory, which Rename combines with.
    ''' </summary>
    Public Sub Initialize(ByVal sFileName As String)
        Const sPROC As String = "Initialize()"
        Dim sCONTEXT As String = String.Empty

        Try

            msFileName = sFileName
            msPath = Path.GetDirectoryName(sFileName)
            ' Fills msSymbol and msName by reference and ignores the Boolean result; for example,
            ' "Indexes(ES).TXT" gives name "Indexes" and symbol "ES".
            CCustomGroup.ParseFileName(sFileName, msSymbol, msName)

            Exit Sub

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try

    End Sub
    Public ReadOnly Property Symbol() As String
        Get
            Const sPROC As String = "Symbol()"
            Dim sCONTEXT As String = String.Empty

            Try

                Symbol = msSymbol

                Exit Property

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Const sPROC As String = "Name()"
            Dim sCONTEXT As String = String.Empty

            Try

                Name = msName

                Exit Property

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Const sPROC As String = "DisplayName()"
            Dim sCONTEXT As String = String.Empty

            Try

                ' For example, name "Indexes" and symbol "ES" give "Indexes (ES)".
                DisplayName = String.Format("{0} ({1})", msName, msSymbol)

                Exit Property

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Const sPROC As String = "Count()"
            Dim sCONTEXT As String = String.Empty

            Try

                Count = mcolSymbols.Count

                Exit Property

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
            End Try
        End Get
    End Property

    Public Sub Rename(ByVal sNewName As String)
        Const sPROC As String = "Rename"
        Dim sCONTEXT As String = String.Empty

        Try
            ' The stored path and symbol are kept, so only the name part of the file name changes.
            Dim sFileName As String = CCustomGroup.ToFileName(msPath, msSymbol, sNewName)

            ' When no file exists yet, only the in-memory name and file name change, and the next
            ' Save creates the file under the new name.
            If File.Exists(msFileName) Then RenameFile(msFileName, sFileName, 3)
            ' These assignments come after the rename, so if the rename throws and the exception
            ' is caught, the object keeps its old name and file name.
            msName = sNewName
            msFileName = sFileName

            Exit Sub

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the collection from the file, dropping any unsaved in-memory changes.
    ''' </summary>
    Public Sub Load()
        Const sPROC As String = "Load"
        Dim sCONTEXT As String = String.Empty

        Try
            Dim asSymbol() As String
            Dim nSymbolType As enuSymbolType
            Dim oSR As StreamReader
            Dim oSymbol As CNSSymbol
            Dim sSymbol As String
            Dim i As Integer
            Dim sText As String
            Dim sCountry As String
            Dim sExchange As String

            'clear out
            Unload()

            'get out if dne yet
            If Not File.Exists(msFileName) Then Exit Sub

            'read file
            oSR = New StreamReader(msFileName, True)
            Try
                sText = oSR.ReadToEnd()
            Finally
                ' Closing in Finally releases the file handle even when reading fails.
                oSR.Close()
            End Try

            'get out if empty
            If sText Is Nothing OrElse sText.Trim.Length = 0 Then Exit Sub

            'split into lines
            asSymbol = Split(sText.Replace(vbCr, ""), vbLf)

            'add lines to the collection
            For i = 0 To asSymbol.Length - 1
                ' Blank lines make ParseSymbol return False and are skipped; if ParseSymbol
                ' throws, the loop stops and symbols added before that line stay loaded.
                If ParseSymbol(asSymbol(i), sSymbol, sCountry, sExchange, nSymbolType) Then
                    oSymbol = New CNSSymbol(sSymbol, sCountry, sExchange, nSymbolType)
                    ' When a key appears on more than one line, the first line wins.
                    If Not mcolSymbols.Contains(oSymbol.Key) Then mcolSymbols.Add(oSymbol.Key, oSymbol)
                End If
            Next i

            Exit Sub

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try

    End Sub

    ''' <summary>
    ''' The writer creates the file or overwrites it completely, so an empty group leaves an empty
    ''' file, which Load then reads as no symbols.
    ''' </summary>
    Public Sub Save()
        Const sPROC As String = "Save"
        Dim sCONTEXT As String = String.Empty

        Try
            Dim oSymbol As CNSSymbol
            Dim oSW As StreamWriter

            'create the file writer
            oSW = New StreamWriter(msFileName)

            Try
                'save the symbols
                For Each oSymbol In mcolSymbols.Values
                    oSW.WriteLine(CCustomGroup.SymbolToString(oSymbol))
                Next oSymbol
            Finally
                oSW.Close()
            End Try

            Exit Sub

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try

    End Sub

    Public Sub Unload()
        Const sPROC As String = "Unload"
        Dim sCONTEXT As String = String.Empty

        Try

            'clear out the symbols collection
            mcolSymbols.Clear()

            Exit Sub

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try

    End Sub

    Public Sub Delete()
        Const sPROC As String = "Delete"
        Dim sCONTEXT As String = String.Empty

        Try

            'delete the file
            If File.Exists(msFileName) Then File.Delete(msFileName)

            'clear out the collection
            Unload()

            Exit Sub

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try

    End Sub

    Public Sub AddSymbol(ByVal oSymbol As CNSSymbol)
        Const sPROC As String = "AddSymbol"
        Dim sCONTEXT As String = String.Empty

        Try

            ' Adding a key that is already present is silently ignored and keeps the existing
            ' object.
            If Not mcolSymbols.Contains(oSymbol.Key) Then mcolSymbols.Add(oSymbol.Key, oSymbol)

            Exit Sub

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try

    End Sub

    Public Sub RemoveSymbol(ByVal sKey As String)
        Const sPROC As String = "RemoveSymbol"
        Dim sCONTEXT As String = String.Empty

        Try

            ' Removing a key that is not present does nothing.
            If mcolSymbols.Contains(sKey) Then mcolSymbols.Remove(sKey)

            Exit Sub

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try

    End Sub

    Public Function SymbolExists(ByVal sKey As String) As Boolean
        Const sPROC As String = "SymbolExists"
        Dim sCONTEXT As String = String.Empty

        Try

            SymbolExists = mcolSymbols.Contains(sKey)

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the count and fills the caller's array with the symbols in key order.
    ''' </summary>
    Public Function GetSymbols(ByRef aoSymbols() As CNSSymbol) As Integer
        Const sPROC As String = "GetSymbols"
        Dim sCONTEXT As String = String.Empty

        Try

            'size the array based on the size
            'of the collection
            ReDim aoSymbols(mcolSymbols.Count - 1)

            'copy the collection to the array
            mcolSymbols.Values.CopyTo(aoSymbols, 0)

            'return number of items returned
            GetSymbols = mcolSymbols.Count

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try
    End Function

    Public Function GetNumSymbols() As Integer
        Const sPROC As String = "GetNumSymbols"
        Dim sCONTEXT As String = String.Empty

        Try

            ' Returns the same value as the Count property.
            GetNumSymbols = mcolSymbols.Count

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try
    End Function
    ''' <summary>
    ''' Builds the full path of a group file; ParseFileName reverses this mapping.
    ''' </summary>
    Public Shared Function ToFileName(ByVal sPath As String, ByVal sSymbol As String, ByVal sName As String) As String
        Const sPROC As String = "ToFileName"
        Dim sCONTEXT As String = String.Empty

        Try

            'make the filenames file safe
            sSymbol = CFileDatabase.SymbolToFile(sSymbol)
            sName = CFileDatabase.SymbolToFile(sName)

            'create the fqp
            If sSymbol = String.Empty OrElse String.Compare(sSymbol, sName, True) = 0 Then
                ToFileName = Path.Combine(sPath, sName & ".TXT")
            Else
                ToFileName = Path.Combine(sPath, sName & "(" & sSymbol & ")" & ".TXT")
            End If

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try
    End Function

    ''' <summary>
    ''' Always returns True unless an exception is caught, in which case it returns False.
    ''' </summary>
    Public Shared Function ParseFileName(ByVal sFullFileName As String, ByRef sSymbol As String, ByRef sName As String) As Boolean
        Const sPROC As String = "ParseFileName"
        Dim sCONTEXT As String = String.Empty

        Try

            Dim sFileName As String = Path.GetFileNameWithoutExtension(sFullFileName)
            Dim i As Integer
            Dim j As Integer

            'clean up filename
            sFileName = CFileDatabase.MakeReadableFileName(sFileName)

            'find the symbol strings
            i = sFileName.LastIndexOf("("c)
            j = sFileName.LastIndexOf(")"c)

            'get the name and the symbol
            If (i >= 0) AndAlso (j >= 0) AndAlso (j > i) Then
                ' Only the first comma-separated entry inside the brackets is used; for example,
                ' "Grains (ZC, ZW)" gives symbol "ZC" and name "Grains".
                Dim asTemp() As String = sFileName.Substring(i + 1, (j - i - 1)).Split(","c)
                sSymbol = asTemp(0).Trim
                sName = sFileName.Substring(0, i).Trim()
            Else
                sName = sFileName.Trim
                sSymbol = sName
            End If

            ParseFileName = True

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try
    End Function

    ''' <summary>
    ''' Produces the one-line form that Save writes and ParseSymbol reads back.
    ''' </summary>
    Public Shared Function SymbolToString(ByVal oSymbol As CNSSymbol) As String
        Const sPROC As String = "SymbolToString"
        Dim sCONTEXT As String = String.Empty

        Try

            ' A country is written only together with the exchange, so a symbol with a country but
            ' an empty exchange becomes "US::ES", which ParseSymbol reads back as three parts with
            ' an empty exchange.
            If oSymbol.Country Is Nothing OrElse oSymbol.Country.Length() = 0 Then
                'NOTE: for backwards compatibility, we add the
                'country & exchange to the symbol. It will
                'be mapped to the loaded symbol database
                'dynamically -- doing it this way keeps the
                'backwards compatibility regardless of changes
                'to the FutureSource translation... all good
                'if FS adds more mnemonics, e.g.
                If oSymbol.Exchange Is Nothing OrElse oSymbol.Exchange.Length() = 0 Then
                    SymbolToString = oSymbol.Symbol
                Else
                    SymbolToString = oSymbol.Exchange & ":" & oSymbol.Symbol
                End If
            Else
                SymbolToString = oSymbol.Country & ":" & oSymbol.Exchange & ":" & oSymbol.Symbol
            End If

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try
    End Function

    Public Overloads Function ToString() As String
        Const sPROC As String = "ToString"
        Dim sCONTEXT As String = String.Empty

        Try

            ' For example, symbol "ES" and name "Indexes" give "ES-Indexes".
            ToString = msSymbol & "-" & msName

            Exit Function

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCONTEXT)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCONTEXT, False)
        End Try
    End Function

    ''' <summary>
    ''' Has no handler of its own, so any exception it raises reaches the handler in Load.
    ''' </summary>
    Private Function ParseSymbol(ByVal sFullSymbol As String, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType) As Boolean
        ' Returning False here is how Load skips blank and whitespace-only lines.
        If sFullSymbol Is Nothing Or sFullSymbol.Trim.Length = 0 Then Return False

        'split the symbol into sections
        Dim sTemp As String = sFullSymbol
        Dim asTemp() As String = sTemp.Split(":"c)

        'based on the number of element, fill in the strings
        Select Case asTemp.Length()
            ' One part such as "ES" takes both country and exchange from the defaults.
            Case 1
                'use the defaults
                sCountry = CCustomGroupManager.msDefCountry
                sExchange = CCustomGroupManager.msDefExchange
                sSymbol = asTemp(0)
            ' Two parts such as "CME:ES" are read as exchange and symbol, with the default
            ' country.
            Case 2
                'use the default country
                sCountry = CCustomGroupManager.msDefCountry
                sExchange = asTemp(0)
                sSymbol = asTemp(1)
            ' Three or more parts such as "US:CME:ES" are read as country, exchange and symbol,
            ' and anything after the third part is ignored.
            Case Else
                sCountry = asTemp(0)
                sExchange = asTemp(1)
                sSymbol = asTemp(2)
        End Select

        'get symbol type
        nSymbolType = CNSSymbol.TypeFromSymbol(sSymbol)

        'valid
        ParseSymbol = True

    End Function

End Class
