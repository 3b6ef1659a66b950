#Region "Option Defines"
Option Strict Off
Option Explicit On
#End Region

Partial Public Class frmOptions
    Inherits VTBase80.frmBase

#Region "frmOptions - Variable Declaration"

#End Region

End Class
