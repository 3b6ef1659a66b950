' Keeps one trade plan template for a strategy block: a base template that is persisted, and a
' working copy that is always rebuilt by cloning the base through the trade plan manager.
' LoadSettings reads the base from the strategy database, clones it, validates it and applies INI
' values (entry type, settings date). EditSettingsEx hands a clone to the manager's editor and,
' when the result differs from the state before editing, replaces both base and working copies and
' compiles the working one. SaveSettings writes the template and INI values back and then
' re-clones. Serialization carries the base template as bytes plus an INI snapshot, and
' DeleteSettings drops the block's two tables.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTIndicators80
Imports VTUtility80

<Serializable()> _
Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements System.Runtime.Serialization.ISerializable

#Region " DECLARATIONS "


    ''' <summary>
    ''' Set by LoadSettings from its path argument, or from the DAO database name when both a
    ''' database and a connection are passed; its file name without extension becomes
    ''' msStrategyDisplayName.
    ''' </summary>
    Private msStrategyPath As String
    Private msStrategyDisplayName As String

    'reference to local voting object. NOTE: only want to add refs here
    ' that reference other objs that aren't referenced later in base class
    ' so that Dispose won't fail
    Private moVote As CBlockVoting
    ''' <summary>
    ''' Every clone, edit, validation of spread plans and SDK update goes through this manager, so
    ''' it must be set before deserialization or LoadSettings run, or those calls fail.
    ''' </summary>
    Private moTradePlanMgr As ITradePlanManager

    ' Templates:
    Private moBaseTemplate As ITradePlanTemplate    ' Current base template
    ''' <summary>
    ''' Rebuilt as a clone of moBaseTemplate after load, deserialization, save and any accepted
    ''' edit, so changes to it never reach the base; only the base is written to the database or
    ''' serialized.
    ''' </summary>
    Private moTemplate As ITradePlanTemplate    ' Applied template derived from base
    ''' <summary>
    ''' Read from TradePlanExecution/EnterTrades with OnStandingQueue as the default. EditSettingsEx
    ''' compares it with the value captured before editing, so a change to it alone marks the block
    ''' dirty.
    ''' </summary>
    Private mnEntryType As ITradePlan.enuEntryType    ' For now, this is not stored in a template because (1) it's a common option that should appear on every template, and (2) it starts with a value associated with a particular template

    Private mbOneOrderOnly As Boolean

    ''' <summary>
    ''' True only when a base template exists and ValidateForStrategies passes; the validation error
    ''' and bad connection ID outputs are discarded everywhere this is computed.
    ''' </summary>
    Private mbTemplateValid As Boolean

#End Region

#Region " SERIALIZATION "

    'special constructor for deserialization
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)

        'Need to create new object
        Me.New()

        ' The key "manTradePlan" must match the one written in GetObjectData. Me.New() runs first,
        ' so the template is rebuilt from whatever ID, manager and display name that constructor
        ' leaves in the fields.
        Dim byTemplate() As Byte
        byTemplate = CType(oData.GetValue("manTradePlan", GetType(Byte())), Byte())
        Me.moBaseTemplate = TemplateFromBinary(Me.msUniqueID, Me.moTradePlanMgr, Me.msStrategyDisplayName, byTemplate)
        Me.moTemplate = Me.moTradePlanMgr.CloneTemplate(Me.moBaseTemplate)

        Dim eValid As ITradePlan.enuValidationError
        Dim sBadConnectionID As String
        ' AndAlso skips validation when the bytes produced no template, leaving the flag False.
        Me.mbTemplateValid = ((Not Me.moBaseTemplate Is Nothing) AndAlso Me.moBaseTemplate.ValidateForStrategies(eValid, sBadConnectionID))
        Dim oIni As CIni = DirectCast(oData.GetValue("oIni", GetType(CIni)), CIni)

        ' Restores the entry type and settings date from the serialized INI snapshot. The two
        ' lines after it then override the restored date with Now and set mbDirty, so a
        ' deserialized block counts as changed.
        Me.ApplySettings(oIni)

        mbDirty = True
        Me.mdSettingsDate = Now
    End Sub

    ''' <summary>
    ''' Writes only the base template and the INI values; the working template is not stored,
    ''' because the deserialization constructor clones it again from the base.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

        ' Serialize the template as well, in case the user has added new templates in the Strategy Editor but not saved them in the profile:
        Dim oIni As New CIni
        Dim byTemplate() As Byte
        TemplateToBinary(Me.moBaseTemplate, byTemplate)
        oData.AddValue("manTradePlan", byTemplate, GetType(Byte()))

        Me.SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))

    End Sub


