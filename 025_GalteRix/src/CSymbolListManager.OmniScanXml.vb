' Converts OmniScan symbol lists to and from XML and moves them between files, the database and
' the in-memory folders. Criteria rules are rebuilt from CriteriaRule elements according to a
' numeric type attribute. Lists are built from SymbolList nodes, with their start lists and rules,
' and folders from Folder nodes. CreateOmniScript goes the other way, writing a list's settings,
' start lists, raw rule scripts and sort criteria into one OmniScript element. Import, backup and
' export read and write these documents under the OmniScan data directory. Every attribute is read
' through GetXMLValue, and most defaults depend on its returning an empty string for a missing
' attribute.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase80.modCollectionExtenders

Imports System.Xml

Imports VTBase80
Imports VTBase80.modAppErrors
Imports VCheck.modConstants
Imports VTBase80.modErrorCodes
Imports VTBase80.modOTError
Imports VCheck.modLocalize
Imports VTBase80.modSettings
Imports VTBase80.modTypes

Imports VTUtility80
Imports VTUtility80.modFormatFunctions
Imports VTUtility80.modAppUtils
Imports VTUtility80.modCollectionUtils
Imports VTUtility80.modUtility
Imports VTUtility80.modGraphicsUtils
Imports VTUtility80.modDBUtils

Imports VTVBA80.modVBA
Imports VTVBA80.CVBA

Imports DevComponents.DotNetBar

Imports VTDataServices
Imports VTDataServices.modServiceGeneral

Partial Public Class CSymbolListManager

