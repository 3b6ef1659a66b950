' Holds one account's position in one underlying as a list of sub-positions. It is keyed by a GUID
' ID that is assigned on construction and that the sub-positions are stamped with when added.
' ToBinary and FromBinary write and read the keys, then the sub-position count, then each
' sub-position, and both must keep that exact order. Sub-positions are found by symbol without
' regard to case together with an exact symbol type. Values are quantity times last price times
' the price factor, plus the contract unit for options; long and short are summed apart as
' positive amounts.
Imports System.IO
Imports VTBase80

''' <summary>
''' The position in one underlying for one account: it groups the sub-positions (the
''' underlying itself and its options) and is keyed by its ID.
''' </summary>
Public Class CPositionManager
    Implements IPositionManager

    ''' <summary>
    ''' String keys start as empty strings, so the case-insensitive compares and the binary writer
    ''' never see Nothing from a new manager.
    ''' </summary>
    Private msID As String = ""
    Private msAccountName As String = ""
    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private mnSymbolType As enuSymbolType
    ''' <summary>
    ''' At most one sub-position per symbol and type is expected; FindPosition returns the first
    ''' match it meets.
    ''' </summary>
    Private mcolPositions As New List(Of IPosition)

    ''' <summary>
    ''' A new manager gets a new unique ID.
    ''' </summary>
    Public Sub New()
        ' Each construction draws a new GUID; FromBinary and CopyProperties overwrite it
        ' afterwards.
        msID = Guid.NewGuid().ToString()
    End Sub

    Private Function Clone() As IPositionManager Implements IPositionManager.Clone
        ' The constructor's fresh GUID is replaced by the source's ID, so the clone shares its
        ' source's ID.
        Dim oClone As IPositionManager = New CPositionManager
        oClone.CopyProperties(Me)
        Return oClone
    End Function

    ''' <summary>
    ''' Copies the keys and a copy of every sub-position.
    ''' </summary>
    Private Sub CopyProperties(ByVal oSource As IPositionManager) Implements IPositionManager.CopyProperties
        msID = oSource.ID
        msAccountName = oSource.AccountName
        msSymbol = oSource.Symbol
        msCountry = oSource.Country
        msExchange = oSource.Exchange
        mnSymbolType = oSource.SymbolType
        ' The list is cleared first so copying doesn't append to old entries, and it is refilled
        ' from each sub-position's Clone result rather than shared.
        mcolPositions.Clear()
        For Each oPosition As IPosition In oSource.Positions
            mcolPositions.Add(oPosition.Clone())
        Next
    End Sub

    ''' <summary>
    ''' Field order here is the stored format that FromBinary reads back in the same sequence;
    ''' adding a field means changing both methods.
    ''' </summary>
    Private Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IPositionManager.ToBinary
        CBinaryUtils.StringToBinary(msID, oWriter)
        CBinaryUtils.StringToBinary(msAccountName, oWriter)
        CBinaryUtils.StringToBinary(msSymbol, oWriter)
        CBinaryUtils.StringToBinary(msCountry, oWriter)
        CBinaryUtils.StringToBinary(msExchange, oWriter)
        ' The enum is stored as a 32-bit integer, matching ReadInt32 in FromBinary.
        oWriter.Write(CInt(mnSymbolType))
        ' The count comes before the sub-positions so the reader knows how many to read.
        oWriter.Write(mcolPositions.Count)
        For Each oPosition As IPosition In mcolPositions
            oPosition.ToBinary(oWriter)
        Next
    End Sub

    Private Sub FromBinary(ByVal oReader As BinaryReader) Implements IPositionManager.FromBinary
        Dim nCount As Integer
        Dim oPosition As IPosition

        ' Reads in exactly the order ToBinary wrote; any mismatch shifts every later field.
        msID = CBinaryUtils.StringFromBinary(oReader)
        msAccountName = CBinaryUtils.StringFromBinary(oReader)
        msSymbol = CBinaryUtils.StringFromBinary(oReader)
        msCountry = CBinaryUtils.StringFromBinary(oReader)
        msExchange = CBinaryUtils.StringFromBinary(oReader)
        mnSymbolType = CType(oReader.ReadInt32(), enuSymbolType)
        ' Cleared so a manager that is loaded again doesn't keep its earlier sub-positions.
        mcolPositions.Clear()
        nCount = oReader.ReadInt32()
        ' A count of 0 runs no pass, so the manager comes back with no sub-positions.
        For nIndex As Integer = 1 To nCount
            ' Added straight to the list, not through AddPosition, so each ManagerID stays as the
            ' sub-position's own data gave it.
            oPosition = New CPosition
            oPosition.FromBinary(oReader)
            mcolPositions.Add(oPosition)
        Next
    End Sub

    Private Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim oIn As IPositionManager = TryCast(oObject, IPositionManager)
        ' Any object that isn't a position manager, Nothing included, compares as -1.
        If oIn Is Nothing Then Return -1
        ' The other manager's ID is compared against this one's, ignoring case.
        Return String.Compare(oIn.ID, msID, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub ClearPositions() Implements IPositionManager.ClearPositions
        mcolPositions.Clear()
    End Sub

    ''' <summary>
    ''' The manager holds one sub-position of a symbol and type, so a position given as a new
    ''' object (a broker's update of it) removes the one held.
    ''' </summary>
    Private Sub RemovePosition(ByVal oPosition As IPosition) Implements IPositionManager.RemovePosition
        ' First tries the same object; if it isn't held, the held sub-position with the same
        ' symbol and type is removed. If none matches, nothing changes.
        If Not mcolPositions.Remove(oPosition) Then mcolPositions.Remove(FindPosition(oPosition.Symbol, oPosition.SymbolType))
    End Sub

    Private Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IPositionManager.ContainsPosition
        Return FindPosition(sSymbol, nSymbolType) IsNot Nothing
    End Function

    Private Function FindPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition
        For Each oPosition As IPosition In mcolPositions
            If StrComp(oPosition.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso oPosition.SymbolType = nSymbolType Then Return oPosition
        Next
        Return Nothing
    End Function

    Private Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition) Implements IPositionManager.PositionsByType
        ' A new list each call, empty when no sub-position has that type.
        Return mcolPositions.FindAll(Function(oPosition) oPosition.SymbolType = nSymbolType)
    End Function

    ''' <summary>
    ''' The sub-position takes this manager's ID.
    ''' </summary>
    Private Sub AddPosition(ByVal oPosition As IPosition) Implements IPositionManager.AddPosition
        ' Stamped before adding, so the sub-position points back to this manager's current ID.
        oPosition.ManagerID = msID
        mcolPositions.Add(oPosition)
    End Sub

    ''' <summary>
    ''' Sub-positions with shares or contracts held.
    ''' </summary>
    Private Function NumActive() As Integer Implements IPositionManager.NumActive
        ' Whether a sub-position counts as active is decided by CBrokerUtils.IsSubPositionActive.
        Return mcolPositions.FindAll(Function(oPosition) CBrokerUtils.IsSubPositionActive(oPosition)).Count
    End Function

    ''' <summary>
    ''' Sub-positions with a buy or sell still working.
    ''' </summary>
    Private Function NumPending() As Integer Implements IPositionManager.NumPending
        ' Counts a sub-position once, even when it has both pending buys and pending sells.
        Return mcolPositions.FindAll(Function(oPosition) oPosition.PendingBuyQuantity <> 0 OrElse oPosition.PendingSellQuantity <> 0).Count
    End Function

    Private Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double Implements IPositionManager.AllPositionsValue
        ' Both parts are positive, so the total is a gross value: long 1000 plus short 400 gives
        ' 1400, not 600.
        Return LongPositionsValue(oOTUtility, oDataManager) + ShortPositionsValue(oOTUtility, oDataManager)
    End Function

    ''' <summary>
    ''' The value at the last price of the sub-positions held long.
    ''' </summary>
    Private Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double Implements IPositionManager.LongPositionsValue
        Dim dValue As Double
        For Each oPosition As IPosition In mcolPositions
            ' A zero quantity is neither long nor short and adds nothing here or in
            ' ShortPositionsValue.
            If oPosition.AggregateQuantity > 0 Then dValue += PositionValue(oPosition)
        Next
        Return dValue
    End Function

    ''' <summary>
    ''' The value at the last price of the sub-positions held short, as a positive amount.
    ''' </summary>
    Private Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double Implements IPositionManager.ShortPositionsValue
        Dim dValue As Double
        For Each oPosition As IPosition In mcolPositions
            If oPosition.AggregateQuantity < 0 Then dValue += PositionValue(oPosition)
        Next
        Return dValue
    End Function

    ''' <summary>
    ''' Quantity times last price times the price factor (1 when none is set), times the
    ''' contract unit for options.
    ''' </summary>
    Private Shared Function PositionValue(ByVal oPosition As IPosition) As Double
        Dim dFactor As Double = oPosition.PriceFactor
        ' A price factor of 0 is taken as 1 so the value doesn't collapse to zero.
        If dFactor = 0 Then dFactor = 1
        ' Example: short 3 contracts at 2.5 with no price factor and a unit of 100 gives 3 × 2.5 ×
        ' 1 × 100 = 750.
        If oPosition.OptionContract IsNot Nothing AndAlso oPosition.OptionContract.Unit > 0 Then dFactor *= oPosition.OptionContract.Unit
        ' The absolute quantity makes short values positive too.
        Return Math.Abs(oPosition.AggregateQuantity) * oPosition.LastPrice * dFactor
    End Function

    ''' <summary>
    ''' One entry per sub-position; the arrays are replaced. Returns the count.
    ''' </summary>
    Private Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionManager.GetSymbols
        Dim nCount As Integer = mcolPositions.Count

        ' With no sub-positions the arrays passed in are left as they were.
        If nCount = 0 Then Return 0
        ' ReDim without Preserve replaces the caller's arrays, sized to the sub-position count.
        ReDim asSymbols(nCount - 1)
        ReDim anSymbolTypes(nCount - 1)
        For nIndex As Integer = 0 To nCount - 1
            asSymbols(nIndex) = mcolPositions(nIndex).Symbol
            anSymbolTypes(nIndex) = mcolPositions(nIndex).SymbolType
        Next
        Return nCount
    End Function

    Private Property ID() As String Implements IPositionManager.ID
        Get
            Return msID
        End Get
        Set(ByVal sValue As String)
            ' Changing the ID doesn't restamp sub-positions already held; only those added later
            ' get the new value.
            msID = sValue
        End Set
    End Property

    Private Property AccountName() As String Implements IPositionManager.AccountName
        Get
            Return msAccountName
        End Get
        Set(ByVal sValue As String)
            msAccountName = sValue
        End Set
    End Property

    Private Property Symbol() As String Implements IPositionManager.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal sValue As String)
            msSymbol = sValue
        End Set
    End Property

    Private Property Country() As String Implements IPositionManager.Country
        Get
            Return msCountry
        End Get
        Set(ByVal sValue As String)
            msCountry = sValue
        End Set
    End Property

    Private Property Exchange() As String Implements IPositionManager.Exchange
        Get
            Return msExchange
        End Get
        Set(ByVal sValue As String)
            msExchange = sValue
        End Set
    End Property

    Private Property SymbolType() As enuSymbolType Implements IPositionManager.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal nValue As enuSymbolType)
            mnSymbolType = nValue
        End Set
    End Property

    ''' <summary>
    ''' Get returns Nothing for an unknown sub-position; Set replaces a known one or adds it.
    ''' </summary>
    Private Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition Implements IPositionManager.Position
        Get
            Return FindPosition(sSymbol, nSymbolType)
        End Get
        Set(ByVal oValue As IPosition)
            ' The old one is removed and the new one is appended through AddPosition, so a
            ' replaced sub-position moves to the end of the list. Setting Nothing only removes.
            Dim oOld As IPosition = FindPosition(sSymbol, nSymbolType)
            If oOld IsNot Nothing Then mcolPositions.Remove(oOld)
            If oValue IsNot Nothing Then AddPosition(oValue)
        End Set
    End Property

    Private ReadOnly Property Positions() As List(Of IPosition) Implements IPositionManager.Positions
        Get
            ' A copy of the list, so callers can't add or remove sub-positions through it.
            Return New List(Of IPosition)(mcolPositions)
        End Get
    End Property

    Private ReadOnly Property NumPositions() As Integer Implements IPositionManager.NumPositions
        Get
            ' All sub-positions, whatever their type or quantity.
            Return mcolPositions.Count
        End Get
    End Property

    Private ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer Implements IPositionManager.NumPositionsByType
        Get
            ' Built from PositionsByType, so it's 0 when no sub-position has that type.
            Return PositionsByType(nSymbolType).Count
        End Get
    End Property

End Class