#End Region

#Region " IOTStrategyBlock "

    ''' <summary>
    ''' Every member below wraps its body the same way: an exception that passes the
    ''' FilterNativeException filter is logged with the native info appended and then swallowed, so
    ''' a function returns whatever it had assigned so far, or its type's default.
    ''' </summary>
    Overrides Function Name() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Name = BLOCK_NAME
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the translated "No Trade Plan" unless a base template with a non-Nothing name
    ''' exists; a base template named "Breakout" gives "Based on: Breakout" after translation.
    ''' </summary>
    Overrides Function Description() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sDescript As String
            Const NO_TP As String = "No Trade Plan"
            sDescript = TL(NO_TP)
            If Not Me.moBaseTemplate Is Nothing AndAlso Not Me.moBaseTemplate.TemplateName Is Nothing Then
                sDescript = TL("Based on: %1", Me.moBaseTemplate.TemplateName)
            End If
            Description = sDescript
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Overrides Function LongDescription() As String
        Dim sNativeInfo As String = String.Empty
        Try
            LongDescription = "Evaluates signals and executes trade plans."
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The block has no symbol or timeframe of its own, so these return an empty string and zero.
    ''' </summary>
    Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = ""
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Timeframe = 0
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AcceptsMultipleConnections = True
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasTracks = False
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasVote = True
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasFilters = False
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Traders requested that a TradePlan block can be added as the last block:
    Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AllowedAsLastBlock = True
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Passing Nothing for both database and connection makes the full overload use sStrategyPath
    ''' and open its own OLE DB connection.
    ''' </summary>
    Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sNativeInfo As String = String.Empty
        Try

            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sNativeInfo As String = String.Empty
        Try

            Dim oIni As CIni
            Dim eValid As ITradePlan.enuValidationError
            Dim sBadConnectionID As String

            ' Or evaluates both sides, which is harmless here; the database name is used only when
            ' both objects are supplied. Database given but connection Nothing still uses
            ' sStrategyPath.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                Me.msStrategyPath = sStrategyPath
            Else
                Me.msStrategyPath = oDB.Name
            End If
            ' For example, a path ending in "Trend.mdb" gives "Trend", which appears in the
            ' progress text and in the template editor.
            Me.msStrategyDisplayName = System.IO.Path.GetFileNameWithoutExtension(Me.msStrategyPath)

            goProcess.ProcessMajor = TL("Loading: %1: %2", Me.msStrategyDisplayName, Me.msUniqueID)

            ' The INI store is scoped to this block's unique ID, and it reads through oDB when one
            ' is supplied.
            oIni = New CIni(Me.msStrategyPath, Me.msUniqueID, sStrategyPassWord, oDB)

            Dim oADO As CADOConnection
            ' Without a caller's connection, one is built from the strategy path and password; a
            ' supplied connection is wrapped, and it is opened only if it is still closed.
            If oADOConn Is Nothing Then
                oADO = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & Me.msStrategyPath, sStrategyPassWord)
            Else
                oADO = New CADOConnection(oADOConn)
            End If
            If oADO.State = ConnectionState.Closed Then oADO.Open()

            ' CheckVersion runs before the template data is read, so it sees the stored settings
            ' and tables before LoadTemplateData does.
            Me.CheckVersion(oIni, oADO)
            Me.moBaseTemplate = LoadTemplateData(Me.moTradePlanMgr, Me.msStrategyDisplayName, Me.msUniqueID, oADO)
            Me.moTemplate = Me.moTradePlanMgr.CloneTemplate(Me.moBaseTemplate)
            Me.mbTemplateValid = ((Not Me.moBaseTemplate Is Nothing) AndAlso Me.moBaseTemplate.ValidateForStrategies(eValid, sBadConnectionID))

            Me.ApplySettings(oIni)

            ' 1/1/1970 is the default ApplySettings returns when no date is stored; in that case
            ' the current time is stamped and written back so later loads find a real date.
            If Me.mdSettingsDate = #1/1/1970# Then
                Me.mdSettingsDate = Now
                oIni.SaveData("General", "SettingsDate", Me.mdSettingsDate)
            End If

            ' Called after the new template is in place, so the manager's SDK collections reflect
            ' this block's plans.
            Me.moTradePlanMgr.UpdateSDKCollections()

            oIni.Dispose()

            oADO.Close()
            oADO.Dispose()
            oADO = Nothing

            ' Since we just loaded the block, our in-memory data is the same as the settings we just loaded (assuming no errors in loading the block):
            mbDirty = False

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by load, deserialization and save; the date default here is the sentinel LoadSettings
    ''' tests for.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As VCheck.CIni)

        mnEntryType = oIni.LoadData("TradePlanExecution", "EnterTrades", ITradePlan.enuEntryType.OnStandingQueue)
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

    End Sub

    ''' <summary>
    ''' Always builds a fresh connection and INI store on sPath, which may differ from the path the
    ''' block was loaded from.
    ''' </summary>
    Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try

            Dim oADO As CADOConnection
            Dim oIni As CIni

            oADO = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            oIni = New CIni(sPath, Me.msUniqueID)

            goProcess.ProcessMajor = TL("Saving: %1: %2", System.IO.Path.GetFileNameWithoutExtension(sPath), Me.msUniqueID)

            ' Changes to properties may be done outside the editor, in which case pass the same date during EditSettings
            If Me.mbDirty Then Me.mdSettingsDate = Now

            ' A re-save creates the trade plan table before writing the template into it. The
            ' normal branch writes into the existing table and then re-reads the INI values it
            ' just wrote, keeping entry type and date in step with what is stored.
            If bReSave Then

                ' Symbol has changed, save everything

                oADO.Open()
                CreateTradePlanTable(Me.msUniqueID, oADO)
                SaveTemplateData(oADO, Me.moBaseTemplate, Me.msUniqueID)
                oADO.Close()

                Me.SaveINISettings(oIni)

            Else

                oADO.Open()
                SaveTemplateData(oADO, Me.moBaseTemplate, Me.msUniqueID)
                oADO.Close()

                Me.SaveINISettings(oIni)
                Me.ApplySettings(oIni)

            End If

            ' The working copy is discarded and re-cloned from the saved base, so its run-time
            ' state is reset to match what was written.
            moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)   ' In case anything was changed during save, restore the current template so we're not out of sync.

            oIni.Dispose()

            ' Since we just saved the block, our in-memory data is the same as what we're saving:
            mbDirty = False
            oADO.Dispose()

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Delegates with no parameter callback, so the editor gets no AddStrategyFinderParameters
    ''' hook; delAddBlock is not used.
    ''' </summary>
    Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            Dim bDirty As Boolean
            Dim oOrigIni As CIni
            Dim oCurrIni As CIni
            Dim oOrigBaseTemplate As ITradePlanTemplate
            Dim oCurrBaseTemplate As ITradePlanTemplate
            Dim nOrigEntryType As ITradePlan.enuEntryType
            Dim eValid As ITradePlan.enuValidationError
            Dim sRet As String

            ' oCurrIni captures the INI values before the editor runs; oOrigIni is filled after it
            ' returns. Only whether they differ matters, so the order of the comparison does not
            ' change the result.
            oCurrIni = New CIni
            oOrigIni = New CIni
            mdelAddParam = delAddParam

            Me.SaveINISettings(oCurrIni)

            If Not Me.moBaseTemplate Is Nothing Then
                ' For a spread target, both spread plans are regenerated from the base template
                ' before it is cloned, so the copies compared and edited below start from the same
                ' plans.
                If Me.moBaseTemplate.Target = ITradePlanTemplate.enuTemplateTarget.Spread Then
                    ' Make sure the spread plan is always in sync:
                    Me.moTradePlanMgr.CreateSpreadPlan(Me.moBaseTemplate.LongPlan, True)
                    Me.moTradePlanMgr.CreateSpreadPlan(Me.moBaseTemplate.ShortPlan, True)
                End If
                ' One clone stays untouched for comparison and the other goes to the editor. With
                ' no base template, the original is Nothing and the editor starts from the
                ' manager's default template.
                oOrigBaseTemplate = Me.moTradePlanMgr.CloneTemplate(Me.moBaseTemplate)
                oCurrBaseTemplate = Me.moTradePlanMgr.CloneTemplate(Me.moBaseTemplate)
            Else
                oOrigBaseTemplate = Nothing
                oCurrBaseTemplate = Me.moTradePlanMgr.TradePlanTemplate(Me.moTradePlanMgr.DefaultTemplate)
            End If
            nOrigEntryType = Me.mnEntryType
            ' The strategy finder callback is passed only when a delegate was supplied;
            ' BlockReadOnly is passed to the editor in both cases.
            If delAddParam Is Nothing Then
                EditSettingsEx = Me.moTradePlanMgr.EditTemplate(oCurrBaseTemplate, Me.mnEntryType, Me.msStrategyDisplayName, False, Nothing, BlockReadOnly)
            Else
                EditSettingsEx = Me.moTradePlanMgr.EditTemplate(oCurrBaseTemplate, Me.mnEntryType, Me.msStrategyDisplayName, False, AddressOf Me.AddStrategyFinderParameters, BlockReadOnly)
            End If

            ' Nothing is compared or replaced when the editor returns False, so a cancelled edit
            ' leaves templates, entry type and mbDirty as they were.
            If EditSettingsEx Then
                Me.SaveINISettings(oOrigIni)
                ' Dirty checks cascade: INI difference first, then template difference, then entry
                ' type. An original of Nothing with any edited template counts as a change, so
                ' accepting the default template on a new block marks it dirty.
                bDirty = (oCurrIni.CompareTo(oOrigIni) <> 0)
                If Not bDirty Then
                    If oOrigBaseTemplate Is Nothing Then
                        bDirty = Not (oCurrBaseTemplate Is Nothing)
                    Else
                        bDirty = (oOrigBaseTemplate.CompareTo(oCurrBaseTemplate) <> 0)
                    End If
                End If
                If Not bDirty Then bDirty = (Me.mnEntryType.CompareTo(nOrigEntryType) <> 0)
                If bDirty Then
                    ' The base becomes a clone of the edited copy, and the working copy a clone of
                    ' that base. A compile failure only shows a message; the new template is kept.
                    Me.moBaseTemplate = Me.moTradePlanMgr.CloneTemplate(oCurrBaseTemplate)
                    Me.moTemplate = Me.moTradePlanMgr.CloneTemplate(Me.moBaseTemplate)

                    ' compile the syntax of the current template
                    If Not Me.CompileTemplate(Me.msStrategyDisplayName, Me.msUniqueID, Me.moTemplate, sRet) Then
                        MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sRet), MsgBoxStyle.Information, TL("VBA Compiler Error"))
                    End If

                End If
            End If

            ' OrElse keeps dirtiness from earlier changes even when this edit changed nothing.
            Me.mbDirty = (Me.mbDirty OrElse bDirty)

            If Me.mbDirty Then
                ' Validation is redone whenever the block is dirty, including dirtiness from
                ' before this edit. A clean block keeps its previous flag.
                Me.mbTemplateValid = ((Not Me.moBaseTemplate Is Nothing) AndAlso Me.moBaseTemplate.ValidateForStrategies(eValid, sRet))
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Tables are named from the unique ID; an ID of "B7" drops "B7_TradePlans" and "B7_Data". Each
    ''' table is checked first, so one that is missing is skipped instead of raising an error.
    ''' </summary>
    Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim sNativeInfo As String = String.Empty
        Try

            Dim oADO As CADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            oADO.Open()
            If oADO.TableExists(Me.msUniqueID & "_TradePlans") Then oADO.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "_TradePlans]")
            If oADO.TableExists(Me.msUniqueID & "_Data") Then oADO.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "_Data]")
            oADO.Close()
            oADO.Dispose()

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the timeframe list from scratch with CPeriod as both comparer and key. Entry i
    ''' pairs anPeriodicity(i) with anCompression(i), so both arrays need at least nNumPCs elements.
    ''' A repeated period makes SortedList.Add throw, which ends the loop at the catch.
    ''' </summary>
    Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As VTBase80.enuPeriodicity, ByRef anCompression() As Short)
        Dim sNativeInfo As String = String.Empty
        Try

            Dim i As Integer

            'init collection
            mcolTimeframes = New System.Collections.SortedList(New VTUtility80.CPeriod, nNumPCs)

            'set pcs and comp for each periodicity
            For i = 0 To nNumPCs - 1

                Dim oPeriod As VTUtility80.CPeriod
                ' Each period object is stored as both key and value, so lookups by period return
                ' the same instance.
                oPeriod = New VTUtility80.CPeriod(CType(anPeriodicity.GetValue(i), VTBase80.enuPeriodicity), CType(anCompression.GetValue(i), Short))

                'populate
                mcolTimeframes.Add(oPeriod, oPeriod)

            Next i

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

End Class
