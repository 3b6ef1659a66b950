' Reads the genetic-algorithm rule and sample tables from the Jet database at msPath, whose table
' names start with msName, and turns them into arrays, SQL filter text, a report or a row count.
' Each method that opens a connection here builds its own, reads a DataTable or DataSet, and
' closes it, so no connection is kept between calls. LoadRules screens each row through
' CheckRequirements, which reads filter fields set elsewhere in the class, while GetSQLFilter
' expresses a similar set of thresholds as a WHERE fragment built from a TypeGALookup. Long and
' short rules live in separate tables chosen by a Boolean flag. Each public method logs an
' exception through LogError when FilterNativeException accepts it.
Imports System.Runtime.Serialization
Imports System.Math
Imports System.Windows.Forms
Imports System.IO
Imports VTBase80.modOTError
Imports VCheck.modLocalize
Imports VTUtility80.modDBUtils

Partial Public Class CGeneticAlgorithm
    Implements ISerializable

#Region " Member Variables "
#End Region

#Region " Constants "
#End Region

#Region " Public Function GetFitness "
    ''' <summary>
    ''' Fills the long and short fitness histories for the caller. GetNoOfIterations reports how
    ''' many iterations each side has, the arrays are sized from that count, and GetInfo then writes
    ''' the per-iteration average fitness and rule counts into them. All six parameters are ByRef so
    ''' that the re-dimensioned arrays reach the caller.
    ''' </summary>
    Public Sub GetFitness(ByRef nNumIterLong As Integer, ByRef anNumRulesLong() As Integer,
     ByRef afAvgFitnessLong() As Single, ByRef nNumIterShort As Integer, ByRef anNumRulesShort() As Integer,
     ByRef afAvgFitnessShort() As Single)
        Dim sNativeHandlerErrors As String = String.Empty

        Try

            ' LONG

            ' Get the number of iterations
            GetNoOfIterations(True, nNumIterLong)

            If nNumIterLong > 0 Then
                ' Redimension
                ReDim afAvgFitnessLong(nNumIterLong)
                ReDim anNumRulesLong(nNumIterLong)
                ' Read the values
                GetInfo(True, afAvgFitnessLong, anNumRulesLong)
            Else
                ' Just redimension as 0 elements
                ReDim afAvgFitnessLong(-1)
                ReDim anNumRulesLong(-1)
            End If

            ' SHORT

            ' Get the number of iterations
            GetNoOfIterations(False, nNumIterShort)

            ' The short side follows the same sizing rule independently, so one side can be empty
            ' while the other has data.
            If nNumIterShort > 0 Then
                ' Redimension
                ReDim afAvgFitnessShort(nNumIterShort)
                ReDim anNumRulesShort(nNumIterShort)
                ' Read the values
                GetInfo(False, afAvgFitnessShort, anNumRulesShort)
            Else
                ' Just redimension as 0 elements
                ReDim afAvgFitnessShort(-1)
                ReDim anNumRulesShort(-1)
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero,
         sNativeHandlerErrors)
            ' The native handler's text is appended to the managed stack trace; ByRef arrays keep
            ' whatever state they reached before the failure.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
             "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeHandlerErrors, False)

        End Try

    End Sub
#End Region

