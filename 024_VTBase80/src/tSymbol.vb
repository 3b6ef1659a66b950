' Describes one market symbol with its listing and classification, laid out for interop.
Imports System.Runtime.InteropServices

<Serializable()> <Global.System.Runtime.InteropServices.Guid("7E3449D6-8BB3-4F33-9672-1CA7605CE16B")> Public Structure tSymbol
    ''' <summary>
    ''' Each string field marshals as a BSTR when passed to unmanaged code, while nSymbolType goes
    ''' as its integer enum value.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sIndex As String
End Structure
