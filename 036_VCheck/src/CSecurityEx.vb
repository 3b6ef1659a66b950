''' <summary>
''' The security object that modGlobals.goSecurity holds for this helper. Nothing here reads it:
''' it grants nothing by itself (the program's licence checks are CSecurity's).
''' </summary>
Public Class CSecurityEx
End Class
