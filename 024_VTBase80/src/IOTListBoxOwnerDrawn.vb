' Declares a list box whose rows are added through Add overloads, ranging from a row kind alone up
' to two strings with a font or a font style, size and color.
Option Explicit On

Imports System
Imports System.Runtime.InteropServices

<Guid("1B03509E-9E15-4BC4-9BB8-B76B7BEA17DE")> _
Public Interface IOTListBoxOwnerDrawn

    ''' <summary>
    ''' The nested enum has its own Guid attribute, and its four values run 0 to 3.
    ''' </summary>
    <Guid("7DED890E-8AEC-47AC-BA67-975D396E5C8A")> _
    Enum enuOwnerDrawn
        enuText = 0
        enuLine = 1
        enuEmpty = 2
        enuEmptyHalf = 3
    End Enum

    Sub Clear()
    Sub BeginUpdate()
    Sub EndUpdate()
    ''' <summary>
    ''' The overloads differ by parameter types and count, so the compiler picks the overload from
    ''' the arguments given.
    ''' </summary>
    Sub Add(ByVal nType As enuOwnerDrawn)
    Sub Add(ByVal sText As String)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal oColor As System.Drawing.Color)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal fFontSize As Single, ByVal oColor As System.Drawing.Color)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal oFont As System.Drawing.Font, ByVal oColor As System.Drawing.Color)
End Interface
