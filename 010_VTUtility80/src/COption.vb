' Holds one option contract's symbols, side, strike, expiration, contract size, source and kind,
' exposed through IOption. Clone makes a new instance and fills it with CopyProperties, which
' reads every value through IOption, so any IOption can be the source. ToBinary and FromBinary
' keep the same values as a fixed sequence of fields, and CompareTo sorts contracts into chain
' order.
Imports System.IO
Imports VTBase80

''' <summary>
''' An option contract: underlying, call or put, strike, expiration and contract size.
''' </summary>
Public Class COption
	Implements IOption

	Private msSymbol As String = ""
	''' <summary>
	''' The strings start empty rather than Nothing, so a new instance can be written by ToBinary at
	''' once.
	''' </summary>
	Private msOldSymbol As String = ""
	Private msUnderlyingSymbol As String = ""
	Private mbCall As Boolean
	Private mfStrikePrice As Single
	Private mdExpirationDate As Date
	Private mnUnit As Integer
	Private mbIsFromRealChain As Boolean
	Private mnType As enuOptionType

	Public Function Clone() As IOption Implements IOption.Clone
		Dim oCopy As New COption
		' The copy shares nothing mutable with the original, since every field is a string, a
		' value type or a Date.
		oCopy.CopyProperties(Me)
		Return oCopy
	End Function

	Public Sub CopyProperties(ByVal oSource As IOption) Implements IOption.CopyProperties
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

	Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IOption.ToBinary
		' The write order is the file format: FromBinary reads the same nine values in the same
		' order, so adding or moving a field means changing both methods.
		oWriter.Write(msSymbol)
		oWriter.Write(msOldSymbol)
		oWriter.Write(msUnderlyingSymbol)
		oWriter.Write(mbCall)
		oWriter.Write(mfStrikePrice)
		' Date.ToBinary packs ticks and Kind into one Int64, which Date.FromBinary restores; the
		' enum is written as its Int32 value.
		oWriter.Write(mdExpirationDate.ToBinary)
		oWriter.Write(mnUnit)
		oWriter.Write(mbIsFromRealChain)
		oWriter.Write(CInt(mnType))
	End Sub

	Public Sub FromBinary(ByVal oReader As BinaryReader) Implements IOption.FromBinary
		msSymbol = oReader.ReadString
		msOldSymbol = oReader.ReadString
		msUnderlyingSymbol = oReader.ReadString
		mbCall = oReader.ReadBoolean
		mfStrikePrice = oReader.ReadSingle
		mdExpirationDate = Date.FromBinary(oReader.ReadInt64)
		mnUnit = oReader.ReadInt32
		mbIsFromRealChain = oReader.ReadBoolean
		' An Int32 with no matching enuOptionType member is still cast and kept, and then
		' IsRegular, IsWeekly and IsQuarterly all read False.
		mnType = CType(oReader.ReadInt32, enuOptionType)
	End Sub

	''' <summary>
	''' Orders by underlying, expiration, strike, then puts before calls.
	''' </summary>
	Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
		' obj must be an IOption; any other type makes CType throw InvalidCastException.
		Dim oOther As IOption = CType(obj, IOption)
		' Underlyings compare ordinally and ignore case, so "ibm" and "IBM" tie and the comparison
		' falls through to expiration.
		Dim nResult As Integer = String.Compare(msUnderlyingSymbol, oOther.UnderlyingSymbol, StringComparison.OrdinalIgnoreCase)
		If nResult = 0 Then nResult = mdExpirationDate.CompareTo(oOther.ExpirationDate)
		If nResult = 0 Then nResult = mfStrikePrice.CompareTo(oOther.StrikePrice)
		' Boolean.CompareTo puts False before True, so a put (Call = False) sorts ahead of a call
		' at the same strike. Symbol and OldSymbol take no part, so two contracts that differ only
		' in symbol compare as 0.
		If nResult = 0 Then nResult = mbCall.CompareTo(oOther.Call)
		Return nResult
	End Function

	Public Property Symbol() As String Implements IOption.Symbol
		Get
			Return msSymbol
		End Get
		Set(ByVal Value As String)
			msSymbol = Value
		End Set
	End Property

	Public Property OldSymbol() As String Implements IOption.OldSymbol
		Get
			Return msOldSymbol
		End Get
		Set(ByVal Value As String)
			msOldSymbol = Value
		End Set
	End Property

	Public Property UnderlyingSymbol() As String Implements IOption.UnderlyingSymbol
		Get
			Return msUnderlyingSymbol
		End Get
		Set(ByVal Value As String)
			msUnderlyingSymbol = Value
		End Set
	End Property

	Public Property [Call]() As Boolean Implements IOption.Call
		Get
			Return mbCall
		End Get
		Set(ByVal Value As Boolean)
			mbCall = Value
		End Set
	End Property

	Public Property StrikePrice() As Single Implements IOption.StrikePrice
		Get
			Return mfStrikePrice
		End Get
		Set(ByVal Value As Single)
			mfStrikePrice = Value
		End Set
	End Property

	Public Property ExpirationDate() As Date Implements IOption.ExpirationDate
		Get
			Return mdExpirationDate
		End Get
		Set(ByVal Value As Date)
			mdExpirationDate = Value
		End Set
	End Property

	Public Property Unit() As Integer Implements IOption.Unit
		Get
			Return mnUnit
		End Get
		Set(ByVal Value As Integer)
			mnUnit = Value
		End Set
	End Property

	Public Property IsFromRealChain() As Boolean Implements IOption.IsFromRealChain
		Get
			Return mbIsFromRealChain
		End Get
		Set(ByVal Value As Boolean)
			mbIsFromRealChain = Value
		End Set
	End Property

	Public Property Type() As enuOptionType Implements IOption.Type
		Get
			Return mnType
		End Get
		Set(ByVal Value As enuOptionType)
			mnType = Value
		End Set
	End Property

	Public ReadOnly Property IsRegular() As Boolean Implements IOption.IsRegular
		Get
			' Each of these three reads Type alone, so at most one of them is True for any value.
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
