' Manages the tables of an Access database file (opened through the Jet OLEDB provider at msPath)
' that hold this solver's state: a samples table, plus grid, rules and info tables in a long and a
' short variant chosen by bLong. Each table name is built from msName plus a suffix constant.
' Public Create and Delete methods open their own connection. The private Delete overloads work on
' a connection the caller already opened, so a Create method can drop the old table and build the
' new one in one session. SaveGrid calls CreateGridTable before inserting rows. SaveRules expects
' its rules table to exist already.
Option Strict Off
Option Explicit On

Imports System.Collections
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80
Imports VTReportingEngine80.modReportingEngine
Imports VTUtility80.modDBUtils
Imports VTReportingEngine80.modRichTextUtils
Imports VTUtility80.modMath
Imports VTBase80.modOTAppVersion
Imports VTBase80.modOTError
Imports VTBase80.modOTErrorReporting
Imports VTUtility80.modFunctions
Imports VTUtility80.modStringTables

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable


#Region "Private Entity Member Vars"

    'Default values

    'Discretization grid for each features.

    'Type of each gene

#End Region 'Private Entity Member Vars

#Region "File Management"

    ' Root path of the database

    ' Name of the database

#End Region 'File Management

#Region "Properties"

#End Region 'Properties

#Region "Save State to the database "
    ''' <summary>
    ''' Reports whether the long or short grid table exists in the database, using a short-lived
    ''' connection of its own. DeleteGridTable(oConn, bLong) relies on it, so it opens a second
    ''' connection while the caller's connection is still open.
    ''' </summary>
    Public Function CheckGridTable(ByVal bLong As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Dim sTableName As String
        Dim oConn As CADOConnection
        Dim bGridTableExists As Boolean

        Try

            ' Sets the default result first, so a caught and logged exception leaves the function
            ' returning False.
            CheckGridTable = False

            ' Each method builds the same Jet connection string with msPath as the data source, so
            ' msPath must name the database file before any of these methods runs.
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            'Table name
            sTableName = SQLFixup(msName) & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

            'Open the connection
            oConn.Open()

            'Look for the grid table
            bGridTableExists = oConn.TableExists(sTableName)

            'Close the connection
            oConn.Close()

            'Release object reference
            oConn.Dispose()

            ' Close and Dispose have already run, so the existence flag is returned after the
            ' connection is released.
            Return bGridTableExists

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)

            ' Only exceptions that FilterNativeException accepts reach this point; they are
            ' logged, and the caller sees no exception. Any other exception propagates to the
            ' caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Drops the samples table that CreateDataTable builds, if it exists, and leaves the other
    ''' tables untouched.
    ''' </summary>
    Public Sub DeleteSamples()
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oConn As CADOConnection

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            oConn.Open()

            ' The existence check uses msName with DATA_TABLE, and the DROP uses msName with the
            ' literal "_Data". Neither goes through SQLFixup, which matches the name
            ' CreateDataTable gives the table.
            If oConn.TableExists(msName & DATA_TABLE) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & msName & "_Data" & "]")
            End If

            oConn.Close()

            'Release object reference
            oConn.Dispose()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub
    'Tests if the grid table requested exists. If it does the table is deleted.
    Private Sub DeleteGridTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean)

        Dim sQuery As String

        ' Builds the same grid table name that CheckGridTable builds, so the check and the DROP
        ' refer to the same table.
        sQuery = SQLFixup(msName) & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

        ' Existence is checked on a separate connection, through CheckGridTable, rather than on
        ' oConn. If that check fails and logs an error, it returns False and no DROP is issued.
        If CheckGridTable(bLong) Then
            oConn.ExecuteNonQuery("DROP TABLE [" & sQuery & "]")
        End If

    End Sub
    ''' <summary>
    ''' Public entry point that opens a connection, drops the long or short grid table if present,
    ''' and then closes the connection.
    ''' </summary>
    Public Sub DeleteGridTable(ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oConn As CADOConnection

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            oConn.Open()

            DeleteGridTable(oConn, bLong)

            oConn.Close()

            'Release object reference
            oConn.Dispose()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Drops the long or short rules table on the caller's open connection if it exists.
    ''' CreateRulesTable calls it to clear the old table before building the new one.
    ''' </summary>
    Private Sub DeleteRulesTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean)

        Dim sTableName As String

        sTableName = SQLFixup(msName) & IIf(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)

        ' Checks existence before the DROP so that a missing table needs no error handling.
        If oConn.TableExists(sTableName) Then
            oConn.ExecuteNonQuery("DROP TABLE [" & sTableName & "]")
        End If

    End Sub
    ''' <summary>
    ''' Public entry point that opens its own connection and drops the long or short rules table if
    ''' it exists.
    ''' </summary>
    Public Sub DeleteRulesTable(ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oConn As CADOConnection

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            oConn.Open()

            DeleteRulesTable(oConn, bLong)

            oConn.Close()

            'Release object reference
            oConn.Dispose()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Drops the long or short info table on the caller's open connection if it exists.
    ''' CreateInfoTable calls it before recreating the table.
    ''' </summary>
    Private Sub DeleteInfoTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean)

        Dim sTableName As String

        sTableName = SQLFixup(msName) & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

        If oConn.TableExists(sTableName) Then
            oConn.ExecuteNonQuery("DROP TABLE [" & sTableName & "]")
        End If

    End Sub
    ''' <summary>
    ''' Public entry point that opens its own connection and drops the long or short info table if
    ''' it exists.
    ''' </summary>
    Public Sub DeleteInfoTable(ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oConn As CADOConnection

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            oConn.Open()

            DeleteInfoTable(oConn, bLong)

            oConn.Close()

            'Release object reference
            oConn.Dispose()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Creates the samples table: a Rec key, symbol and date, long and short trade statistics, a
    ''' signal type and one FLOAT column per gene. The method does not drop an existing table first,
    ''' so calling it twice without DeleteSamples makes the CREATE fail.
    ''' </summary>
    Public Sub CreateDataTable(ByVal nNumGenes As Integer)
        Dim sNativeInfo As String = String.Empty

        Try

            Dim i As Integer 'counter
            Dim oConn As CADOConnection
            Dim query As String

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            ' The table name uses msName without SQLFixup, matching the name DeleteSamples checks
            ' and drops.
            query = "CREATE TABLE [" & msName & "_Data] "

            'DATE RECS Symbols and Date
            'IN TRADE RECS Bars in trade
            query += "([Rec]                  INT NOT NULL, "
            query += "[Symbol]                TEXT(255) NOT NULL, "
            query += "[Date]                  DATE NOT NULL, "

            query += "[BarsInTradeLong]       INT NOT NULL, "
            query += "[ProfitLong]            FLOAT NOT NULL, "
            query += "[APRLong]               FLOAT NOT NULL, "
            query += "[SNRLong]               FLOAT NOT NULL, "
            query += "[WildersRiskLong]       FLOAT NOT NULL, "

            query += "[ExcursionLong]         FLOAT NOT NULL, "

            query += "[VBATargetLong]         FLOAT NOT NULL, "

            query += "[BarsInTradeShort]      INT NOT NULL, "
            query += "[ProfitShort]           FLOAT NOT NULL, "
            query += "[APRShort]              FLOAT NOT NULL, "
            query += "[SNRShort]              FLOAT NOT NULL, "
            query += "[WildersRiskShort]      FLOAT NOT NULL, "

            query += "[ExcursionShort]        FLOAT NOT NULL, "

            query += "[VBATargetShort]         FLOAT NOT NULL, "

            'Add the genes
            query += "[SignalType]            INT NOT NULL, "

            ' Gene columns are numbered from 1. For example, nNumGenes = 3 adds Gene1, Gene2 and
            ' Gene3 as FLOAT columns; nNumGenes = 0 adds none.
            For i = 1 To nNumGenes
                query += "[Gene" & i & "] FLOAT NOT NULL, "
            Next i

            ' Each gene column ends with a comma, so the primary key clause doubles as the closing
            ' element and no trailing comma is left in the list.
            query += "Primary Key ([Rec]))"

            oConn.Open()

            ' The inner Finally closes and disposes the connection even if the CREATE fails,
            ' before the outer filter decides whether to log the error.
            Try
                oConn.ExecuteNonQuery(query)

            Finally
                oConn.Close()

                'Release object reference
                oConn.Dispose()
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    'Create a table for the general information of the algorithm
    Public Sub CreateInfoTable(ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oConn As CADOConnection
            Dim query As String
            Dim sTableName As String

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            sTableName = SQLFixup(msName) & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

            oConn.Open()

            ' Drops any existing info table on this connection, so each call starts the
            ' per-iteration history from empty.
            DeleteInfoTable(oConn, bLong)

            ' Iteration is the primary key, so each iteration can have one row of average fitness
            ' and rules found.
            query = "CREATE TABLE [" & sTableName & "] (" & _
                        "Iteration INT PRIMARY KEY NOT NULL, " & _
                        "AvgFitness FLOAT NOT NULL, " & _
                        "RulesFound INT NOT NULL)"

            'Execute the create table statement
            oConn.ExecuteNonQuery(query)

            oConn.Close()

            'Release object reference
            oConn.Dispose()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    'Create a table for the grid
    Public Sub CreateGridTable(ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim nCount As Integer
            Dim oConn As CADOConnection
            Dim query As String
            Dim sTableName As String

            ' Rebuilds the long or short grid table. There is one row per gene, holding its type
            ' and the inner boundaries of its discretization grid.
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            sTableName = SQLFixup(msName) & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

            oConn.Open()

            'Remove the table
            DeleteGridTable(oConn, bLong)

            'Create an empty table
            query = "CREATE TABLE [" & sTableName & "] (ID INT PRIMARY KEY NOT NULL, Type INT NOT NULL"

            'Add the boundaries
            For nCount = 0 To mnDiscretization - 2
                ' mnDiscretization bins need mnDiscretization - 1 boundaries. For example,
                ' mnDiscretization = 4 adds Bound0, Bound1 and Bound2. A value of 1 or less adds
                ' no Bound columns.
                query += ", Bound" & nCount & " FLOAT NOT NULL"
            Next nCount

            query += ")"

            'Execute the query
            oConn.ExecuteNonQuery(query)

            oConn.Close()

            'Release object reference
            oConn.Dispose()
            ' Clearing the reference after Dispose is not needed for the later steps; the local
            ' goes out of scope anyway.
            oConn = Nothing

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the long or short rules table with rule statistics and one INT column per gene. For
    ''' fewer than ten genes, it also adds a unique index over the gene columns, so that two rules
    ''' with identical genes cannot both be stored.
    ''' </summary>
    Public Sub CreateRulesTable(ByVal bLong As Boolean, ByVal nGenes As Integer)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim nCount As Integer
            Dim oConn As CADOConnection
            Dim query As String
            Dim sTableName As String

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            sTableName = SQLFixup(msName) & IIf(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)

            oConn.Open()

            ' The drop, create and index steps share one open connection. The Finally closes the
            ' connection whatever step fails.
            Try
            DeleteRulesTable(oConn, bLong)

            query = "CREATE TABLE [" & sTableName & "] (ID INT PRIMARY KEY NOT NULL, Fitness FLOAT NOT NULL," &
                "Hits INT NOT NULL, StDeviation FLOAT NOT NULL," &
                "Profit FLOAT NOT NULL, APR FLOAT NOT NULL, SNR FLOAT NOT NULL, WildersRisk FLOAT NOT NULL," &
                "HitRate FLOAT NOT NULL, AvgBarsInTrade FLOAT NOT NULL, Excursion FLOAT NOT NULL, NumActiveGenes INT NOT NULL"

            'Add the genes

            For nCount = 0 To nGenes - 1
                ' Column names start at Gene1, while the loop counter starts at 0. For example,
                ' nGenes = 3 adds Gene1, Gene2 and Gene3.
                query = query & ", Gene" & nCount + 1 & " INT NOT NULL"
            Next nCount

            query += ")"

            oConn.ExecuteNonQuery(query)

            ' The unique index is built only when nGenes is 9 or fewer. With 10 or more genes, the
            ' table is created without it and duplicate gene sets are not rejected by the
            ' database.
            If nGenes < 10 Then 'if genes more than 9 then have problems with the index.
                ' For nGenes = 3, this produces CREATE UNIQUE INDEX UniqueGenes ON [table] (Gene1,
                ' Gene2, Gene3).
                query = "CREATE UNIQUE INDEX UniqueGenes ON [" & sTableName & "] ("

                'Add the genes
                For nCount = 0 To nGenes - 1
                    query = query & "Gene" & nCount + 1
                    If nCount < nGenes - 1 Then
                        query = query & ", "
                    End If
                Next nCount
                query += ")"

                oConn.ExecuteNonQuery(query)
            End If

            Finally
                oConn.Close()

                'Release object reference
                oConn.Dispose()
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub


    ''' <summary>
    ''' Inserts the rules in matGoodRules from index nNumRecs up to its upper bound into the
    ''' existing long or short rules table. Unlike the public methods, it has no Catch: any failure,
    ''' including a unique index violation, propagates to the caller after the connection is closed.
    ''' </summary>
    Private Sub SaveRules(ByVal bLong As Boolean, ByVal nNumRecs As Integer, ByVal nGenes As Integer)

        Dim n As Integer
        Dim nCount As Integer
        Dim oConn As CADOConnection
        Dim query As String
        Dim gene As CChromosome
        Dim nMaxRule As Integer
        Dim sFields As String
        Dim sValues As String
        Dim sTableName As String

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        sTableName = SQLFixup(msName) & IIf(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)

        ' Returns before the connection is opened when there are no rules, so no connection needs
        ' closing on this path.
        If matGoodRules Is Nothing Then
            Exit Sub
        End If

        oConn.Open()

        Try
        ' The order of this column list must match the order of the values built below, for
        ' example WildersRisk after Excursion. A mismatch would silently store values in the wrong
        ' columns.
        sFields = "ID, Fitness, Hits, StDeviation, Profit, APR, SNR, HitRate, AvgBarsInTrade, Excursion, WildersRisk, NumActiveGenes"

        For n = 0 To nGenes - 1
            sFields = sFields & ", Gene" & n + 1
        Next n

        ' nNumRecs acts as the first array index to write, which lets a caller append only new
        ' rules. For example, with UBound = 9 and nNumRecs = 5, elements 5 to 9 are inserted with
        ' IDs 6 to 10.
        nMaxRule = UBound(matGoodRules)
        For n = nNumRecs To nMaxRule

            gene = matGoodRules(n)

            ' The ID is the array index plus 1, so it matches the one-based row numbering. Double
            ' statistics are narrowed to Single with CSng before NumericToUS formats them into the
            ' SQL text.
            sValues = NumericToUS(n + 1) & ", " & _
                      NumericToUS(CSng(gene.Fitness)) & ", " & _
                      NumericToUS(gene.Hits) & ", " & _
                      NumericToUS(CSng(gene.StandardDeviation)) & ", " & _
                      NumericToUS(CSng(gene.Profit)) & ", " & _
                      NumericToUS(CSng(gene.APR)) & ", " & _
                      NumericToUS(CSng(gene.SignalToNoiseRatio)) & ", " & _
                      NumericToUS(gene.HitRate) & ", " & _
                      NumericToUS(gene.AvgBarsInTrade) & ", " & _
                      NumericToUS(CSng(gene.Excursion)) & ", " & _
                      NumericToUS(CSng(gene.WildersRisk)) & ", " & _
                      NumericToUS(gene.NumActiveGenes)

            For nCount = 0 To nGenes - 1
                ' Gene values come from gene.Genes indexes 0 to nGenes - 1 and map to columns
                ' Gene1 to GeneN. Each chromosome must therefore hold at least nGenes entries.
                sValues = sValues & ", " & NumericToUS(gene.Genes(nCount))
            Next nCount

            ' Naming the columns explicitly lets the values follow sFields rather than the column
            ' order in CreateRulesTable.
            query = "INSERT INTO [" & sTableName & "] (" & sFields & ") VALUES(" & sValues & ")"

            oConn.ExecuteNonQuery(query)
            gene = Nothing

        Next n

        Finally
            ' The Finally runs both after the last insert and when an insert throws, so the
            ' connection is always closed before the exception leaves the method.
            oConn.Close()

            'Release object reference
            oConn.Dispose()
            oConn = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Recreates the long or short grid table, then writes one row per gene: its one-based ID, its
    ''' gene type and its mnDiscretization - 1 boundary values from the matching grid array.
    ''' </summary>
    Public Sub SaveGrid(ByVal nGenes As Integer, ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try

            Dim nCount As Integer
            Dim nSubCount As Integer
            Dim oConn As CADOConnection
            Dim query As String
            Dim values As String
            Dim manType() As enuGeneType 'Type of each gene
            Dim sTableName As String

            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            sTableName = SQLFixup(msName) & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

            ' Picks the gene types for the same side as the grid array chosen in the loop, so the
            ' types and boundaries in a row belong to the same long or short grid.
            If bLong Then
                manType = manTypeLong
            Else
                manType = manTypeShort
            End If

            ' CreateGridTable opens and closes its own connection, so it has finished dropping and
            ' rebuilding the table before this method's connection is opened.
            CreateGridTable(bLong)

            oConn.Open()

            'Save each gene
            For nCount = 0 To nGenes - 1
                ' The row starts with ID and Type. The gene type enum is stored as its integer
                ' value.
                values = NumericToUS(nCount + 1) & "," & NumericToUS(CInt(manType(nCount))) & ","

                ' Writes boundaries 0 to mnDiscretization - 2, the same count of Bound columns
                ' that CreateGridTable created.
                For nSubCount = 0 To mnDiscretization - 2
                    If bLong Then
                        values = values & NumericToUS(mafGridLong(nCount, nSubCount))
                    Else
                        values = values & NumericToUS(mafGridShort(nCount, nSubCount))
                    End If

                    ' The separator is skipped after the last boundary. For example, with
                    ' mnDiscretization = 4, gene 1 gives "1,type,b0,b1,b2".
                    If nSubCount < mnDiscretization - 2 Then
                        values = values & ","
                    End If

                Next nSubCount

                ' The INSERT lists no columns, so the values rely on the column order in
                ' CreateGridTable: ID, Type, then Bound0 onward.
                query = "INSERT INTO [" & sTableName & "] VALUES(" & values & ")"

                oConn.ExecuteNonQuery(query)

            Next nCount

            oConn.Close()

            'Release object reference
            oConn.Dispose()
            oConn = Nothing

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

#End Region 'Save state to the database

End Class