#Region "OmniScan Members"

	'OmniScan Symbol List functionality

	Public Function CreateCriteriaRuleFromXML(ByVal oXmlElement As XmlNode, ByVal bValidateNamedRules As Boolean) As CCriteriaRule
		Const PROC_NAME As String = "CSymbolListManager.CreateCriteriaRuleFromXML"

		Dim sCurProc As String = String.Empty

		Dim oCriteriaRule As CCriteriaRule

		Try
			' Type values 1 to 6 each build one rule kind. The order of the Case blocks does not
			' matter. A missing @type gives an empty string, and CInt("") throws before any rule
			' is built.
			Select Case CInt(GetXMLValue(oXmlElement, "@type"))
				Case 1
					oCriteriaRule = New CCriteriaRule("")

					'Create fundamental formula
					oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalFormula
					' For a fundamental formula, the SQL text and the display text are both the
					' element's inner text, taken verbatim.
					oCriteriaRule.SQLText = oXmlElement.InnerText
					oCriteriaRule.RuleText = oXmlElement.InnerText
					' A non-numeric or missing @count falls back to 0, so "12" gives 12 and "abc"
					' gives 0. IIf evaluates both branches, so the attribute is read twice in
					' either case.
					oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
					oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
					oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
					' Fundamental rules always use end-of-day periodicity with compression 1,
					' whatever the XML says.
					oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodicityEOD, 1)
				Case 2
					oCriteriaRule = New CCriteriaRule("")

					'Create technical formula
					oCriteriaRule.SQLText = oXmlElement.InnerText
					oCriteriaRule.RuleText = oXmlElement.InnerText
					oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula
					oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
					oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")

					Dim sVal As String
					sVal = GetXMLValue(oXmlElement, "@periodicity")
					If sVal <> String.Empty Then
						' When @periodicity is present, @compression must be present too and must
						' fit Int16, because Int16.Parse("") throws.
						oCriteriaRule.Timeframe = New CPeriod(Int32.Parse(sVal), Int16.Parse(GetXMLValue(oXmlElement, "@compression")))
					Else
						oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodicityEOD, 1)
					End If

					sVal = GetXMLValue(oXmlElement, "@currentSessionOnly")
					If sVal <> String.Empty Then
						' "0" means False and any other integer means True. Text that is not an
						' integer throws.
						oCriteriaRule.UseCurrentSessionOnly = TIIf(Int32.Parse(sVal) = 0, False, True)
					Else
						oCriteriaRule.UseCurrentSessionOnly = False
					End If
					sVal = GetXMLValue(oXmlElement, "@tradingSession")
					If sVal <> String.Empty Then
						' The parsed integer is stored as it stands, with no check that it is a
						' known session.
						oCriteriaRule.TradingSession = Int32.Parse(sVal)
					Else
						oCriteriaRule.TradingSession = enuTradingSession.enuTSRegularHours
					End If
					oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
				Case 5
					Dim dUpperValue As Decimal
					Dim dLowerValue As Decimal
					Dim bUsePercent As Boolean

					' A missing or non-numeric bound becomes "0" before conversion, so an absent
					' @upperValue gives 0, not an open bound.
					dUpperValue = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@upperValue")), GetXMLValue(oXmlElement, "@upperValue"), "0"))
					dLowerValue = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@lowerValue")), GetXMLValue(oXmlElement, "@lowerValue"), "0"))
					' Only the exact text "1" turns percentage on. "true" or "2" leave it off.
					bUsePercent = Convert.ToBoolean(IIf(GetXMLValue(oXmlElement, "@usePercent") = "1", True, False))

					'Create fundamental range (both)
					Dim sFieldName As String
					Dim sFieldDisplayName As String

					sFieldName = GetXMLValue(oXmlElement, "@field")
					sFieldDisplayName = GetXMLValue(oXmlElement, "@fieldDisplay")
					' When @fieldDisplay is empty, the rule shows the raw field name.
					If sFieldDisplayName.Length = 0 Then sFieldDisplayName = sFieldName
					oCriteriaRule = New CCriteriaRule(sFieldName, sFieldDisplayName, dUpperValue, dLowerValue, bUsePercent)
					oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth
					oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
					oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
					oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodicityEOD, 1)
					oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
				Case 4
					Dim dLowerValue As Decimal
					Dim bUsePercent As Boolean

					dLowerValue = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@lowerValue")), GetXMLValue(oXmlElement, "@lowerValue"), "0"))
					Dim sFieldName As String
					Dim sFieldDisplayName As String

					sFieldName = GetXMLValue(oXmlElement, "@field")
					sFieldDisplayName = GetXMLValue(oXmlElement, "@fieldDisplay")
					bUsePercent = Convert.ToBoolean(IIf(GetXMLValue(oXmlElement, "@usePercent") = "1", True, False))
					If sFieldDisplayName.Length = 0 Then sFieldDisplayName = sFieldName
					' Case 4 passes False and case 3 passes True as the fourth argument of this
					' same constructor overload, together with its single bound.
					oCriteriaRule = New CCriteriaRule(sFieldName, sFieldDisplayName, dLowerValue, False, bUsePercent)
					oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly
					oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
					oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
					oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodicityEOD, 1)
					oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
				Case 6
					Dim sFieldName As String
					Dim sFieldDisplayName As String

					sFieldName = GetXMLValue(oXmlElement, "@field")
					sFieldDisplayName = GetXMLValue(oXmlElement, "@fieldDisplay")
					If sFieldDisplayName.Length = 0 Then sFieldDisplayName = sFieldName
					'Create fundamental field
					oCriteriaRule = New CCriteriaRule(sFieldName, sFieldDisplayName)
					' A fundamental field rule reads no @count, so SymbolCount keeps whatever the
					' constructor set.
					oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalField
					oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
					oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
					oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodicityEOD, 1)
				Case 3
					Dim dUpperValue As Decimal

					dUpperValue = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@upperValue")), GetXMLValue(oXmlElement, "@upperValue"), "0"))
					Dim sFieldName As String
					Dim sFieldDisplayName As String
					Dim bUsePercent As Boolean

					sFieldName = GetXMLValue(oXmlElement, "@field")
					sFieldDisplayName = GetXMLValue(oXmlElement, "@fieldDisplay")
					bUsePercent = Convert.ToBoolean(IIf(GetXMLValue(oXmlElement, "@usePercent") = "1", True, False))
					If sFieldDisplayName.Length = 0 Then sFieldDisplayName = sFieldName
					oCriteriaRule = New CCriteriaRule(sFieldName, sFieldDisplayName, dUpperValue, True, bUsePercent)
					oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly
					oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
					oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
					oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodicityEOD, 1)
					oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
				' Type 0, and any value not listed, leaves oCriteriaRule as Nothing, so the caller
				' gets Nothing back.
				Case 0
					'error
			End Select

			If oCriteriaRule IsNot Nothing Then
				' The name is set only after the rule is fully built, because ValidateCriteriaName
				' compares this rule's RuleText with a saved rule of the same name and may clear
				' the name.
				oCriteriaRule.Name = GetXMLValue(oXmlElement, "@name")

				If bValidateNamedRules = True Then ValidateCriteriaName(oCriteriaRule)
			End If

			Return oCriteriaRule
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCurProc)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
			 "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurProc, False)
		Finally

		End Try

		' This is reached only when the Try block was left through the filtered Catch.
		Return Nothing
	End Function

	Private Function GetXMLValue(ByVal nodXmlNode As XmlNode, ByVal sXPath As String) As String
		Const PROC_NAME As String = "CSymbolListManager.GetXMLValue"

		Dim oXMLNode As XmlNode

		For Each oXMLNode In nodXmlNode.SelectNodes(sXPath)
			Return oXMLNode.Value
		Next

		Return ""
	End Function

	''' <summary>
	''' Uses the shared CCriteriaRuleLibrary instance as a registry of rule names. The first rule
	''' seen with a name is saved under it. A later rule with that name keeps it only if its
	''' RuleText matches ignoring case, and otherwise its name is cleared.
	''' </summary>
	Private Sub ValidateCriteriaName(ByVal oCriteriaRule As CCriteriaRule)
		Const PROC_NAME As String = "CSymbolListManager.ValidateCriteriaName"

		Dim oNamedCriteria As CCriteriaRule
		Dim sName As String

		sName = oCriteriaRule.Name
		' The lookup runs before the empty-name test, so it happens even for unnamed rules.
		oNamedCriteria = CCriteriaRuleLibrary.GetInstance().GetRuleByName(sName)
		If sName.Length = 0 Then
			Exit Sub 'empty names are OK
		ElseIf oNamedCriteria Is Nothing Then
			'this is the first time seeing this name, so add it
			'to the collection.
			CCriteriaRuleLibrary.GetInstance().AddSavedRule(sName, oCriteriaRule)
		ElseIf String.Compare(oCriteriaRule.RuleText, oNamedCriteria.RuleText, True) <> 0 Then
			'we've seen this name before, but the rule definitions are
			'different, so don't allow two rules with the same name and
			'different definitions to be named the same.
			oCriteriaRule.Name = ""
		End If
	End Sub

	''' <summary>
	''' Writes into a MemoryStream and reads the bytes back as a string. bIncludeStartDoc decides
	''' whether an XML declaration is written. CreateListFromXML calls this with True when
	''' importing, and reads back OmniScript/StartLists and OmniScript/CriteriaRules.
	''' </summary>
	Public Shared Function CreateOmniScript(ByVal oSymbolList As CSymbolList, ByVal bIncludeStartDoc As Boolean) As String
		Const PROC_NAME As String = "CSymbolListManager.CreateOmniScript"

		Dim sCurProc As String = String.Empty

		Try
			Dim oStream As New MemoryStream()
			' With Encoding.UTF8 the writer emits a byte order mark. The StreamReader below
			' detects it, and it does not appear in the returned text.
			Dim xmlOmniScript As New XmlTextWriter(oStream, System.Text.Encoding.UTF8)

			With xmlOmniScript
				If bIncludeStartDoc = True Then
					.WriteStartDocument()
				End If

				.WriteStartElement("OmniScript")
				.WriteAttributeString("name", oSymbolList.ListName)
				.WriteAttributeString("id", oSymbolList.ListID)
				.WriteAttributeString("updateInterval", NumericToUS(oSymbolList.UpdateInterval))
				' The Boolean is written as "1" or "0", the same form the readers in this class
				' test against.
				.WriteAttributeString("updatePeriodically", TIIf(oSymbolList.UpdatePeriodically, "1", "0"))
				.WriteAttributeString("sortOrder", oSymbolList.SortOrder)

				'Write out the Starting List info
				AddStartListXML(oSymbolList.StartLists, xmlOmniScript)

				'Write out the Criteria Rule info
				AddCriteriaRuleXML(oSymbolList.CriteriaRules, xmlOmniScript)

				'Write out the Sort Criteria info
				If oSymbolList.SortCriteria IsNot Nothing Then
					' The SortCriterias element is left out entirely when the list has no sort
					' criteria.
					AddSortCriteriaXML(oSymbolList.SortCriteria, xmlOmniScript)
				End If

				.WriteEndElement()

				If bIncludeStartDoc = True Then
					.WriteEndDocument()
				End If
			End With
			' Flush pushes buffered output into the stream. Without it, the read below would miss
			' the tail of the document.
			xmlOmniScript.Flush()

			Dim srRead As New StreamReader(oStream)

			' Writing leaves the position at the end, so the stream is rewound. Otherwise
			' ReadToEnd returns an empty string.
			oStream.Seek(0, SeekOrigin.Begin)

			Dim sOmniScript As String = srRead.ReadToEnd()

			' The writer is closed only after the text has been read, because closing it also
			' closes the underlying stream.
			xmlOmniScript.Close()

			Return sOmniScript
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCurProc)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
			 "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurProc, False)
		Finally

		End Try

		' vbNullString is Nothing, so callers see Nothing, not "", after a caught exception.
		Return vbNullString
	End Function

	''' <summary>
	''' Writes one StartList element per list with its ID and name. The StartLists element is
	''' written even when the collection is empty.
	''' </summary>
	Private Shared Sub AddStartListXML(ByVal oStartLists As CSymbolListCollection, ByRef xmlOmniScript As XmlTextWriter)
		Const PROC_NAME As String = "CSymbolListManager.AddStartListXML"

		Dim oSymbolList As CSymbolList

		With xmlOmniScript
			.WriteStartElement("StartLists")
			For Each oSymbolList In oStartLists
				.WriteStartElement("StartList")
				.WriteAttributeString("listID", oSymbolList.ListID)
				.WriteAttributeString("listName", oSymbolList.ListName)
				.WriteEndElement()
			Next
			.WriteEndElement()
		End With
	End Sub

	''' <summary>
	''' Each rule's Script is written raw, without escaping, so it must already be a well-formed
	''' fragment. Blank rules are skipped.
	''' </summary>
	Private Shared Sub AddCriteriaRuleXML(ByVal oCriteriaRules As CCriteriaRuleCollection, ByRef xmlOmniScript As XmlTextWriter)
		Const PROC_NAME As String = "CSymbolListManager.AddCriteriaRuleXML"

		Dim oCriteriaRule As CCriteriaRule

		With xmlOmniScript
			.WriteStartElement("CriteriaRules")
			For Each oCriteriaRule In oCriteriaRules
				If oCriteriaRule.IsBlankRule = False Then
					.WriteRaw(oCriteriaRule.Script)
				End If
			Next
			.WriteEndElement()
		End With
	End Sub

	''' <summary>
	''' Wraps the single sort rule's raw Script in one SortCriterias element.
	''' </summary>
	Private Shared Sub AddSortCriteriaXML(ByVal oSortCriteria As CCriteriaRule, ByRef xmlOmniScript As XmlTextWriter)
		Const PROC_NAME As String = "CSymbolListManager.AddSortCriteriaXML"

		With xmlOmniScript
			.WriteStartElement("SortCriterias")
			.WriteRaw(oSortCriteria.Script)
			.WriteEndElement()
		End With
	End Sub

	''' <summary>
	''' Imports one list from a user-chosen file into oFolder. It reads the file, checks the
	''' OmniScan root, builds the list, assigns fresh IDs, and attaches the list to the folder only
	''' after the database insert succeeds.
	''' </summary>
	Public Function ImportSymbolList(ByRef oFolder As CSymbolListFolder) As CSymbolList
		Const PROC_NAME As String = "CSymbolListManager.ImportSymbolList"

		Dim sCurProc As String = String.Empty

		Try
			Dim oSymbolList As CSymbolList
			Dim sFileName As String = ""
			Dim srRead As StreamReader
			Dim oOmniScanNode As XmlNode
			Dim sBackupContent As String = ""
			Dim oListNode As XmlNode
			Dim sStartListNotFound As String = ""

			' A cancelled dialog leaves sFileName empty, so the import ends quietly with Nothing.
			If Not GetOpenFileName(sFileName, GetOmniScanApplicationDataPath()) = True Then Return Nothing

			srRead = New StreamReader(sFileName)
			Try
				sBackupContent = srRead.ReadToEnd()
			Finally
				' The reader is closed in Finally, so the file handle is released even when
				' reading throws.
				srRead.Close()
			End Try
			srRead = Nothing

			If Not IsValidOmniScanXML(sBackupContent, oOmniScanNode) Then
				NSMsgBox(TL("Error importing OmniScan List: Invalid OmniScan XML definition"), vbCritical, "OmniScan Import")
				Return Nothing
			Else
				' Only the first SymbolList under the root is imported. Any further ones are
				' ignored.
				If oOmniScanNode.SelectNodes("SymbolList").Count > 0 Then
					oListNode = oOmniScanNode.SelectSingleNode("SymbolList")
					' bForRestore is False here, so the name is made unique, start lists are
					' looked up by ID, and the script is regenerated.
					oSymbolList = CreateListFromXML(oListNode, sStartListNotFound, False)
					If oSymbolList IsNot Nothing Then
						'Set the required ID values and check to ensure the "parent" symbol list is not being created.
						oSymbolList.FolderID = oFolder.FolderID
						' Any ID stored in the file is replaced. The list becomes its own parent,
						' and its SQL checks its own column. A short name of ABC gives "[ABC] <>
						' 0".
						oSymbolList.ListID = Convert.ToString(GetNewID(True, enuListType.enuCustomList))
						oSymbolList.ParentListID = oSymbolList.ListID
						oSymbolList.SQLText = String.Format("[{0}] <> 0", oSymbolList.ListShortName)
						oSymbolList.IsAnalyzed = True

						If AddListToDB(oSymbolList) = True Then
							oFolder.Lists.AddList(oSymbolList)
							' Start lists that could not be found are only reported. The list
							' itself has already been added.
							If sStartListNotFound.Length > 0 Then
								NSMsgBox(TL("Unable to load all of the Starting Population lists.  The following lists were" & vbNewLine & "not loaded from the imported file definition:" & vbNewLine & sStartListNotFound & vbNewLine & vbNewLine & "These Starting Population lists can be added manually, if available."), MsgBoxStyle.Information, "OmniScan Import")
							End If
						Else
							NSMsgBox(TL("The imported List could not be added to the database."), vbCritical, "OmniScan Import")
							Return Nothing
						End If

						Return oSymbolList
					Else
						NSMsgBox(TL("The file '" & sFileName & "'" & vbNewLine & "could not be imported correctly."), MsgBoxStyle.Exclamation, "OmniScan Import")
						Return Nothing
					End If
				Else
					NSMsgBox(TL("The file '" & sFileName & "'" & vbNewLine & "does not contain a valid List to import."), MsgBoxStyle.Exclamation, "OmniScan Import")
					Return Nothing
				End If
			End If

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCurProc)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
			 "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurProc, False)
		Finally

		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Returns True only when a file name ends up non-empty. On cancel sFileName keeps whatever the
	''' caller passed, which is "" at the import call site.
	''' </summary>
	Private Function GetOpenFileName(ByRef sFileName As String, ByVal sDefaultPath As String) As Boolean
		Const PROC_NAME As String = "CSymbolListManager.GetOpenFileName"

		Dim oOpenFileDialog As New OpenFileDialog

		With oOpenFileDialog
			.InitialDirectory = sDefaultPath
			.AddExtension = True
			.DefaultExt = "otl"
			.Title = "OmniScan List Export"
			.Filter = "OmniTrader Symbol List files (*.otl)|*.otl"

			If .ShowDialog() = DialogResult.OK Then sFileName = .FileName
		End With

		Return (sFileName.Length > 0)
	End Function

	''' <summary>
	''' Parses the text and returns the root OmniScan element through oOmniScanNode. Text that does
	''' not start with "&lt;?xml" or "&lt;OmniScan", such as text with leading whitespace, is never
	''' parsed, and the ByRef node keeps its incoming value.
	''' </summary>
	Private Function IsValidOmniScanXML(ByVal sXMLText As String, ByRef oOmniScanNode As XmlNode) As Boolean
		Const PROC_NAME As String = "CSymbolListManager.IsValidOmniScanXML"

		Dim oXmlDoc As New XmlDocument()
		' With no resolver, external entities and DTDs referenced by the document are not fetched
		' during LoadXml.
		oXmlDoc.XmlResolver = Nothing

		If sXMLText.Length > 0 AndAlso (sXMLText.StartsWith("<?xml") Or sXMLText.StartsWith("<OmniScan")) Then
			Try
				oXmlDoc.LoadXml(sXMLText)

				' The XPath is absolute, so only a root named OmniScan counts. A well-formed
				' document with another root returns False.
				oOmniScanNode = oXmlDoc.SelectSingleNode("/OmniScan")
			Catch
				'Invalid XML
				oOmniScanNode = Nothing
				Return False
			End Try
		End If

		Return (oOmniScanNode IsNot Nothing)
	End Function

	''' <summary>
	''' Recreates every Folder element and its lists in the database and in Folders. Each folder
	''' gets a new ID. A folder whose insert fails is skipped along with all its lists. A list whose
	''' insert fails is dropped without notice. The result is always True.
	''' </summary>
	Private Function CreateOmniScanObjectsFromXML(ByVal oOmniScanNode As XmlNode, ByVal bForRestore As Boolean) As Boolean
		Const PROC_NAME As String = "CSymbolListManager.CreateOmniScanObjectsFromXML"

		Dim lIndex As Integer

		Dim oFolderNode As XmlNode


		For Each oFolderNode In oOmniScanNode.SelectNodes("Folder")
			Dim oFolder As CSymbolListFolder = CreateFolderFromXML(oFolderNode, bForRestore)

			If oFolder IsNot Nothing Then
				'This is necessary because FolderIDs were not guaranteed to be unique
				oFolder.FolderID = Convert.ToString(GetNewID_DAO(False, enuListType.enuCustomList))

				If AddFolderToDB(oFolder) = True Then
					' lIndex starts at 0, so the imported folders go to the front of Folders, in
					' document order, ahead of the existing ones.
					Folders.Insert(lIndex, oFolder)
					lIndex += 1

					Dim oSymbolListNode As XmlNode

					For Each oSymbolListNode In oFolderNode.SelectNodes("SymbolList")
						Dim oSymbolList As CSymbolList = CreateListFromXML(oSymbolListNode, "", bForRestore)

						If oSymbolList IsNot Nothing Then
							oSymbolList.FolderID = oFolder.FolderID

							' When restoring, the ListID comes from the file and is kept. A list
							' without one, or any list on a plain import, gets a new ID.
							If oSymbolList.ListID.Length <= 0 Then
								oSymbolList.ListID = Convert.ToString(GetNewID(True, enuListType.enuCustomList))
							End If
							oSymbolList.ParentListID = oSymbolList.ListID
							oSymbolList.SQLText = String.Format("[{0}] <> 0", oSymbolList.ListShortName)
							If AddListToDB(oSymbolList) = True Then
								oFolder.AddList(oSymbolList)
							End If
						End If
					Next
				End If
			End If
		Next

		' Runs once, after every folder and list from the document has been added.
		Call ConvertStartListsToObjects(Folders, True)

		Return True
	End Function

	Private Function CreateFolderFromXML(ByVal oFolderNode As XmlNode, ByVal bForRestore As Boolean) As CSymbolListFolder
		Const PROC_NAME As String = "CSymbolListManager.CreateFolderFromXML"

		' The folder name is made unique against the existing Folders. The three flags are False
		' only for the exact text "0", so a missing attribute means True.
		Dim oFolder As New CSymbolListFolder(FindNewFolderName(Folders, GetXMLValue(oFolderNode, "@folderName")))

		oFolder.IsViewable = If(GetXMLValue(oFolderNode, "@isViewable") = "0", False, True)
		oFolder.IsEditable = If(GetXMLValue(oFolderNode, "@isEditable") = "0", False, True)
		oFolder.IsDeletable = If(GetXMLValue(oFolderNode, "@isDeletable") = "0", False, True)

		Return oFolder
	End Function

	''' <summary>
	''' Builds one custom list from a SymbolList node. The list name is always made unique. When
	''' bForRestore is False, the file's list ID is discarded, start lists are looked up by ID,
	''' missing names are appended to sStartListsNotFound, and the script is regenerated.
	''' </summary>
	Private Function CreateListFromXML(ByVal xmlSymbolListNode As XmlNode, ByRef sStartListsNotFound As String, ByVal bForRestore As Boolean) As CSymbolList
		Const PROC_NAME As String = "CSymbolListManager.CreateListFromXML"

		Dim oSymbolList As New CSymbolList(FindNewListName(GetXMLValue(xmlSymbolListNode, "@listName"), False))

		If bForRestore = True Then
			oSymbolList.ListID = GetXMLValue(xmlSymbolListNode, "@listID")
		End If
		oSymbolList.ListType = enuListType.enuCustomList
		oSymbolList.Description = oSymbolList.ListName
		oSymbolList.Count = 0
		oSymbolList.BasedOn = GetXMLValue(xmlSymbolListNode, "@basedOn")

		Dim sVal As String

		sVal = GetXMLValue(xmlSymbolListNode, "@periodicity")
		' Periodicity and compression are set only when the text is numeric. Otherwise the list
		' keeps its constructor defaults.
		If IsNumeric(sVal) Then oSymbolList.Periodicity = CType(CInt(sVal), enuPeriodicity)

		sVal = GetXMLValue(xmlSymbolListNode, "@compression")
		If IsNumeric(sVal) Then oSymbolList.Compression = CInt(sVal)

		oSymbolList.IsViewable = If(GetXMLValue(xmlSymbolListNode, "@isViewable") = "0", False, True)
		oSymbolList.IsEditable = If(GetXMLValue(xmlSymbolListNode, "@isEditable") = "0", False, True)
		oSymbolList.IsDeletable = If(GetXMLValue(xmlSymbolListNode, "@isDeletable") = "0", False, True)
		oSymbolList.IsAnalyzed = True
		oSymbolList.IsAlwaysAnalyzed = False

		Dim oSymbolListElement As XmlElement

		For Each oSymbolListElement In xmlSymbolListNode.SelectNodes("OmniScript/StartLists/StartList")
			Dim sStartListID As String
			Dim sStartListName As String
			Dim oStartList As CSymbolList

			sStartListID = GetXMLValue(oSymbolListElement, "@listID")
			sStartListName = GetXMLValue(oSymbolListElement, "@listName")
			If bForRestore = True Then
				' When restoring, only the raw IDs are kept, without any lookup.
				' CreateOmniScanObjectsFromXML later calls ConvertStartListsToObjects once.
				oSymbolList.StartListIDs.Add(sStartListID)
			ElseIf IsNumeric(sStartListID) = False OrElse CInt(sStartListID) <= 0 Then
				' A non-numeric or non-positive ID is reported without a lookup, as a new line
				' followed by the name. A failed lookup below is reported as a tab, the name and a
				' new line instead.
				sStartListsNotFound &= vbNewLine & sStartListName
			Else
				oStartList = FindListByIDForImport(sStartListID, sStartListName)
				If oStartList IsNot Nothing Then
					oSymbolList.StartLists.AddList(oStartList)
				Else
					sStartListsNotFound &= vbTab & sStartListName & vbNewLine
				End If
			End If
		Next

		Dim oCriteriaRuleElement As XmlElement

		For Each oCriteriaRuleElement In xmlSymbolListNode.SelectNodes("OmniScript/CriteriaRules/CriteriaRule")
			Dim oCriteriaRule As New CCriteriaRule("")

			oCriteriaRule = CreateCriteriaRuleFromXML(oCriteriaRuleElement, True)
			If oCriteriaRule IsNot Nothing Then
				' Counts saved in the file are reset to 0. Each rule's name goes through
				' ValidateCriteriaName because the second argument is True.
				oCriteriaRule.SymbolCount = 0
				oSymbolList.CriteriaRules.Add(oCriteriaRule)
			End If
		Next

		'NOTE: We only store the SortCriteria as part of the ListSortCriteria table, so it
		'      will not be part of what is stored in DB (or SortCriteria will be duplicated)

		'Re-generate the OmniScript after we update everything.
		If bForRestore = True Then
			' Restore keeps the file's OmniScript verbatim. Import rebuilds the script so it
			' reflects the new name and only the start lists that were found.
			oSymbolList.Script = xmlSymbolListNode.SelectSingleNode("OmniScript").OuterXml
		Else
			oSymbolList.Script = CreateOmniScript(oSymbolList, True)
		End If

		Return oSymbolList
	End Function

	''' <summary>
	''' Serializes oFolderColl with CreateXMLListDefinition and writes it to a fixed file in the
	''' OmniScan data directory. bManual chooses between the manual and the automatic file name.
	''' StreamWriter overwrites any existing backup of that kind.
	''' </summary>
	Private Function BackupSymbolLists(ByVal oFolderColl As CSymbolListFolderCollection, ByVal bManual As Boolean) As Boolean
		Const PROC_NAME As String = "CSymbolListManager.BackupSymbolLists"

		Dim sXMLDef As String = ""
		Dim fsBackupFile As String = ""

		Dim sw As StreamWriter

		If CreateXMLListDefinition(sXMLDef, oFolderColl) = False Then
			NSMsgBox("The OmniScan lists failed to export correctly." & vbCrLf & vbCrLf & "OmniScan List backup was not performed.", MsgBoxStyle.Exclamation, "OmniScan Backup")
			Return False
		End If

		If DirectoryExists(GetOmniScanApplicationDataPath()) = True Then
			fsBackupFile = GetOmniScanApplicationDataPath() & TIIf(bManual = True, "OmniScanListBackup_Manual.osb", "OmniScanListBackup_Auto.osb")

			sw = New StreamWriter(fsBackupFile)
			sw.Write(sXMLDef)
			sw.Flush()
			sw.Close()
			sw = Nothing
			Return True
		Else
			NSMsgBox("Export path not found. The OmniScan lists failed to export correctly." & vbCrLf & vbCrLf & "OmniScan List backup was not performed.", MsgBoxStyle.Exclamation, "OmniScan Backup")
			Return False
		End If
	End Function

	Private Function ExportSymbolLists(ByVal oSymbolList As CSymbolList, ByVal bSilent As Boolean) As Boolean
		Const PROC_NAME As String = "CSymbolListManager.ExportSymbolLists"

		NSMsgBox("The OmniScan list '" & oSymbolList.ListName & "'" & vbCrLf & "failed to export correctly.", MsgBoxStyle.Exclamation, "OmniScan Export")

		Return False
	End Function

	''' <summary>
	''' Exports a collection through a save dialog. The suggested name is a generic backup name for
	''' two or more lists, otherwise the single list's ListFileName. Item 0 is read in that case, so
	''' the collection must hold at least one list.
	''' </summary>
	Private Function ExportSymbolLists(ByVal oSymbolListCol As CSymbolListCollection, ByVal bSilent As Boolean) As Boolean
		Const PROC_NAME As String = "CSymbolListManager.ExportSymbolLists"

		Dim sXMLDef As String = ""
		Dim sFileName As String = ""

		If CreateXMLListDefinition(sXMLDef, oSymbolListCol) = False Then
			NSMsgBox("The OmniScan lists failed to export correctly." & vbCrLf & vbCrLf & "OmniScan List backup was not performed.", MsgBoxStyle.Exclamation, "OmniScan Export")
			Return False
		End If

		If oSymbolListCol.Count > 1 Then
			sFileName = "OmniScanListBackup"
		Else
			sFileName = oSymbolListCol(0).ListFileName
		End If

		If SaveXMLListDefinition(sXMLDef, sFileName, False) = True Then Return True

		Return False
	End Function

	''' <summary>
	''' Writes only when the user confirms a file name. An existing file at that path is
	''' overwritten.
	''' </summary>
	Private Function SaveXMLListDefinition(ByVal sXMLListDefinition As String, ByVal sDefaultFileName As String, ByVal bEncode As Boolean) As Boolean
		Const PROC_NAME As String = "CSymbolListManager.SaveXMLListDefinition"

		Dim sFileName As String = ""
		Dim fs As StreamWriter

		If GetSaveFileName(sFileName, GetOmniScanApplicationDataPath(), sDefaultFileName) = True Then
			fs = New StreamWriter(sFileName)
			fs.Write(sXMLListDefinition)
			fs.Flush()
			fs.Close()
			Return True
		End If

		Return False
	End Function

	''' <summary>
	''' Returns AppPath\OmniScan\ and creates the folder on demand. If creation fails it falls back
	''' to AppPath itself.
	''' </summary>
	Private Function GetOmniScanApplicationDataPathV1() As String
		Dim sDataPath As String

		'Always return the application directory for OS lists
		sDataPath = AppPath & "\OmniScan\"

		If IO.Directory.Exists(sDataPath) = False Then
			Try
				IO.Directory.CreateDirectory(sDataPath)
			Catch
				sDataPath = AppPath
			End Try
		End If

		Return sDataPath
	End Function

	''' <summary>
	''' Same pattern as the V1 routine, but rooted in the common application directory. Import,
	''' backup and the save dialog all start here.
	''' </summary>
	Private Function GetOmniScanApplicationDataPath() As String
		Dim sDataPath As String

		'Always return the common application directory for OS lists
		sDataPath = GetCommonApplicationDirectory() & "\OmniScan\"

		If IO.Directory.Exists(sDataPath) = False Then
			Try
				IO.Directory.CreateDirectory(sDataPath)
			Catch
				sDataPath = AppPath
			End Try
		End If

		Return sDataPath
	End Function

#End Region

End Class
