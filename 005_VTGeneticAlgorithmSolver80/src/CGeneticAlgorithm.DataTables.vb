' Moves genetic-algorithm strategy data between in-memory arrays or DataTables and a Jet OLE DB
' database file at msPath, where every table name starts with msName. SaveDataToTable appends one
' row per data column to the data table, GetDataTables reads the long and short rules, info and
' grid tables into the caller's DataTables, and CopyKBs recreates those tables and writes
' DataTables back into them. ValidateGATables checks each table group that CheckKBs reports for
' expected fields, types, primary key and field count. Each method builds its own connection, and
' exceptions accepted by FilterNativeException are logged through LogError. Name must be set
' before any table method runs, since msName forms every table name.
Option Strict On
Option Explicit On

Imports VTReportingEngine80
Imports VTBase80
Imports VTUtility80

Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Array layout: afData(gene, record) uses rows 1 to UBound as Gene1..GeneN and leaves row 0
    ''' unused. asInfo row 0 is the symbol and row 1 the date. afConstraintsLong and
    ''' afConstraintsShort rows 0 to 6 supply the seven per-side result fields. anSignalType has one
    ''' entry per record. Every array must have at least as many columns as afData.
    ''' </summary>
    Public Sub SaveDataToTable(ByVal afData(,) As Single, ByVal asInfo(,) As String, ByVal afConstraintsLong(,) As Single, ByVal afConstraintsShort(,) As Single, ByVal anSignalType() As Integer)
        Dim sMsg As String = String.Empty
        Try
            Dim nGene As Integer, nRows As Integer, nCols As Integer, nRow As Integer, nCol As Integer
            Dim nOffset As Integer
            Dim sSQL As String, sCurrentSQL As String
            Dim db As CADOConnection
            Dim sTable As String

            ' Rec numbers continue after the count GetDataSetSize reports for both sides. For
            ' example, an offset of 100 with five columns gives Rec 101 to 105. Rec is the primary
            ' key checked in ValidateGATables, so reusing a number would make that INSERT fail.
            nOffset = GetDataSetSize(CGeneticAlgorithm.enuRunFor.rfBoth)
            sTable = msName & DATA_TABLE

            'set up the SQL statemet to accept the data
            sSQL = "SELECT * FROM [" & sTable & "]"
            db = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            db.Open()

            sSQL = "INSERT INTO [" & sTable
            ' nRows is the last gene row index, which equals the gene count because row 0 is
            ' skipped. nCols is the last column index, so nCols + 1 records are written.
            nRows = UBound(afData, 1)
            nCols = UBound(afData, 2)

            ' The column list is built once and shared by every INSERT. The value order in the
            ' loop below must match it exactly, including Excursion before WildersRisk on each
            ' side.
            sSQL &= "] ([Rec], [Symbol], [Date], [BarsInTradeLong], [ProfitLong], [APRLong], [SNRLong], [ExcursionLong], [WildersRiskLong], [VBATargetLong], [BarsInTradeShort], [ProfitShort], [APRShort], [SNRShort], [ExcursionShort], [WildersRiskShort], [VBATargetShort], [SignalType]"
            ' Gene columns are numbered from 1 to match afData rows. With nRows = 3 the list ends
            ' "[SignalType], [Gene1], [Gene2], [Gene3]) VALUES (".
            For nGene = 1 To nRows
                sSQL &= ", [Gene" & nGene & "]"
            Next nGene
            sSQL &= ") VALUES ("

            For nCol = 0 To nCols
                ' Rec is nOffset + nCol + 1 because nCol is zero-based. Text goes through SQLFixup
                ' inside quotes and numbers through NumericToUS before being joined into the
                ' statement. Constraint rows 0 to 6 map in order to BarsInTrade, Profit, APR, SNR,
                ' Excursion, WildersRisk and VBATarget.
                sCurrentSQL = sSQL & NumericToUS(nOffset + nCol + 1) & ", '" & SQLFixup(asInfo(0, nCol)) & "', '" & SQLFixup(asInfo(1, nCol)) & "', " & NumericToUS(afConstraintsLong(0, nCol)) & ", " & NumericToUS(afConstraintsLong(1, nCol)) & ", " & NumericToUS(afConstraintsLong(2, nCol)) & ", " & NumericToUS(afConstraintsLong(3, nCol)) & ", " & NumericToUS(afConstraintsLong(4, nCol)) & ", " & NumericToUS(afConstraintsLong(5, nCol)) & ", " & NumericToUS(afConstraintsLong(6, nCol)) & ", " & NumericToUS(afConstraintsShort(0, nCol)) & ", " & NumericToUS(afConstraintsShort(1, nCol)) & ", " & NumericToUS(afConstraintsShort(2, nCol)) & ", " & NumericToUS(afConstraintsShort(3, nCol)) & ", " & NumericToUS(afConstraintsShort(4, nCol)) & ", " & NumericToUS(afConstraintsShort(5, nCol)) & ", " & NumericToUS(afConstraintsShort(6, nCol)) & ", " & NumericToUS(anSignalType(nCol))
                ' Gene values are appended in row order 1 to nRows, matching Gene1..GeneN in the
                ' column list.
                For nRow = 1 To nRows
                    sCurrentSQL &= ", " & NumericToUS(afData(nRow, nCol))
                Next nRow
                sCurrentSQL &= ")"
                ' Each record is executed as its own INSERT with no transaction, so rows already
                ' inserted stay in place if a later statement throws.
                db.ExecuteNonQuery(sCurrentSQL)
            Next nCol

            db.Close()
            db.Dispose()
            db = Nothing
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            ' sMsg carries whatever FilterNativeException put into it, and it is appended to the
            ' stack trace in the log.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' The arguments are ByRef, so the caller's variables are replaced by newly read tables. A
    ''' previous table in a slot is disposed before it is overwritten. A slot whose source table is
    ''' not loaded keeps whatever the caller passed in.
    ''' </summary>
    Public Sub GetDataTables(ByRef dtRulesL As DataTable, ByRef dtRulesS As DataTable, ByRef dtInfoL As DataTable, ByRef dtInfoS As DataTable, ByRef dtGridL As DataTable, ByRef dtGridS As DataTable)
        Dim sMsg As String = String.Empty
        Dim bLong As Boolean, bShort As Boolean
        Try
            Dim db As CADOConnection
            Dim sSQL As String

            db = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            ' CheckKBs sets bLong and bShort. Those flags alone decide whether the rules tables
            ' are read, while the info and grid tables are chosen by TableExists below.
            CheckKBs(bLong, bShort, False)
            db.Open()

            ' The long rules are ordered by ID so rows come back in a stable order. The DataTable
            ' takes the name msName & LONG_RULES_TABLE, while the query names the table by its
            ' literal suffix.
            If bLong Then
                If Not (dtRulesL Is Nothing) Then
                    dtRulesL.Dispose()
                End If
                sSQL = "SELECT * FROM [" & msName & "_Rules-L] ORDER BY ID ASC"
                'Create a new table based on the items to export
                dtRulesL = db.GetDataTable(sSQL, msName & LONG_RULES_TABLE)
            End If

            If bShort Then
                If Not (dtRulesS Is Nothing) Then
                    dtRulesS.Dispose()
                End If
                sSQL = "SELECT * FROM [" & SQLFixup(msName) & "_Rules-S] ORDER BY ID ASC"
                'Create a new table based on the items to export
                dtRulesS = db.GetDataTable(sSQL, msName & SHORT_RULES_TABLE)
            End If

            ' Info and grid tables are read whenever they exist in the database, regardless of the
            ' CheckKBs flags.
            If db.TableExists(msName & LONG_INFO_TABLE) Then
                If Not (dtInfoL Is Nothing) Then
                    dtInfoL.Dispose()
                End If
                ' Info rows are ordered by Iteration, the key that ValidateGATables expects for
                ' this table.
                sSQL = "SELECT * FROM [" & msName & "_Info-L] ORDER BY Iteration ASC"
                'Create a new table based on the items to export
                dtInfoL = db.GetDataTable(sSQL, msName & LONG_INFO_TABLE)
            End If

            If db.TableExists(msName & SHORT_INFO_TABLE) Then
                If Not (dtInfoS Is Nothing) Then
                    dtInfoS.Dispose()
                End If
                sSQL = "SELECT * FROM [" & msName & "_Info-S] ORDER BY Iteration ASC"
                'Create a new table based on the items to export
                dtInfoS = db.GetDataTable(sSQL, msName & SHORT_INFO_TABLE)
            End If

            If db.TableExists(msName & LONG_GRID_TABLE) Then
                If Not (dtGridL Is Nothing) Then
                    dtGridL.Dispose()
                End If
                sSQL = "SELECT * FROM [" & msName & "_Grid-L] ORDER BY ID ASC"
                'Create a new table based on the items to export
                dtGridL = db.GetDataTable(sSQL, msName & LONG_GRID_TABLE)
            End If

            If db.TableExists(msName & SHORT_GRID_TABLE) Then
                If Not (dtGridS Is Nothing) Then
                    dtGridS.Dispose()
                End If
                sSQL = "SELECT * FROM [" & msName & "_Grid-S] ORDER BY ID ASC"
                'Create a new table based on the items to export
                dtGridS = db.GetDataTable(sSQL, msName & SHORT_GRID_TABLE)
            End If

            db.Close()
            db.Dispose()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each non-Nothing DataTable into a freshly created table. A Nothing argument skips
    ''' that table entirely. nGenesLong and nGenesShort are used only when the rules tables are
    ''' created, so they set how many gene columns those tables get.
    ''' </summary>
    Public Sub CopyKBs(ByVal dtRulesL As DataTable, ByVal dtRulesS As DataTable, ByVal dtInfoL As DataTable, ByVal dtInfoS As DataTable, ByVal dtGridL As DataTable, ByVal dtGridS As DataTable, ByVal nGenesLong As Integer, ByVal nGenesShort As Integer)
        Dim sMsg As String = String.Empty
        Dim rs As DataTable = Nothing
        Try
            Dim db As CADOConnection
            Dim sSQL As String

            db = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            If Not (dtRulesL Is Nothing) Then
                ' The table is created before the update so that the columns selected below exist.
                ' True selects the long table and False the short one, in the same way for the
                ' info and grid calls further down.
                Call CreateRulesTable(True, nGenesLong)
                sSQL = "SELECT * FROM [" & msName & "_Rules-L] ORDER BY ID ASC"
                ' CopyAdd builds the table handed to Update from dtRulesL, and the SELECT text
                ' tells Update which table and column order to write to. The same create, copy and
                ' update sequence repeats for the other five tables.
                rs = CADOConnection.CopyAdd(dtRulesL)
                db.Update(rs, sSQL)
            End If

            If Not (dtRulesS Is Nothing) Then
                Call CreateRulesTable(False, nGenesShort)
                sSQL = "SELECT * FROM [" & msName & "_Rules-S] ORDER BY ID ASC"
                rs = CADOConnection.CopyAdd(dtRulesS)
                db.Update(rs, sSQL)
            End If

            If Not (dtInfoL Is Nothing) Then
                Call CreateInfoTable(True)
                sSQL = "SELECT * FROM [" & msName & "_Info-L] ORDER BY Iteration ASC"
                rs = CADOConnection.CopyAdd(dtInfoL)
                db.Update(rs, sSQL)
            End If

            If Not (dtInfoS Is Nothing) Then
                Call CreateInfoTable(False)
                sSQL = "SELECT * FROM [" & msName & "_Info-S] ORDER BY Iteration ASC"
                rs = CADOConnection.CopyAdd(dtInfoS)
                db.Update(rs, sSQL)
            End If

            If Not (dtGridL Is Nothing) Then
                Call CreateGridTable(True)
                sSQL = "SELECT * FROM [" & msName & "_Grid-L] ORDER BY ID ASC"
                rs = CADOConnection.CopyAdd(dtGridL)
                db.Update(rs, sSQL)
            End If

            If Not (dtGridS Is Nothing) Then
                Call CreateGridTable(False)
                sSQL = "SELECT * FROM [" & msName & "_Grid-S] ORDER BY ID ASC"
                rs = CADOConnection.CopyAdd(dtGridS)
                db.Update(rs, sSQL)
            End If

            ' rs is reused for every copy, so at this point it holds the table from the last copy
            ' that ran. It is Nothing only if every argument was Nothing.
            If Not (rs Is Nothing) Then
                rs.Dispose()
                rs = Nothing
            End If

            db.Dispose()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' nGenes sets the expected gene columns in the data table. nLongGenes and nShortGenes set them
    ''' in the long and short rules tables, and mnDiscretization sets the bound columns in the grid
    ''' tables. VB's And does not short-circuit, so every check runs even after bFieldsValid becomes
    ''' False.
    ''' </summary>
    Public Sub ValidateGATables(ByVal nGenes As Integer, ByVal nLongGenes As Integer, ByVal nShortGenes As Integer)
        Dim bLongKB As Boolean, bShortKB As Boolean, bDataKB As Boolean
        Dim sMsg As String = String.Empty
        Try
            Dim bFieldsValid As Boolean = True
            Dim i As Integer
            Dim db As CADOConnection

            db = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            ' CheckKBs sets three flags that choose which groups are checked: the data table, the
            ' long tables or the short tables. A group whose flag is False is not examined.
            CheckKBs(bLongKB, bShortKB, bDataKB)

            db.Open()

            ' The data table needs 18 fixed fields: Rec, Symbol and Date, seven long fields, seven
            ' short fields and SignalType. Gene values are Double here, unlike the Integer genes
            ' in the rules tables.
            If bDataKB Then
                bFieldsValid = bFieldsValid And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "Rec", OleDbType.Integer, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "Symbol", OleDbType.WChar, 255, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "Date", OleDbType.Date, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "BarsInTradeLong", OleDbType.Integer, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "ProfitLong", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "APRLong", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "SNRLong", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "WildersRiskLong", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "ExcursionLong", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "VBATargetLong", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "BarsInTradeShort", OleDbType.Integer, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "ProfitShort", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "APRShort", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "SNRShort", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "WildersRiskShort", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "ExcursionShort", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "VBATargetShort", OleDbType.Double, 0, True, False, Nothing) And _
                         db.FieldTypeCheck(msName & DATA_TABLE, "SignalType", OleDbType.Integer, 0, True, False, Nothing)

                ' Gene columns run from Gene1 to GeneN, matching the names SaveDataToTable
                ' inserts.
                For i = 1 To nGenes
                    bFieldsValid = bFieldsValid And db.FieldTypeCheck(msName & DATA_TABLE, "Gene" & i, OleDbType.Double, 0, True, False, Nothing)
                Next i

                bFieldsValid = bFieldsValid And db.PrimaryKeyCheck(msName & DATA_TABLE, "Rec")
                ' The total field count must equal nGenes + 18. For example, nGenes = 10 requires
                ' exactly 28 fields, so extra or missing columns fail the check.
                bFieldsValid = bFieldsValid And db.NumFieldCheck(msName & DATA_TABLE, nGenes + 18)
            End If

            If bLongKB Then
                bFieldsValid = bFieldsValid And _
                               db.FieldTypeCheck(msName & LONG_GRID_TABLE, "ID", OleDbType.Integer, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_GRID_TABLE, "Type", OleDbType.Integer, 0, True, False, Nothing)

                ' Grid tables hold Bound0 to Bound(mnDiscretization - 2), which is
                ' mnDiscretization - 1 bounds. For example, mnDiscretization = 5 needs Bound0 to
                ' Bound3.
                For i = 0 To CInt(mnDiscretization - 2)
                    bFieldsValid = bFieldsValid And db.FieldTypeCheck(msName & LONG_GRID_TABLE, "Bound" & i, OleDbType.Double, 0, True, False, Nothing)
                Next i

                'boundsNum+2 fields incl ID & type
                bFieldsValid = bFieldsValid And _
                               db.PrimaryKeyCheck(msName & LONG_GRID_TABLE, "ID")
                ' Adding ID and Type gives mnDiscretization + 1 fields, which is 6 in the example
                ' above.
                bFieldsValid = bFieldsValid And _
                               db.NumFieldCheck(msName & LONG_GRID_TABLE, mnDiscretization - 1 + 2)
            End If
            ' The short grid table is checked under the same rules as the long one, using the same
            ' mnDiscretization.
            If bShortKB Then
                bFieldsValid = bFieldsValid And _
                               db.FieldTypeCheck(msName & SHORT_GRID_TABLE, "ID", OleDbType.Integer, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_GRID_TABLE, "Type", OleDbType.Integer, 0, True, False, Nothing)

                For i = 0 To CInt(mnDiscretization - 2)
                    bFieldsValid = bFieldsValid And db.FieldTypeCheck(msName & SHORT_GRID_TABLE, "Bound" & i, OleDbType.Double, 0, True, False, Nothing)
                Next i

                'boundsNum+2 fields incl ID & type
                bFieldsValid = bFieldsValid And _
                               db.PrimaryKeyCheck(msName & SHORT_GRID_TABLE, "ID")
                bFieldsValid = bFieldsValid And _
                               db.NumFieldCheck(msName & SHORT_GRID_TABLE, mnDiscretization - 1 + 2)
            End If
            ' Long rules tables need 12 fixed fields, from ID to NumActiveGenes, plus Integer gene
            ' columns Gene1 to GeneN.
            If bLongKB Then
                bFieldsValid = bFieldsValid And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "ID", OleDbType.Integer, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "Fitness", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "Hits", OleDbType.Integer, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "StDeviation", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "Profit", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "APR", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "SNR", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "WildersRisk", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "HitRate", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "AvgBarsInTrade", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "Excursion", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & LONG_RULES_TABLE, "NumActiveGenes", OleDbType.Integer, 0, True, False, Nothing)

                For i = 1 To nLongGenes
                    bFieldsValid = bFieldsValid And db.FieldTypeCheck(msName & LONG_RULES_TABLE, "Gene" & i, OleDbType.Integer, 0, True, False, Nothing)
                Next i

                bFieldsValid = bFieldsValid And db.PrimaryKeyCheck(msName & LONG_RULES_TABLE, "ID")
                ' The field count must be nLongGenes + 12. For example, 8 long genes require 20
                ' fields.
                bFieldsValid = bFieldsValid And db.NumFieldCheck(msName & LONG_RULES_TABLE, nLongGenes + 12)

                ' The long info table is checked within the same flag as the long rules. It must
                ' have exactly three fields keyed on Iteration.
                bFieldsValid = bFieldsValid And _
                             db.FieldTypeCheck(msName & LONG_INFO_TABLE, "Iteration", OleDbType.Integer, 0, True, False, Nothing) And _
                             db.FieldTypeCheck(msName & LONG_INFO_TABLE, "AvgFitness", OleDbType.Double, 0, True, False, Nothing) And _
                             db.FieldTypeCheck(msName & LONG_INFO_TABLE, "RulesFound", OleDbType.Integer, 0, True, False, Nothing)

                bFieldsValid = bFieldsValid And db.PrimaryKeyCheck(msName & LONG_INFO_TABLE, "Iteration")
                bFieldsValid = bFieldsValid And db.NumFieldCheck(msName & LONG_INFO_TABLE, 3)
            End If

            ' The short rules and info tables mirror the long checks, using nShortGenes for the
            ' gene columns.
            If bShortKB Then
                bFieldsValid = bFieldsValid And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "ID", OleDbType.Integer, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Fitness", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Hits", OleDbType.Integer, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "StDeviation", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Profit", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "APR", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "SNR", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "WildersRisk", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "HitRate", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "AvgBarsInTrade", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Excursion", OleDbType.Double, 0, True, False, Nothing) And _
                               db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "NumActiveGenes", OleDbType.Integer, 0, True, False, Nothing)

                For i = 1 To nShortGenes
                    bFieldsValid = bFieldsValid And db.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Gene" & i, OleDbType.Integer, 0, True, False, Nothing)
                Next i

                bFieldsValid = bFieldsValid And db.PrimaryKeyCheck(msName & SHORT_RULES_TABLE, "ID")
                bFieldsValid = bFieldsValid And db.NumFieldCheck(msName & SHORT_RULES_TABLE, nShortGenes + 12)

                bFieldsValid = bFieldsValid And _
                             db.FieldTypeCheck(msName & SHORT_INFO_TABLE, "Iteration", OleDbType.Integer, 0, True, False, Nothing) And _
                             db.FieldTypeCheck(msName & SHORT_INFO_TABLE, "AvgFitness", OleDbType.Double, 0, True, False, Nothing) And _
                             db.FieldTypeCheck(msName & SHORT_INFO_TABLE, "RulesFound", OleDbType.Integer, 0, True, False, Nothing)

                bFieldsValid = bFieldsValid And db.PrimaryKeyCheck(msName & SHORT_INFO_TABLE, "Iteration")
                bFieldsValid = bFieldsValid And db.NumFieldCheck(msName & SHORT_INFO_TABLE, 3)
            End If

            db.Close()
            db.Dispose()

            ' The connection is already closed when this runs. Err.Raise throws inside the Try, so
            ' this error reaches the same Catch filter and logging as any other exception.
            If Not bFieldsValid Then
                Err.Raise(-1, _
                    "CBlockGASignals.ValidateTables", _
                    "The strategy database has an incorrect schema, and cannot be loaded!")
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' The Get wraps a plain field read in the class's usual error logging. If nothing has been
    ''' assigned, it returns Nothing.
    ''' </summary>
    Public Property Name() As String
        Get
            Dim sMsg As String = String.Empty
            Dim sName As String = Nothing
            Try
                sName = msName
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            Return sName
        End Get
        Set(ByVal value As String)
            ' Setting a new name redirects every later table operation to tables with the new
            ' prefix. Existing tables are not renamed.
            msName = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes mnNumGenes as a Short. ValidateGATables does not use this property, because it takes
    ''' its gene counts from its parameters.
    ''' </summary>
    Public Property Genes() As Short
        Get
            Dim sMsg As String = String.Empty
            Dim nGenes As Short
            Try
                nGenes = mnNumGenes
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            Return nGenes
        End Get
        Set(ByVal value As Short)
            mnNumGenes = value
        End Set
    End Property

End Class
