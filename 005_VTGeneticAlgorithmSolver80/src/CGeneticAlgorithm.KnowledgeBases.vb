' Persists and queries the genetic algorithm's knowledge base, a Jet database file at msPath whose
' tables are named by appending long or short suffix constants to msName. SaveInfo appends one
' result row per recorded iteration and bumps per-gene usage counters, and LoadGrid fills the
' class's long or short boundary grid and gene type arrays. The remaining methods report what
' exists: table presence, iteration counts, fitness history, and rule and signal totals. Each
' method opens its own connection, uses it and closes it, so no connection is shared between
' calls. The detailed CheckKBs overload composes the others, relying on GetNoOfIterations to size
' the arrays that GetInfo fills.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Imports VCheck.modLocalize
Imports VTBase80.modOTError

Imports VTUtility80
Imports VTUtility80.modUtility
Imports VTUtility80.modDBUtils

Partial Public Class CGeneticAlgorithm
	Implements System.Runtime.Serialization.ISerializable

      ' ********************************************************************************************************
      ' Writes the information about the best ruleset.
      ' ********************************************************************************************************
      Public Sub SaveInfo(ByVal bLong As Boolean, ByVal nIter As Integer, ByVal fFitness As Single, _
                          ByVal nNumRules As Integer, ByVal anSignalTypes() As Integer)
            ' Records one iteration's outcome for the long or short side, then increments the
            ' usage counter of each gene that applies to that side. anSignalTypes is read from
            ' index 1, one entry per row of the genes table in row order, so it must hold at least
            ' Rows.Count + 1 elements.
            Dim sSQL As String
            Dim oDataTable As DataTable
            Dim oCN As CADOConnection
            Dim i As Integer
            Dim dx As Integer, nNumIterations As Integer
            Dim sNN, sTable, sInfo As String
            Dim sNativeInfo As String = String.Empty

         Try
            ' Opens the Jet 4.0 OLE DB provider on the file at msPath in Share Deny None mode;
            ' every other method here builds the same connection string.
            oCN = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            ' The info table name is msName plus the long or short suffix; GetInfo and
            ' GetNoOfIterations later read this same table.
            sInfo = msName & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

            oCN.Open()

            ' NumericToUS makes the SQL literals use US notation whatever the current culture, so
            ' a fitness of 12.5 stays 12.5 instead of 12,5, which would split into an extra VALUES
            ' item. With no column list, the three values must match the info table's columns in
            ' order and count.
            sNN = NumericToUS(nIter) & "," & NumericToUS(fFitness) & "," & NumericToUS(nNumRules)
            sSQL = "INSERT INTO [" & sInfo & "] VALUES(" & sNN & ")"
            oCN.ExecuteNonQuery(sSQL)

            sTable = SQLFixup(msName) & "_GAGenes"
            sSQL = "SELECT * FROM [" & sTable & "]"
            oDataTable = oCN.GetDataTable(sSQL, sTable)

            ' When the genes table yields no data, only the info row has been written and the
            ' counters are left as they were.
            If (oDataTable Is Nothing) Then
                oCN.Close()
                oCN.Dispose()
                Exit Sub
            End If

            ' i runs one ahead of dx and serves both as the anSignalTypes index and as the gene's
            ' [Number] key, so genes are expected to be numbered from 1 upward in the order the
            ' rows are returned.
            i = 1
            For dx = 0 To (oDataTable.Rows.Count - 1)

                ' Signal type 0 counts for both sides, 1 only for longs and 2 only for shorts;
                ' with bLong False, a gene of type 1 is skipped while genes of type 0 and 2 are
                ' counted.
                If anSignalTypes(i) = 0 Or (IIf(bLong, anSignalTypes(i) = 1, anSignalTypes(i) = 2)) Then

                    ' Reads the current IterationsLong or IterationsShort value from the snapshot
                    ' and writes back that value plus one, so a gene at 4 becomes 5. The snapshot
                    ' is not re-read, so each gene is raised at most once per call.
                    nNumIterations = CInt(oDataTable.Rows(dx).Item("Iterations" & IIf(bLong, "Long", "Short")))
                    sSQL = "UPDATE [" & sTable & "] SET [Iterations" & IIf(bLong, "Long", "Short") & _
                           "] = " & nNumIterations + 1 & " WHERE [Number] = " & i
                    oCN.ExecuteNonQuery(sSQL)
                End If
                i = i + 1
            Next dx

            oDataTable.Dispose()
            oDataTable = Nothing

            oCN.Close()
            oCN.Dispose()
            oCN = Nothing

         Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' Only exceptions for which FilterNativeException returns True are caught here; they
            ' are logged and not rethrown, so the info row may already be inserted while some gene
            ' counters are unchanged. Other exceptions propagate to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Sub

      ' ********************************************************************************************************
      ' Loads the genetic data from the database.
      ' ********************************************************************************************************
      Public Sub LoadGrid(ByVal sUniqueID As String, ByVal nGenes As Integer, ByVal bLong As Boolean)

            ' Fills the long or short grid with each gene's bin boundaries and records each gene's
            ' type. nGenes fixes the array sizes, and mnDiscretization - 1 boundaries are stored
            ' per gene; with mnDiscretization 5 that is Bound0 to Bound3.
            Dim sSQL As String = String.Empty, sTable As String
            Dim oDataTable As DataTable
            Dim oCN As CADOConnection
            Dim dRet As Single
            Dim i As Integer, dx As Integer, nGeneType As Integer
            Dim sNativeInfo As String = String.Empty

         Try
            oCN = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            'redim the matric and array to fit short or long grid
            If bLong Then
                ' ReDim without Preserve discards any earlier grid for this side before the table
                ' is read, so if the table yields nothing the arrays stay sized but zero-filled.
                ReDim mafGridLong(nGenes - 1, mnDiscretization - 2)
                ReDim manTypeLong(nGenes - 1)
            Else
                ReDim mafGridShort(nGenes - 1, mnDiscretization - 2)
                ReDim manTypeShort(nGenes - 1)
            End If
            ' ------------------------------------------------------------
            ' Read in grid of fitness values from the database
            ' ------------------------------------------------------------

            sTable = msName & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

            sSQL = "SELECT * FROM [" & sTable & "]"

            oCN.Open()

            oDataTable = oCN.GetDataTable(sSQL, sTable)

            If (oDataTable Is Nothing) Then
                oCN.Close()
                oCN.Dispose()
                Exit Sub
            End If

            For i = 0 To (oDataTable.Rows.Count - 1)
                ' ID is 1-based in the table and becomes a 0-based array index, so every ID must
                ' lie between 1 and nGenes or the assignment throws.
                nGeneType = CInt(oDataTable.Rows(i).Item("Type"))

                If bLong Then
                    manTypeLong(CInt(oDataTable.Rows(i).Item("ID")) - 1) = nGeneType
                Else
                    manTypeShort(CInt(oDataTable.Rows(i).Item("ID")) - 1) = nGeneType
                End If

                ' Only continuous genes carry boundaries; genes of other types keep zeros in their
                ' grid row.
                If (nGeneType = enuGeneType.enuContinuous) Then
                    For dx = 0 To mnDiscretization - 2
                        ' The boundary columns are read by name, so the table must have at least
                        ' mnDiscretization - 1 columns named Bound0 upward.
                        dRet = CSng(oDataTable.Rows(i).Item("Bound" & dx))
                        If bLong Then
                            mafGridLong(CInt(oDataTable.Rows(i).Item("ID")) - 1, dx) = dRet
                        Else
                            mafGridShort(CInt(oDataTable.Rows(i).Item("ID")) - 1, dx) = dRet
                        End If
                    Next dx
                End If
            Next i

            oDataTable.Dispose()
            oDataTable = Nothing

            oCN.Close()
            oCN.Dispose()
            oCN = Nothing

         Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Sub
      Public Sub CheckKBs(ByRef bLong As Boolean, ByRef bShort As Boolean, ByRef bSamples As Boolean, _
                     ByRef sLongInfo As String, ByRef sShortInfo As String, ByRef sDataInfo As String)

            ' Builds readable summaries of the long and short runs, plus the sample date range, on
            ' top of the existence flags from the three-argument overload. A summary string whose
            ' side has no rules table is left as the caller passed it.
            Dim oDB As DAO.Database

            Dim afAvgFitnessLong() As Single, afAvgFitnessShort() As Single
            Dim anNumRulesLong() As Integer, anNumRulesShort() As Integer
            Dim dtStart, dtEnd As Date
            Dim fAvgFitnessLong, fAvgFitnessShort As Single
            Dim nNumSamples As Integer
            Dim nNumIterationsLong As Integer, nNumIterationsShort As Integer
            Dim nNumRulesLong As Integer, nNumRulesShort As Integer

            Dim oCur As CIni
            Dim sNativeInfo As String = String.Empty

         Try
            oCur = New CIni(msPath, msName)

            ' Sets the three flags first; bLong and bShort then decide which summaries are written
            ' below.
            CheckKBs(bLong, bShort, bSamples)

            GetNoOfIterations(True, nNumIterationsLong)
            ' The arrays get one slot more than the row count because GetInfo stores each row at
            ' the index held in its Iteration column. With three rows numbered 1 to 3, the arrays
            ' span 0 to 3, and index 3 supplies the final fitness and rule count.
            If (nNumIterationsLong > 0) Then
                ReDim afAvgFitnessLong(nNumIterationsLong)
                ReDim anNumRulesLong(nNumIterationsLong)
                GetInfo(True, afAvgFitnessLong, anNumRulesLong)
                fAvgFitnessLong = afAvgFitnessLong(nNumIterationsLong)
                nNumRulesLong = anNumRulesLong(nNumIterationsLong)
            End If

            GetNoOfIterations(False, nNumIterationsShort)
            If (nNumIterationsShort > 0) Then
                ReDim afAvgFitnessShort(nNumIterationsShort)
                ReDim anNumRulesShort(nNumIterationsShort)
                GetInfo(False, afAvgFitnessShort, anNumRulesShort)
                fAvgFitnessShort = afAvgFitnessShort(nNumIterationsShort)
                nNumRulesShort = anNumRulesShort(nNumIterationsShort)
            End If

            ' DAO is used only to read the info tables' LastUpdated time, which is reported as the
            ' run date; the database is opened non-exclusive and read-only.
            oDB = goDBEngine.OpenDatabase(msPath, False, True)

            If bLong Then
                    sLongInfo = TL("A Genetic Algorithm for longs was run on %1.", _
                                  CStr(oDB.TableDefs(msName & LONG_INFO_TABLE).LastUpdated)) & vbCrLf
                    sLongInfo = sLongInfo & TL("Number of Iterations: ") & NumericToUS(nNumIterationsLong) & ". " & vbCrLf
                    sLongInfo = sLongInfo & TL("Final fitness: ") & NumericToUS(CSng(Math.Round(fAvgFitnessLong, 5))) & " %. " & vbCrLf
                    sLongInfo = sLongInfo & TL("Total number of rules found: ") & NumericToUS(nNumRulesLong) & ". " & vbCrLf

                    ' Sample counts come from the settings store for this name, default 0, and are
                    ' shown only when positive.
                    nNumSamples = oCur.LoadData("Samples", "NumLong", 0)
                    If nNumSamples > 0 Then
                        sLongInfo = sLongInfo & TL("Number of collected samples: ") & nNumSamples & ". " & vbCrLf
                    End If
            End If

            If bShort Then
                    sShortInfo = TL("A Genetic Algorithm for shorts was run on %1.", _
                                    CStr(oDB.TableDefs(msName & SHORT_INFO_TABLE).LastUpdated)) & vbCrLf
                    sShortInfo = sShortInfo & TL("Number of Iterations: ") & NumericToUS(nNumIterationsShort) & ". " & vbCrLf
                    sShortInfo = sShortInfo & TL("Final fitness: ") & NumericToUS(CSng(Math.Round(fAvgFitnessShort, 5))) & " %. " & vbCrLf
                    sShortInfo = sShortInfo & TL("Total number of rules found: ") & NumericToUS(nNumRulesShort) & ". " & vbCrLf

                    nNumSamples = 0
                    nNumSamples = oCur.LoadData("Samples", "NumShort", 0)
                    If nNumSamples > 0 Then
                        sShortInfo = sShortInfo & TL("Number of collected samples: ") & nNumSamples & ". " & vbCrLf
                    End If
            End If

            oDB.Close()

            ' Today and 1/1/1970 are the defaults that mean no range was stored.
            dtStart = oCur.LoadData("Samples", "StartDate", Today)
            dtEnd = oCur.LoadData("Samples", "EndDate", #1/1/1970#)

            oCur.Dispose()

            ' The range is printed only when at least one side exists, the stored start is before
            ' today and the end is after 1/1/1970; a start equal to today suppresses it.
            If (bLong Or bShort) AndAlso dtStart < Today And dtEnd > #1/1/1970# Then
                sDataInfo = vbCrLf & "Data Collection Date Range: " & dtStart & " to " & dtEnd & "."

                ' With no long summary, the date line is preceded by extra line breaks in place of
                ' the lines the long block would fill.
                If Not bLong Then sDataInfo = vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & sDataInfo
            End If

         Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Sub
      Public Sub CheckKBs(ByRef bLong As Boolean, ByRef bShort As Boolean, ByRef bSamples As Boolean)
            ' Reports which knowledge-base tables exist: the long and short rules tables and the
            ' collected-data table. If a caught exception occurs partway, the flags already set
            ' keep their new values and the rest keep the caller's values.
            Dim oCN As CADOConnection
            Dim sNativeInfo As String = String.Empty

         Try
            oCN = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oCN.Open()

            bLong = oCN.TableExists(msName & LONG_RULES_TABLE)
            bShort = oCN.TableExists(msName & SHORT_RULES_TABLE)
            bSamples = oCN.TableExists(msName & DATA_TABLE)

            oCN.Close()
            oCN.Dispose()

         Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Sub
      Public Sub CheckKBs(ByVal tFilter As TypeGALookup, ByVal sDisabledLong As String, ByVal sDisabledShort As String, _
                          ByRef nTrainBarsCount As Integer, ByRef bLong As Boolean, ByRef nLongRules As Integer, ByRef nLongSignals As Integer, _
                          ByRef bShort As Boolean, ByRef nShortRules As Integer, ByRef nShortSignals As Integer)

            ' Counts the rules and the total of their Hits for each side, restricted by the lookup
            ' filter and by the caller's disabled-rule conditions. bLong and bShort are set True
            ' only when the matching rules table exists; otherwise they and their counts keep the
            ' caller's values. nTrainBarsCount comes from the settings store, default 0.
            Dim sSQL As String
            Dim sTable As String
            Dim oDataTable As DataTable
            Dim oCN As CADOConnection, oCur As CIni
            Dim sSQLFilter As String
            Dim sNativeInfo As String = String.Empty

         Try
            oCur = New CIni(msPath, msName)

            oCN = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            sSQLFilter = GetSQLFilter(tFilter)

            nTrainBarsCount = oCur.LoadData("TrainBarsCount", "Value", 0)

            oCur.Dispose()

            oCN.Open()

            sTable = msName & LONG_RULES_TABLE
            If oCN.TableExists(sTable) Then
                sSQL = "SELECT Count(*) As NumRules, Sum(Hits) As NumSignals FROM [" & sTable & "]"

                ' Both conditions go under a single WHERE joined by AND: filter A with disabled B
                ' gives WHERE A AND B, B alone gives WHERE B, and neither counts the whole table.
                ' sDisabledLong must be a ready-made SQL condition and not Nothing, since its
                ' Length is read.
                If (sSQLFilter.Length > 0) Then
                    sSQL = sSQL & " WHERE " & sSQLFilter
                    If (sDisabledLong.Length > 0) Then sSQL = sSQL & " AND " & sDisabledLong
                Else
                    If (sDisabledLong.Length > 0) Then sSQL = sSQL & " WHERE " & sDisabledLong
                End If

                ' An aggregate query without GROUP BY returns exactly one row even when no rules
                ' match, so Rows(0) is present.
                oDataTable = oCN.GetDataTable(sSQL, sTable)

                ' The flag is set only after the query succeeds, so a failing query leaves the
                ' caller's value in place.
                bLong = True
                nLongRules = CInt(oDataTable.Rows(0).Item("NumRules"))
                ' Sum(Hits) is Null when no rows match, so it is read only for a positive count; a
                ' zero count reports zero signals.
                If (nLongRules > 0) Then
                    nLongSignals = CInt(oDataTable.Rows(0).Item("NumSignals"))
                Else
                    nLongSignals = 0
                End If

                oDataTable.Dispose()
            End If

            sTable = msName & SHORT_RULES_TABLE
            If oCN.TableExists(sTable) Then
                sSQL = "SELECT Count(*) As NumRules, Sum(Hits) As NumSignals FROM [" & sTable & "]"

                If (sSQLFilter.Length > 0) Then
                    sSQL = sSQL & " WHERE " & sSQLFilter
                    If (sDisabledShort.Length > 0) Then sSQL = sSQL & " AND " & sDisabledShort
                Else
                    If (sDisabledShort.Length > 0) Then sSQL = sSQL & " WHERE " & sDisabledShort
                End If
                oDataTable = oCN.GetDataTable(sSQL, sTable)

                bShort = True
                nShortRules = CInt(oDataTable.Rows(0).Item("NumRules"))
                If (nShortRules > 0) Then
                    nShortSignals = CInt(oDataTable.Rows(0).Item("NumSignals"))
                Else
                    nShortSignals = 0
                End If

                oDataTable.Dispose()
            End If

            oCN.Close()
            oCN.Dispose()

         Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Sub

      Public Sub GetInfo(ByVal bLong As Boolean, ByRef afAvgFitness() As Single, ByRef anNumRules() As Integer)

            ' Fills the fitness and rule-count history of one side, placing each row at the index
            ' held in its Iteration column. The caller owns and sizes both arrays, which must
            ' reach the largest Iteration value; the detailed CheckKBs does this through
            ' GetNoOfIterations. Slots with no matching row keep their previous contents.
            Dim sSQL As String
            Dim sTable As String
            Dim oDataTable As DataTable
            Dim oCN As CADOConnection
            Dim i As Integer, nIteration As Integer
            Dim sNativeInfo As String = String.Empty

         Try
            oCN = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            sTable = SQLFixup(msName) & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
            sSQL = "SELECT * FROM [" & sTable & "]"

            oCN.Open()

            oDataTable = oCN.GetDataTable(sSQL, sTable)

            If Not (oDataTable Is Nothing) Then
                For i = 0 To (oDataTable.Rows.Count - 1)
                    nIteration = CInt(oDataTable.Rows(i).Item("Iteration"))
                    afAvgFitness(nIteration) = CSng(oDataTable.Rows(i).Item("AvgFitness"))
                    anNumRules(nIteration) = CInt(oDataTable.Rows(i).Item("RulesFound"))
                Next i

                oDataTable.Dispose()
                oDataTable = Nothing
            End If

            oCN.Close()
            oCN.Dispose()
            oCN = Nothing

         Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Sub

      Public Sub GetNoOfIterations(ByVal bLong As Boolean, ByRef lNumRecs As Integer)

            ' Returns in lNumRecs the number of rows in the side's info table, which SaveInfo
            ' grows by one per recorded iteration. lNumRecs is zeroed once the connection opens,
            ' so a missing table or an empty result yields 0.
            Dim sSQL As String
            Dim sTable As String
            Dim oDataTable As DataTable
            Dim oCN As CADOConnection
            Dim bExists As Boolean
            Dim sNativeInfo As String = String.Empty

         Try
            oCN = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            sTable = msName & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

            oCN.Open()

            bExists = oCN.TableExists(sTable)
            lNumRecs = 0

            If bExists Then
                sSQL = "SELECT * FROM [" & sTable & "]"

                oDataTable = oCN.GetDataTable(sSQL, sTable)

                If Not (oDataTable Is Nothing) Then
                    lNumRecs = oDataTable.Rows.Count

                    oDataTable.Dispose()
                    oDataTable = Nothing
                End If
            End If

            oCN.Close()
            oCN.Dispose()
            oCN = Nothing

         Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Sub

      Public Function CountRules(ByVal bLong As Boolean) As Integer
            ' Counts the rules of one side that pass CheckRequirements, reading every row of the
            ' rules table and testing each in memory rather than in SQL. nCount starts at 0, so no
            ' data gives 0. After a caught exception, execution falls past the Catch and the
            ' function returns its default of 0.
            Dim sSQL As String
            Dim sTable As String
            Dim oDataTable As DataTable
            Dim oCN As CADOConnection
            Dim i As Integer, nCount As Integer
            Dim sNativeInfo As String = String.Empty

         Try
            oCN = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            sTable = msName & IIf(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)

            sSQL = "SELECT * FROM [" & sTable & "]"

            oCN.Open()

            oDataTable = oCN.GetDataTable(sSQL, sTable)

            If Not (oDataTable Is Nothing) Then
                For i = 0 To (oDataTable.Rows.Count - 1)
                    ' Each row is judged by CheckRequirements; CountSignals uses the same test, so
                    ' the two functions cover the same set of rules.
                    If CheckRequirements(oDataTable.Rows(i)) Then nCount = nCount + 1
                Next i

                oDataTable.Dispose()
                oDataTable = Nothing
            End If

            oCN.Close()
            oCN.Dispose()
            oCN = Nothing

            Return nCount

         Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Function

      Public Function CountSignals(ByVal bLong As Boolean) As Integer
            ' Sums the Hits column over the rules of one side that pass CheckRequirements. The
            ' total builds up in the function's own return variable, which starts at 0, so after a
            ' caught exception the partial sum reached so far is returned.
            Dim sSQL As String
            Dim sTable As String
            Dim oDataTable As DataTable
            Dim oCN As CADOConnection
            Dim i As Integer
            Dim sNativeInfo As String = String.Empty

         Try
            oCN = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            sTable = msName & IIf(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
            sSQL = "SELECT * FROM [" & sTable & "]"

            oCN.Open()
            oDataTable = oCN.GetDataTable(sSQL, sTable)
            If Not (oDataTable Is Nothing) Then

                For i = 0 To (oDataTable.Rows.Count - 1)
                    If CheckRequirements(oDataTable.Rows(i)) Then
                        ' Hits is converted per row with CInt, so the running total must stay
                        ' within Integer range.
                        CountSignals = CountSignals + CInt(oDataTable.Rows(i).Item("Hits"))
                    End If
                Next i

                oDataTable.Dispose()
                oDataTable = Nothing
            End If

            oCN.Close()
            oCN.Dispose()
            oCN = Nothing
         Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
         End Try
      End Function

End Class