#Region " GetSQLFilter "
    ''' <summary>
    ''' Builds a WHERE-clause body (without the WHERE keyword) from the enabled thresholds in
    ''' tFilter, each as a bracketed comparison joined by AND. Minimums use &gt;= and the two
    ''' maximums (StDeviation, AvgBarsInTrade) use &lt;=, the same pass rules CheckRequirements
    ''' applies to rows. With nothing enabled the result is an empty string.
    ''' </summary>
    Public Function GetSQLFilter(ByVal tFilter As TypeGALookup) As String
        Dim sNativeHandlerErrors As String = String.Empty

        Try

            Dim sRetVal As String = ""

            ' Remaining filters
            ' Profit
            If tFilter.EnableMinPPT Then
                ' Every clause is appended with a trailing " AND " and the last one is trimmed at
                ' the end, which keeps each block independent of which others are enabled.
                sRetVal &= "([Profit]>=" & NumericToUS(tFilter.MinPPT) _
                 & ") AND "
            End If

            ' Hit Rate
            If tFilter.EnableMinHitRate Then
                sRetVal &= "([HitRate]>=" & NumericToUS(tFilter.MinHitRate) _
                 & ") AND "
            End If

            ' APR
            If tFilter.EnableMinAPR Then
                sRetVal &= "([APR]>=" & NumericToUS(tFilter.MinAPR) _
                 & ") AND "
            End If

            ' Hits
            If tFilter.EnableMinHits Then
                sRetVal &= "([Hits]>=" & NumericToUS(tFilter.MinHits) _
                 & ") AND "
            End If

            ' Standard Deviation
            If tFilter.EnableMaxDeviation Then
                sRetVal &= "([StDeviation]<=" & NumericToUS(tFilter.MaxDeviation) _
                 & ") AND "
            End If

            ' Min Num Active Genes
            If tFilter.EnableMinNumActiveGenes Then
                sRetVal &= "([NumActiveGenes]>=" _
                 & NumericToUS(tFilter.MinNumActiveGenes) _
                 & ") AND "
            End If

            ' Min SNR
            If tFilter.EnableMinSNR Then
                sRetVal &= "([SNR]>=" _
                 & NumericToUS(tFilter.MinSNR) _
                 & ") AND "
            End If

            ' Min WildersRisk
            If tFilter.EnableMinWildersRisk Then
                sRetVal &= "([WildersRisk]>=" _
                 & NumericToUS(tFilter.MinWildersRisk) _
                 & ") AND "
            End If

            ' Min Excursion
            If tFilter.EnableMinExcursion Then
                sRetVal &= "([Excursion]>=" _
                 & NumericToUS(tFilter.MinExcursion) _
                 & ") AND "
            End If

            ' Max Bars in Trade
            If tFilter.EnableMaxBarsInTrade Then
                sRetVal &= "([AvgBarsInTrade]<=" _
                 & NumericToUS(tFilter.MaxBarsInTrade) _
                 & ") AND "
            End If

            ' Strips the final five-character " AND ". Example: only MinPPT and MinHits enabled
            ' gives "([Profit]>=a) AND ([Hits]>=b) AND ", trimmed to "([Profit]>=a) AND
            ' ([Hits]>=b)", where a and b are the NumericToUS text of the two thresholds.
            If sRetVal.EndsWith(" AND ") Then
                sRetVal = sRetVal.Substring(0, sRetVal.Length - 5)
            End If

            Return sRetVal

        Catch ex As Exception When FilterNativeException(IntPtr.Zero,
         sNativeHandlerErrors)
            ' If an exception is caught here the function falls through and returns Nothing, which
            ' differs from the empty string of the no-filter case.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
             "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeHandlerErrors, False)

        End Try

    End Function
#End Region

