Option Strict Off
Option Explicit On
Partial Public Class mdiMain
	Inherits VelmeVik80.frmDirectX
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
End Class
