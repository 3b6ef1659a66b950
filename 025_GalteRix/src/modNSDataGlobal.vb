Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

''' <summary>
''' Helpers the data library shares: its settings files, dates as the settings store them, the
''' TripleDES form of stored and sent credentials, windows, XML, symbol forms and group statistics.
''' </summary>
Public Module modNSDataGlobal

    ''' <summary>The section of the proxy settings in the data settings.</summary>
    Friend Const INISECTIONPROXY As String = "Proxy"

    ' The program's key and IV for stored data and broker credentials (the brokerage reads the
    ' same format).
    Private ReadOnly mabKey() As Byte = Encoding.ASCII.GetBytes("VelmeVikBrokerageKey2008")
    Private ReadOnly mabIV() As Byte = Encoding.ASCII.GetBytes("VVBrkIV8")

    ''' <summary>The product's settings file: DALRIZA.INI in the machine's shared data folder.</summary>
    Public Function GetDalrizaIniFile() As String
        Return Path.Combine(GetCommonApplicationDirectory(), "DALRIZA.INI")
    End Function

    Friend Function LoadStringFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
        Return CIni.LoadStringFromIni(sPath, sSection, sItem, sDefault)
    End Function

    Friend Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String) As Boolean
        Return CIni.LoadStringBooleanFromIni(sPath, sSection, sItem, False)
    End Function

    ''' <summary>A date as DateFormatToUS writes it (month/day/year); 1/1/1900 when it isn't one.</summary>
    Public Function DateStringToUS(ByVal sDate As String) As Date
        Dim dDate As Date
        If Date.TryParse(sDate, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dDate) Then Return dDate
        Return gdNULL_DATE
    End Function

    ''' <summary>-1, 0 or 1 as dDate1 is before, at or after dDate2.</summary>
    Public Function CompareDates(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
        Return Date.Compare(dDate1, dDate2)
    End Function

    ''' <summary>Logs how long something took since nStartTicks.</summary>
    Friend Sub TraceTiming(ByVal nStartTicks As Long, ByVal sMessage As String)
        TraceInfo("{0}{1:0.000} s", sMessage, (Now.Ticks - nStartTicks) / TimeSpan.TicksPerSecond)
    End Sub

    Friend Sub LogMsg(ByVal sProc As String, ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        Log(sProc & ":" & String.Format(sFormat, aoArgs))
    End Sub

    Friend Function DirectoryExists(ByVal sPath As String) As Boolean
        Return Directory.Exists(sPath)
    End Function

    ''' <summary>The folder applications share their data in (the OmniScan backups are under it).</summary>
    Friend Function GetCommonApplicationDirectory() As String
        Return New CUtility().GetDirectoryCommonApplicationData()
    End Function

    ''' <summary>Copies a folder's files (and sub-folders with bRecursive) into another.</summary>
    Friend Sub CopyDirectory(ByVal sSource As String, ByVal bDeleteSource As Boolean, ByVal sTarget As String, ByVal bDeleteTarget As Boolean, ByVal bRecursive As Boolean, ByVal nOverwrite As enuOverwriteMode)
        If Not Directory.Exists(sSource) Then Exit Sub
        If bDeleteTarget AndAlso Directory.Exists(sTarget) Then Directory.Delete(sTarget, True)
        Directory.CreateDirectory(sTarget)
        For Each sFile As String In Directory.GetFiles(sSource)
            Dim sTo As String = Path.Combine(sTarget, Path.GetFileName(sFile))
            If File.Exists(sTo) Then
                If nOverwrite = enuOverwriteMode.Overwrite_Never Then Continue For
                If nOverwrite = enuOverwriteMode.Overwrite_IfNewer AndAlso File.GetLastWriteTime(sTo) >= File.GetLastWriteTime(sFile) Then Continue For
            End If
            File.Copy(sFile, sTo, True)
        Next
        If bRecursive Then
            For Each sDir As String In Directory.GetDirectories(sSource)
                CopyDirectory(sDir, False, Path.Combine(sTarget, Path.GetFileName(sDir)), False, True, nOverwrite)
            Next
        End If
        If bDeleteSource Then Directory.Delete(sSource, True)
    End Sub

    ''' <summary>A line break and the indent of the level, between elements XML files write.</summary>
    Friend Sub XMLNewLine(ByVal oWriter As XmlTextWriter, ByVal nLevel As Integer)
        oWriter.WriteWhitespace(vbCrLf & New String(ControlChars.Tab, nLevel))
    End Sub

    ''' <summary>The value of the first node the XPath selects; "" when none.</summary>
    Friend Function GetXMLValue(ByVal oNode As XmlNode, ByVal sXPath As String) As String
        If oNode Is Nothing Then Return ""
        For Each oFound As XmlNode In oNode.SelectNodes(sXPath)
            Return oFound.Value
        Next
        Return ""
    End Function

#Region "Credentials"

    ''' <summary>
    ''' The TripleDES (CBC, PKCS7) ciphertext of the text's UTF-8 bytes: how the user name and
    ''' password go to the data service, and (as Base64) how the settings store them.
    ''' </summary>
    Public Function EncryptTripleDES(ByVal sText As String) As Byte()
        Dim abPlain() As Byte = Encoding.UTF8.GetBytes(If(sText, ""))
        Using oDES As New TripleDESCryptoServiceProvider
            Using oEncryptor As ICryptoTransform = oDES.CreateEncryptor(mabKey, mabIV)
                Return oEncryptor.TransformFinalBlock(abPlain, 0, abPlain.Length)
            End Using
        End Using
    End Function

    ''' <summary>The text EncryptTripleDES encrypted; empty data gives "".</summary>
    Public Function DecryptTripleDES(ByVal abCipher() As Byte) As String
        If abCipher Is Nothing OrElse abCipher.Length = 0 Then Return ""
        Using oDES As New TripleDESCryptoServiceProvider
            Using oDecryptor As ICryptoTransform = oDES.CreateDecryptor(mabKey, mabIV)
                Return Encoding.UTF8.GetString(oDecryptor.TransformFinalBlock(abCipher, 0, abCipher.Length))
            End Using
        End Using
    End Function

#End Region

#Region "Windows"

    ''' <summary>Makes the window owned by the parent window (it stays above it).</summary>
    Friend Sub SetParent(ByVal hChild As IntPtr, ByVal hParent As IntPtr)
        Dim oChild As Form = TryCast(Control.FromHandle(hChild), Form)
        Dim oParent As Form = TryCast(Control.FromHandle(hParent), Form)
        If oChild IsNot Nothing AndAlso oParent IsNot Nothing AndAlso oChild IsNot oParent Then oChild.Owner = oParent
    End Sub

    ''' <summary>Centers the window over the parent window (over the screen without one).</summary>
    Friend Sub CenterWindow(ByVal hWnd As IntPtr, ByVal hParent As IntPtr, ByVal bKeepOnScreen As Boolean)
        Dim oWindow As Control = Control.FromHandle(hWnd)
        If oWindow Is Nothing Then Exit Sub
        Dim oParent As Control = Control.FromHandle(hParent)
        Dim oArea As Rectangle = If(oParent IsNot Nothing, oParent.Bounds, Screen.FromControl(oWindow).WorkingArea)
        Dim oForm As Form = TryCast(oWindow, Form)
        If oForm IsNot Nothing Then oForm.StartPosition = FormStartPosition.Manual
        Dim oLocation As New Point(oArea.Left + (oArea.Width - oWindow.Width) \ 2, oArea.Top + (oArea.Height - oWindow.Height) \ 2)
        If bKeepOnScreen Then
            Dim oScreen As Rectangle = Screen.FromPoint(oLocation).WorkingArea
            oLocation.X = Math.Max(oScreen.Left, Math.Min(oLocation.X, oScreen.Right - oWindow.Width))
            oLocation.Y = Math.Max(oScreen.Top, Math.Min(oLocation.Y, oScreen.Bottom - oWindow.Height))
        End If
        oWindow.Location = oLocation
    End Sub

    Friend Sub EnableWindow(ByVal hWnd As IntPtr, ByVal bEnable As Boolean)
        Dim oWindow As Control = Control.FromHandle(hWnd)
        If oWindow IsNot Nothing Then oWindow.Enabled = bEnable
    End Sub

    ''' <summary>Moves the window left of the focus list window when it would cover it.</summary>
    Friend Sub MoveToLeftOfFL(ByVal hFocusList As IntPtr, ByVal hWnd As IntPtr)
        Dim oFocusList As Control = Control.FromHandle(hFocusList)
        Dim oWindow As Control = Control.FromHandle(hWnd)
        If oFocusList Is Nothing OrElse oWindow Is Nothing Then Exit Sub
        Dim oFL As Rectangle = oFocusList.RectangleToScreen(oFocusList.ClientRectangle)
        If oWindow.Bounds.IntersectsWith(oFL) Then oWindow.Left = Math.Max(0, oFL.Left - oWindow.Width)
    End Sub

#End Region

#Region "Symbols"

    ''' <summary>
    ''' The vendor (data service) form of a symbol: indexes and futures through the translation
    ''' tables of Dlls\Vendors.otd; other symbols are the same.
    ''' </summary>
    Public Function VendorSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        If moTranslation Is Nothing Then
            If Not File.Exists(AppPath & VENDORSDATABASE) Then Return sSymbol
            moTranslation = VTVendorUtils80.CVendorsUtils.GetInstance()
            moTranslation.InitDatabase(AppPath & VENDORSDATABASE)
        End If
        Return moTranslation.VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType, CInt(VENDORTRANSLATIONIDFUTURES), CInt(VENDORTRANSLATIONID))
    End Function

    ''' <summary>A Primate continuous futures contract: "/" and the root, without month and year.</summary>
    Public Function IsPrimateContinuousContract(ByVal sSymbol As String) As Boolean
        If sSymbol Is Nothing OrElse sSymbol.Length < 2 OrElse Not sSymbol.StartsWith("/") Then Return False
        Return Not Char.IsDigit(sSymbol.Chars(sSymbol.Length - 1))
    End Function

    ''' <summary>The root of a Primate continuous contract ("/BO" gives "BO").</summary>
    Public Function GetPrimateContinuousContractBase(ByVal sSymbol As String) As String
        Return sSymbol.TrimStart("/"c).ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Splits a Primate contract ("/BOM5", "/BOQ05") into root, month code and a two-digit year
    ''' ("BO", "M", "05").
    ''' </summary>
    Public Sub ParseFutureContract(ByVal sSymbol As String, ByRef sRoot As String, ByRef sMonthCode As String, ByRef sYear As String)
        Dim s As String = sSymbol.TrimStart("/"c).ToUpperInvariant()
        Dim nYearStart As Integer = s.Length
        Do While nYearStart > 0 AndAlso Char.IsDigit(s.Chars(nYearStart - 1))
            nYearStart -= 1
        Loop
        sYear = s.Substring(nYearStart).PadLeft(2, "0"c)
        sMonthCode = If(nYearStart > 0, s.Substring(nYearStart - 1, 1), "")
        sRoot = If(nYearStart > 1, s.Substring(0, nYearStart - 1), "")
    End Sub

#End Region

#Region "Group statistics"

    ''' <summary>
    ''' The closes of the dates both series have, in date order; False when fewer than two match.
    ''' </summary>
    Friend Function GetClose(ByVal atChild() As TypeBar, ByVal atParent() As TypeBar, ByRef afChildClose() As Single, ByRef afParentClose() As Single) As Boolean
        Dim colParent As New Dictionary(Of Date, Single)
        For Each tBar As TypeBar In atParent
            colParent(tBar.dDate.Date) = tBar.tQuote.fClose
        Next
        Dim colChild As New List(Of Single), colParentClose As New List(Of Single)
        For Each tBar As TypeBar In atChild
            Dim fParent As Single
            If colParent.TryGetValue(tBar.dDate.Date, fParent) Then
                colChild.Add(tBar.tQuote.fClose)
                colParentClose.Add(fParent)
            End If
        Next
        afChildClose = colChild.ToArray()
        afParentClose = colParentClose.ToArray()
        Return afChildClose.Length >= 2
    End Function

    Private Function Returns(ByVal afClose() As Single) As Double()
        Dim adRet(afClose.Length - 2) As Double
        For i As Integer = 1 To afClose.Length - 1
            adRet(i - 1) = If(afClose(i - 1) = 0, 0, afClose(i) / afClose(i - 1) - 1)
        Next
        Return adRet
    End Function

    ''' <summary>The correlation of the two series' daily returns (-1 to 1).</summary>
    Friend Function GroupCorrelation(ByVal afChild() As Single, ByVal afParent() As Single) As Single
        Dim adC() As Double = Returns(afChild), adP() As Double = Returns(afParent)
        Dim dMeanC As Double = adC.Average(), dMeanP As Double = adP.Average()
        Dim dCov, dVarC, dVarP As Double
        For i As Integer = 0 To adC.Length - 1
            dCov += (adC(i) - dMeanC) * (adP(i) - dMeanP)
            dVarC += (adC(i) - dMeanC) ^ 2
            dVarP += (adP(i) - dMeanP) ^ 2
        Next
        If dVarC = 0 OrElse dVarP = 0 Then Return 0
        Return CSng(dCov / Math.Sqrt(dVarC * dVarP))
    End Function

    ''' <summary>The child's beta to the parent: covariance of the returns over the parent's variance.</summary>
    Friend Function GroupBeta(ByVal afChild() As Single, ByVal afParent() As Single) As Single
        Dim adC() As Double = Returns(afChild), adP() As Double = Returns(afParent)
        Dim dMeanC As Double = adC.Average(), dMeanP As Double = adP.Average()
        Dim dCov, dVarP As Double
        For i As Integer = 0 To adC.Length - 1
            dCov += (adC(i) - dMeanC) * (adP(i) - dMeanP)
            dVarP += (adP(i) - dMeanP) ^ 2
        Next
        If dVarP = 0 Then Return 0
        Return CSng(dCov / dVarP)
    End Function

    ''' <summary>
    ''' The child's performance against the parent's over the period: 100 when they moved alike,
    ''' above 100 when the child did better.
    ''' </summary>
    Friend Function GroupRelativeStrength(ByVal afChild() As Single, ByVal afParent() As Single) As Single
        Dim n As Integer = afChild.Length - 1
        If afChild(0) = 0 OrElse afParent(0) = 0 OrElse afParent(n) = 0 Then Return 0
        Return CSng(100.0 * (afChild(n) / afChild(0)) / (afParent(n) / afParent(0)))
    End Function

#End Region

#Region "Errors"

    ''' <summary>
    ''' Logs an error of the data service and, unless bSilent, tells the user; bRethrow raises it
    ''' again.
    ''' </summary>
    Friend Sub CheckException(ByVal oEx As Exception, ByVal bSilent As Boolean, ByVal bRethrow As Boolean, ByVal sTitle As String)
        Log("{0}: {1}", sTitle, oEx.Message)
        If Not bSilent Then modGeneral.NSMsgBox(oEx.Message, MsgBoxStyle.Exclamation, TL(sTitle))
        If bRethrow Then Throw oEx
    End Sub

    ''' <summary>Tells the user the error an On Error handler caught (Err).</summary>
    Friend Sub ShowErrorMessage()
        Log("OmniData error {0}: {1}", Err.Number, Err.Description)
        modGeneral.NSMsgBox(Err.Description, MsgBoxStyle.Critical, TL("OmniData Error"))
    End Sub

#End Region

End Module

''' <summary>The data library's messages and settings values.</summary>
Public Module modGeneral

    ''' <summary>The last message NSMsgBox gave (shown or, when auto-testing, logged only).</summary>
    Public gsLastMessage As String = ""

    ''' <summary>
    ''' A message box, except under automated testing (goGlobals.AutoTesting or gsDalrizaINI
    ''' [Internal] AutoTest), where the message is logged and the default answer (Yes/OK) given.
    ''' </summary>
    Public Function NSMsgBox(ByVal sPrompt As String, Optional ByVal nButtons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal sTitle As String = "") As MsgBoxResult
        gsLastMessage = sPrompt
        If (goGlobals IsNot Nothing AndAlso goGlobals.AutoTesting) OrElse (gsDalrizaINI IsNot Nothing AndAlso CIni.LoadStringBooleanFromIni(gsDalrizaINI, "Internal", "AutoTest", False)) Then
            Log("[Message] {0}: {1}", sTitle, sPrompt)
            If (nButtons And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo OrElse (nButtons And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then Return MsgBoxResult.Yes
            Return MsgBoxResult.Ok
        End If
        Return MsgBox(sPrompt, nButtons, sTitle)
    End Function

    ''' <summary>The product name the OmniScan entitlement is kept under.</summary>
    Public Function GetOmniScanProductName() As String
        Return "OmniScans"
    End Function

    Public Function LoadIntFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Integer) As Integer
        Dim nValue As Integer
        If Integer.TryParse(CIni.LoadStringFromIni(sPath, sSection, sItem, ""), nValue) Then Return nValue
        Return nDefault
    End Function

    ''' <summary>Writes a setting; Nothing removes it.</summary>
    Public Sub SaveStringToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
        CIni.SaveStringToIni(sPath, sSection, sItem, sValue)
    End Sub

End Module
