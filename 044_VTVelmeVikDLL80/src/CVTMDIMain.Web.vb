''' <summary>
''' The web service calls the core makes (023 VTWeb80.CWebComm, at the address of web.ini
''' [WebService] URL): Help > Registration checks the CD keys the user enters, and opening a
''' profile first applies the data corrections posted since the last check to the data store.
''' A key the service accepts licenses nothing here: the licence stays with the licence checks
''' (037 CSecurity), and the menus follow the licence again after the check.
''' </summary>
Partial Public Class CVTMDIMain

    Private Const INI_SECT_OMNIDATA As String = "OmniData"
    Private Const INI_ITEM_LAST_CORRECTION As String = "LastCorrection"

    Public Sub mnuHelpRegistrationClick() Implements IVTMDIMain.mnuHelpRegistrationClick
        Dim sKeys As String = InputBox(TL("Enter your CD key (separate several keys with commas):"), TL("Registration"), "")
        Dim asCDKeys() As String = sKeys.Split(","c).Select(Function(s) s.Trim()).Where(Function(s) s.Length > 0).ToArray()
        If asCDKeys.Length = 0 Then Exit Sub

        Dim abValid(asCDKeys.Length - 1) As Boolean
        Dim bValid As Boolean
        Using oWebComm As New VTWeb80.CWebComm
            bValid = oWebComm.CheckCDKeys(asCDKeys, ComputerID(), abValid)
        End Using

        Dim asRefused As New List(Of String)
        For nKey As Integer = 0 To asCDKeys.Length - 1
            If Not (bValid AndAlso abValid(nKey)) Then asRefused.Add(asCDKeys(nKey))
        Next
        Log("Registration: {0} CD key(s) checked, {1} not accepted", asCDKeys.Length, asRefused.Count)
        If asRefused.Count = 0 Then
            MsgBox(TL("Your CD key is registered on this computer."), MsgBoxStyle.Information, TL("Registration"))
        Else
            MsgBox(TL("The CD key %1 was not accepted; the program stays unregistered.", String.Join(", ", asRefused)), MsgBoxStyle.Exclamation, TL("Registration"))
        End If

        ' The Pro (VBA) and Elite Trader items follow the licence (037 CSecurity), asked anew.
        If Security IsNot Nothing Then Security.Initialize()
        moUI.EnableMenus(msProfilePath.Length > 0, AuthorizedPRO, AuthorizedEliteTrader)
    End Sub

    ''' <summary>
    ''' The number the web service knows this computer by: one of its name.
    ''' </summary>
    Private Shared Function ComputerID() As Integer
        Return Environment.MachineName.ToUpperInvariant().GetHashCode()
    End Function

    ''' <summary>
    ''' The data corrections posted since the last check ([OmniData] LastCorrection of the
    ''' program's settings): each corrected time frame of a symbol is removed from the data store
    ''' (goGlobals.goLoadSave), so that it is loaded afresh. Nothing is asked while the program has
    ''' no data store, or one that may not be changed.
    ''' </summary>
    Private Sub ApplyDataCorrections()
        Dim oLoadSave As INSLoadSave = goGlobals.goLoadSave
        If oLoadSave Is Nothing OrElse oLoadSave.ReadOnly Then Exit Sub

        Dim dSince As Date = goGlobals.goIni.LoadData(INI_SECT_OMNIDATA, INI_ITEM_LAST_CORRECTION, Date.MinValue)
        Dim dMostRecent As Date = dSince
        Dim oCorrections As List(Of VTWeb80.CDataCorrection)
        Using oWebComm As New VTWeb80.CWebComm
            oCorrections = oWebComm.GetOmniDataCorrections(dSince, dMostRecent)
        End Using
        ' Nothing when the service did not answer; CWebComm has logged why.
        If oCorrections Is Nothing Then Exit Sub

        For Each oCorrection As VTWeb80.CDataCorrection In oCorrections
            oLoadSave.DeleteSymbol(oCorrection.Symbol, oCorrection.Country, oCorrection.Exchange, oCorrection.SymbolType, goGlobals.SymbolDir, enuProfileMode.enuEOD, oCorrection.Periodicity, oCorrection.Compression, False)
        Next
        goGlobals.goIni.SaveData(INI_SECT_OMNIDATA, INI_ITEM_LAST_CORRECTION, dMostRecent)
        Log("Data corrections: {0} applied, posted up to {1}", oCorrections.Count, dMostRecent)
    End Sub

End Class
