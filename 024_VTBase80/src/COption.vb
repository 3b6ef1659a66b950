Imports System.IO

''' <summary>
''' One option contract: its symbol, underlying, right, strike, expiration and unit. Orders and
''' positions on options carry one and write it after their own fields in their binary form.
''' </summary>
Public Class COption
    Implements IOption

    Private msSymbol As String = ""
    Private msOldSymbol As String = ""
    Private msUnderlyingSymbol As String = ""
    Private mbCall As Boolean
    Private mfStrikePrice As Single
    Private mdExpirationDate As Date
    Private mnUnit As Integer = 100
    Private mbIsFromRealChain As Boolean
    Private mnType As enuOptionType

    Public Function Clone() As IOption Implements IOption.Clone
        Dim oClone As New COption
        oClone.CopyProperties(Me)
        Return oClone
    End Function

    Public Sub CopyProperties(ByVal oSource As IOption) Implements IOption.CopyProperties
        If oSource Is Nothing Then Exit Sub
        msSymbol = oSource.Symbol
        msOldSymbol = oSource.OldSymbol
        msUnderlyingSymbol = oSource.UnderlyingSymbol
        mbCall = oSource.Call
        mfStrikePrice = oSource.StrikePrice
        mdExpirationDate = oSource.ExpirationDate
        mnUnit = oSource.Unit
        mbIsFromRealChain = oSource.IsFromRealChain
        mnType = oSource.Type
    End Sub

    ''' <summary>
    ''' Writes the fields in the order FromBinary reads them.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IOption.ToBinary
        oWriter.Write(If(msSymbol, ""))
        oWriter.Write(If(msOldSymbol, ""))
        oWriter.Write(If(msUnderlyingSymbol, ""))
        oWriter.Write(mbCall)
        oWriter.Write(mfStrikePrice)
        oWriter.Write(mdExpirationDate.ToOADate())
        oWriter.Write(mnUnit)
        oWriter.Write(mbIsFromRealChain)
        oWriter.Write(CShort(mnType))
    End Sub

    Public Sub FromBinary(ByVal oReader As BinaryReader) Implements IOption.FromBinary
        msSymbol = oReader.ReadString()
        msOldSymbol = oReader.ReadString()
        msUnderlyingSymbol = oReader.ReadString()
        mbCall = oReader.ReadBoolean()
        mfStrikePrice = oReader.ReadSingle()
        mdExpirationDate = Date.FromOADate(oReader.ReadDouble())
        mnUnit = oReader.ReadInt32()
        mbIsFromRealChain = oReader.ReadBoolean()
        mnType = CType(oReader.ReadInt16(), enuOptionType)
    End Sub

    ''' <summary>
    ''' Contracts are ordered by symbol, then right, strike and expiration; 0 means the same
    ''' contract. Anything that is not an option comes first (-1).
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim oIn As IOption = TryCast(oObject, IOption)
        Dim nResult As Integer

        If oIn Is Nothing Then Return -1

        nResult = String.Compare(oIn.Symbol, msSymbol, StringComparison.OrdinalIgnoreCase)
        If nResult <> 0 Then Return nResult
        nResult = oIn.Call.CompareTo(mbCall)
        If nResult <> 0 Then Return nResult
        nResult = oIn.StrikePrice.CompareTo(mfStrikePrice)
        If nResult <> 0 Then Return nResult
        Return oIn.ExpirationDate.CompareTo(mdExpirationDate)
    End Function

    Public Property Symbol() As String Implements IOption.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal sValue As String)
            msSymbol = sValue
        End Set
    End Property

    Public Property OldSymbol() As String Implements IOption.OldSymbol
        Get
            Return msOldSymbol
        End Get
        Set(ByVal sValue As String)
            msOldSymbol = sValue
        End Set
    End Property

    Public Property UnderlyingSymbol() As String Implements IOption.UnderlyingSymbol
        Get
            Return msUnderlyingSymbol
        End Get
        Set(ByVal sValue As String)
            msUnderlyingSymbol = sValue
        End Set
    End Property

    Public Property [Call]() As Boolean Implements IOption.Call
        Get
            Return mbCall
        End Get
        Set(ByVal bValue As Boolean)
            mbCall = bValue
        End Set
    End Property

    Public Property StrikePrice() As Single Implements IOption.StrikePrice
        Get
            Return mfStrikePrice
        End Get
        Set(ByVal fValue As Single)
            mfStrikePrice = fValue
        End Set
    End Property

    Public Property ExpirationDate() As Date Implements IOption.ExpirationDate
        Get
            Return mdExpirationDate
        End Get
        Set(ByVal dValue As Date)
            mdExpirationDate = dValue
        End Set
    End Property

    Public Property Unit() As Integer Implements IOption.Unit
        Get
            Return mnUnit
        End Get
        Set(ByVal nValue As Integer)
            mnUnit = nValue
        End Set
    End Property

    Public Property IsFromRealChain() As Boolean Implements IOption.IsFromRealChain
        Get
            Return mbIsFromRealChain
        End Get
        Set(ByVal bValue As Boolean)
            mbIsFromRealChain = bValue
        End Set
    End Property

    Public Property Type() As enuOptionType Implements IOption.Type
        Get
            Return mnType
        End Get
        Set(ByVal nValue As enuOptionType)
            mnType = nValue
        End Set
    End Property

    Public ReadOnly Property IsRegular() As Boolean Implements IOption.IsRegular
        Get
            Return mnType = enuOptionType.enuRegular
        End Get
    End Property

    Public ReadOnly Property IsWeekly() As Boolean Implements IOption.IsWeekly
        Get
            Return mnType = enuOptionType.enuWeekly
        End Get
    End Property

    Public ReadOnly Property IsQuarterly() As Boolean Implements IOption.IsQuarterly
        Get
            Return mnType = enuOptionType.enuQuarterly
        End Get
    End Property

End Class
