' Builds and parses one protocol message, held as a map from field number to a boxed value.
' Callers fill fields with the Set methods and call ToBytes, or pass a receive buffer to
' FromBytes, which returns Nothing until the whole message has arrived, then read fields with the
' Get methods. WriteValue picks each field's kind from the runtime type of the stored value, and
' FromBytes stores values back with the same runtime types. Length is set by both ToBytes and
' FromBytes.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

''' <summary>
''' A message of the data service's protocol: a type (modCommDataFeed.enuDataCommand) and
''' numbered fields of typed values. On the wire (little-endian): the message's byte count (Int32,
''' itself included), the type (Byte), the field count (UInt16), then each field as its number
''' (Byte), its kind (Byte) and its value. Texts are UTF-8 with an Int32 byte count, arrays an
''' Int32 element count then the elements, dates their Int64 ticks.
''' </summary>
Public Class CBinaryData

    ''' <summary>
    ''' These numbers are the kind bytes on the wire, matched again by FromBytes's Select;
    ''' renumbering one breaks messages exchanged with the other side.
    ''' </summary>
    Private Enum enuKind As Byte
        kByte = 1
        kShort = 2
        kInt = 3
        kSingle = 4
        kDate = 5
        kString = 6
        kByteArray = 7
        kStringArray = 8
        kDateArray = 9
        kSingleArray = 10
        kShortArray = 11
    End Enum

    Private mnType As Byte
    ''' <summary>
    ''' Sorted by field number, so ToBytes writes fields in ascending order; setting a field again
    ''' replaces its value rather than adding a second entry.
    ''' </summary>
    Private ReadOnly mcolFields As New SortedDictionary(Of Byte, Object)
    ''' <summary>
    ''' Stays zero until ToBytes or FromBytes sets it.
    ''' </summary>
    Private mnLength As Integer

    Public Property Type() As Byte
        Get
            Return mnType
        End Get
        Set(ByVal Value As Byte)
            mnType = Value
        End Set
    End Property

    ''' <summary>The byte count of the message as it was read (or as ToBytes writes it).</summary>
    Public ReadOnly Property Length() As Integer
        Get
            Return mnLength
        End Get
    End Property

    Public Sub SetByte(ByVal nField As Byte, ByVal nValue As Byte)
        mcolFields(nField) = nValue
    End Sub

    Public Sub SetShort(ByVal nField As Byte, ByVal nValue As Short)
        mcolFields(nField) = nValue
    End Sub

    Public Sub SetInt(ByVal nField As Byte, ByVal nValue As Integer)
        mcolFields(nField) = nValue
    End Sub

    Public Sub SetDate(ByVal nField As Byte, ByVal dValue As Date)
        mcolFields(nField) = dValue
    End Sub

    Public Sub SetString(ByVal nField As Byte, ByVal sValue As String)
        ' Nothing is kept as an empty string so that WriteValue finds a String.
        mcolFields(nField) = If(sValue, "")
    End Sub

    Public Sub SetByteArray(ByVal nField As Byte, ByVal abValue() As Byte)
        ' The caller's array is stored by reference, so changes made to it before ToBytes show up
        ' in the bytes written.
        mcolFields(nField) = abValue
    End Sub

    Public Sub SetStringArray(ByVal nField As Byte, ByVal asValue() As String)
        mcolFields(nField) = asValue
    End Sub

    Public Sub SetDateArray(ByVal nField As Byte, ByVal adValue() As Date)
        mcolFields(nField) = adValue
    End Sub

    Private Function GetField(ByVal nField As Byte) As Object
        Dim oValue As Object = Nothing
        If Not mcolFields.TryGetValue(nField, oValue) Then
            ' A missing field is a data error naming both the field and the message type; FindDate
            ' tests for a date without throwing.
            Throw New CNSException(enuNSError.enuBadData, String.Format("Field {0} missing from message {1}.", nField, mnType))
        End If
        Return oValue
    End Function

    Public Function GetByte(ByVal nField As Byte) As Byte
        ' With Option Strict Off, CByte converts any boxed number: a Short 5 gives 5, while a
        ' Short 300 raises an OverflowException.
        Return CByte(GetField(nField))
    End Function

    Public Function GetShort(ByVal nField As Byte) As Short
        Return CShort(GetField(nField))
    End Function

    Public Function GetInt(ByVal nField As Byte) As Integer
        Return CInt(GetField(nField))
    End Function

    Public Function GetSingle(ByVal nField As Byte) As Single
        Return CSng(GetField(nField))
    End Function

    Public Function GetDate(ByVal nField As Byte) As Date
        Return CDate(GetField(nField))
    End Function

    ''' <summary>True when the message has a date in the field.</summary>
    Public Function FindDate(ByVal nField As Byte) As Boolean
        Dim oValue As Object = Nothing
        ' Unlike GetDate, this gives False instead of throwing, both when the field is absent and
        ' when it holds another kind.
        Return mcolFields.TryGetValue(nField, oValue) AndAlso TypeOf oValue Is Date
    End Function

    Public Function GetString(ByVal nField As Byte) As String
        Return CStr(GetField(nField))
    End Function

    Public Function GetByteArray(ByVal nField As Byte) As Byte()
        ' The stored array must be exactly this array type; a String() field read here raises an
        ' InvalidCastException.
        Return CType(GetField(nField), Byte())
    End Function

    Public Function GetStringArray(ByVal nField As Byte) As String()
        Return CType(GetField(nField), String())
    End Function

    Public Function GetDateArray(ByVal nField As Byte) As Date()
        Return CType(GetField(nField), Date())
    End Function

    Public Function GetSingleArray(ByVal nField As Byte) As Single()
        Return CType(GetField(nField), Single())
    End Function

    Public Function GetShortArray(ByVal nField As Byte) As Short()
        Return CType(GetField(nField), Short())
    End Function

    ''' <summary>The message as it goes on the wire.</summary>
    Friend Function ToBytes() As Byte()
        Dim oStream As New MemoryStream
        Dim oWriter As New BinaryWriter(oStream)
        ' Placeholder for the byte count, which is only known once every field is written; it is
        ' overwritten further down.
        oWriter.Write(0)
        oWriter.Write(mnType)
        ' Keys are Bytes, so there are at most 256 fields, well within UInt16.
        oWriter.Write(CUShort(mcolFields.Count))
        For Each oField As KeyValuePair(Of Byte, Object) In mcolFields
            oWriter.Write(oField.Key)
            WriteValue(oWriter, oField.Value)
        Next
        oWriter.Flush()
        Dim abData() As Byte = oStream.ToArray()
        ' The total covers the four count bytes themselves: a message with no fields is 4 + 1 + 2
        ' = 7 bytes.
        BitConverter.GetBytes(abData.Length).CopyTo(abData, 0)
        mnLength = abData.Length
        Return abData
    End Function

    Private Shared Sub WriteValue(ByVal oWriter As BinaryWriter, ByVal oValue As Object)
        ' Cases are tested in order and the first TypeOf match decides the kind.
        Select Case True
            Case TypeOf oValue Is Byte
                oWriter.Write(enuKind.kByte) : oWriter.Write(CByte(oValue))
            Case TypeOf oValue Is Short
                oWriter.Write(enuKind.kShort) : oWriter.Write(CShort(oValue))
            Case TypeOf oValue Is Integer
                oWriter.Write(enuKind.kInt) : oWriter.Write(CInt(oValue))
            Case TypeOf oValue Is Single
                oWriter.Write(enuKind.kSingle) : oWriter.Write(CSng(oValue))
            Case TypeOf oValue Is Date
                ' Only the ticks are sent; FromBytes rebuilds the date with an unspecified Kind.
                oWriter.Write(enuKind.kDate) : oWriter.Write(CDate(oValue).Ticks)
            Case TypeOf oValue Is String
                oWriter.Write(enuKind.kString) : WriteText(oWriter, CStr(oValue))
            Case TypeOf oValue Is Byte()
                Dim ab() As Byte = CType(oValue, Byte())
                ' For a byte array the element count is also its byte count.
                oWriter.Write(enuKind.kByteArray) : oWriter.Write(ab.Length) : oWriter.Write(ab)
            Case TypeOf oValue Is String()
                Dim a() As String = CType(oValue, String())
                oWriter.Write(enuKind.kStringArray) : oWriter.Write(a.Length)
                For Each s As String In a : WriteText(oWriter, s) : Next
            Case TypeOf oValue Is Date()
                Dim a() As Date = CType(oValue, Date())
                oWriter.Write(enuKind.kDateArray) : oWriter.Write(a.Length)
                For Each d As Date In a : oWriter.Write(d.Ticks) : Next
            Case TypeOf oValue Is Single()
                Dim a() As Single = CType(oValue, Single())
                oWriter.Write(enuKind.kSingleArray) : oWriter.Write(a.Length)
                For Each f As Single In a : oWriter.Write(f) : Next
            Case TypeOf oValue Is Short()
                Dim a() As Short = CType(oValue, Short())
                oWriter.Write(enuKind.kShortArray) : oWriter.Write(a.Length)
                For Each n As Short In a : oWriter.Write(n) : Next
            Case Else
                Throw New ArgumentException("Unsupported field value: " & oValue.GetType().Name)
        End Select
    End Sub

    Private Shared Sub WriteText(ByVal oWriter As BinaryWriter, ByVal sText As String)
        ' The prefix counts UTF-8 bytes, not characters: "é" is one character but two bytes.
        Dim ab() As Byte = Encoding.UTF8.GetBytes(If(sText, ""))
        oWriter.Write(ab.Length)
        oWriter.Write(ab)
    End Sub

    Private Shared Function ReadText(ByVal oReader As BinaryReader) As String
        ' Reads the Int32 byte count, then that many bytes, and decodes them as UTF-8.
        Return Encoding.UTF8.GetString(oReader.ReadBytes(oReader.ReadInt32()))
    End Function

    ''' <summary>
    ''' The message at the start of abBuffer (nAvailable bytes); Nothing while it is incomplete.
    ''' </summary>
    Friend Shared Function FromBytes(ByVal abBuffer() As Byte, ByVal nAvailable As Integer) As CBinaryData
        ' Four bytes are needed before the length prefix can be read; Nothing tells the caller to
        ' wait for more data.
        If nAvailable < 4 Then Return Nothing
        Dim nLength As Integer = BitConverter.ToInt32(abBuffer, 0)
        ' Seven bytes is the smallest valid message (length, type and field count). A smaller
        ' prefix means corrupt data rather than an incomplete message, so it throws instead of
        ' waiting.
        If nLength < 7 Then Throw New CNSException(enuNSError.enuBadData, "Invalid message from the server.")
        ' The buffer may hold further messages after this one; only the first nLength bytes are
        ' read, and the caller can use Length to skip past them.
        If nAvailable < nLength Then Return Nothing

        ' The stream starts after the length prefix and ends at the declared message end. Reading
        ' past the end raises an EndOfStreamException instead of running into the next message.
        Dim oReader As New BinaryReader(New MemoryStream(abBuffer, 4, nLength - 4))
        Dim oData As New CBinaryData
        oData.mnLength = nLength
        oData.mnType = oReader.ReadByte()
        Dim nFields As Integer = oReader.ReadUInt16()
        ' A field count of zero gives a message with only a type.
        For i As Integer = 1 To nFields
            Dim nField As Byte = oReader.ReadByte()
            Dim nKind As enuKind = CType(oReader.ReadByte(), enuKind)
            Dim oValue As Object
            Select Case nKind
                Case enuKind.kByte : oValue = oReader.ReadByte()
                Case enuKind.kShort : oValue = oReader.ReadInt16()
                Case enuKind.kInt : oValue = oReader.ReadInt32()
                Case enuKind.kSingle : oValue = oReader.ReadSingle()
                Case enuKind.kDate : oValue = New Date(oReader.ReadInt64())
                Case enuKind.kString : oValue = ReadText(oReader)
                Case enuKind.kByteArray : oValue = oReader.ReadBytes(oReader.ReadInt32())
                Case enuKind.kStringArray
                    ' Dim a(n - 1) makes n elements, so a count of 0 gives a(-1), which is an
                    ' empty array.
                    Dim a(oReader.ReadInt32() - 1) As String
                    For j As Integer = 0 To a.Length - 1 : a(j) = ReadText(oReader) : Next
                    oValue = a
                Case enuKind.kDateArray
                    Dim a(oReader.ReadInt32() - 1) As Date
                    For j As Integer = 0 To a.Length - 1 : a(j) = New Date(oReader.ReadInt64()) : Next
                    oValue = a
                Case enuKind.kSingleArray
                    Dim a(oReader.ReadInt32() - 1) As Single
                    For j As Integer = 0 To a.Length - 1 : a(j) = oReader.ReadSingle() : Next
                    oValue = a
                Case enuKind.kShortArray
                    Dim a(oReader.ReadInt32() - 1) As Short
                    For j As Integer = 0 To a.Length - 1 : a(j) = oReader.ReadInt16() : Next
                    oValue = a
                Case Else
                    Throw New CNSException(enuNSError.enuBadData, "Invalid field kind from the server.")
            End Select
            ' A repeated field number overwrites the earlier value, so the last occurrence wins.
            oData.mcolFields(nField) = oValue
        Next
        Return oData
    End Function

End Class
