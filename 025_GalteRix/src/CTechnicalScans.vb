' Evaluates technical scan formulas against one symbol's daily price history, and manages the text
' files that hold scan formulas on disk. Initialize prepares the shared history file, unless
' server scans are on, and creates one reusable daily data series. Each Evaluate overload
' initializes on demand, loads history up to an end date, rejects stale data, reloads the series'
' bars and runs a boolean or float formula against them. Compile passes a list to the IDE
' compiler, SaveFormulaToVBAPath writes formula text under the lists folder, and the two delete
' methods remove those files. Exceptions that pass the native-exception filter are logged, not
' rethrown, so the caller sees a default result such as False.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports VTBase80
Imports VTUtility80
Imports VTVBA80

Public Class CTechnicalScans

    ''' <summary>
    ''' Set only once the data series exists, so a run of Initialize that exits early leaves it
    ''' False and the next call that checks it retries.
    ''' </summary>
    Private mbInitialized As Boolean
    Private mnSymbolType As enuSymbolType
    ''' <summary>
    ''' Root folder for formula lists. It ends in a backslash, so DeleteList can append a list name
    ''' directly.
    ''' </summary>
    Private msVBAPath As String = AppPath & "\VBA\Lists\"
    ''' <summary>
    ''' One series shared by every Evaluate call. Each call overwrites its symbol and bars, so
    ''' evaluations must not overlap. It is kept as COTDPBase because the add-bars methods live
    ''' there.
    ''' </summary>
    Private moDP As COTDPBase

    Sub Initialize()
        Dim sNativeStack As String = String.Empty

        Try
            'Clean-up instance variable before initializing
            Call Terminate()

            ' With server scans on, the local history file is left alone. Terminate skips it under
            ' the same flag.
            If Not gbServerScans Then
                'Need to initialize all history files
                goOneHistoryFile.Initialize(True)   'True makes it update

                ' A missing file is created. An existing file is loaded only if it is not already
                ' loaded, so repeated Initialize calls do not reload it.
                If Not (goOneHistoryFile.Exists()) Then
                    goOneHistoryFile.Create()
                ElseIf Not (goOneHistoryFile.Loaded()) Then
                    goOneHistoryFile.Load()
                End If
            End If

            ' Without a data-provider manager the class stays uninitialized, and later calls will
            ' try Initialize again.
            If goDPMgr Is Nothing Then Exit Sub

            ' These symbol values only seed the series. Evaluate resets it to the scanned symbol
            ' with SetSymbol before each use.
            Dim oDP As IOTDP = goDPMgr.CreateDP("DELL", "US", "NASDAQ", enuSymbolType.gcnType_Stock, New CPeriod(enuPeriodicity.gcnDaily, 1))
            moDP = CType(oDP, COTDPBase)     'Need to get the OTDP version so we can use the add methods
            mbInitialized = True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeStack, False)

        End Try

    End Sub

    Sub Terminate()
        Dim sNativeStack As String = String.Empty

        Try
            ' Does nothing unless Initialize completed.
            If Not mbInitialized Then Exit Sub
            ' Cleared before teardown, so a second Terminate call does nothing.
            mbInitialized = False

            If Not gbServerScans Then
                goOneHistoryFile.Terminate()
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeStack, False)

        End Try

    End Sub

    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                IsInitialized = mbInitialized

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeStack, False)

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Returns the boolean formula's result for the symbol. It returns False when history cannot be
    ''' loaded, when the last bar is too old, or when a logged exception occurs.
    ''' </summary>
    Public Function Evaluate(ByVal tSymbol As TypeSymbol, ByVal oFormula As CVBATechnicalFormula) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim adLow() As Single
            Dim adHigh() As Single
            Dim adOpen() As Single
            Dim adClose() As Single
            Dim alVolume() As Single
            Dim adDate() As Date
            Dim alOpenInt() As Single
            Dim nNumRec As Integer
            Dim bReturn As Boolean
            Dim dEndDate As Date

            If Not mbInitialized Then Initialize()

            ' In lab mode, unless the profile fixes the market date, history is cut off at the
            ' lab's current time. In every other case gdNULL_DATE goes to LoadHistory, which
            ' decides what that means.
            If goProfile Is Nothing OrElse Not goProfile.FixedMarketDate Then
                If goGlobals.LabModeBegin Then
                    dEndDate = goGlobals.OT_Now()
                Else
                    dEndDate = gdNULL_DATE
                End If
            Else
                dEndDate = gdNULL_DATE
            End If

            ' LoadHistory fills the arrays by reference and sets nNumRec to the number of bars.
            If Not goOneHistoryFile.LoadHistory(tSymbol, dEndDate, adDate, adLow, adOpen, adHigh, adClose, alVolume, alOpenInt, nNumRec) Then
                Return False    'goes into VBA - make sure no error
            End If 'End of if GetHistory

            'If current day pulled in, don't count as last date
            If goGlobals.LabModeBegin Then
                ' Dates are compared by day only. If the last bar is one day before the lab date,
                ' the result is negative and the symbol fails. Unlike the float overload, this
                ' check also runs when the profile fixes the market date.
                If CompareDates(adDate(nNumRec - 1).Date, dEndDate.Date) < 0 Then
                    Return False    'data not after current date or after last close
                End If
            Else
                ' Outside lab mode the full last-bar date must not be earlier than the last
                ' completed stock session.
                If CompareDates(adDate(nNumRec - 1), gdStocksLastCompleteDate) < 0 Then
                    Return False    'data not after current date or after last close
                End If
            End If

            ' Points the shared series at the scanned symbol and attaches option data for that
            ' same symbol.
            moDP.SetSymbol(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType)
            moDP.OptionData = New COptionable(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange)

            'Make sure we clear out any old bars and reset our number of bars.  It's automatically incremented as we add bars
            'Otherwise, when the formula asks for prior date.  The DP automatically returns from the array as if
            'we're doing a calculation
            moDP.RemoveCalculations(True)
            moDP.SetNumRec(0)
            moDP.AddBarsToDP(nNumRec, adOpen, adHigh, adLow, adClose, alVolume, adDate, alOpenInt)
            ' The formula sees the whole loaded range. For example, with 250 bars it is evaluated
            ' from index 0 to 249.
            bReturn = oFormula.Evaluate(moDP, 0, moDP.NumRec - 1, goIndiLib, Nothing)
            Evaluate = bReturn

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Computes a float formula for the symbol and puts its last value in fValue. fValue is written
    ''' only on success and is left unchanged on every False return.
    ''' </summary>
    Public Function Evaluate(ByVal tSymbol As TypeSymbol, ByVal oFormula As CVBAFuncFloat, ByRef fValue As Single) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim adLow() As Single
            Dim adHigh() As Single
            Dim adOpen() As Single
            Dim adClose() As Single
            Dim alVolume() As Single
            Dim adDate() As Date
            Dim alOpenInt() As Single
            Dim nNumRec As Integer
            Dim adArray() As Single
            Dim bReturn As Boolean
            Dim dTheMaxDate As Date

            If Not mbInitialized Then Initialize()

            If goProfile Is Nothing OrElse Not goProfile.FixedMarketDate Then
                If goGlobals.LabModeBegin Then
                    dTheMaxDate = goGlobals.OT_Now
                Else
                    dTheMaxDate = gdNULL_DATE
                End If
            Else
                dTheMaxDate = gdNULL_DATE
            End If

            If Not goOneHistoryFile.LoadHistory(tSymbol, dTheMaxDate, adDate, adLow, adOpen, adHigh, adClose, alVolume, alOpenInt, nNumRec) Then
                Return False
            End If 'End of if GetHistory


            ' The stale-data check here applies only when the profile does not fix the market
            ' date.
            If goProfile Is Nothing OrElse Not goProfile.FixedMarketDate Then
                If goGlobals.LabModeBegin Then
                    If CompareDates(adDate(nNumRec - 1).Date, dTheMaxDate.Date) < 0 Then
                        Return False    'data not after current date
                    End If
                Else
                    If CompareDates(adDate(nNumRec - 1), gdStocksLastCompleteDate) < 0 Then
                        Return False    'data not after current date
                    End If
                End If
            End If

            'Prepare the data point series that we need based on the symbol we got back from the filter
            moDP.SetSymbol(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType)
            moDP.OptionData = New COptionable(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange)

            'Make sure to clear out any old bars and reset our number of bars.  It's automatically incremented as we add bars
            'Otherwise, when the formula asks for prior date.  The DP automatically returns from the array as if
            'we're doing a calculation
            moDP.RemoveCalculations(True)
            moDP.SetNumRec(0)
            moDP.AddBarsToDP(nNumRec, adOpen, adHigh, adLow, adClose, alVolume, adDate, alOpenInt)
            ' GetFloatData fills a whole series, and only its final element is kept. For example,
            ' an array of 250 values yields adArray(249). A Nothing or empty array counts as
            ' failure.
            If oFormula.GetFloatData(moDP, goIndiLib, adArray) Then
                If adArray Is Nothing OrElse adArray.Length = 0 Then
                    Return False
                End If
                fValue = adArray(adArray.Length - 1)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Compiles the technical-scan project for the named list, and errors come back through
    ''' sCompileErrors. Without an IDE, sCompileErrors is left as the caller passed it.
    ''' </summary>
    Public Sub Compile(ByVal sListName As String, ByRef sCompileErrors As String)
        Dim sNativeStack As String = String.Empty

        Try
            If Not mbInitialized Then Initialize()
            If goIDE Is Nothing Then Exit Sub

            goIDE.Compile(enuVBACompileProject.enuVBA_TechScan, sListName, False, False, True, False, gdNULL_DATE, sCompileErrors) 'Filename here is a CVBAFile so it is the FileName without extension

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeStack, False)

        End Try

    End Sub

    ''' <summary>
    ''' Writes the formula to &lt;list folder&gt;\&lt;formula name&gt;.TXT, creating the folder if
    ''' needed. The flag picks the header line. Returns True only after the file is written and
    ''' closed.
    ''' </summary>
    Public Function SaveFormulaToVBAPath(ByVal sListName As String, ByVal bBoolean As Boolean, ByVal sFormulaName As String, ByVal sFormulaText As String) As Boolean

        'Can save modified technical formula for another scan route
        Dim soStream As StreamWriter
        Dim sText As String
        Dim sListPath As String
        Dim sNativeStack As String = String.Empty

        Try
            If Not mbInitialized Then Initialize()

            sListPath = msVBAPath & "\" & sListName

            If Not Directory.Exists(sListPath) Then
                'Create it!
                Directory.CreateDirectory(sListPath)
            End If

            ' Append is False, so an existing file with the same name is overwritten.
            soStream = New StreamWriter(sListPath & "\" & sFormulaName & ".TXT", False)

            If bBoolean Then
                ' Line breaks become spaces so the formula stays a single Return statement on the
                ' second line. For example, "A >" CRLF "B" is saved as "Return A > B".
                sText = "#TechnicalFormula" & vbCrLf & "Return " & sFormulaText.Replace(vbCrLf, " ")
            Else
                sText = "#Float" & vbCrLf & "Return " & sFormulaText.Replace(vbCrLf, " ")
            End If

            soStream.Write(sText)
            soStream.Close()

            SaveFormulaToVBAPath = True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeStack, False)

        End Try

    End Function
    ''' <summary>
    ''' Deletes the list's formula files, those named &lt;ListFileName&gt;_*.TXT inside the folder
    ''' named after the list. The folder and any other files remain, and a missing folder means
    ''' nothing happens. Unlike the other methods, it does not call Initialize.
    ''' </summary>
    Public Sub DeleteList(ByVal oList As CSymbolList)
        Dim oDir As DirectoryInfo
        Dim oFiles() As FileInfo
        Dim nIndex As Integer
        Dim sNativeStack As String = String.Empty

        Try
            oDir = New DirectoryInfo(msVBAPath & oList.ListFileName & "\")

            If Not oDir.Exists Then
                Exit Sub
            End If

            ' For a list file name X, this matches files such as X_1.TXT but not X.TXT.
            oFiles = oDir.GetFiles(oList.ListFileName & "_" & "*.TXT")

            For nIndex = 0 To oFiles.Length - 1
                File.Delete(oFiles(nIndex).FullName)
            Next nIndex

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeStack, False)

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the .TXT files directly in the root lists folder. GetFiles without a search option
    ''' does not look into the per-list subfolders.
    ''' </summary>
    Public Sub DeleteAllTechnicalFormulaLists()
        Dim oDir As DirectoryInfo
        Dim oFiles() As FileInfo
        Dim nIndex As Integer
        Dim sNativeStack As String = String.Empty

        Try
            oDir = New DirectoryInfo(msVBAPath)

            If Not oDir.Exists Then
                Exit Sub
            End If

            oFiles = oDir.GetFiles("*.TXT")

            For nIndex = 0 To oFiles.Length - 1
                ' Access errors are swallowed per file so the remaining files still get deleted.
                ' Any other exception ends the loop and goes to the outer handler.
                Try
                    File.Delete(oFiles(nIndex).FullName)
                Catch ex As UnauthorizedAccessException
                    'Directory might have read-only files (ex: CVS)
                End Try
            Next nIndex

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeStack, False)

        End Try

    End Sub
End Class
