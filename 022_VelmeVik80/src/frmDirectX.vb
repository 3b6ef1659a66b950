' Designer-generated part of a form exposed to COM under fixed class, interface and event
' identifiers; it builds its controls when constructed and frees its component container when
' disposed.
<ComClass("0CF12D13-4F3E-43AA-A3B2-33ED0824667B", "D34413A3-DCAA-4517-B530-98DB0D32C7C9", "090F8E2D-B3AA-4EB2-9916-08B682B6DBA7")>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmDirectX
    Inherits VTBase80.frmBase
    Implements VTBase80.IVTMDIMainUIPopup

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit dispose, and only if any were created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base form is still disposed if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

#End Region

End Class
