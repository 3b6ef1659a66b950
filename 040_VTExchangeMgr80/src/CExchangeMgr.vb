''' <summary>
''' The exchange manager: the exchanges with their trading sessions and holidays, kept in two
''' tables of the settings database (InitError's sSettingsFile, or the one given here):
''' "Exchanges" holds section "List" (name = description) and a section for each exchange (Country,
''' SessionOpen, SessionClose as HH:mm, TradingDays); "Holidays" holds a section for each exchange
''' (yyyy-MM-dd = description). Edit > Exchange Edit and Holiday Edit open its dialogs.
''' </summary>
Public Class CExchangeMgr

    Private Const TABLE_EXCHANGES As String = "Exchanges"
    Private Const TABLE_HOLIDAYS As String = "Holidays"
    Private Const SECTION_LIST As String = "List"
    Private Const TIME_FORMAT As String = "hh\:mm"
    Private Const DATE_FORMAT As String = "yyyy-MM-dd"

    Private ReadOnly msSettingsFile As String
    Private ReadOnly moExchanges As New SortedList(Of String, CExchange)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The manager of the settings database that InitError named.
    ''' </summary>
    Public Sub New()
        Me.New(gsSettingsFile)
    End Sub

    Public Sub New(ByVal sSettingsFile As String)
        msSettingsFile = sSettingsFile
        Load()
    End Sub

    Public ReadOnly Property SettingsFile() As String
        Get
            Return msSettingsFile
        End Get
    End Property

    ''' <summary>
    ''' The exchanges in name order.
    ''' </summary>
    Public ReadOnly Property Exchanges() As IList(Of CExchange)
        Get
            Return moExchanges.Values
        End Get
    End Property

    ''' <summary>
    ''' The exchange of that name (any case), or Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sName As String) As CExchange
        Get
            Dim oExchange As CExchange = Nothing
            moExchanges.TryGetValue(sName, oExchange)
            Return oExchange
        End Get
    End Property

    ''' <summary>
    ''' A new exchange of that name (Nothing when the name is empty or taken).
    ''' </summary>
    Public Function Add(ByVal sName As String) As CExchange
        sName = Trim(sName)
        If sName.Length = 0 OrElse moExchanges.ContainsKey(sName) Then Return Nothing
        Dim oExchange As New CExchange(sName)
        moExchanges.Add(sName, oExchange)
        Return oExchange
    End Function

    Public Sub Remove(ByVal sName As String)
        moExchanges.Remove(sName)
    End Sub

    ''' <summary>
    ''' Gives an exchange a new name; False when the new name is empty or another exchange's.
    ''' </summary>
    Public Function Rename(ByVal sName As String, ByVal sNewName As String) As Boolean
        Dim oExchange As CExchange = Item(sName)
        sNewName = Trim(sNewName)
        If oExchange Is Nothing OrElse sNewName.Length = 0 Then Return False
        If moExchanges.ContainsKey(sNewName) AndAlso Not moExchanges(sNewName) Is oExchange Then Return False
        moExchanges.Remove(sName)
        oExchange.Name = sNewName
        moExchanges.Add(sNewName, oExchange)
        Return True
    End Function

    ''' <summary>
    ''' True when dDate (exchange time) is a trading time of that exchange; False for an unknown one.
    ''' </summary>
    Public Function InSession(ByVal sExchange As String, ByVal dDate As Date) As Boolean
        Dim oExchange As CExchange = Item(sExchange)
        Return oExchange IsNot Nothing AndAlso oExchange.InSession(dDate)
    End Function

    Public Function IsHoliday(ByVal sExchange As String, ByVal dDate As Date) As Boolean
        Dim oExchange As CExchange = Item(sExchange)
        Return oExchange IsNot Nothing AndAlso oExchange.IsHoliday(dDate)
    End Function

    ''' <summary>
    ''' Reads the exchanges and their holidays again from the settings database.
    ''' </summary>
    Public Sub Load()
        Dim sNativeInfo As String = String.Empty

        Try
            moExchanges.Clear()
            If String.IsNullOrEmpty(msSettingsFile) Then Exit Sub

            Dim oIni As New CIni(msSettingsFile, TABLE_EXCHANGES)
            Dim oHolidayIni As New CIni(msSettingsFile, TABLE_HOLIDAYS)
            Dim oList As SortedList = Nothing
            Try
                If oIni.GetItemListInSection(SECTION_LIST, oList) Then
                    For Each sName As String In oList.Keys
                        Dim oExchange As New CExchange(sName)
                        oExchange.Description = oIni.LoadData(SECTION_LIST, sName, "")
                        oExchange.Country = oIni.LoadData(sName, "Country", "")
                        oExchange.SessionOpen = TimeSpan.ParseExact(oIni.LoadData(sName, "SessionOpen", "09:30"), TIME_FORMAT, Globalization.CultureInfo.InvariantCulture)
                        oExchange.SessionClose = TimeSpan.ParseExact(oIni.LoadData(sName, "SessionClose", "16:00"), TIME_FORMAT, Globalization.CultureInfo.InvariantCulture)
                        oExchange.TradingDays = oIni.LoadData(sName, "TradingDays", oExchange.TradingDays)

                        Dim oHolidays As SortedList = Nothing
                        If oHolidayIni.GetItemListInSection(sName, oHolidays) Then
                            For Each sDate As String In oHolidays.Keys
                                oExchange.AddHoliday(Date.ParseExact(sDate, DATE_FORMAT, Globalization.CultureInfo.InvariantCulture), oHolidayIni.LoadData(sName, sDate, ""))
                            Next
                        End If
                        moExchanges(sName) = oExchange
                    Next
                End If
            Finally
                oHolidayIni.Dispose()
                oIni.Dispose()
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the exchanges and their holidays into the settings database, in place of what it held.
    ''' </summary>
    Public Sub Save()
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oIni As New CIni(msSettingsFile, TABLE_EXCHANGES)
            Dim oHolidayIni As New CIni(msSettingsFile, TABLE_HOLIDAYS)
            Dim oList As SortedList = Nothing
            Try
                If oIni.GetItemListInSection(SECTION_LIST, oList) Then
                    For Each sName As String In New ArrayList(oList.Keys)
                        oIni.DeleteSection(sName)
                        oHolidayIni.DeleteSection(sName)
                    Next
                    oIni.DeleteSection(SECTION_LIST)
                End If

                For Each oExchange As CExchange In moExchanges.Values
                    oIni.SaveData(SECTION_LIST, oExchange.Name, oExchange.Description)
                    oIni.SaveData(oExchange.Name, "Country", oExchange.Country)
                    oIni.SaveData(oExchange.Name, "SessionOpen", oExchange.SessionOpen.ToString(TIME_FORMAT))
                    oIni.SaveData(oExchange.Name, "SessionClose", oExchange.SessionClose.ToString(TIME_FORMAT))
                    oIni.SaveData(oExchange.Name, "TradingDays", oExchange.TradingDays)
                    For Each oHoliday As KeyValuePair(Of Date, String) In oExchange.Holidays
                        oHolidayIni.SaveData(oExchange.Name, oHoliday.Key.ToString(DATE_FORMAT, Globalization.CultureInfo.InvariantCulture), oHoliday.Value)
                    Next
                Next
            Finally
                oHolidayIni.Dispose()
                oIni.Dispose()
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Edit > Exchange Edit: the exchanges and their sessions; OK saves them. True when saved.
    ''' </summary>
    Public Function EditExchanges(ByVal oOwner As IWin32Window) As Boolean
        Using oForm As New frmExchangeEdit(Me)
            Return ShowEditor(oForm, oOwner)
        End Using
    End Function

    ''' <summary>
    ''' Edit > Holiday Edit: each exchange's holidays; OK saves them. True when saved.
    ''' </summary>
    Public Function EditHolidays(ByVal oOwner As IWin32Window) As Boolean
        Using oForm As New frmHolidayEdit(Me)
            Return ShowEditor(oForm, oOwner)
        End Using
    End Function

    ''' <summary>
    ''' The dialog edits this manager's exchanges: OK saves them, Cancel reads the saved ones back.
    ''' </summary>
    Private Function ShowEditor(ByVal oForm As Form, ByVal oOwner As IWin32Window) As Boolean
        If oForm.ShowDialog(oOwner) = DialogResult.OK Then
            Save()
            Return True
        End If
        Load()
        Return False
    End Function

End Class
