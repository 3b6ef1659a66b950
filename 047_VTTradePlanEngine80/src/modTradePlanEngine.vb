''' <summary>
''' What the trade plan engine shares between its managers: the live managers, so that a change
''' of licence reaches all of them.
''' </summary>
Public Module modTradePlanEngine

    Private ReadOnly mcolManagers As New List(Of WeakReference)

    Friend Sub RegisterManager(ByVal oManager As CTradePlanManager)
        SyncLock mcolManagers
            mcolManagers.RemoveAll(Function(oRef) Not oRef.IsAlive)
            mcolManagers.Add(New WeakReference(oManager))
        End SyncLock
    End Sub

    Friend Sub UnregisterManager(ByVal oManager As CTradePlanManager)
        SyncLock mcolManagers
            mcolManagers.RemoveAll(Function(oRef) Not oRef.IsAlive OrElse oRef.Target Is oManager)
        End SyncLock
    End Sub

    ''' <summary>
    ''' After the licence changed: every live manager re-reads the strategies, stops and
    ''' indicators it may offer.
    ''' </summary>
    Public Sub ReInitSecurity()
        Dim colManagers As New List(Of CTradePlanManager)

        SyncLock mcolManagers
            For Each oRef As WeakReference In mcolManagers
                If oRef.IsAlive Then colManagers.Add(CType(oRef.Target, CTradePlanManager))
            Next
        End SyncLock

        For Each oManager As CTradePlanManager In colManagers
            CType(oManager, VTBase80.ITradePlanManager).UpdateSDKCollections()
        Next
    End Sub

    ''' <summary>The bytes oWrite writes (a plan part's binary form).</summary>
    Friend Function BinaryOf(ByVal oWrite As Action(Of IO.BinaryWriter)) As Byte()
        Using oStream As New IO.MemoryStream
            oWrite(New IO.BinaryWriter(oStream))
            Return oStream.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Compares two plan parts by their binary forms: 0 when they are the same, otherwise the
    ''' order of the first byte (or length) that differs.
    ''' </summary>
    Friend Function CompareBinary(ByVal oWrite1 As Action(Of IO.BinaryWriter), ByVal oWrite2 As Action(Of IO.BinaryWriter)) As Integer
        Dim anBytes1() As Byte = BinaryOf(oWrite1), anBytes2() As Byte = BinaryOf(oWrite2)
        For nByte As Integer = 0 To Math.Min(anBytes1.Length, anBytes2.Length) - 1
            If anBytes1(nByte) <> anBytes2(nByte) Then Return anBytes1(nByte).CompareTo(anBytes2(nByte))
        Next
        Return anBytes1.Length.CompareTo(anBytes2.Length)
    End Function

    ''' <summary>A plan part made again from its binary form (a deep copy).</summary>
    Friend Function CopyOf(Of T As New)(ByVal oWrite As Action(Of IO.BinaryWriter), ByVal oRead As Action(Of T, IO.BinaryReader)) As T
        Dim oCopy As New T
        Using oStream As New IO.MemoryStream(BinaryOf(oWrite))
            oRead(oCopy, New IO.BinaryReader(oStream))
        End Using
        Return oCopy
    End Function

    ''' <summary>
    ''' A control of a trade plan window, with its text, at (nLeft, nTop) and nWidth wide (lists
    ''' nHeight high).
    ''' </summary>
    Friend Function Place(Of T As Control)(ByVal oParent As Control, ByVal oControl As T, ByVal sText As String, ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, Optional ByVal nHeight As Integer = 24) As T
        oControl.Text = sText
        oControl.SetBounds(nLeft, nTop, nWidth, nHeight)
        oParent.Controls.Add(oControl)
        Return oControl
    End Function

    ''' <summary>A list of order actions or types shows them by their names.</summary>
    Friend Sub ShowOrderNames(ByVal cboOrders As ComboBox)
        cboOrders.FormattingEnabled = True
        AddHandler cboOrders.Format, Sub(oSender As Object, e As ListControlConvertEventArgs)
                                         If TypeOf e.ListItem Is IOrder.enuOrderAction Then e.Value = COrderUtils.OrderActionToString(CType(e.ListItem, IOrder.enuOrderAction))
                                         If TypeOf e.ListItem Is IOrder.enuOrderType Then e.Value = COrderUtils.OrderTypeToString(CType(e.ListItem, IOrder.enuOrderType))
                                     End Sub
    End Sub

    ''' <summary>
    ''' Fields one under the other from (nLeft, nTop), each after its label (nLabelWidth wide),
    ''' nWidth wide; an account list gets the names colAccounts, the first chosen.
    ''' </summary>
    Friend Sub PlaceFields(ByVal oParent As Control, ByVal asLabels() As String, ByVal aoFields() As Control, ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nLabelWidth As Integer, ByVal nWidth As Integer, ByVal cboAccount As ComboBox, ByVal colAccounts As IEnumerable(Of String))
        For nField As Integer = 0 To aoFields.Length - 1
            Place(oParent, New Label, asLabels(nField), nLeft, nTop + 4 + nField * 32, nLabelWidth)
            Place(oParent, aoFields(nField), "", nLeft + nLabelWidth + 5, nTop + nField * 32, nWidth)
        Next
        cboAccount.Items.AddRange(colAccounts.ToArray)
        If cboAccount.Items.Count > 0 Then cboAccount.SelectedIndex = 0
    End Sub

End Module
