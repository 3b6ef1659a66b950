' Stores typed settings as items within sections, in a case-insensitive two-level SortedList cache
' that can be backed by a DAO table, and offers shared helpers for classic INI files through the
' Windows profile calls. Initialize opens or creates the file and the table, opens a dynaset
' sorted by Section and Item, and BuildDataList loads the typed rows into the cache. LoadData
' overloads read only the cache. SaveData overloads update the cache and, in database mode, the
' matching row through the same open recordset. SwitchToMemory, SwitchToDB, Reload and Dispose
' move the instance between modes, or release and rebuild that state.
Option Explicit On
Imports System.Collections
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Windows.Forms

<Serializable(), ComClass("77C06212-A937-4CBD-A2CB-D20FCB97FF86", "26A02B1A-1EBC-43DB-B917-F2F7789082BA")> _
Partial Public Class CIni
    Implements ISerializable

    Implements IComparable
    Implements INSINI
    Implements INSDisplaySettings

    ''' <summary>
    ''' CreateINITable writes this text as the DataString of the Default/Version row whenever it
    ''' makes a new table, so every table this class creates starts with that one String item.
    ''' </summary>
    Public Const INI_VERSION = "2005 R1" 'Never Change, used for upgrade compatibility

    ''' <summary>
    ''' The outer list and every inner section list are built with CaseInsensitiveComparer, so
    ''' "Chart" and "CHART" name the same section or item. Each place in this class that creates a
    ''' section list passes the same comparer so this holds throughout.
    ''' </summary>
    Private mcolData As SortedList  'of key sections of inner key entry sortedlists
    ''' <summary>
    ''' Init and ConnectDB set this to True once the instance is tied to a table, and SwitchToMemory
    ''' clears it. When it is False, SaveTypedData updates only the cache, the delete and copy
    ''' methods skip their SQL, and CreateINITable and DropTable throw.
    ''' </summary>
    Private mbDatabase As Boolean = False
    Private moDB As dao.Database = Nothing
    ''' <summary>
    ''' A dynaset over the whole table, opened by GetTableRecordSet. BuildDataList reads it through
    ''' to EOF, and SaveTypedData then reuses it for FindFirst, Edit, AddNew and Update, so it must
    ''' stay open for as long as the instance is in database mode.
    ''' </summary>
    Private mrsData As dao.Recordset = Nothing
    Private msDatabasePath As String = ""
    Private msTable As String = ""
    ''' <summary>
    ''' Starts as the global engine. Init sets it again from its argument, falling back to the
    ''' global engine when that argument is Nothing.
    ''' </summary>
    Private moDBEngine As dao.DBEngine = goDBEngine
    ''' <summary>
    ''' True when the database object came from the caller. Cleanup and Init then release the
    ''' reference without closing it, and SwitchToMemory and SwitchToDB return at once.
    ''' </summary>
    Private mbExternalDatabase As Boolean = False
    Private msPassword As String = ""  'No need to serialize!!!
    ''' <summary>
    ''' Shared by all instances. LoadTypedData adds one on each call, including calls that fall back
    ''' to the default, and SaveTypedData adds one on each table write.
    ''' </summary>
    Public Shared mnLoadCount As Int64
    Public Shared mnSaveCount As Int64
    ''' <summary>
    ''' This section name and the item name below label the seed row that CreateINITable inserts.
    ''' </summary>
    Private Const DEFAULT_SECTION As String = "Default"
    Private Const DEFAULT_ITEM_VERSION As String = "Version"


    ' GPPS, WPPS and WritePrivateProfileSection (kernel32's profile calls) are in CIni.Profile.vb.

    Private Enum enuIniType
        ''' <summary>
        ''' The integer values of these members are written to the Type column and read back by
        ''' BuildDataList, so their order must not change: None is 0, String is 4 and Blob is 8.
        ''' Rows of Type None are skipped on load.
        ''' </summary>
        enuIniNone
        enuIniBoolean
        enuIniDate
        enuIniLong
        enuIniString
        enuIniSingle
        enuIniDouble
        enuIniCurrency
        enuIniBlob
    End Enum

    ''' <summary>
    ''' Restores only the cache written by GetObjectData. No database field is restored, so the new
    ''' instance is memory-only, with mbDatabase False and no path, until Initialize is called.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        mcolData = CType(oData.GetValue("mcolData", GetType(SortedList)), SortedList)
    End Sub 'New

    ''' <summary>
    ''' An empty store in memory only.
    ''' </summary>
    Public Sub New()
        ' The comparer makes section names case-insensitive. The same comparer is used for every
        ' inner list, so lookups ignore letter case at both levels.
        mcolData = New SortedList(CType(New CaseInsensitiveComparer, IComparer))
    End Sub

    ''' <summary>
    ''' A store on table sTable of the database sPath (created when missing), or on the caller's
    ''' open database oDB.
    ''' </summary>
    Public Sub New(ByVal sPath As String, ByVal sTable As String, Optional ByVal sPassword As String = "", Optional ByVal oDB As dao.Database = Nothing)
        ' This creates the empty cache first, so the instance still has a usable in-memory store
        ' if Initialize fails and its error is only logged.
        Me.New()
        ' With no caller database, the three-argument Initialize creates the file when it is
        ' missing. With one, the file check is skipped and oDB is adopted as external, using the
        ' global engine.
        If oDB Is Nothing Then
            Initialize(sPath, sTable, sPassword)
        Else
            Initialize(sPath, sTable, sPassword, oDB, goDBEngine)
        End If
    End Sub

    ''' <summary>
    ''' Only the cache goes into the stream. Database handles, path, table and password are left
    ''' out, which matches what the deserialization constructor reads back.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        oData.AddValue("mcolData", mcolData, GetType(SortedList))
    End Sub

    ''' <summary>
    ''' This is the public release entry. Errors raised while closing that the catch filter accepts
    ''' are logged instead of reaching the caller.
    ''' </summary>
    Public Sub Dispose() Implements INSINI.Dispose
        Const sPROC_NAME As String = "CIni.Dispose"

        ' This string is passed to the exception filter and appended under the NATIVE EXCEPTION
        ' heading of the logged message. Every public member here follows the same pattern.
        Dim sNativeInfo As String = String.Empty

        Try

            Cleanup()

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Releases the recordset, the database reference, the cache and the engine reference. Path,
    ''' table, password and mbExternalDatabase are left as they are, which Reload relies on.
    ''' </summary>
    Private Sub Cleanup()
        ' The recordset is closed before the database that holds it.
        If Not (mrsData Is Nothing) Then
            mrsData.Close()
            mrsData = Nothing
        End If

        If Not (moDB Is Nothing) Then
            ' An external database belongs to the caller, so only the reference is dropped and the
            ' connection stays open.
            If Me.mbExternalDatabase = False Then
                moDB.Close()
            End If
            moDB = Nothing
        End If

        ' After this the cache is Nothing. SaveTypedData then returns without saving anything, and
        ' the members that read mcolData need Init, through Initialize or Reload, to rebuild it
        ' first.
        If Not (mcolData Is Nothing) Then
            mcolData.Clear()
            mcolData = Nothing
        End If

        moDBEngine = Nothing

    End Sub

    ''' <summary>
    ''' Reads one value from an INI file. It retries with a larger buffer until the value fits, then
    ''' strips the terminator and the surrounding spaces.
    ''' </summary>
    Public Shared Function LoadStringFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
        Const sPROC_NAME As String = "CIni.LoadStringFromIni"

        Dim sData As String
        Dim nReturn As Integer
        Dim nLen As Integer
        Dim sNativeInfo As String = String.Empty

        Try

            Do
                ' The buffer grows by 50 characters on each pass, starting at 50.
                nLen += 50

                sData = New String(Chr(0), nLen)

                ' The profile read returns the count of characters copied. When the value does not
                ' fit, it truncates the value and returns nLen - 1. Example: a 120-character value
                ' returns 49 at nLen 50 and 99 at nLen 100, which both loop, and 120 at nLen 150,
                ' which stops the loop.
                nReturn = GPPS(sSection, sItem, sDefault, sData, nLen, sPath)

            Loop Until nReturn < (nLen - 1)

            ' CString cuts the text at the first null and Trim then removes surrounding spaces. A
            ' missing item yields sDefault, processed the same way.
            Return Trim(CString(sData))

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' The default goes to the profile read as the text True or False, so a missing item still
    ''' passes through the same text comparison below.
    ''' </summary>
    Public Shared Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
        Const sPROC_NAME As String = "CIni.LoadStringBooleanFromIni"

        Dim sData As String
        Dim sNativeInfo As String = String.Empty

        Try

            sData = LoadStringFromIni(sPath, sSection, sItem, CType(IIf(bDefault, "True", "False"), String))

            ' Only the text True, in any letter case, gives True. Values such as 1, yes or an
            ' empty string give False.
            Return StrComp(sData, "True", CompareMethod.Text) = 0

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns every item of an INI section as a case-insensitive SortedList of name to value. A
    ''' missing or empty section gives an empty list.
    ''' </summary>
    Public Shared Function LoadSectionFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sDefault As String) As SortedList
        Const sPROC_NAME As String = "CIni.LoadSectionFromIni"

        Dim nReturn As Integer
        Dim sData As String
        Dim anList() As String
        Dim nIt2 As Integer
        Dim nLen As Integer
        Dim oList As SortedList
        Dim sNativeInfo As String = String.Empty

        Try

            oList = New SortedList(CType(New CaseInsensitiveComparer, IComparer))

            Do
                nLen += 50

                sData = New String(Chr(0), nLen)

                ' With vbNullString as the item, the profile read fills the buffer with every item
                ' name of the section, each followed by a null. It reports truncation as nLen - 2,
                ' which is why this loop tests differently from LoadStringFromIni.
                nReturn = GPPS(sSection, vbNullString, sDefault, sData, nLen, sPath)

            Loop Until nReturn < (nLen - 2)

            ' A missing or empty section gives no names and an empty list.
            If nReturn = 0 Then
                Return oList
            End If

            ' This drops the null after the last name so that Split yields no trailing empty
            ' entry. Example: "A\0B\0" with nReturn 4 becomes "A\0B", which splits into A and B.
            sData = Left(sData, nReturn - 1)    'Cut off end of buffer

            anList = Split(sData, Chr(0))

            For nIt2 = 0 To anList.GetLength(0) - 1
                ' Each value takes a second profile read per name, with sDefault as the fallback.
                ' A section of n items therefore costs at least n + 1 reads.
                oList.Add(anList(nIt2), LoadStringFromIni(sPath, sSection, anList(nIt2), sDefault))
            Next nIt2

            Return oList

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the text before the first Chr(0), or the whole string when it has none. InStr is
    ''' 1-based, so a null found at position n leaves n - 1 characters.
    ''' </summary>
    Private Shared Function CString(ByVal sz As String) As String

        Dim n As Integer

        n = InStr(sz, Chr(0))
        If n > 0 Then
            sz = Left(sz, n - 1)
        End If

        Return sz

    End Function

    ''' <summary>
    ''' Writes one value to an INI file. A failed write becomes a raised error whose message names
    ''' the file.
    ''' </summary>
    Public Shared Sub SaveStringToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
        Const sPROC_NAME As String = "CIni.SaveStringToIni"

        Dim lRet As Int64
        Dim sNativeInfo As String = String.Empty

        Try

            ' The profile write returns 0 on failure, and Err.LastDllError then holds the Windows
            ' error code. Code 5 gets the read-only hint, and every other code is quoted in the
            ' message.
            lRet = WPPS(sSection, sItem, sValue, sPath)

            If lRet = 0 Then
                If Err.LastDllError = 5 Then
                    Err.Raise(olErrorConstants.olError, sPROC_NAME, "Access denied!" & vbNewLine & vbNewLine & "Is the file " & sPath & " read-only?")
                Else
                    Err.Raise(olErrorConstants.olError, sPROC_NAME, "Failed to save to " & sPath & " with error code " & CStr(Err.LastDllError) & ".")
                End If
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other helpers, this takes the path last. sData replaces the whole section, in the
    ''' null-separated key=value form that the profile-section write takes.
    ''' </summary>
    Public Shared Sub SaveSectionToIni(ByVal sSection As String, ByVal sData As String, ByVal sPath As String)
        Const sPROC_NAME As String = "CIni.SaveSectionToIni"

        Dim lRet As Long
        Dim sNativeInfo As String = String.Empty

        Try

            ' The failure handling matches SaveStringToIni: a return of 0 is turned into a raised
            ' error built from Err.LastDllError.
            lRet = WritePrivateProfileSection(sSection, sData, sPath)

            If lRet = 0 Then
                If Err.LastDllError = 5 Then
                    Err.Raise(olErrorConstants.olError, sPROC_NAME, "Access denied!" & vbNewLine & vbNewLine & "Is the file " & sPath & " read-only?")
                Else
                    Err.Raise(olErrorConstants.olError, sPROC_NAME, "Failed to save to " & sPath & " with error code " & CStr(Err.LastDllError) & ".")
                End If
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Writes the literal text True or False, which LoadStringBooleanFromIni reads back without
    ''' regard to case.
    ''' </summary>
    Public Shared Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
        Const sPROC_NAME As String = "CIni.SaveStringBooleanToIni"

        Dim sValue As String
        Dim sNativeInfo As String = String.Empty

        Try

            sValue = CType(IIf(bNewValue, "True", "False"), String)

            SaveStringToIni(sPath, sSection, sItem, sValue)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Detaches an owned database and keeps the cache, so the instance goes on working from memory
    ''' only.
    ''' </summary>
    Public Sub SwitchToMemory()
        Const sPROC_NAME As String = "CIni.SwitchToMemory"

        Dim sNativeInfo As String = String.Empty

        Try

            ' With an external database the method returns at once, leaving the caller's
            ' connection and the database mode unchanged.
            If mbExternalDatabase Then
                Exit Sub
            End If

            If Not (mrsData Is Nothing) Then
                mrsData.Close()
            End If
            mrsData = Nothing

            If Not (moDB Is Nothing) Then
                moDB.Close()
            End If
            moDB = Nothing

            ' The cache is kept as it was, so loads keep returning the same values. Later saves
            ' reach only the cache, and Reload finds no path and does nothing.
            mbDatabase = False
            msDatabasePath = ""
            msTable = ""

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Moves the current cache into table sTable of the file at sPath, replacing any table of that
    ''' name, and leaves the instance bound to that table.
    ''' </summary>
    Public Sub SwitchToDB(ByVal sPath As String, ByVal sTable As String)
        Const sPROC_NAME As String = "CIni.SwitchToDB"

        Dim oTemp As SortedList
        Dim oSection As SortedList
        Dim nType As enuIniType
        Dim nIt1 As Integer
        Dim nIt2 As Integer
        Dim vData As Object
        Dim sSection As String
        Dim sItem As String
        Dim sNativeInfo As String = String.Empty

        Try

            ' Instances bound to an external database are not moved.
            If mbExternalDatabase Then
                Exit Sub
            End If

            ' The current cache is set aside and an empty list takes its place, so its contents
            ' can be written into a freshly created table below.
            oTemp = mcolData
            mcolData = New SortedList(CType(New CaseInsensitiveComparer, IComparer))

            ' Opens the target file, creating it when it is missing, and sets mbDatabase, which
            ' DropTable requires.
            ConnectDB(sPath, sTable)

            ' Any existing table of that name is dropped, so rows that are not in the set-aside
            ' cache are lost. DropTable ends in Cleanup, which leaves the cache Nothing until the
            ' Initialize below rebuilds it.
            DropTable()

            If mbExternalDatabase Then
                ' Initialize recreates the table with its Version row, opens the recordset and
                ' rebuilds the cache from it, so SaveTypedData in the loop has a recordset to
                ' write through.
                Initialize(sPath, sTable, vbNullString, moDB, goDBEngine)
            Else
                Initialize(sPath, sTable)
            End If

            For nIt1 = 0 To (oTemp.Count - 1)

                oSection = CType(oTemp.GetByIndex(nIt1), SortedList)
                sSection = CStr(oTemp.GetKey(nIt1))

                For nIt2 = 0 To (oSection.Count - 1)

                    sItem = CStr(oSection.GetKey(nIt2))
                    vData = oSection.GetByIndex(nIt2)

                    ' The Type code is chosen from each value's runtime type. Byte, Int32 and
                    ' Int64 all map to the Long code. Any other type, Int16 for example, gets
                    ' enuIniNone, which SaveTypedData writes as text in DataString and
                    ' BuildDataList skips on the next load.
                    Select Case True
                        Case vData.GetType.Equals(GetType(Single))

                            nType = enuIniType.enuIniSingle

                        Case vData.GetType.Equals(GetType(Boolean))

                            nType = enuIniType.enuIniBoolean

                        Case vData.GetType.Equals(GetType(Date))

                            nType = enuIniType.enuIniDate

                        Case vData.GetType.Equals(GetType(Byte))

                            nType = enuIniType.enuIniLong

                        Case vData.GetType.Equals(GetType(Int32))

                            nType = enuIniType.enuIniLong

                        Case vData.GetType.Equals(GetType(Int64))

                            nType = enuIniType.enuIniLong

                        Case vData.GetType.Equals(GetType(String))

                            nType = enuIniType.enuIniString

                        Case vData.GetType.Equals(GetType(Double))

                            nType = enuIniType.enuIniDouble

                        Case vData.GetType.Equals(GetType(Decimal))

                            nType = enuIniType.enuIniCurrency

                        Case vData.GetType.Equals(GetType(Byte()))

                            nType = enuIniType.enuIniBlob

                        Case Else

                            nType = enuIniType.enuIniNone

                    End Select

                    ' Each item goes through the normal save path. When the set-aside cache holds
                    ' Default/Version, that value replaces the seed row CreateINITable has just
                    ' inserted, through the edit branch.
                    SaveTypedData(sSection, sItem, nType, vData)

                Next nIt2

            Next nIt1

            oTemp.Clear()
            oTemp = Nothing

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Opens sDatabasePath for shared read-write use with the password in the connect string. It
    ''' retries a limited number of times for one specific error and rethrows every other failure.
    ''' </summary>
    Private Function DatabaseOpen(ByVal sDatabasePath As String, ByVal sPassword As String) As dao.Database
        Dim oDatabase As dao.Database
        Dim bRetry As Boolean
        Dim nRetryCount As Integer
        Const nRETRY_COUNT_MAX As Integer = 5
        Const nRETRY_DELAY_MS As Integer = 50

        Do
            Try
                ' The password is placed in the connect string even when it is empty.
                oDatabase = moDBEngine.OpenDatabase(sDatabasePath, False, False, ";pwd=" & sPassword)
                Exit Do
            Catch oExcept As Exception
                Log("CIni.OpenDatabase Exception: " & sDatabasePath)
                ' The open is retried only when the exception's HelpLink ends in four digits that
                ' read as 3050. Any other failure is rethrown at once.
                If (Not oExcept.HelpLink Is Nothing) AndAlso (oExcept.HelpLink.Length > 4) AndAlso IsNumeric(Right(oExcept.HelpLink, 4)) AndAlso (CInt(Right(oExcept.HelpLink, 4)) = 3050) Then
                    If bRetry = False Then
                        'first error
                        bRetry = True
                        nRetryCount = 0
                    End If
                    Log("CIni.OpenDatabase Exception: Error 3050, Retry... -  " & sDatabasePath)
                    ' The counter is raised and the thread sleeps before the limit check, so there
                    ' are six attempts in all, with six 50 ms pauses. Example: failures 1 to 5
                    ' leave nRetryCount at 1 to 5 and loop again; failure 6 makes it 6, which
                    ' exceeds nRETRY_COUNT_MAX and rethrows.
                    nRetryCount += 1
                    System.Threading.Thread.Sleep(nRETRY_DELAY_MS)
                    If nRetryCount > nRETRY_COUNT_MAX Then
                        Log("CIni.OpenDatabase Exception: Error 3050 Retried 5 times. -  " & sDatabasePath)
                        Throw oExcept
                    End If
                Else
                    Throw oExcept
                End If
            End Try
        Loop
        Return oDatabase
    End Function

    ''' <summary>
    ''' Shortcut with no password, passed on as vbNullString.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, ByVal sTable As String)
        Const sPROC_NAME As String = "CIni.Initialize"
        Dim sNativeInfo As String = String.Empty

        Try
            Initialize(sPath, sTable, vbNullString)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty database file when sPath names no existing file. It then opens the file,
    ''' creates the table if needed and loads the cache.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String)
        Const sPROC_NAME As String = "CIni.Initialize"

        Dim sNativeInfo As String = String.Empty

        Try

            ' Dir returns an empty string when no file matches, and that is the only case in which
            ' a database is created here.
            If Len(Dir(sPath, vbNormal)) = 0 Then

                ' Any database the instance currently holds is closed before the file is created.
                If Not (moDB Is Nothing) Then
                    moDB.Close()
                    moDB = Nothing
                End If

                moDBEngine = goDBEngine
                ' CreateDatabase leaves the new file open, so it is closed at once to let Init
                ' reopen it through DatabaseOpen with the password and retry logic.
                moDB = moDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0", Missing.Value)
                moDB.Close()
                moDB = Nothing

            End If

            ' Passing Nothing for both the database and the engine makes Init open the file itself
            ' with the global engine.
            Init(sPath, sTable, sPassword, Nothing, Nothing)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' When oDB is given, that database is adopted as external and its Name replaces sPath. When
    ''' oDB is Nothing, this behaves like the three-argument form, except that a missing file is not
    ''' created here.
    ''' </summary>
    <CLSCompliant(False)> Public Sub Initialize(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String, ByVal oDB As dao.Database, ByVal oDBEngine As dao.DBEngine)
        Const sPROC_NAME As String = "CIni.Initialize"

        Dim sNativeInfo As String = String.Empty

        Try

            Init(sPath, sTable, sPassword, oDB, oDBEngine)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Shared by every Initialize path: it binds the engine and database, records path, table and
    ''' password, then opens the recordset and rebuilds the cache, in that order.
    ''' </summary>
    Private Sub Init(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String, ByVal oDB As dao.Database, ByVal oDBEngine As dao.DBEngine)

        ' Picks the engine used by DatabaseOpen and by later creates and opens.
        If oDBEngine Is Nothing Then
            moDBEngine = goDBEngine
        Else
            moDBEngine = oDBEngine
        End If

        ' A database this instance opened itself is closed before it is replaced. An adopted one
        ' is only released.
        If Not (moDB Is Nothing) Then
            If Me.mbExternalDatabase = False Then
                moDB.Close()
            End If
            moDB = Nothing
        End If

        'None of these can be serialized:
        'moDB
        'mrsData

        msPassword = sPassword

        ' This is where the database is marked as owned or external, and that choice governs
        ' Cleanup, Reload, SwitchToMemory and SwitchToDB later.
        If oDB Is Nothing Then
            msDatabasePath = sPath
            moDB = DatabaseOpen(msDatabasePath, msPassword)
            mbExternalDatabase = False
        Else
            ' The path is taken from the adopted database, so DatabasePath and Reload refer to the
            ' same file the caller opened.
            msDatabasePath = oDB.Name
            moDB = oDB
            mbExternalDatabase = True
        End If

        msTable = sTable
        mbDatabase = True

        ' The recordset must exist before BuildDataList, which walks it from the first row to EOF.
        ' It is left open at EOF for SaveTypedData to reuse.
        GetTableRecordSet()

        BuildDataList()

    End Sub

    ''' <summary>
    ''' Replaces the cache with the typed contents of the open recordset, one inner list per section
    ''' name.
    ''' </summary>
    Private Sub BuildDataList()
        Dim nType As enuIniType
        Dim sSection As String
        Dim oSection As SortedList
        Dim sItem As String
        Dim vData As Object

        ' The cache is replaced as a whole, so any in-memory items that were never written to the
        ' table are dropped.
        If Not (mcolData Is Nothing) Then
            mcolData.Clear()
            mcolData = Nothing
        End If
        mcolData = New SortedList(CType(New CaseInsensitiveComparer, IComparer))

        Do While Not mrsData.EOF
            ' Type is read as an integer and cast to the enum. Rows with Type 0 are not loaded, so
            ' they never appear in the cache.
            nType = CType(CType(mrsData.Fields("Type").Value, Integer), enuIniType)

            If nType <> enuIniType.enuIniNone Then

                sSection = CStr(mrsData.Fields("Section").Value)

                ' A section's list is created the first time one of its rows is seen, and later
                ' rows of the same section reuse it.
                If Not mcolData.Contains(sSection) Then
                    oSection = New SortedList(CType(New CaseInsensitiveComparer, IComparer))
                    mcolData.Add(sSection, oSection)
                Else
                    oSection = CType(mcolData.Item(sSection), SortedList)
                End If

                sItem = CStr(mrsData.Fields("Item").Value)

                ' Only the column that matches the Type code is read. The other data columns of
                ' the row are ignored even when they hold values.
                Select Case nType
                    Case enuIniType.enuIniBoolean
                        vData = mrsData.Fields("DataBoolean").Value
                    Case enuIniType.enuIniDate
                        vData = mrsData.Fields("DataDate").Value
                    Case enuIniType.enuIniLong
                        vData = mrsData.Fields("DataLong").Value
                    Case enuIniType.enuIniString
                        vData = mrsData.Fields("DataString").Value
                    Case enuIniType.enuIniSingle
                        vData = mrsData.Fields("DataSingle").Value
                    Case enuIniType.enuIniDouble
                        vData = mrsData.Fields("DataDouble").Value
                    Case enuIniType.enuIniCurrency
                        vData = mrsData.Fields("DataCurrency").Value
                    Case enuIniType.enuIniBlob
                        vData = mrsData.Fields("DataBlob").Value

                    Case Else
                        vData = Nothing
                End Select

                ' A row whose typed column is Null is left out of the cache. Its section list may
                ' already have been created, so a section can exist in the cache with no items.
                If Not vData Is Nothing Then
                    If Not IsDBNull(vData) Then
                        oSection.Add(sItem, vData)
                    End If
                End If

            End If

            mrsData.MoveNext()
        Loop

    End Sub

    ''' <summary>
    ''' Ensures the table exists, then opens the dynaset that BuildDataList and SaveTypedData share.
    ''' </summary>
    Private Sub GetTableRecordSet()
        Dim sSQL As String

        ' When the table is missing, it is created along with its seed row, so the query below
        ' always has a table to read.
        If Not TableExists(msTable) Then

            CreateINITable(msTable)

        End If

        ' Rows are sorted by Section and then Item. The table name is bracketed so that names
        ' containing spaces still work.
        sSQL = "SELECT * FROM [" & msTable & "] ORDER BY Section ASC, Item ASC"
        mrsData = moDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
    End Sub

    ''' <summary>
    ''' Used only by SwitchToDB. It opens or creates the target file for an owned database and marks
    ''' the instance as being in database mode.
    ''' </summary>
    Private Sub ConnectDB(ByVal sPath As String, ByVal sTable As String)

        ' For an external database nothing is opened and no path or table is recorded. Only
        ' mbDatabase is set.
        If Not mbExternalDatabase Then

            If Len(Dir(sPath, vbNormal)) = 0 Then
                ' CreateDatabase returns an open database, which the next block closes so the file
                ' can be reopened below with the stored password.
                moDB = moDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            End If

            If Not (moDB Is Nothing) Then
                moDB.Close()
                moDB = Nothing
            End If

            'Open the database.
            If Not msPassword Is Nothing AndAlso msPassword.Length > 0 Then
                ' msPassword is the one stored by the last Init. An empty or Nothing password
                ' opens the file with no connect string.
                moDB = moDBEngine.OpenDatabase(sPath, False, False, ";pwd=" & msPassword)
            Else
                moDB = moDBEngine.OpenDatabase(sPath, False, False, Nothing)
            End If

            msDatabasePath = sPath
            msTable = sTable

        End If

        mbDatabase = True

    End Sub

    ''' <summary>
    ''' Creates the settings table in moDB and inserts its Version row. The caller must be in
    ''' database mode.
    ''' </summary>
    Private Sub CreateINITable(ByVal sTableName As String)
        Dim sSQL As String

        ' Guarded by mbDatabase because moDB is only set up in database mode.
        If Not mbDatabase Then
            Throw New Exception("CreateINIDatable called in memory-only mode")
        End If

        ' Section and Item together form the primary key, so the table holds at most one row per
        ' item of a section. Each value type has its own nullable column, chosen by the Type code.
        sSQL = "CREATE TABLE [" & sTableName & "] (" & _
        "[Section] TEXT(255) NOT NULL, " & _
        "[Item] TEXT(255) NOT NULL, " & _
        "[Type] INT NOT NULL, " & _
        "[Description] TEXT(255), " & _
        "[DataBoolean] BIT, " & _
        "[DataDate] DATETIME, " & _
        "[DataLong] LONG, " & _
        "[DataString] MEMO, " & _
        "[DataSingle] SINGLE, " & _
        "[DataDouble] DOUBLE, " & _
        "[DataCurrency] CURRENCY, " & _
        "[DataBlob] LONGBINARY, " & _
        "Primary Key([Section], [Item]))"

        moDB.Execute(sSQL)

        ' Seeds the table with the Default/Version row of type String holding INI_VERSION. The
        ' enum is concatenated into the SQL as its integer value, 4.
        sSQL = "INSERT INTO [" & sTableName & "] " & _
        "([Section], [Item], [Type], [Description], [DataString]) " & _
        "Values('" & CIni.DEFAULT_SECTION & "', '" & DEFAULT_ITEM_VERSION & "', " & enuIniType.enuIniString & ", 'Version for this INI table.', '" & CIni.INI_VERSION & "')"
        moDB.Execute(sSQL)

    End Sub

    ''' <summary>
    ''' Rebuilds the cache from the table, reopening an owned database and reusing an external one.
    ''' </summary>
    Public Sub Reload()
        Const sPROC_NAME As String = "CIni.Reload"

        Dim oDB As dao.Database
        Dim sNativeInfo As String = String.Empty

        Try

            ' Memory-only instances have no recorded path and nothing to reload.
            If msDatabasePath Is Nothing Then
                Exit Sub
            End If

            If msDatabasePath.Length = 0 Then
                Exit Sub
            End If

            ' Dispose drops the cache and the database object, which is kept here for an external
            ' database; Initialize then rebuilds the cache from the table.
            oDB = moDB
            Dispose()

            ' Cleanup leaves mbExternalDatabase, msDatabasePath, msTable and msPassword in place,
            ' which lets this branch reopen the same table the same way.
            If Not mbExternalDatabase Then
                Initialize(msDatabasePath, msTable, msPassword)
            Else
                Initialize(msDatabasePath, msTable, msPassword, oDB, goDBEngine)
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Drops the bound table and releases the instance's state. The instance needs Initialize
    ''' before it can be used again.
    ''' </summary>
    Public Sub DropTable()
        Const sPROC_NAME As String = "CIni.DropTable"

        Dim sSQL As String
        Dim sNativeInfo As String = String.Empty

        Try

            ' Throws in memory-only mode. The exception goes through the same catch filter as any
            ' other.
            If Not mbDatabase Then
                Throw New Exception("DropTable called in memory-only mode")
            End If

            ' The open dynaset is closed first so that it no longer holds the table when the table
            ' is dropped.
            If Not (mrsData Is Nothing) Then
                mrsData.Close()
                mrsData = Nothing
            End If

            If TableExists(msTable) Then
                sSQL = "DROP TABLE [" & msTable & "]"
                moDB.Execute(sSQL)
            End If

            ' Both branches end in Cleanup, so afterwards the cache is Nothing. An owned database
            ' is closed and an external one only released, while mbDatabase stays True.
            If Not mbExternalDatabase Then
                Dispose()
            Else
                Cleanup()
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the open database has a table of that name.
    ''' </summary>
    Public Function TableExists(ByVal sTableName As String) As Boolean
        Const sPROC_NAME As String = "CIni.TableExists"

        Dim nIt As Integer
        Dim bFound As Boolean
        Dim sNativeInfo As String = String.Empty

        Try

            ' Walks every TableDef of the open database and compares names without regard to case.
            ' moDB must be open, or the error goes to the catch filter and False is returned.
            For nIt = 0 To (moDB.TableDefs.Count - 1)
                If StrComp(UCase(moDB.TableDefs(nIt).Name), UCase(sTableName), CompareMethod.Text) = 0 Then
                    bFound = True
                    Exit For
                End If
            Next nIt

            Return bFound

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Each typed LoadData overload reads the cache through LoadTypedData and converts the stored
    ''' object with CType. A value stored under another type is converted where possible: a stored
    ''' Int32 of 1 reads as True here. A failed conversion goes to the catch filter.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
        Const sPROC_NAME As String = "CIni.LoadData - Boolean"
        Dim sNativeInfo As String = String.Empty

        Try
            Return CType(LoadTypedData(sSection, sItem, bDefault), Boolean)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Copies three items of one section from the INI table of another file into this instance,
    ''' then reloads this instance from its table.
    ''' </summary>
    Public Sub CopyCountryAndExchange(ByVal sDBPath As String, ByVal sSection As String, ByVal sItemCountry As String, ByVal sItemExchange As String, ByVal sItemCountrySymbolsDB As String)
        Const sPROC_NAME As String = "CIni.CopyCountryAndExchange"

        Dim oIni As CIni
        Dim sCountryAbbr As String
        Dim sExchangeName As String
        Dim sSymbolsDBCountry As String
        Dim sNativeInfo As String = String.Empty

        Try

            ' Opens the other file's INI table, creating the file and the table when they are
            ' missing, so a new file simply yields the defaults given on the next lines.
            oIni = New CIni(sDBPath, "INI")
            sCountryAbbr = oIni.LoadData(sSection, sItemCountry, "US")
            sExchangeName = oIni.LoadData(sSection, sItemExchange, "NASDAQ")
            sSymbolsDBCountry = oIni.LoadData(sSection, sItemCountrySymbolsDB, "")

            ' The temporary instance is released before anything is written, which closes the
            ' database it opened.
            oIni.Dispose()
            oIni = Nothing

            ' These saves go through SaveTypedData into this instance's cache and, in database
            ' mode, its table. The symbols-database item is copied only when it is non-empty, so
            ' an empty source never overwrites a value already here.
            SaveData(sSection, sItemCountry, sCountryAbbr)
            SaveData(sSection, sItemExchange, sExchangeName)
            If sSymbolsDBCountry.Length > 0 Then
                SaveData(sSection, sItemCountrySymbolsDB, sSymbolsDBCountry)
            End If

            ' Reopens this instance's database (an external one is kept) and reloads the cache from
            ' the table.
            Initialize(Me.msDatabasePath, Me.msTable, msPassword, If(mbExternalDatabase, moDB, Nothing), goDBEngine)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try

    End Sub

    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal dDefault As Date) As Date
        Const sPROC_NAME As String = "CIni.LoadData - Date"
        Dim sNativeInfo As String = String.Empty

        Try
            Return CType(LoadTypedData(sSection, sItem, dDefault), Date)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
        Const sPROC_NAME As String = "CIni.LoadData - String"
        Dim sNativeInfo As String = String.Empty


        Try
            Return CType(LoadTypedData(sSection, sItem, sDefault), String)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' This is a narrowing read: a stored value outside 0 to 255 makes CType throw an
    ''' OverflowException, which is handled by the catch filter.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Byte) As Byte
        Const sPROC_NAME As String = "CIni.LoadData - Byte"
        Dim sNativeInfo As String = String.Empty


        Try
            Return CType(LoadTypedData(sSection, sItem, nDefault), Byte)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Also narrowing: a stored value outside the Short range fails conversion and goes to the
    ''' catch filter.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Short) As Short
        Const sPROC_NAME As String = "CIni.LoadData - Short"
        Dim sNativeInfo As String = String.Empty


        Try
            Return CType(LoadTypedData(sSection, sItem, nDefault), Short)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Int32) As Int32
        Const sPROC_NAME As String = "CIni.LoadData - Int32"
        Dim sNativeInfo As String = String.Empty

        Try
            Return CType(LoadTypedData(sSection, sItem, nDefault), Int32)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal lDefault As Int64) As Int64
        Const sPROC_NAME As String = "CIni.LoadData - Int64"
        Dim sNativeInfo As String = String.Empty

        Try
            Return CType(LoadTypedData(sSection, sItem, lDefault), Int64)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal fDefault As Single) As Single
        Const sPROC_NAME As String = "CIni.LoadData - Single"
        Dim sNativeInfo As String = String.Empty


        Try
            Return CType(LoadTypedData(sSection, sItem, fDefault), Single)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal dDefault As Double) As Double
        Const sPROC_NAME As String = "CIni.LoadData - Double"
        Dim sNativeInfo As String = String.Empty


        Try
            Return CType(LoadTypedData(sSection, sItem, dDefault), Double)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads items saved with the Currency code, which are stored as Decimal in both the cache and
    ''' the DataCurrency column.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal fDefault As Decimal) As Decimal
        Const sPROC_NAME As String = "CIni.LoadData - Currency"
        Dim sNativeInfo As String = String.Empty


        Try
            Return CType(LoadTypedData(sSection, sItem, fDefault), Decimal)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' CType on a byte array returns the stored array itself, so changes made by the caller alter
    ''' the cached value.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal abDefault() As Byte) As Byte()
        Const sPROC_NAME As String = "CIni.LoadData - Blob"
        Dim sNativeInfo As String = String.Empty


        Try
            Return CType(LoadTypedData(sSection, sItem, abDefault), Byte())

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads four items named sItem plus the suffixes _FontHeight, _FontName, _FontBold and
    ''' _FontItalic, each defaulting to the matching property of oDefaultFont, into a new StdFont.
    ''' The font SaveData overload writes the same four names.
    ''' </summary>
    <CLSCompliant(False)> Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal oDefaultFont As stdole.Font) As stdole.Font
        Const sPROC_NAME As String = "CIni.LoadData - Font"
        Dim oFont As stdole.StdFont
        Dim sNativeInfo As String = String.Empty


        Try
            oFont = New stdole.StdFont

            ' Size goes through the overload that matches its declared type, the same overload the
            ' save side uses, so it round-trips without conversion.
            oFont.Size = LoadData(sSection, sItem & "_FontHeight", oDefaultFont.Size)
            oFont.Name = LoadData(sSection, sItem & "_FontName", oDefaultFont.Name)
            oFont.Bold = LoadData(sSection, sItem & "_FontBold", oDefaultFont.Bold)
            oFont.Italic = LoadData(sSection, sItem & "_FontItalic", oDefaultFont.Italic)

            Return oFont
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Colors are stored as the Int32 returned by ToArgb, so the alpha channel round-trips and
    ''' FromArgb rebuilds the same color.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal oColor As Color) As Color
        Const sPROC_NAME As String = "CIni.LoadData - Color"
        Dim sNativeInfo As String = String.Empty

        Try
            Return Drawing.Color.FromArgb(LoadData(sSection, sItem, oColor.ToArgb))

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Always returns 16 colors, indices 0 to 15 because of ReDim aoColor(15). Each comes from item
    ''' CustomColor_n of sSection in ARGB form, and is white when the item is absent.
    ''' </summary>
    Public Function LoadCustomColors(ByVal sSection As String) As Color()
        Const sPROC_NAME As String = "CIni.LoadCustomColors"
        Dim aoColor As Color()
        Dim nIt As Integer
        Dim sNativeInfo As String = String.Empty


        Try

            ReDim aoColor(15)

            For nIt = 0 To (aoColor.Length - 1)
                aoColor(nIt) = LoadData(sSection, "CustomColor_" & CStr(nIt), Color.White)
            Next nIt

            Return aoColor

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Writes one item per array entry. A shorter array leaves any higher CustomColor_n items from
    ''' earlier saves in place, and LoadCustomColors still reads all 16.
    ''' </summary>
    Public Sub SaveCustomColors(ByVal sSection As String, ByVal aoColor() As Color)
        Const sPROC_NAME As String = "CIni.SaveCustomColors"
        Dim nIt As Integer
        Dim sNativeInfo As String = String.Empty

        Try

            For nIt = 0 To (aoColor.Length - 1)
                SaveData(sSection, "CustomColor_" & CStr(nIt), aoColor(nIt))
            Next nIt

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Each typed SaveData overload hands its value and the matching Type code to SaveTypedData.
    ''' Byte, Int32 and Int64 all share the Long code.
    ''' </summary>
    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
        Const sPROC_NAME As String = "CIni.SaveData - Boolean"
        Dim sNativeInfo As String = String.Empty

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniBoolean, bData)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
        Const sPROC_NAME As String = "CIni.SaveData - Date"
        Dim sNativeInfo As String = String.Empty


        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniDate, dData)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string here because SaveTypedData ignores Nothing values entirely.
    ''' </summary>
    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
        Const sPROC_NAME As String = "CIni.SaveData - String"
        Dim sNativeInfo As String = String.Empty


        Try
            If sData Is Nothing Then
                sData = ""
            End If
            SaveTypedData(sSection, sItem, enuIniType.enuIniString, sData)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal nData As Byte)
        Const sPROC_NAME As String = "CIni.SaveData - Byte"
        Dim sNativeInfo As String = String.Empty

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniLong, nData)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal nData As Int32)
        Const sPROC_NAME As String = "CIni.SaveData - Int32"
        Dim sNativeInfo As String = String.Empty

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniLong, nData)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Saved under the Long code. SaveTypedData converts the value with CType to Integer for the
    ''' DataLong column, while the cache keeps the Int64 itself.
    ''' </summary>
    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal lData As Int64)
        Const sPROC_NAME As String = "CIni.SaveData - Int64"
        Dim sNativeInfo As String = String.Empty

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniLong, lData)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
        Const sPROC_NAME As String = "CIni.SaveData - Single"
        Dim sNativeInfo As String = String.Empty

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniSingle, fData)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal dData As Double)
        Const sPROC_NAME As String = "CIni.SaveData - Double"
        Dim sNativeInfo As String = String.Empty

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniDouble, dData)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Saved under the Currency code, so the value lands in the DataCurrency column.
    ''' </summary>
    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal fData As Decimal)
        Const sPROC_NAME As String = "CIni.SaveData - Currency"
        Dim sNativeInfo As String = String.Empty


        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniCurrency, fData)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' A Nothing array is ignored by SaveTypedData. Otherwise the cache keeps a reference to the
    ''' caller's array, so later changes to that array show up in loads.
    ''' </summary>
    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal abData() As Byte)
        Const sPROC_NAME As String = "CIni.SaveData - Blob"
        Dim sNativeInfo As String = String.Empty

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniBlob, abData)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Writes the four suffixed items that the font LoadData overload reads back. Each item is
    ''' saved separately, so a failure part-way leaves the earlier items saved.
    ''' </summary>
    <CLSCompliant(False)> Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal oFont As stdole.Font)
        Const sPROC_NAME As String = "CIni.SaveData - Font"
        Dim sNativeInfo As String = String.Empty


        Try
            SaveData(sSection, sItem + "_FontName", oFont.Name)
            SaveData(sSection, sItem + "_FontHeight", oFont.Size)
            SaveData(sSection, sItem + "_FontBold", oFont.Bold)
            SaveData(sSection, sItem + "_FontItalic", oFont.Italic)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Stored through the Int32 overload as the ARGB value.
    ''' </summary>
    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal oColor As Color)
        Const sPROC_NAME As String = "CIni.SaveData - Color"
        Dim sNativeInfo As String = String.Empty


        Try
            SaveData(sSection, sItem, oColor.ToArgb)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Uses the form's Name as the section, the same name the two-argument RestoreFormPosition
    ''' uses.
    ''' </summary>
    Public Sub SaveFormPosition(ByVal oFrm As Form)
        Const sPROC_NAME As String = "CIni.SaveFormPosition"
        Dim sNativeInfo As String = String.Empty


        Try
            SaveFormPosition(oFrm, oFrm.Name)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    Public Sub SaveFormPosition(ByVal oFrm As Form, ByVal sSectionName As String)
        Const sPROC_NAME As String = "CIni.SaveFormPosition"
        Dim eWindowState As FormWindowState
        Dim sNativeInfo As String = String.Empty

        Try
            ' WindowState is saved as its integer value through the Int32 overload before the form
            ' is changed.
            SaveData(sSectionName, "WindowState", oFrm.WindowState)

            eWindowState = oFrm.WindowState
            ' Switching to Normal makes Width, Height, Left and Top report the restored bounds
            ' rather than those of a maximized or minimized window.
            If oFrm.WindowState <> FormWindowState.Normal Then
                oFrm.WindowState = FormWindowState.Normal
            End If

            SaveData(sSectionName, "Width", oFrm.Width)
            SaveData(sSectionName, "Height", oFrm.Height)
            SaveData(sSectionName, "Left", oFrm.Left)
            SaveData(sSectionName, "Top", oFrm.Top)

            ' The original state is put back, so to the user the form is unchanged after saving.
            If oFrm.WindowState <> eWindowState Then
                oFrm.WindowState = eWindowState
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Uses the form's Name as the section, matching SaveFormPosition with one argument.
    ''' </summary>
    Public Sub RestoreFormPosition(ByVal oFrm As Form, ByVal oLocationDefault As Point, ByVal oSizeDefault As Size)
        Const sPROC_NAME As String = "CIni.RestoreFormPosition"
        Dim sNativeInfo As String = String.Empty

        Try
            RestoreFormPosition(oFrm, oFrm.Name, oLocationDefault, oSizeDefault)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    Public Sub RestoreFormPosition(ByVal oFrm As Form, ByVal sSectionName As String, ByVal oLocationDefault As Point, ByVal oSizeDefault As Size)
        Const sPROC_NAME As String = "CIni.RestoreFormPosition"
        Dim eWindowState As FormWindowState
        Dim oLocation As Point
        Dim oSize As Size
        Dim oRectWorkArea As Rectangle
        Dim sNativeInfo As String = String.Empty

        Try

            oSize = New Size
            oLocation = New Point
            ' Missing items fall back to the given defaults. WindowState defaults to the form's
            ' current state, so with nothing saved the state is unchanged.
            oLocation.X = LoadData(sSectionName, "Left", oLocationDefault.X)
            oLocation.Y = LoadData(sSectionName, "Top", oLocationDefault.Y)
            oSize.Width = LoadData(sSectionName, "Width", oSizeDefault.Width)
            oSize.Height = LoadData(sSectionName, "Height", oSizeDefault.Height)
            eWindowState = CType(LoadData(sSectionName, "WindowState", oFrm.WindowState), FormWindowState)

            ' Screen.GetBounds returns the bounds of the screen holding the saved point, or the
            ' nearest screen. Each coordinate outside those bounds snaps to the left or top edge.
            ' Example: on a single screen spanning X 0 to 1920, a saved Left of 2500 becomes 0,
            ' and Top is checked on its own.
            oRectWorkArea = Screen.GetBounds(oLocation)
            If (oLocation.X < oRectWorkArea.X) Or (oLocation.X > oRectWorkArea.Right) Then
                oLocation.X = oRectWorkArea.X
            End If
            If (oLocation.Y < oRectWorkArea.Top) Or (oLocation.Y > oRectWorkArea.Bottom) Then
                oLocation.Y = oRectWorkArea.Y
            End If
            oFrm.Location = oLocation

            ' Size is applied only for sizable borders, so fixed-size forms keep their designed
            ' size.
            If (oFrm.FormBorderStyle = FormBorderStyle.Sizable) Or (oFrm.FormBorderStyle = FormBorderStyle.SizableToolWindow) Then
                oFrm.Size = oSize
            End If

            ' A saved minimized state is not restored, so the form keeps its current state instead
            ' of reopening minimized.
            If eWindowState <> FormWindowState.Minimized Then
                oFrm.WindowState = eWindowState
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Same as the four-argument form, but the size is never loaded or applied.
    ''' </summary>
    Public Sub RestoreFormPosition(ByVal oFrm As Form, ByVal sSectionName As String, ByVal oLocationDefault As Point)
        Const sPROC_NAME As String = "CIni.RestoreFormPosition"
        Dim eWindowState As FormWindowState
        Dim oLocation As Point
        Dim oRectWorkArea As Rectangle
        Dim sNativeInfo As String = String.Empty

        Try

            oLocation = New Point
            oLocation.X = LoadData(sSectionName, "Left", oLocationDefault.X)
            oLocation.Y = LoadData(sSectionName, "Top", oLocationDefault.Y)
            eWindowState = CType(LoadData(sSectionName, "WindowState", oFrm.WindowState), FormWindowState)

            ' Clamps the location to the screen that holds it, in the same way as the overload
            ' above.
            oRectWorkArea = Screen.GetBounds(oLocation)
            If (oLocation.X < oRectWorkArea.X) Or (oLocation.X > oRectWorkArea.Right) Then
                oLocation.X = oRectWorkArea.X
            End If
            If (oLocation.Y < oRectWorkArea.Top) Or (oLocation.Y > oRectWorkArea.Bottom) Then
                oLocation.Y = oRectWorkArea.Y
            End If
            oFrm.Location = oLocation

            If eWindowState <> FormWindowState.Minimized Then
                oFrm.WindowState = eWindowState
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Fills a ColorDialog's custom colors from section ColorDialog, seeding fixed starting colors
    ''' first.
    ''' </summary>
    Public Sub LoadColorDialogCustomColors(ByVal oDialog As ColorDialog)
        Const sPROC_NAME As String = "CIni.LoadColorDialogCustomColors"
        Dim anColor() As Integer
        Dim nIt As Integer
        Dim sNativeInfo As String = String.Empty

        Try

            ' Works on the array the dialog returns and assigns the whole array back at the end.
            anColor = oDialog.CustomColors
            ' When the dialog offers at least 16 slots, the first 16 get fixed starting values in
            ' Win32 form before saved values are applied. Slots 0 and 1 follow the system Control
            ' and Info colors.
            If anColor.Length >= 16 Then

                anColor(0) = ColorTranslator.ToWin32(Color.FromKnownColor(KnownColor.Control))
                anColor(1) = ColorTranslator.ToWin32(Color.FromKnownColor(KnownColor.Info))
                anColor(2) = 12700079
                anColor(3) = 10660214
                anColor(4) = 11265989
                anColor(5) = 6082445
                anColor(6) = 56576
                anColor(7) = 48896
                anColor(8) = 9089279
                anColor(9) = 4227327
                anColor(10) = 8684737
                anColor(11) = 410244
                anColor(12) = 13213941
                anColor(13) = 10376943
                anColor(14) = 16765595
                anColor(15) = 16288512
            End If

            ' Saved items in section ColorDialog override each slot, in the same Win32 integer
            ' form that SaveColorDialogCustomColors writes. The separate section keeps them apart
            ' from the ARGB colors used by LoadCustomColors.
            For nIt = 0 To (anColor.Length - 1)
                anColor(nIt) = LoadData("ColorDialog", "CustomColor_" & nIt, anColor(nIt))
            Next nIt

            oDialog.CustomColors = anColor

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Saves every slot the dialog reports, as the raw integers the dialog holds.
    ''' </summary>
    Public Sub SaveColorDialogCustomColors(ByVal oDialog As ColorDialog)
        Const sPROC_NAME As String = "CIni.SaveColorDialogCustomColors"
        Dim anColor() As Integer
        Dim nIt As Integer
        Dim sNativeInfo As String = String.Empty

        Try

            anColor = oDialog.CustomColors

            For nIt = 0 To (anColor.Length - 1)
                SaveData("ColorDialog", "CustomColor_" & nIt, anColor(nIt))
            Next nIt

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The section is the control's Name, so two controls that share a name also share their saved
    ''' size.
    ''' </summary>
    Public Sub SaveControlSize(ByVal oControl As Control)
        Const sPROC_NAME As String = "CIni.SaveControlSize"
        Dim sNativeInfo As String = String.Empty

        Try
            SaveData(oControl.Name, "Width", oControl.Width)
            SaveData(oControl.Name, "Height", oControl.Height)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Applies the saved size, or the default when nothing is saved, with no check for minimum or
    ''' screen size.
    ''' </summary>
    Public Sub RestoreControlSize(ByVal oControl As Control, ByVal oSizeDefault As Size)
        Const sPROC_NAME As String = "CIni.RestoreControlSize"
        Dim sNativeInfo As String = String.Empty

        Try
            oControl.Width = LoadData(oControl.Name, "Width", oSizeDefault.Width)
            oControl.Height = LoadData(oControl.Name, "Height", oSizeDefault.Height)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The one read path into the cache, used by every typed LoadData overload.
    ''' </summary>
    Public Function LoadTypedData(ByVal sSection As String, ByVal sItem As String, ByVal vDefault As Object) As Object
        Const sPROC_NAME As String = "CIni.LoadTypedData"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oSection As SortedList
            Dim vData As Object

            ' Falls back to vDefault when the section or the item is absent, or when the stored
            ' value is DBNull. vDefault is returned unchanged, so the caller's CType decides the
            ' final type.
            If mcolData.Contains(sSection) Then
                oSection = CType(mcolData.Item(sSection), SortedList)
                If oSection.Contains(sItem) Then
                    vData = oSection.Item(sItem)
                    If IsDBNull(vData) Then
                        vData = vDefault
                    End If
                Else
                    vData = vDefault
                End If

            Else
                vData = vDefault
            End If
            ' Counted on every call, including fallbacks, in the counter shared by all instances.
            mnLoadCount += 1

            Return vData

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Hands back the cache's own section list, not a copy, so changes made through oList alter
    ''' this instance's cache without touching the table. oList is left unchanged when the section
    ''' is absent.
    ''' </summary>
    Public Function GetItemListInSection(ByVal sSection As String, ByRef oList As System.Collections.SortedList) As Boolean
        Const sPROC_NAME As String = "CIni.GetItemListInSection"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim bResult As Boolean

            bResult = False
            If mcolData.Contains(sSection) Then
                Dim oSection As SortedList
                oSection = CType(mcolData.Item(sSection), SortedList)
                oList = oSection
                bResult = True
            End If
            Return bResult

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Collects every cached section whose name starts with sSearch into the caller's oList, keyed
    ''' by section name.
    ''' </summary>
    Public Function GetItemListSectionStartWith(ByVal sSearch As String, ByRef oList As System.Collections.SortedList) As Boolean
        Const sPROC_NAME As String = "CIni.GetItemListSectionStartWith"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim asList As System.Collections.IList
            Dim sSection As String
            Dim oSectionSource As SortedList
            Dim oSectionDest As SortedList
            Dim sItem As String
            Dim oItem As Object
            Dim nIT As Integer
            Dim sSectionWord As String
            Dim bMatch As Boolean
            Dim bFound As Boolean

            ' oList must already exist. It is merged into, not replaced.
            asList = mcolData.GetKeyList

            For nIT = 0 To asList.Count - 1
                sSection = CType(asList.Item(nIT), String)
                ' Leading spaces in the section name are ignored and both sides are upper-cased,
                ' so a search for "chart" matches " Chart 1". An empty sSearch matches every
                ' section.
                sSectionWord = sSection.TrimStart().ToUpper
                bMatch = sSectionWord.StartsWith(sSearch.ToUpper)
                If bMatch Then
                    'STARTS WITH SEARCH
                    bFound = True
                    oSectionSource = CType(mcolData.Item(sSection), SortedList)
                    ' A section that is new to oList is added as the cache's own list. One already
                    ' present receives only the items it lacks and keeps the values it has.
                    If Not oList.Contains(sSection) Then
                        'add entire key/value pair
                        oList.Add(sSection, oSectionSource)
                    Else
                        oSectionDest = CType(oList.Item(sSection), SortedList)
                        Dim nCount As Integer
                        For nCount = 0 To oSectionSource.Count - 1
                            sItem = CType(oSectionSource.GetKey(nCount), String)
                            If Not oSectionDest.Contains(sItem) Then
                                oItem = oSectionSource.GetByIndex(nCount)
                                oSectionDest.Add(sItem, oItem)
                            End If
                        Next nCount
                    End If 'maybe copy and add key/val pair
                Else
                    'DOES NOT START WITH
                End If

            Next nIT

            ' True when at least one section matched, even if nothing new was added to oList.
            Return bFound

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' True only when the item is present with a non-DBNull value. Both names are compared without
    ''' regard to case.
    ''' </summary>
    Public Function IsExistData(ByVal sSection As String, ByVal sItem As String) As Boolean
        Const sPROC_NAME As String = "CIni.IsExistData"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim bResult As Boolean

            bResult = False
            If mcolData.Contains(sSection) Then
                Dim oSection As SortedList
                Dim vData As Object

                oSection = CType(mcolData.Item(sSection), SortedList)
                If oSection.Contains(sItem) Then
                    vData = oSection.Item(sItem)
                    If Not IsDBNull(vData) Then
                        bResult = True
                    End If
                End If
            End If
            Return bResult

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' A section can exist with no items, for example when every row loaded for it had a Null
    ''' value.
    ''' </summary>
    Public Function IsExistSection(ByVal sSection As String) As Boolean
        Const sPROC_NAME As String = "CIni.IsExistSection"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim bResult As Boolean

            bResult = False
            If mcolData.Contains(sSection) Then
                bResult = True
            End If

            Return bResult

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' The one write path, used by every typed SaveData overload: it updates the cache first and
    ''' then, in database mode, writes the same row through the open recordset.
    ''' </summary>
    Private Sub SaveTypedData(ByVal sSection As String, ByVal sItem As String, ByVal nType As enuIniType, ByVal vData As Object)
        Dim oSection As SortedList
        Dim bNewItem As Boolean

        ' Nothing values are ignored, which is why the String overload turns Nothing into an empty
        ' string first.
        If vData Is Nothing Then
            Exit Sub
        End If

        ' With no cache, as after Cleanup, nothing is saved, not even to the table.
        If mcolData Is Nothing Then
            Exit Sub
        Else
            ' The cache is updated first, replacing any old value. bNewItem records whether the
            ' item was absent from the cache.
            If mcolData.Contains(sSection) Then
                oSection = CType(mcolData.Item(sSection), SortedList)
                If oSection.Contains(sItem) Then
                    oSection.Remove(sItem)
                Else
                    bNewItem = True
                End If
            Else
                oSection = New SortedList(CType(New CaseInsensitiveComparer, IComparer))
                mcolData.Add(sSection, oSection)
                bNewItem = True
            End If
            oSection.Add(sItem, vData)
        End If

        If Not mbDatabase Then
            Exit Sub
        End If

        ' An item absent from the cache can still have a row, since BuildDataList skips Type 0
        ' rows and Null values. So the row is searched for: edited when found, otherwise added
        ' with an empty Description.
        If bNewItem Then
            ' Both names are passed through SQLFixup inside the quoted criteria.
            mrsData.FindFirst("Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item='" & modDBUtils.SQLFixup(sItem) & "'")
            If Not mrsData.NoMatch Then
                mrsData.Edit()
            Else
                mrsData.AddNew()
                mrsData.Fields("Description").Value = ""
            End If
        Else
            ' An item already in the cache is expected to have its row in the recordset, so that
            ' row is edited directly.
            mrsData.FindFirst("Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item='" & modDBUtils.SQLFixup(sItem) & "'")
            mrsData.Edit()
        End If

        ' Section, Item and Type are rewritten on every save, so a change of type moves the value
        ' to another column. The previous type's column keeps its old content.
        mrsData.Fields("Section").Value = sSection
        mrsData.Fields("Item").Value = sItem
        mrsData.Fields("Type").Value = nType

        Select Case nType
            Case enuIniType.enuIniBoolean
                mrsData.Fields("DataBoolean").Value = CType(vData, Boolean)
            Case enuIniType.enuIniDate
                mrsData.Fields("DataDate").Value = CType(vData, Date)
            Case enuIniType.enuIniLong
                mrsData.Fields("DataLong").Value = CType(vData, Integer)
            Case enuIniType.enuIniString
                mrsData.Fields("DataString").Value = CType(vData, String)
            Case enuIniType.enuIniSingle
                mrsData.Fields("DataSingle").Value = CType(vData, Single)
            Case enuIniType.enuIniDouble
                mrsData.Fields("DataDouble").Value = CType(vData, Double)
            Case enuIniType.enuIniCurrency
                mrsData.Fields("DataCurrency").Value = CType(vData, Decimal)
            Case enuIniType.enuIniBlob
                mrsData.Fields("DataBlob").Value = vData
            ' enuIniNone, and any code not listed above, falls back to the DataString column, with
            ' the value converted to String by CType.
            Case Else
                mrsData.Fields("DataString").Value = CType(vData, String)
        End Select
        ' Commits the added or edited row to the table.
        mrsData.Update(1, False)

        mnSaveCount += 1
    End Sub

    ''' <summary>
    ''' Empty in memory-only mode. For an adopted database it holds oDB.Name.
    ''' </summary>
    Public ReadOnly Property DatabasePath() As String
        Get
            Const sPROC_NAME As String = "CIni.DatabasePath"
            Dim sNativeInfo As String = String.Empty

            Try

                Return msDatabasePath

            Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            Finally

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Empty in memory-only mode. Otherwise it names the table the open recordset reads.
    ''' </summary>
    Public ReadOnly Property Table() As String
        Get
            Const sPROC_NAME As String = "CIni.Table"
            Dim sNativeInfo As String = String.Empty


            Try

                Return msTable

            Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            Finally

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Setting the engine affects only later opens and creates, not the database already open. Init
    ''' sets it again on the next Initialize.
    ''' </summary>
    <CLSCompliant(False)> Public Property DBEngine() As dao.DBEngine
        Get
            Const sPROC_NAME As String = "CIni.DBEngine"
            Dim sNativeInfo As String = String.Empty


            Try

                Return moDBEngine

            Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            Finally

            End Try
        End Get
        Set(ByVal Value As dao.DBEngine)
            moDBEngine = Value
        End Set
    End Property

    ''' <summary>
    ''' Removes a whole section from the table and the cache.
    ''' </summary>
    Public Sub DeleteSection(ByVal sSection As String) Implements INSINI.DeleteSection
        Const sPROC_NAME As String = "CIni.DeleteSection"
        Dim sSQL As String
        Dim sNativeInfo As String = String.Empty

        Try

            ' In database mode the rows are deleted by SQL and the dynaset is requeried, so the
            ' open recordset reflects the deletion before SaveTypedData searches it again.
            If mbDatabase Then
                sSQL = "DELETE * FROM [" & msTable & "] WHERE Section='" & modDBUtils.SQLFixup(sSection) & "'"
                moDB.Execute(sSQL)
                mrsData.Requery()
            End If

            ' A section that is absent is simply skipped, in both the table and the cache.
            If mcolData.Contains(sSection) Then
                mcolData.Remove(sSection)
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Removes the items of one section whose names start with param_, in the table and in the
    ''' cache.
    ''' </summary>
    Public Sub DeleteParamInOneSection(ByVal sSection As String)
        Const sPROC_NAME As String = "CIni.DeleteParamInOneSection"
        Dim asList As ArrayList
        Dim sSQL As String
        Dim oSecDat As SortedList
        Dim nInd As Integer
        Dim nRItmDel As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            asList = New ArrayList

            If mbDatabase Then
                ' Table rows whose Item matches the DAO SQL pattern param_* are deleted. The
                ' asterisk matches any run of characters.
                sSQL = "DELETE * FROM [" & msTable & "] WHERE Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item LIKE 'param_*'"
                moDB.Execute(sSQL)
                mrsData.Requery()
            End If

            If mcolData.Contains(sSection) Then
                oSecDat = CType(mcolData.Item(sSection), SortedList)
                For nInd = 0 To oSecDat.Count - 1
                    ' The cache side trims and lower-cases each item name before testing for the
                    ' param_ prefix.
                    If CStr(oSecDat.GetKey(nInd)).Trim.ToLower.StartsWith("param_") Then
                        asList.Add(nInd)
                    End If
                Next

                ' Indices are removed from highest to lowest so the positions still waiting to be
                ' removed do not shift. Example: matches at 1 and 3 remove index 3 first, then
                ' index 1.
                For nInd = (asList.Count - 1) To 0 Step -1
                    nRItmDel = CType(asList.Item(nInd), Integer)
                    oSecDat.RemoveAt(nRItmDel)
                Next

                mcolData.Item(sSection) = oSecDat
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Counts from the cache, using the same trimmed, case-insensitive param_ test as
    ''' DeleteParamInOneSection. Returns -1 when the section is absent and 0 when it exists without
    ''' such items.
    ''' </summary>
    Public Function GetNumberOfParametersFromDB(ByVal sSection As String) As Integer
        Const sPROC_NAME As String = "CIni.GetNumberOfParametersFromDB"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oSecDat As SortedList
            Dim nInd As Integer
            Dim nRes As Integer

            If mcolData.ContainsKey(sSection) Then
                oSecDat = CType(mcolData.Item(sSection), SortedList)
                For nInd = 0 To oSecDat.Count - 1
                    If CStr(oSecDat.GetKey(nInd)).Trim.ToLower.StartsWith("param_") Then
                        nRes += 1
                    End If
                Next

            Else

                nRes = -1

            End If

            Return nRes

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Removes one item from the table and the cache. An absent item or section is skipped without
    ''' error.
    ''' </summary>
    Public Sub DeleteItem(ByVal sSection As String, ByVal sItem As String) Implements INSINI.DeleteItem
        Const sPROC_NAME As String = "CIni.DeleteItem"
        Dim oSection As SortedList
        Dim sSQL As String
        Dim sNativeInfo As String = String.Empty

        Try

            If mbDatabase Then
                sSQL = "DELETE * FROM [" & msTable & "] WHERE Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item='" & modDBUtils.SQLFixup(sItem) & "'"
                moDB.Execute(sSQL)
                mrsData.Requery()
            End If

            If mcolData.Contains(sSection) Then
                oSection = CType(mcolData.Item(sSection), SortedList)
                If oSection.Contains(sItem) Then
                    oSection.Remove(sItem)
                End If
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the destination section with a copy of the source section, in the table and in the
    ''' cache.
    ''' </summary>
    Public Sub CopySection(ByVal sSectionSource As String, ByVal sSectionDestination As String)
        Const sPROC_NAME As String = "CIni.CopySection"
        Dim sSQL As String
        Dim oSectionDest As SortedList
        Dim oSectionSource As SortedList
        Dim sItem As String
        Dim nIt As Integer
        Dim sNativeInfo As String = String.Empty

        Try

            ' The destination is cleared first, in both table and cache, so the insert cannot
            ' collide with the Section/Item primary key. Copying a section onto itself therefore
            ' leaves it empty.
            If mbDatabase Then
                sSQL = "DELETE * FROM [" & msTable & "] WHERE Section='" & modDBUtils.SQLFixup(sSectionDestination) & "'"
                moDB.Execute(sSQL)
            End If

            If mcolData.Contains(sSectionDestination) Then
                mcolData.Remove(sSectionDestination)
            End If

            If mbDatabase Then
                ' INSERT ... SELECT copies every source row within the same table, with the
                ' destination name put in place of Section.
                sSQL = "INSERT INTO [" & msTable & "] " & _
                "(Section, Item, Type, Description, DataBoolean, DataDate, DataLong, " & _
                "DataString, DataSingle, DataDouble, DataCurrency, DataBlob) " & _
                "SELECT '" & modDBUtils.SQLFixup(sSectionDestination) & "', Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, " & _
                "DataSingle, DataDouble, DataCurrency, DataBlob FROM [" & msTable & "] " & _
                "WHERE Section='" & modDBUtils.SQLFixup(sSectionSource) & "'"
                moDB.Execute(sSQL)
                mrsData.Requery()
            End If

            ' The cache copy is a new section list whose values are the same objects as the
            ' source's, so byte arrays are shared between the two sections.
            If mcolData.Contains(sSectionSource) Then
                oSectionSource = CType(mcolData.Item(sSectionSource), SortedList)
                oSectionDest = New SortedList(CType(New CaseInsensitiveComparer, IComparer))
                For nIt = 0 To (oSectionSource.Count - 1)
                    sItem = CType(oSectionSource.GetKey(nIt), String)
                    oSectionDest.Add(sItem, oSectionSource.Item(sItem))
                Next nIt
                mcolData.Add(sSectionDestination, oSectionDest)
            End If

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Copies a section from the INI table of another file into this instance's table, then
    ''' rebuilds this cache.
    ''' </summary>
    Public Sub CopySection(ByVal sSourcePath As String, ByVal sSectionSource As String, ByVal sSectionDestination As String)
        Const sPROC_NAME As String = "CIni.CopySection"

        Dim oIni As CIni
        Dim sSQL As String
        Dim sNativeInfo As String = String.Empty

        Try
            ' Opens the other file's INI table, creating the file and the table when they are
            ' missing.
            oIni = New CIni(sSourcePath, "INI")

            If Not mbDatabase Then
                Throw New NotSupportedException("CopySection is not supported for non-database Ini objects")
            End If

            sSQL = "DELETE * FROM [" & msTable & "] WHERE Section='" & modDBUtils.SQLFixup(sSectionDestination) & "'"
            moDB.Execute(sSQL)

            ' The source instance runs the insert against its own database and targets this file
            ' and table through the SQL IN clause.
            oIni.CopyDBSectionTo(msDatabasePath, msTable, sSectionSource, sSectionDestination)

            oIni.Dispose()
            oIni = Nothing
            ' The copy does not update the cache, so the cache is rebuilt from the table here; an
            ' external database is kept.
            Initialize(Me.msDatabasePath, Me.msTable, msPassword, If(mbExternalDatabase, moDB, Nothing), goDBEngine)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Appends this instance's rows for sSectionSource to a table in another file, renamed to
    ''' sSectionDestination.
    ''' </summary>
    Public Sub CopyDBSectionTo(ByVal sDestinationPath As String, ByVal sDestinationTable As String, ByVal sSectionSource As String, ByVal sSectionDestination As String)
        Const sPROC_NAME As String = "CIni.CopyDBSectionTo"

        Dim sSQL As String
        Dim sNativeInfo As String = String.Empty

        Try

            If Not mbDatabase Then
                Throw New NotSupportedException("CopySection is not supported for non-database Ini objects")
            End If

            ' Single quotes in the destination path are doubled for the IN clause. This instance's
            ' cache and recordset are not touched, and the destination table must already exist.
            sSQL = "INSERT INTO [" & sDestinationTable & "] " & _
            "(Section, Item, Type, Description, DataBoolean, DataDate, DataLong, " & _
            "DataString, DataSingle, DataDouble, DataCurrency, DataBlob) " & _
            "IN '" & Replace(sDestinationPath, "'", "''") & "' " & _
            "SELECT '" & modDBUtils.SQLFixup(sSectionDestination) & "', Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, " & _
            "DataSingle, DataDouble, DataCurrency, DataBlob FROM [" & msTable & "] " & _
            "WHERE [Section]='" & modDBUtils.SQLFixup(sSectionSource) & "'"
            moDB.Execute(sSQL)

            Exit Sub
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Builds a memory-only instance with new outer and section lists but the same value objects.
    ''' The copy has no database link.
    ''' </summary>
    Public Function Clone() As CIni
        Const sPROC_NAME As String = "CIni.Clone"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oCopy As CIni
            Dim oSectionSrc As SortedList
            Dim oSectionDst As SortedList
            Dim nIt1 As Integer
            Dim nIt2 As Integer

            oCopy = New CIni()
            oCopy.mcolData.Clear()

            For nIt1 = 0 To (mcolData.Count - 1)
                oSectionSrc = CType(mcolData.GetByIndex(nIt1), SortedList)
                oSectionDst = New SortedList(CType(New CaseInsensitiveComparer, IComparer))
                For nIt2 = 0 To (oSectionSrc.Count - 1)
                    oSectionDst.Add(oSectionSrc.GetKey(nIt2), oSectionSrc.GetByIndex(nIt2))
                Next nIt2
                oCopy.mcolData.Add(mcolData.GetKey(nIt1), oSectionDst)
            Next nIt1

            Return oCopy

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' A section that is absent compares as an empty one, so two absent names compare as equal.
    ''' </summary>
    Public Function CompareSections(ByVal sSection1 As String, ByVal sSection2 As String) As Int32
        Const sPROC_NAME As String = "CIni.CompareSections"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oSection1 As SortedList
            Dim oSection2 As SortedList

            If mcolData.Contains(sSection1) Then
                oSection1 = CType(mcolData.Item(sSection1), SortedList)
            Else
                oSection1 = New SortedList(CType(New CaseInsensitiveComparer, IComparer))
            End If
            If mcolData.Contains(sSection2) Then
                oSection2 = CType(mcolData.Item(sSection2), SortedList)
            Else
                oSection2 = New SortedList(CType(New CaseInsensitiveComparer, IComparer))
            End If
            Return CompareSections(oSection1, oSection2)

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    Private Function CompareSections(ByVal oSection1 As SortedList, ByVal oSection2 As SortedList) As Int32
        Dim nResult As Integer
        Dim nIt As Integer
        Dim vData1 As Object
        Dim vData2 As Object
        Dim bData1() As Byte
        Dim bData2() As Byte
        Dim nIt2 As Integer
        Dim fData1 As Double
        Dim fData2 As Double

        ' Orders first by item count, then pair by pair by position. Both lists are sorted by the
        ' case-insensitive comparer, so equal name sets line up.
        nResult = oSection1.Count.CompareTo(oSection2.Count)
        If nResult <> 0 Then
            Return nResult
        End If

        For nIt = 0 To (oSection1.Count - 1)
            ' Names are compared with String.CompareTo, which is case-sensitive, so items whose
            ' names differ only in letter case compare as different.
            nResult = CStr(oSection1.GetKey(nIt)).CompareTo(CStr(oSection2.GetKey(nIt)))
            If nResult <> 0 Then
                Return nResult
            End If

            vData1 = oSection1.GetByIndex(nIt)
            vData2 = oSection2.GetByIndex(nIt)

            ' Values of different runtime types are ordered by their type names before any value
            ' is compared.
            nResult = vData1.GetType.ToString.CompareTo(vData2.GetType.ToString)
            If nResult <> 0 Then
                Return nResult
            End If

            If vData1.GetType Is GetType(System.DateTime) Then
                nResult = CDate(vData1).CompareTo(CDate(vData2))

            ElseIf vData1.GetType Is GetType(System.Boolean) Then
                nResult = CBool(vData1).CompareTo(CBool(vData2))

            ElseIf vData1.GetType Is GetType(System.Byte) Then
                nResult = CByte(vData1).CompareTo(CByte(vData2))

            ElseIf vData1.GetType Is GetType(System.Int32) Then
                nResult = CInt(vData1).CompareTo(CInt(vData2))

            ElseIf vData1.GetType Is GetType(System.Decimal) Then
                nResult = CDec(vData1).CompareTo(CDec(vData2))

            ElseIf vData1.GetType Is GetType(System.Int64) Then
                nResult = CLng(vData1).CompareTo(CLng(vData2))

            ElseIf vData1.GetType Is GetType(String) Then
                nResult = CStr(vData1).CompareTo(CStr(vData2))

            ElseIf vData1.GetType Is GetType(System.Single) Then
                nResult = CSng(vData1).CompareTo(CSng(vData2))

            ElseIf vData1.GetType Is GetType(System.Double) Then
                fData1 = CDbl(vData1)
                fData2 = CDbl(vData2)
                nResult = fData1.CompareTo(fData2)
                ' Doubles within a relative difference of 0.000001 count as equal. Example: 100.0
                ' and 100.00005 differ by 0.0000005 relative, giving 0. A zero on either side
                ' skips the tolerance.
                If (nResult <> 0) AndAlso (fData1 <> 0) AndAlso (fData2 <> 0) Then
                    If Math.Abs((fData1 - fData2) / fData1) < 0.000001 Then '6 decimal places of precision
                        nResult = 0
                    End If
                End If

            ElseIf vData1.GetType Is GetType(Byte()) Then
                bData1 = CType(vData1, Byte())
                bData2 = CType(vData2, Byte())
                ' A Nothing array sorts before any array. Two arrays are ordered by length first,
                ' then by their first differing byte.
                If (bData1 Is Nothing) Or (bData2 Is Nothing) Then
                    If (bData1 Is Nothing) And (bData2 Is Nothing) Then
                        nResult = 0
                    ElseIf bData1 Is Nothing Then
                        nResult = -1
                    Else
                        nResult = 1
                    End If
                Else
                    nResult = bData1.Length.CompareTo(bData2.Length)
                    If nResult = 0 Then
                        For nIt2 = 0 To (bData1.Length - 1)
                            nResult = bData1(nIt2).CompareTo(bData2(nIt2))
                            If nResult <> 0 Then
                                Exit For
                            End If
                        Next nIt2
                    End If
                End If

            Else
                ' Any type not listed makes the first section compare as greater, without looking
                ' at the remaining items.
                Return 1
            End If

            If nResult <> 0 Then
                Return nResult
            End If
        Next nIt
        Return 0
    End Function


    ''' <summary>
    ''' Compares whole caches: section count first, then section names by position, then each pair
    ''' of sections through CompareSections.
    ''' </summary>
    Private Function CompareData(ByVal oData1 As SortedList, ByVal oData2 As SortedList) As Int32
        Dim nIt As Integer
        Dim nResult As Integer
        Dim oSection1 As SortedList
        Dim oSection2 As SortedList
        Dim sName1 As String
        Dim sName2 As String

        nResult = oData1.Count.CompareTo(oData2.Count)
        If nResult <> 0 Then
            Return nResult
        End If

        For nIt = 0 To (oData1.Count - 1)
            sName1 = CType(oData1.GetKey(nIt), String)
            sName2 = CType(oData2.GetKey(nIt), String)
            nResult = sName1.CompareTo(sName2)
            If nResult <> 0 Then
                Return nResult
            End If

            oSection1 = CType(oData1.GetByIndex(nIt), SortedList)
            oSection2 = CType(oData2.GetByIndex(nIt), SortedList)
            nResult = CompareSections(oSection1, oSection2)
            If nResult <> 0 Then
                Return nResult
            End If
        Next nIt

        Return 0
    End Function

    ''' <summary>
    ''' Nothing sorts before any instance. A non-CIni argument raises ArgumentException, which goes
    ''' to the catch filter.
    ''' </summary>
    Public Function CompareTo(ByVal oObj As Object) As Int32 Implements System.IComparable.CompareTo
        Const sPROC_NAME As String = "CIni.CompareTo"
        Dim sNativeInfo As String = String.Empty

        Try
            If oObj Is Nothing Then
                Return 1
            Else
                If Not (TypeOf (oObj) Is CIni) Then
                    Throw New System.ArgumentException("Invalid object type (!=CIni).", oObj.ToString)
                Else
                    Dim oIni As CIni
                    oIni = CType(oObj, CIni)
                    Return CompareData(mcolData, oIni.mcolData)
                End If
            End If
        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' The display-settings members delegate to the typed LoadData overloads.
    ''' </summary>
    Private Function INSDisplaySettings_LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As System.Int32) As System.Int32 Implements INSDisplaySettings.LineColor
        Return LoadData(sSection, sItem, lDefaultColor)
    End Function

    ''' <summary>
    ''' The line style travels as its integer value through the Int32 overload.
    ''' </summary>
    Private Function INSDisplaySettings_LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As VTBase80.enuLineStyle) As VTBase80.enuLineStyle Implements INSDisplaySettings.LineStyle
        Return CType(LoadData(sSection, sItem, CInt(nDefaultLineStyle)), enuLineStyle)
    End Function

    Private Function INSDisplaySettings_LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As System.Int16) As System.Int16 Implements INSDisplaySettings.LineWidth
        Return LoadData(sSection, sItem, nDefaultLineWidth)
    End Function

    ''' <summary>
    ''' The INSINI members forward to the public typed methods, so they share the cache and the save
    ''' path.
    ''' </summary>
    Private Function INSINI_LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean Implements INSINI.LoadBoolean
        Return LoadData(sSection, sItem, bDefaultData)
    End Function

    Private Function INSINI_LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date Implements INSINI.LoadDate
        Return LoadData(sSection, sItem, dDefaultData)
    End Function

    Private Function INSINI_LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Int32) As Int32 Implements INSINI.LoadLong
        Return LoadData(sSection, sItem, nDefaultData)
    End Function

    Private Function INSINI_LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single Implements INSINI.LoadSingle
        Return LoadData(sSection, sItem, fDefaultData)
    End Function

    Private Function INSINI_LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String Implements INSINI.LoadString
        Return LoadData(sSection, sItem, sDefaultData)
    End Function

    ''' <summary>
    ''' Blob defaults arrive as Object and are cast to Byte(), so the default must be Nothing or a
    ''' byte array.
    ''' </summary>
    Private Function INSINI_LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oDefaultBlob As Object) As Object Implements INSINI.LoadBlob
        Return LoadData(sSection, sItem, CType(oDefaultBlob, Byte()))
    End Function

    Private Sub INSINI_SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean) Implements INSINI.SaveBoolean
        SaveData(sSection, sItem, bData)
    End Sub

    Private Sub INSINI_SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date) Implements INSINI.SaveDate
        SaveData(sSection, sItem, dData)
    End Sub

    Private Sub INSINI_SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Int32) Implements INSINI.SaveLong
        SaveData(sSection, sItem, nData)
    End Sub

    Private Sub INSINI_SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single) Implements INSINI.SaveSingle
        SaveData(sSection, sItem, fData)
    End Sub

    Private Sub INSINI_SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String) Implements INSINI.SaveString
        SaveData(sSection, sItem, sData)
    End Sub

    Private Sub INSINI_SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) Implements INSINI.SaveBlob
        SaveData(sSection, sItem, CType(oBlob, Byte()))
    End Sub

    ''' <summary>
    ''' Nothing releases the instance through Dispose. Otherwise the caller's database is adopted
    ''' with table Ini and no password.
    ''' </summary>
    Private Sub INSINI_Initialize(ByVal oDB As dao.Database, ByVal sPath As String) Implements INSINI.Initialize
        If oDB Is Nothing Then
            Dispose()
        Else
            Initialize(sPath, "Ini", vbNullString, oDB, goDBEngine)
        End If
    End Sub

    ''' <summary>
    ''' The INI-file members forward to the shared profile helpers and do not use this instance's
    ''' cache.
    ''' </summary>
    Private Function INSINI_LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String Implements INSINI.LoadStringFromIniVB6
        Return LoadStringFromIni(sPath, sSection, sItem, sDefault)
    End Function

    Private Sub INSINI_SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String) Implements INSINI.SaveStringToIniVB6
        SaveStringToIni(sPath, sSection, sItem, sValue)
    End Sub

    Private Function INSINI_LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean Implements INSINI.LoadStringBooleanFromIni
        Return LoadStringBooleanFromIni(sPath, sSection, sItem, bDefault)
    End Function

    Private Sub INSINI_SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean) Implements INSINI.SaveStringBooleanToIni
        SaveStringBooleanToIni(sPath, sSection, sItem, bNewValue)
    End Sub

    ''' <summary>
    ''' Replaces one section of table sTable in dbDest with the rows of that section from the same
    ''' table in file sSourceName, through a temporary linked table. This instance's own state is
    ''' not used.
    ''' </summary>
    <CLSCompliant(False)> Public Function CopyTableDataFromExternalDB(ByVal dbDest As dao.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean
        Const sPROC_NAME As String = "CIni.CopyTableDataFromExternalDB"
        Dim sSQL As String
        Dim tdfTable As dao.TableDef
        Dim bSuccess As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            bSuccess = True

            ' Refresh brings the TableDefs collection up to date before the check for a leftover
            ' link.
            dbDest.TableDefs.Refresh()
            If DAOTableExists(dbDest, "LinkedTable") Then
                dbDest.TableDefs.Delete("LinkedTable")
            End If
            ' A linked TableDef named LinkedTable points at sTable in the file sSourceName.
            tdfTable = dbDest.CreateTableDef("LinkedTable")
            tdfTable.Connect = ";DATABASE=" & sSourceName
            tdfTable.SourceTableName = sTable
            dbDest.TableDefs.Append(tdfTable)

            ' Clear out any existing parameters for this section:
            sSQL = "DELETE * FROM " & sTable & " WHERE Section='" & modDBUtils.SQLFixup(sSection) & "'"
            ' The destination section is emptied first so the copied rows cannot clash with
            ' existing ones.
            dbDest.Execute(sSQL)

            ' Copy all parameters for this section from the linked table
            sSQL = "INSERT INTO " & sTable & " SELECT * FROM LinkedTable WHERE Section ='" & modDBUtils.SQLFixup(sSection) & "'"
            ' SELECT * needs the source and destination tables to share the same column layout.
            dbDest.Execute(sSQL)

            ' If nothing was copied, something is wrong:
            If dbDest.RecordsAffected = 0 Then
                bSuccess = False
            End If

            ' Dropping the linked TableDef removes only the link, not the source table.
            dbDest.Execute("DROP TABLE LinkedTable")

            Return bSuccess

        Catch oExcept As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Forwards the interface call to the public method.
    ''' </summary>
    Private Function INSINI_CopyTableDataFromExternalDB(ByVal dbDest As dao.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean Implements INSINI.CopyTableDataFromExternalDB
        Return CopyTableDataFromExternalDB(dbDest, sTable, sSourceName, sSection)
    End Function

End Class
