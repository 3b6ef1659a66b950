''' <summary>
''' Holds the system time zone setting and hands out INSTimeZone objects by enuNSTimeZone id,
''' converts dates between two ids or to and from UTC, and gives each zone's display name.
''' </summary>
<System.Runtime.InteropServices.Guid("71B75BC1-7ABC-4880-A009-69462FDE26B6")> _
Public Interface INSTimeZoneMgr

    Property SystemTimeZone() As enuNSTimeZone

    ''' <summary>
    ''' Because TimeZone is the Default property, it can be read with index syntax on the manager
    ''' itself, as in oMgr(nTZId).
    ''' </summary>
    Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone
    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date

    Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String

End Interface
