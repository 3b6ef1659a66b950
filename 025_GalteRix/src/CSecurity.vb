' Holds eight module licence flags, each filled once per Initialize call. For each module,
' Initialize makes a fresh 128-byte random key and wraps it in a new descriptor. It then raises
' that module's event so a handler can authorize the descriptor, and stores what the descriptor
' reports. The flag getters return only those stored results, so they read False until Initialize
' has run. LocalFreeSpace is separate and reports space on the drive that holds the program's
' folder.
Option Strict Off
Option Explicit On

''' <summary>
''' The licence checks of the data library: the options, GroupTrader and futures modules. Each
''' check raises its Authorize event with a random challenge; the program's licence handling
''' answers through the CSecurityDescriptor, which stays unauthorized unless the licence grants it.
''' </summary>
Public Class CSecurity

    ''' <summary>
    ''' All flags start False, the Boolean default, and change only in Initialize.
    ''' </summary>
    Private mbOTXpress As Boolean
    Private mbAuthorizedOptionsModule As Boolean
    Private mbAuthorizedOptionsModule2 As Boolean
    Private mbAuthorizedGroupTrader As Boolean
    Private mbAuthorizedGroupTrader3 As Boolean
    Private mbAuthorizedFuturesModule As Boolean
    Private mbAuthorizedFuturesFullModule As Boolean
    Private mbAuthorizedFuturesHistoryModule As Boolean

    ''' <summary>
    ''' abKey is passed ByRef, so a handler may replace the array; the descriptor is built from the
    ''' array before the event is raised, and the flag is taken only from oDescriptor.Authorized().
    ''' </summary>
    Public Event AuthorizeXPress(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeOptionsModule(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeOptionsModule2(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeGroupTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeGroupTrader3(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeFutures(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeFuturesFull(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeFuturesHistory(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)

    ''' <summary>Asks the licence handling for every module, each with a new random key.</summary>
    Friend Sub Initialize()
        Dim abKey() As Byte
        Dim oDescriptor As VTUtility80.CSecurityDescriptor

        ' Each module gets its own key and its own descriptor, so authorizing one descriptor
        ' cannot carry over to the next module's check. With no handler attached, the event does
        ' nothing and the flag takes whatever the fresh descriptor reports.
        abKey = NewKey() : oDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeXPress(abKey, oDescriptor) : mbOTXpress = oDescriptor.Authorized()
        abKey = NewKey() : oDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeOptionsModule(abKey, oDescriptor) : mbAuthorizedOptionsModule = oDescriptor.Authorized()
        abKey = NewKey() : oDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeOptionsModule2(abKey, oDescriptor) : mbAuthorizedOptionsModule2 = oDescriptor.Authorized()
        abKey = NewKey() : oDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeGroupTrader(abKey, oDescriptor) : mbAuthorizedGroupTrader = oDescriptor.Authorized()
        abKey = NewKey() : oDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeGroupTrader3(abKey, oDescriptor) : mbAuthorizedGroupTrader3 = oDescriptor.Authorized()
        abKey = NewKey() : oDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeFutures(abKey, oDescriptor) : mbAuthorizedFuturesModule = oDescriptor.Authorized()
        abKey = NewKey() : oDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeFuturesFull(abKey, oDescriptor) : mbAuthorizedFuturesFullModule = oDescriptor.Authorized()
        abKey = NewKey() : oDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeFuturesHistory(abKey, oDescriptor) : mbAuthorizedFuturesHistoryModule = oDescriptor.Authorized()
    End Sub

    ''' <summary>
    ''' Fills a 128-slot array (indices 0 to 127) from the cryptographic random generator, which is
    ''' disposed after each key.
    ''' </summary>
    Private Shared Function NewKey() As Byte()
        Dim abKey(127) As Byte
        Using oRandom As New Security.Cryptography.RNGCryptoServiceProvider
            oRandom.GetBytes(abKey)
        End Using
        Return abKey
    End Function

    ''' <summary>
    ''' Returns the result of the latest Initialize; calling Initialize again asks every handler
    ''' anew and overwrites all eight flags.
    ''' </summary>
    Friend Function OTXpress() As Boolean
        Return mbOTXpress
    End Function

    Friend Function AuthorizedOptionsModule() As Boolean
        Return mbAuthorizedOptionsModule
    End Function

    Friend Function AuthorizedOptionsModule2() As Boolean
        Return mbAuthorizedOptionsModule2
    End Function

    Friend Function AuthorizedGroupTrader() As Boolean
        Return mbAuthorizedGroupTrader
    End Function

    Friend Function AuthorizedGroupTrader3() As Boolean
        Return mbAuthorizedGroupTrader3
    End Function

    Friend Function AuthorizedFuturesModule() As Boolean
        Return mbAuthorizedFuturesModule
    End Function

    Friend Function AuthorizedFuturesFullModule() As Boolean
        Return mbAuthorizedFuturesFullModule
    End Function

    Friend Function AuthorizedFuturesHistoryModule() As Boolean
        Return mbAuthorizedFuturesHistoryModule
    End Function

    ''' <summary>The free bytes of the disk the program is on (what a data install may use).</summary>
    Friend Function LocalFreeSpace() As Long
        ' GetFullPath resolves AppPath first, so a relative path still yields a drive root such as
        ' C:\; DriveInfo then reports the bytes available to the current user, which under disk
        ' quotas can be less than the total free space.
        Return New IO.DriveInfo(IO.Path.GetPathRoot(IO.Path.GetFullPath(AppPath))).AvailableFreeSpace
    End Function

End Class