#Region " Check Requirements "
    ''' <summary>
    ''' Decides whether one rule row passes the filter settings held in the class fields. When the
    ''' rule-number filter is on it is the only test and every threshold is ignored; otherwise each
    ''' enabled threshold can reject the row, and the row passes only if none does.
    ''' </summary>
    Private Function CheckRequirements(ByVal drDataRow As System.Data.DataRow) As Boolean

        If mbFilterRuleNumberEnabled Then
            ' Example: with the rule-number filter on and mnFilterRuleNumber = 12, only the row
            ' whose ID is 12 passes, even if its profit is below mfFilterProfit.
            If CInt(drDataRow("ID")) <> mnFilterRuleNumber Then
                Return False
            End If
        Else
            ' Minimums fail on strict less-than, so a value equal to the threshold passes: a
            ' profit of exactly 100 with mfFilterProfit = 100 is kept.
            If (mbFilterProfitEnabled AndAlso (CSng(drDataRow("Profit")) < mfFilterProfit)) Then
                Return False
            End If

            If (mbFilterAPREnabled AndAlso (CSng(drDataRow("APR")) < mfFilterAPR)) Then
                Return False
            End If

            ' StDeviation and AvgBarsInTrade are upper limits; they fail only when the row exceeds
            ' the threshold.
            If (mbFilterStdDevEnabled AndAlso (CSng(drDataRow("StDeviation")) > mfFilterStdDev)) Then
                Return False
            End If

            If (mbFilterHitRateEnabled AndAlso (CSng(drDataRow("HitRate")) < mfFilterHitRate)) Then
                Return False
            End If

            ' Hits and NumActiveGenes are compared as Integer, the other metrics as Single.
            If (mbFilterHitsEnabled AndAlso (CInt(drDataRow("Hits")) < mnFilterHits)) Then
                Return False
            End If

            If (mbFilterMinNumActiveGenesEnabled AndAlso (CInt(drDataRow("NumActiveGenes")) < mnFilterMinNumActiveGenes)) Then
                Return False
            End If

            If (mbFilterMinExcursionEnabled AndAlso (CSng(drDataRow("Excursion")) < mfFilterMinExcursion)) Then
                Return False
            End If

            If (mbFilterMinWildersRiskEnabled AndAlso (CSng(drDataRow("WildersRisk")) < mfFilterMinWildersRisk)) Then
                Return False
            End If

            If (mbFilterMinSNREnabled AndAlso (CSng(drDataRow("SNR")) < mfFilterMinSNR)) Then
                Return False
            End If

            If (mbFilterMaxBarsInTradeEnabled AndAlso (CSng(drDataRow("AvgBarsInTrade")) > mfFilterMaxBarsInTrade)) Then
                Return False
            End If
        End If

        Return True

    End Function

#End Region

#Region " Load Rules "
    ''' <summary>
    ''' Reads one side's rule table in ID order, copies each row that passes CheckRequirements and
    ''' uses no disabled gene into atRules, then shrinks atRules to the number kept. atRules must
    ''' arrive with a slot for every row that passes CheckRequirements, each already holding a Genes
    ''' array of at least nGenes entries, because rows are written into existing objects.
    ''' </summary>
    Public Sub LoadRules(ByVal bLong As Boolean, ByVal sFileName As String, ByVal nGenes As Integer, ByVal abDisabled() As Boolean, ByRef atRules() As VTBase80.CChromosome)
        Dim sNativeHandlerErrors As String = String.Empty

        Try

            Dim bDisabledGene As Boolean
            Dim dt As System.Data.DataTable
            Dim nCount As Integer
            Dim nCurrentGene As Integer
            Dim nValue As Integer

            ' Each call opens its own Jet OLE DB connection to the file at msPath with Mode=Share
            ' Deny None, so other connections to the same file are not locked out.
            Dim cDBM As VTUtility80.CADOConnection _
             = New VTUtility80.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
             "Jet OLEDB:Engine Type=5;" & _
             "Jet OLEDB:Compact Without Replica Repair=False;" & _
             "Jet OLEDB:Create System Database=False;" & _
             "Jet OLEDB:Database Locking Mode=1;" & _
             "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
             "Jet OLEDB:Encrypt Database=False;" & _
             "Jet OLEDB:Global Bulk Transactions=1;" & _
             "Jet OLEDB:Global Partial Bulk Ops=2;" & _
             "Jet OLEDB:Registry Path=;" & _
             "Jet OLEDB:SFP=False;" & _
             "Jet OLEDB:System database=;" & _
             "Extended Properties=;" & _
             "Mode=Share Deny None;" & _
             "Persist Security Info=False;" & _
             "Data Source=" & msPath)

            Dim sSQL As String      'sql query
            Dim sTable As String    'sql table

            ' The table is msName plus the long or short suffix constant, giving each run separate
            ' long and short rule tables.
            sTable = msName & _
             IIf(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)

            ' ORDER BY ID makes the kept rules come back in rule-number order.
            sSQL = "SELECT * FROM [" & sTable & "] ORDER By ID ASC"

            ' Open the DB
            cDBM.Open()

            'get a data table
            dt = cDBM.GetDataTable(sSQL, sTable)

            ' When GetDataTable returns Nothing no rows are copied and nCount stays 0.
            If Not dt Is Nothing Then

                For i As Integer = 0 To dt.Rows.Count - 1

                    If CheckRequirements(dt.Rows(i)) Then

                        ' Reset per row: the rule is flagged if any gene that abDisabled marks has
                        ' a value other than -1, the value DisplayRuleInfo also treats as
                        ' disabled.
                        bDisabledGene = False

                        For j As Integer = 0 To nGenes - 1

                            ' Get the gene value
                            nValue = CInt(dt.Rows(i)("Gene" & _
                             (j + 1).ToString()))
                            ' Example: abDisabled = {False, True}; a row with Gene2 = 3 is
                            ' flagged, a row with Gene2 = -1 is not.
                            bDisabledGene = bDisabledGene _
                             Or (abDisabled(j) And nValue <> -1)

                            atRules(nCount).Genes(j) = nValue

                        Next

                        ' The row is copied into slot nCount even when flagged; since nCount then
                        ' does not advance, the next accepted row overwrites that slot.
                        atRules(nCount).RuleNumber = CInt(dt.Rows(i)("ID"))
                        atRules(nCount).Fitness = CSng(dt.Rows(i)("Fitness"))
                        atRules(nCount).HitRate = CSng(dt.Rows(i)("HitRate"))
                        atRules(nCount).StandardDeviation = CSng(dt.Rows(i)("StDeviation"))
                        atRules(nCount).APR = CSng(dt.Rows(i)("APR"))
                        atRules(nCount).Hits = CInt(dt.Rows(i)("Hits"))
                        atRules(nCount).Profit = CSng(dt.Rows(i)("Profit"))
                        atRules(nCount).WildersRisk = CSng(dt.Rows(i)("WildersRisk"))
                        atRules(nCount).AvgBarsInTrade = CSng(dt.Rows(i)("AvgBarsInTrade"))
                        atRules(nCount).Excursion = CSng(dt.Rows(i)("Excursion"))
                        atRules(nCount).SignalToNoiseRatio = CSng(dt.Rows(i)("SNR"))
                        atRules(nCount).NumActiveGenes = CInt(dt.Rows(i)("NumActiveGenes"))

                        ' Only unflagged rows advance nCount, so it ends as the number of rules
                        ' kept.
                        If Not bDisabledGene Then
                            nCount += 1
                        End If

                    End If

                Next

            End If

            ' If none were kept nCount - 1 is -1 and atRules becomes zero-length. A flagged row
            ' left in the last slot is cut off here.
            ReDim Preserve atRules(nCount - 1)

            If Not dt Is Nothing Then dt.Dispose()
            dt = Nothing

            cDBM.Close()
            cDBM.Dispose()
            cDBM = Nothing

        Catch ex As Exception When FilterNativeException(IntPtr.Zero,
         sNativeHandlerErrors)
            ' A failure before this point skips the trimming ReDim, so atRules keeps its original
            ' length.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
             "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeHandlerErrors, False)

        End Try

    End Sub

#End Region

#Region " Load Good Rules "
    ''' <summary>
    ''' Replaces matGoodRules with a new chromosome for every row of the long or short rule table,
    ''' without CheckRequirements or a disabled-gene check. Unlike LoadRules it allocates each
    ''' element and its Genes array itself, so no pre-sized array is needed.
    ''' </summary>
    Public Sub LoadGoodRules(ByVal bLong As Boolean, ByVal nGenes As Integer)
        Dim sNativeHandlerErrors As String = String.Empty

        Try

            Dim dt As System.Data.DataTable
            Dim i As Integer
            Dim j As Integer

            Dim cDBM As VTUtility80.CADOConnection _
             = New VTUtility80.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
             "Jet OLEDB:Engine Type=5;" & _
             "Jet OLEDB:Compact Without Replica Repair=False;" & _
             "Jet OLEDB:Create System Database=False;" & _
             "Jet OLEDB:Database Locking Mode=1;" & _
             "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
             "Jet OLEDB:Encrypt Database=False;" & _
             "Jet OLEDB:Global Bulk Transactions=1;" & _
             "Jet OLEDB:Global Partial Bulk Ops=2;" & _
             "Jet OLEDB:Registry Path=;" & _
             "Jet OLEDB:SFP=False;" & _
             "Jet OLEDB:System database=;" & _
             "Extended Properties=;" & _
             "Mode=Share Deny None;" & _
             "Persist Security Info=False;" & _
             "Data Source=" & msPath)

            Dim sSQL As String      'sql query
            Dim sTable As String    'sql table

            sTable = msName & _
             CStr(IIf(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE))

            sSQL = "SELECT * FROM [" & sTable & "]"

            ' Open the DB
            cDBM.Open()

            'get a data table
            dt = cDBM.GetDataTable(sSQL, sTable)

            ' Cleared first so that, when the table cannot be read, matGoodRules is Nothing rather
            ' than holding rules from an earlier load.
            matGoodRules = Nothing

            ' Without a table the connection is closed here and the method returns before the
            ' loop.
            If dt Is Nothing Then
                cDBM.Close()
                cDBM.Dispose()
                Exit Sub
            End If

            ' An empty table runs no iterations, so matGoodRules stays Nothing rather than
            ' becoming a zero-length array.
            For i = 0 To dt.Rows.Count - 1

                ' ReDim Preserve grows the array by one element per row, so it has i + 1 slots at
                ' this point.
                ReDim Preserve matGoodRules(i)

                matGoodRules(i) = New VTBase80.CChromosome
                matGoodRules(i).Genes = New Integer(nGenes - 1) {}

                For j = 0 To nGenes - 1
                    ' Get the gene value
                    matGoodRules(i).Genes(j) = CInt(dt.Rows(i)("Gene" & (j + 1)))
                Next

                matGoodRules(i).Fitness = CSng(dt.Rows(i)("Fitness"))
                matGoodRules(i).Hits = CInt(dt.Rows(i)("Hits"))
                matGoodRules(i).StandardDeviation = CSng(dt.Rows(i)("StDeviation"))
                matGoodRules(i).Profit = CSng(dt.Rows(i)("Profit"))
                matGoodRules(i).APR = CSng(dt.Rows(i)("APR"))
                matGoodRules(i).HitRate = CSng(dt.Rows(i)("HitRate"))
                matGoodRules(i).WildersRisk = CSng(dt.Rows(i)("WildersRisk"))
                matGoodRules(i).AvgBarsInTrade = CSng(dt.Rows(i)("AvgBarsInTrade"))
                matGoodRules(i).Excursion = CSng(dt.Rows(i)("Excursion"))
                matGoodRules(i).SignalToNoiseRatio = CSng(dt.Rows(i)("SNR"))
                matGoodRules(i).NumActiveGenes = CInt(dt.Rows(i)("NumActiveGenes"))

            Next

            dt.Dispose()
            dt = Nothing

            cDBM.Close()
            cDBM.Dispose()
            cDBM = Nothing

        Catch ex As Exception When FilterNativeException(IntPtr.Zero,
         sNativeHandlerErrors)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
             "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeHandlerErrors, False)

        End Try

    End Sub
