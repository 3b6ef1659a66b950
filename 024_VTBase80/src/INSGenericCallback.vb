' Lets an object be called back with one integer identifier.
Imports System.Runtime.InteropServices

<Guid("7E29FF1B-B885-4786-8C96-F90F00930F07")> _
Public Interface INSGenericCallback
    Sub MyCallback(ByVal nID As Integer)
End Interface
