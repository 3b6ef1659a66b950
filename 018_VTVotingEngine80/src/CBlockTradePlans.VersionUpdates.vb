Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTBase80.modGeneral
Imports VTVBA80
Imports VTVBA80.CIDE
Imports VTUtility80
Imports VTUtility80.modStringUtils
Imports VTSystems80
Imports VTSystems80.modTradeUtil
Imports VTDataStoreAPI80.CancelOptions
Imports VTDataStoreAPI80.OrderType
Imports System.Data.OleDb
Imports System.IO


Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase

#Region "Update Functions"

    ''' <summary>
    ''' Brings a block's stored trade-plan data up to the "2011 PR3X" layout and records the result
    ''' in the ini under General/StrategyVersion. Every UpdateTo method reads its own older layout,
    ''' writes the data back through SaveTemplateData and then sets sVersion to "2011 PR3X". Once
    ''' one block below has run, none of the later comparisons match, so at most one upgrade runs
    ''' per call. A version string not listed here leaves both the data and the ini untouched.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection)
        ' This runs before the stored version is read, so the comparisons below see the ini as it
        ' leaves it.
        UpdateVersion(oIni)
        Dim sVersion As String = oIni.LoadData("General", "StrategyVersion", "")
        ' Comparisons use CompareMethod.Text, so version strings match regardless of case. Data
        ' already at the current layout is left alone.
        If StrComp(sVersion, "2011 PR3X", CompareMethod.Text) = 0 Then Exit Sub

        ' The oldest layout lives in a _TradePlans table rather than _Data. When that table is
        ' missing, there is nothing to convert and the ini is simply stamped as current.
        If StrComp(sVersion, "2005 R1", CompareMethod.Text) = 0 Then
            If oConn.TableExists(msUniqueID & "_TradePlans") Then
                UpdateTo2006PR4K(oConn, sVersion)
                ' Save right after the conversion, so the ini records the layout the data was just
                ' written in.
                oIni.SaveData("General", "StrategyVersion", sVersion)
            Else
                oIni.SaveData("General", "StrategyVersion", "2011 PR3X")
                Exit Sub
            End If
        End If

        If StrComp(sVersion, "2006 PR4K", CompareMethod.Text) = 0 Then
            UpdateTo2006PR5K(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2006 PR5K", CompareMethod.Text) = 0 Then
            UpdateTo2007PR2C(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2007 PR2C", CompareMethod.Text) = 0 Then
            UpdateTo2007PR3A(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2007 PR3A", CompareMethod.Text) = 0 Then
            UpdateTo2007PR3D(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2007 PR3D", CompareMethod.Text) = 0 Then
            UpdateTo2007PR3E(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2007 PR3E", CompareMethod.Text) = 0 Then
            UpdateTo2007PR3I(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2007 PR3I", CompareMethod.Text) = 0 Then
            UpdateTo2007PR3K(oConn, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2007 PR3K", CompareMethod.Text) = 0 Then
            ' From here on the unique ID is passed in as an argument, and these Friend methods
            ' work on the tables named by it rather than by msUniqueID.
            UpdateTo2010PR3G(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2010 PR3G", CompareMethod.Text) = 0 Then
            Me.UpdateTo2010PR3H(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2010 PR3H", CompareMethod.Text) = 0 Then
            Me.UpdateTo2010PR3I(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2010 PR3I", CompareMethod.Text) = 0 Then
            Me.UpdateTo2010PR3K(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2010 PR3K", CompareMethod.Text) = 0 Then
            Me.UpdateTo2010PR3L(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2010 PR3L", CompareMethod.Text) = 0 Then
            Me.UpdateTo2011PR3L(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If StrComp(sVersion, "2011 PR3L", CompareMethod.Text) = 0 Then
            Me.UpdateTo2011PR3X(oConn, msUniqueID, sVersion)
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

    End Sub

    ''' <summary>
    ''' Converts the _TradePlans table layout. Only the Template column of the first enabled row is
    ''' kept. The old plan rows are discarded, and the plans are rebuilt from the named template.
    ''' </summary>
    Private Sub UpdateTo2006PR4K(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oRecSet As System.Data.Common.DbDataReader
        Dim oTradePlanTemplate As ITradePlanTemplate
        Dim sSQL As String
        Dim sTemplateName As String = Nothing

        If oConn.TableExists(msUniqueID & "_TradePlans") Then
            'First, get the template name of the current template (as specified)
            sSQL = "Select [Template] FROM [" & msUniqueID & "_TradePlans] " _
                    & "WHERE [Enabled] = True"
            ' The name must be read before the table is dropped below, since afterwards it is
            ' gone.
            oRecSet = oConn.GetDataReader(sSQL)
            If oRecSet.HasRows Then
                oRecSet.Read()
                sTemplateName = CStr(oRecSet.Item("Template"))
            End If
            oRecSet.Close()

            'Now, flatten the table and get rid of it to start from scratch
            sSQL = "Drop Table [" & msUniqueID & "_TradePlans]"
            oConn.ExecuteNonQuery(sSQL)
            ' The table is recreated even when no enabled row existed, so the block always ends
            ' with a table in the new layout.
            CreateTradePlanTable(msUniqueID, oConn)

            ' With no enabled row or a blank name, nothing is saved and the recreated table stays
            ' empty.
            If sTemplateName IsNot Nothing AndAlso sTemplateName.Length > 0 Then
                'We don't need to read the old style plan data here because we know we have to rewrite
                ' it all.  We just need the template name.  Then the plan data just gets overwritten.
                oTradePlanTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                SaveTemplateData(oConn, oTradePlanTemplate, msUniqueID)
            End If
        End If

        sVersion = "2011 PR3X"

    End Sub

    ''' <summary>
    ''' This layout keeps only a template name in _Data, and the plans are taken from the template
    ''' manager by that name. If the manager has no template of that name, the block's plans are
    ''' cleared.
    ''' </summary>
    Private Sub UpdateTo2006PR5K(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTradePlanTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(msUniqueID & "_Data") Then
            ' Nothing is passed for the binary data because this layout has no plan bytes to
            ' decode.
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, Nothing)
            oTradePlanTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
            If oTradePlanTemplate IsNot Nothing Then
                SaveTemplateData(oConn, oTradePlanTemplate, msUniqueID)
            Else
                ClearPlans(oConn, msUniqueID)
            End If
        End If
        sVersion = "2011 PR3X"
    End Sub

    ''' <summary>
    ''' Same conversion as UpdateTo2006PR5K: the plans are rebuilt from the named template, or
    ''' cleared if it is unknown.
    ''' </summary>
    Private Sub UpdateTo2007PR2C(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim oTradePlanTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(msUniqueID & "_Data") Then
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, Nothing)
            oTradePlanTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
            If oTradePlanTemplate IsNot Nothing Then
                SaveTemplateData(oConn, oTradePlanTemplate, msUniqueID)
            Else
                ClearPlans(oConn, msUniqueID)
            End If
        End If
        sVersion = "2011 PR3X"
    End Sub

    ''' <summary>
    ''' In this layout the _Data bytes hold a single plan, which is used for both sides.
    ''' </summary>
    Private Sub UpdateTo2007PR3A(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oPlan As ITradePlan
        Dim oTemplate As ITradePlanTemplate
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim sTemplateName As String

        If oConn.TableExists(msUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)
                ' The tag names the layout the bytes were written in, which decides how
                ' TradePlanFromPriorBinary reads them.
                oPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR2C")
                oTemplate = moTradePlanMgr.EmptyTemplate
                ' In this layout the template name comes from the _Data row, not from the stream.
                oTemplate.TemplateName = sTemplateName
                oTemplate.LongPlan = oPlan
                ' The short side starts from the long plan through CloneTradePlan rather than by
                ' assigning the same reference.
                oTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oPlan)

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"
    End Sub

    ''' <summary>
    ''' Same single-plan layout as UpdateTo2007PR3A; only the layout tag passed to the decoder
    ''' differs.
    ''' </summary>
    Private Sub UpdateTo2007PR3D(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oTradePlan As ITradePlan
        Dim oTemplate As ITradePlanTemplate
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim sTemplateName As String

        If oConn.TableExists(msUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)
                oTradePlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3A")
                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.TemplateName = sTemplateName
                oTemplate.LongPlan = oTradePlan
                oTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oTradePlan)

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"
    End Sub

    ''' <summary>
    ''' From this layout on, the stream starts with the template name, followed by the long plan and
    ''' then the short plan. The reads must stay in that order because each one starts where the
    ''' previous one stopped.
    ''' </summary>
    Private Sub UpdateTo2007PR3E(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(msUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)

                oTemplate = moTradePlanMgr.EmptyTemplate
                ' ReadString expects a length-prefixed string. The name read from the _Data row is
                ' used only when there are no bytes.
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3D")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3D")

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"
    End Sub

    ''' <summary>
    ''' Same layout as UpdateTo2007PR3E; only the decoder's layout tag differs.
    ''' </summary>
    Private Sub UpdateTo2007PR3I(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(msUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3E")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3E")

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"
    End Sub

    ''' <summary>
    ''' Same layout as UpdateTo2007PR3E; only the decoder's layout tag differs.
    ''' </summary>
    Private Sub UpdateTo2007PR3K(ByVal oConn As CADOConnection, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(msUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(msUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3I")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3I")

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, msUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, msUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, msUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"
    End Sub

    ''' <summary>
    ''' Same layout as UpdateTo2007PR3E. It takes the unique ID as an argument and is Friend, so it
    ''' can run against any block's tables.
    ''' </summary>
    Friend Sub UpdateTo2010PR3G(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(sUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3K")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2007 PR3K")

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"

    End Sub

    ''' <summary>
    ''' The stream has no target field yet, so every template converted here is marked General.
    ''' </summary>
    Friend Sub UpdateTo2010PR3H(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(sUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.General
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3G")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3G")

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"

    End Sub

    ''' <summary>
    ''' The stream now starts with two Int16 values, the template target and then the options class,
    ''' before the name. Reading them in any other order misaligns every later field.
    ''' </summary>
    Friend Sub UpdateTo2010PR3I(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(sUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.Target = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
                oTemplate.OptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3H")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3H")
                ' Both plans are given the template's target after decoding, so plan and template
                ' agree.
                oTemplate.LongPlan.TemplateTarget = oTemplate.Target
                oTemplate.ShortPlan.TemplateTarget = oTemplate.Target

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"

    End Sub

    ''' <summary>
    ''' Same layout as UpdateTo2010PR3I; only the decoder's layout tag differs.
    ''' </summary>
    Friend Sub UpdateTo2010PR3K(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(sUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.Target = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
                oTemplate.OptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3I")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3I")
                oTemplate.LongPlan.TemplateTarget = oTemplate.Target
                oTemplate.ShortPlan.TemplateTarget = oTemplate.Target

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"

    End Sub

    ''' <summary>
    ''' This layout stores no CopyLong flag, so it is derived by comparing the two stored plans.
    ''' </summary>
    Friend Sub UpdateTo2010PR3L(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String
        Dim oClonePlan As ITradePlan

        If oConn.TableExists(sUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.Target = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
                oTemplate.OptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3K")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3K")
                oTemplate.LongPlan.TemplateTarget = oTemplate.Target
                oTemplate.ShortPlan.TemplateTarget = oTemplate.Target

                'We know for sure that the direction of the long and the short are correct, so just force them here.
                oTemplate.LongPlan.LongSide = True
                ' The direction changes are made on the result of CloneTradePlan, not on LongPlan
                ' itself.
                oClonePlan = moTradePlanMgr.CloneTradePlan(oTemplate.LongPlan)
                oClonePlan.SetPlanDirection(IOrder.enuOrderAction.Sell_to_Open)
                oClonePlan.LongSide = False

                'Setting the CopyLong flag is some of what this upgrade is all about
                oTemplate.CopyLong = oClonePlan.CompareTo(oTemplate.ShortPlan, True) = 0

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"
    End Sub

    ''' <summary>
    ''' From this layout on, a Boolean CopyLong follows the template name in the stream and is read
    ''' directly rather than derived. The plans' TemplateTarget is not copied from the template
    ''' here.
    ''' </summary>
    Friend Sub UpdateTo2011PR3L(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(sUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.Target = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
                oTemplate.OptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.CopyLong = oReader.ReadBoolean
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3L")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2010 PR3L")

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"
    End Sub

    ''' <summary>
    ''' Same layout as UpdateTo2011PR3L; only the decoder's layout tag differs.
    ''' </summary>
    Friend Sub UpdateTo2011PR3X(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef sVersion As String)
        Dim abBinaryData() As Byte
        Dim oReader As BinaryReader
        Dim oStream As MemoryStream
        Dim oTemplate As ITradePlanTemplate
        Dim sTemplateName As String

        If oConn.TableExists(sUniqueID & "_Data") Then
            'The first byte has the number of plans in it.  We can ignore this
            LoadTradePlanData(sUniqueID, oConn, sTemplateName, abBinaryData)
            If abBinaryData IsNot Nothing AndAlso abBinaryData.Length > 0 Then
                'We have trade plan data

                'Reconstruct the plan data into the new style template and plan object.
                oStream = New MemoryStream(abBinaryData)
                oReader = New BinaryReader(oStream)

                oTemplate = moTradePlanMgr.EmptyTemplate
                oTemplate.Target = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
                oTemplate.OptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
                oTemplate.TemplateName = oReader.ReadString
                oTemplate.CopyLong = oReader.ReadBoolean
                oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2011 PR3L")
                oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oReader, "2011 PR3L")

                'Finally, save the Template Data
                SaveTemplateData(oConn, oTemplate, sUniqueID)
            Else
                'we may not have trade plan data - but DO have a template defined
                oTemplate = moTradePlanMgr.TradePlanTemplate(sTemplateName)
                If oTemplate IsNot Nothing Then
                    'Thanks to, previously reading in the _Data table, we have the template
                    ' data in memory so I can forget about the new approach to reading and
                    ' get just the template name and write it to the template table.
                    'Yeah, that makes it easy
                    SaveTemplateData(oConn, oTemplate, sUniqueID)
                Else
                    'Do nothing, no plan data and no template name
                    'Let's just drop the _Data table
                    ClearPlans(oConn, sUniqueID)
                End If
            End If
        End If
        sVersion = "2011 PR3X"
    End Sub


#End Region

#Region "VBA"

    ''' <summary>
    ''' Compiles the long plan first and the short plan only if the long one succeeded. If the long
    ''' plan fails, the function falls through with its default False, and sErrorMsg holds the long
    ''' plan's errors. The _LongPlan and _ShortPlan suffixes give each side its own script key and
    ''' directory.
    ''' </summary>
    Friend Function CompileTemplate(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oTemplate As ITradePlanTemplate, ByRef sErrorMsg As String) As Boolean
        If CompilePlan(sStrategyName, sBlockID & "_LongPlan", oTemplate.LongPlan, sErrorMsg) Then
            Return CompilePlan(sStrategyName, sBlockID & "_ShortPlan", oTemplate.ShortPlan, sErrorMsg)
        End If
    End Function

    ''' <summary>
    ''' Writes one script per VBA rule in the plan, compiles them as one project and reports
    ''' failures. Returns True when there is nothing to compile, including a Nothing plan or one
    ''' with no steps.
    ''' </summary>
    Private Function CompilePlan(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oTradePlan As ITradePlan, ByRef sErrorMsg As String) As Boolean
        Dim nCondition As Integer
        Dim nStep As Integer
        Dim oCondition As ITradeCondition
        Dim sBuildErrors() As CIDE.VBAErrorMsg
        Dim oStep As ITradeStep
        Dim sException As String = Nothing
        Dim sFunction As String
        Dim sVBAKey As String
        Dim bVBAExists As Boolean = False

        'First, delete all the VBA FILES.
        DeleteAllVBAFiles(sStrategyName, sBlockID)
        ' Deleting first matters because function names follow step and condition positions. A
        ' leftover file from an earlier, longer plan would otherwise be built with this one.
        sVBAKey = VBAKey(sStrategyName, sBlockID)

        'Now rebuild them
        If oTradePlan IsNot Nothing AndAlso oTradePlan.Steps.Count > 0 Then
            For nStep = 0 To oTradePlan.Steps.Count - 1
                oStep = oTradePlan.Steps.Item(nStep)
                For nCondition = 0 To oStep.Conditions.Count - 1
                    oCondition = oStep.Conditions.Item(nCondition)
                    ' Only Condition and Action entries are considered, and of those, only ones of
                    ' VirtualType VBA are written as scripts.
                    If oCondition.ConditionType = ITradeCondition.enuConditionType.Condition _
                    Or oCondition.ConditionType = ITradeCondition.enuConditionType.Action Then
                        If oCondition.VirtualType = ITradeCondition.enuVirtualType.VBA Then
                            ' Names are positional. For key "_Alpha_B1_LongPlan", step 2 and
                            ' condition 0 give "_Alpha_B1_LongPlan_2_0" before ScriptNameFix, so
                            ' reordering steps or conditions renames their functions.
                            sFunction = GetFunctionName(sVBAKey, nStep, nCondition)
                            SaveScript(sVBAKey, sFunction, oCondition.VBARule)
                            bVBAExists = True
                        End If
                    End If
                Next nCondition
            Next nStep
        End If

        'Save all the trade plan scripts into a vbp for compilation
        If bVBAExists Then
            'Compile the project, we can delete the project after building it.
            GetInstance.Compile(enuVBACompileProject.vbcTradePlan, sVBAKey, False, False, False, False, Nothing, sException)
            ' Any non-blank exception text counts as a failed build.
            If sException IsNot Nothing AndAlso sException.Trim.Length > 0 Then
                'get a list of the methods that failed to compile
                sBuildErrors = GetFailedFileVBAErrorMsg(sException)

                ' On failure the failing scripts are removed here, but the function returns before
                ' the final cleanup. Scripts that did compile stay on disk until the next call
                ' deletes them.
                DeleteFailedScripts(sBuildErrors, enumVBAScriptType.TradePlans, sVBAKey)

                sErrorMsg = ConvertErrorMsgIntoString(sBuildErrors, False, True, "Trade Plans")
                Return False
            End If
        End If
        ' After a successful build, the script files for this key are removed.
        DeleteAllVBAFiles(sStrategyName, sBlockID)
        Return True
    End Function

    ''' <summary>
    ''' Removes the whole trade-plan script directory recursively, covering every strategy and
    ''' block, not just one key.
    ''' </summary>
    Private Sub CleanVBADirectory()
        Dim oDir As IO.DirectoryInfo
        Dim sVBA As String
        sVBA = AppPath() & "\VBA" & GetScriptDirectory(enumVBAScriptType.TradePlans, "")
        oDir = New IO.DirectoryInfo(sVBA)
        If oDir.Exists Then
            oDir.Delete(True)
        End If
    End Sub

    ''' <summary>
    ''' Removes the contents of only this strategy and block's script directory. A missing directory
    ''' is not an error.
    ''' </summary>
    Private Sub DeleteAllVBAFiles(ByVal sStrategyName As String, ByVal sBlockID As String)
        Dim oDir As IO.DirectoryInfo
        Dim sVBA As String
        Dim sVBAKey As String

        sVBAKey = VBAKey(sStrategyName, sBlockID)
        sVBA = AppPath() & "\VBA" & GetScriptDirectory(enumVBAScriptType.TradePlans, sVBAKey)

        oDir = New IO.DirectoryInfo(sVBA)
        If oDir.Exists Then
            CIDE.DeleteAllVBAFiles(sVBA, "*", True)
        End If
    End Sub

    Private Function GetFunctionName(ByVal sVBAKey As String, ByVal nStep As Integer, ByVal nCondition As Integer) As String
        Return ScriptNameFix(sVBAKey & "_" & nStep & "_" & nCondition).Trim
    End Function

    ''' <summary>
    ''' Each rule is stored as a single returned expression. CRLF pairs become spaces, and "Return "
    ''' is prefixed unless the trimmed text already starts with it, compared without regard to case.
    ''' For example, "Close &gt; Open" &amp; vbCrLf &amp; "And Volume &gt; 0" is saved as "Return
    ''' Close &gt; Open And Volume &gt; 0". Only CRLF pairs are replaced; a lone LF stays in the
    ''' text.
    ''' </summary>
    Private Sub SaveScript(ByVal sVBAKey As String, ByVal sFunction As String, ByVal sScript As String)
        sScript = sScript.Replace(vbCrLf, " ").Trim()
        If InStr(sScript, "Return", CompareMethod.Text) <> 1 Then
            sScript = "Return " & sScript
        End If
        CIDE.SaveScript(enumVBAScriptType.TradePlans, sVBAKey, sFunction, sScript, True)
    End Sub

    ''' <summary>
    ''' Strategy "Alpha" and block "B1" give "_Alpha_B1". The same key names the script directory
    ''' and prefixes every function name.
    ''' </summary>
    Private Function VBAKey(ByVal sStrategyName As String, ByVal sBlockID As String) As String
        Return "_" & sStrategyName & "_" & sBlockID
    End Function

    ''' <summary>
    ''' Runs the block's PositionLong and PositionShort functions over the price data in oDP. The
    ''' names join strategy and unique ID with "_" and have no leading "_" as VBAKey does; for
    ''' example, "Alpha_B1_PositionLong" before ScriptNameFix. Both functions always run, and the
    ''' result is True if either one returned True.
    ''' </summary>
    Friend Function CalculateFulcrumPosition(ByVal sStrategyName As String, ByVal sUniqueID As String, _
            ByVal oDP As CNSDPBase, _
            ByRef afPositionLong() As Single, _
            ByRef afPositionShort() As Single, _
            ByRef bLongPosition As Boolean, _
            ByRef bShortPosition As Boolean) As Boolean

        ' One indicator library instance serves both calls.
        Dim oIndicators As New VTIndi80.CIndicatorLib
        Dim sSignalFunctionName As String
        Dim oVBAFunc As CVBAFuncFloat

        sSignalFunctionName = ScriptNameFix(sStrategyName & "_" & sUniqueID & _
                    "_PositionLong")
        oVBAFunc = New CVBAFuncFloat(sSignalFunctionName)
        bLongPosition = oVBAFunc.GetFloatData(oDP, oIndicators, afPositionLong)
        ' Each function object is disposed before the next is created, so only one is alive at a
        ' time.
        oVBAFunc.Dispose()

        sSignalFunctionName = ScriptNameFix(sStrategyName & "_" & sUniqueID & _
                    "_PositionShort")
        oVBAFunc = New CVBAFuncFloat(sSignalFunctionName)
        bShortPosition = oVBAFunc.GetFloatData(oDP, oIndicators, afPositionShort)
        oVBAFunc.Dispose()
        Return bLongPosition Or bShortPosition
    End Function

#End Region


#Region " Implement VTBase.ITradePlanManager "

    ''' <summary>
    ''' Returns the block's Name for script notifications, or Nothing if reading it raised an
    ''' exception that the filter accepted and logged.
    ''' </summary>
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Dim sName As String = Nothing
            Try
                sName = Name()
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
            Return sName
        End Get
    End Property

#End Region

End Class