#End Region

#Region " Display Rule Info "
    ''' <summary>
    ''' Shows a report of the sample rows that rule nRule matches on the long or short side. It
    ''' reads the rule's gene values, turns each used gene into a range or equality test on the data
    ''' table's gene columns, selects the matching side-specific sample columns and hands the
    ''' DataSet to CGARulesReport. anSigTypes is read at indexes 1 to mnNumGenes and decides which
    ''' genes each side uses.
    ''' </summary>
    Public Sub DisplayRuleInfo(ByVal nRule As Integer, ByVal bLong As Boolean, ByVal anSigTypes() As Integer)
        Dim sNativeHandlerErrors As String = String.Empty

        Try

            Dim afEdge(,) As Single
            Dim antType() As enuGeneType
            Dim bTableExists As Boolean
            Dim dsData As System.Data.DataSet
            Dim dt As System.Data.DataTable
            Dim nCurGene As Integer
            Dim nGene As Integer
            Dim nValue As Integer

            Dim cDBM As VTUtility80.CADOConnection _
             = New VTUtility80.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
             "Jet OLEDB:Engine Type=5;" & _
             "Jet OLEDB:Compact Without Replica Repair=False;" & _
             "Jet OLEDB:Create System Database=False;" & _
             "Jet OLEDB:Database Locking Mode=1;" & _
             "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
             "Jet OLEDB:Encrypt Database=False;" & _
             "Jet OLEDB:Global Bulk Transactions=1;" & _
             "Jet OLEDB:Global Partial Bulk Ops=2;" & _
             "Jet OLEDB:Registry Path=;" & _
             "Jet OLEDB:SFP=False;" & _
             "Jet OLEDB:System database=;" & _
             "Extended Properties=;" & _
             "Mode=Share Deny None;" & _
             "Persist Security Info=False;" & _
             "Data Source=" & msPath)

            Dim rptRules As VTReportingEngine80.CGARulesReport _
             = New VTReportingEngine80.CGARulesReport

            Dim sFilter As String
            Dim sRuleTable As String
            Dim sRuleType As String

            ' The rule table name is msName & "_Rules-L" or "_Rules-S", passed through SQLFixup
            ' when placed in the query below.
            sRuleTable = msName & "_Rules-" & CStr(IIf(bLong, "L", "S"))
            sRuleType = IIf(bLong, "Long", "Short")

            ' Open db
            cDBM.Open()

            ' Does the table exist?
            bTableExists = cDBM.TableExists(msName & DATA_TABLE)

            ' Without the sample table there is nothing to match, so the user is told and Exit Try
            ' leaves the block; with no Finally the method then returns.
            If Not bTableExists Then

                MsgBox(TL("The sample data is not available. Information " & _
                 "about the rule cannot be displayed."), vbExclamation, _
                 TL("No samples available"))

                cDBM.Close()
                cDBM.Dispose()

                Exit Try

            End If


            ' Gene types and bin edges are kept per side; row nCurGene of afEdge holds the edges
            ' for the nCurGene-th gene that side uses.
            If bLong Then

                antType = manTypeLong
                afEdge = mafGridLong

            Else

                antType = manTypeShort
                afEdge = mafGridShort

            End If

            ' find the filter string for the selected chromo
            sFilter = "SELECT * FROM [" & SQLFixup(sRuleTable) & "] WHERE ID=" _
             & nRule.ToString

            ' execute query and populate database
            dt = cDBM.GetDataTable(sFilter, sRuleTable)

            ' Create the filter string
            sFilter = ""

            ' nGene walks every data-table gene column, while nCurGene counts only genes this side
            ' uses and indexes the rule row, antType and afEdge. Example: anSigTypes(1..3) = {1,
            ' 2, 0} on the long side uses data Gene1 and Gene3, read from rule columns Gene1 and
            ' Gene2. The rule row is read from dt.Rows(0), so a rule with ID nRule must exist.
            nCurGene = 0
            For nGene = 1 To mnNumGenes

                ' And binds tighter than Or, so this reads: signal type 0, or long with type 1, or
                ' short with type 2.
                If (anSigTypes(nGene) = 0 Or bLong And anSigTypes(nGene) = 1 Or Not bLong And anSigTypes(nGene) = 2) Then

                    ' Get the Gene Value
                    nValue = CInt(dt.Rows(0)("Gene" & (nCurGene + _
                     1).ToString()))

                    ' Special case, disabled
                    If nValue <> -1 Then

                        ' Is this gene continuous & >0?
                        If antType(nCurGene) = enuGeneType.enuContinuous And nValue > 0 Then
                            ' A continuous gene's value is a bin index; above bin 0 the bin's
                            ' lower edge afEdge(nCurGene, nValue - 1) becomes an inclusive bound.
                            sFilter &= "(Gene" & nGene.ToString & ">="

                            sFilter &= NumericToUS(afEdge(nCurGene, nValue - 1))

                            sFilter &= ") AND "

                        Else

                            ' Discrete genes match their stored value exactly, including 0;
                            ' continuous genes in bin 0 get no lower bound.
                            If antType(nCurGene) <> enuGeneType.enuContinuous _
                             Then
                                ' Is the gene discrete ?
                                sFilter &= "(Gene" & nGene.ToString & "=" & nValue & ") AND "

                            End If

                        End If

                        ' Is this gene continuous & < max?
                        If antType(nCurGene) = enuGeneType.enuContinuous And nValue < mnDiscretization - 1 Then
                            ' Every continuous bin except the last (mnDiscretization - 1) gets an
                            ' exclusive upper bound. Example with mnDiscretization = 4: value 0
                            ' gives Gene<edge0, value 2 gives Gene>=edge1 AND Gene<edge2, value 3
                            ' gives only Gene>=edge2.
                            sFilter &= "(Gene" & nGene.ToString & "<"

                            sFilter &= NumericToUS(afEdge(nCurGene, nValue))

                            sFilter &= ") AND "

                        End If

                    End If

                    ' Advanced for every gene this side uses, including ones whose value is -1, so
                    ' rule columns stay aligned with nCurGene.
                    nCurGene += 1

                End If

            Next

            ' Remove the last AND from the string
            If sFilter.EndsWith(" AND ") Then
                ' If every used gene is -1 the filter is empty and only the signal-type condition
                ' is applied below.
                sFilter = sFilter.Substring(0, sFilter.Length - 5)
            End If

            ' Get the samples
            sFilter = "SELECT Symbol, [Date], BarsInTrade" & sRuleType & _
             " As BarsInTrade, Profit" & sRuleType & _
             " As Profit, APR" & sRuleType & " As APR, Excursion" & _
             sRuleType & " As Excursion FROM [" & msName & _
             "_Data] WHERE ([SignalType] = 0 OR [SignalType] = " & _
             CStr(IIf(bLong, 1, 2)) & ")" & CStr(IIf(sFilter.Length > 0, " AND " & sFilter, ""))

            ' Each metric exists in Long and Short columns and is aliased to a common name, so the
            ' report reads BarsInTrade, Profit, APR and Excursion whatever the side; rows are
            ' limited to signal type 0 or the side's own type, as in the gene selection above.
            dsData = cDBM.GetDataSet(sFilter, "[" & SQLFixup(msName) & _
             "_Data]")

            ' Initialize the report
            rptRules.Initialize(msName, nRule, dsData)

            ' Create the report
            rptRules.GenerateReport(False)

            dt.Dispose()

            dsData.Dispose()

            cDBM.Close()
            cDBM.Dispose()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero,
         sNativeHandlerErrors)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
             "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeHandlerErrors, False)

        End Try

    End Sub
#End Region

#Region " GetDataSetSize "
    ''' <summary>
    ''' Counts the sample rows available for a run on the chosen side, or 0 when CheckKBs reports no
    ''' knowledge base. Long counts signal types 0 and 1, short counts 0 and 2, and rfBoth counts
    ''' every row.
    ''' </summary>
    Public Function GetDataSetSize(ByVal nRunFor As enuRunFor) As Integer
        Dim sNativeHandlerErrors As String = String.Empty

        Try

            Dim bKBExists As Boolean
            Dim bLongKBExists As Boolean
            Dim bShortKBExists As Boolean
            Dim dbDataCount As VTUtility80.CADOConnection
            Dim nRecordCount As Integer
            Dim sDataTable As String
            Dim sSQL As String
            Dim sSQL_Data As String

            ' CheckKBs sets all three flags by reference; only bKBExists decides whether the count
            ' is taken.
            CheckKBs(bLongKBExists, bShortKBExists, bKBExists)

            nRecordCount = 0
            If bKBExists Then

                sDataTable = msName & DATA_TABLE

                sSQL_Data = "SELECT COUNT (*) FROM [" & sDataTable & "]"

                ' Example: rfShort produces SELECT COUNT (*) FROM [msName & DATA_TABLE] WHERE
                ' [SignalType] = 0 OR [SignalType] = 2, while rfBoth adds no WHERE clause.
                Select Case nRunFor

                    Case enuRunFor.rfBoth

                    Case enuRunFor.rfLong
                        sSQL_Data &= " WHERE [SignalType] = 0 OR " & _
                         "[SignalType] = 1"

                    Case enuRunFor.rfShort
                        sSQL_Data &= " WHERE [SignalType] = 0 OR [SignalType]" &
                         " = 2"

                End Select

                dbDataCount = New VTUtility80.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                    "Jet OLEDB:Engine Type=5;" & _
                    "Jet OLEDB:Compact Without Replica Repair=False;" & _
                    "Jet OLEDB:Create System Database=False;" & _
                    "Jet OLEDB:Database Locking Mode=1;" & _
                    "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                    "Jet OLEDB:Encrypt Database=False;" & _
                    "Jet OLEDB:Global Bulk Transactions=1;" & _
                    "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                    "Jet OLEDB:Registry Path=;" & _
                    "Jet OLEDB:SFP=False;" & _
                    "Jet OLEDB:System database=;" & _
                    "Extended Properties=;" & _
                    "Mode=Share Deny None;" & _
                    "Persist Security Info=False;" & _
                    "Data Source=" & msPath)
                dbDataCount.Open()


                ' COUNT(*) always returns exactly one row, so the first cell holds a number even
                ' for an empty table.
                nRecordCount = CInt(dbDataCount.GetDataTable(sSQL_Data, sDataTable).Rows(0)(0))

                dbDataCount.Close()
                dbDataCount.Dispose()
                dbDataCount = Nothing

            End If

            ' If an exception is caught below, the function ends without Return and yields 0, the
            ' same value as a missing knowledge base.
            Return nRecordCount

        Catch ex As Exception When FilterNativeException(IntPtr.Zero,
         sNativeHandlerErrors)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
             "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeHandlerErrors, False)

        End Try

    End Function
#End Region
End Class
