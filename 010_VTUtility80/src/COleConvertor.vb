' Converts fonts both ways between System.Drawing.Font and the stdole OLE font interfaces, and
' turns a cursor into an OLE picture. The two readers build a Font in points from the OLE name,
' size, style flags and charset, with Style folding the four flags into one FontStyle.
' IFontFromFont goes the other way by copying a Font's values into the private COleFont, whose
' properties only read and write its own fields. IPictureDispFromCursor draws the cursor into a
' bitmap and hands it to the private AxHost subclass for the conversion.
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' Converts between .NET fonts and the OLE font objects (stdole) that the VB6-era interfaces pass.
''' </summary>
Public Class COleConvertor

    ''' <summary>
    ''' Starts from Regular (no bits) and ORs in one bit per true flag, so bold and underline give
    ''' Bold Or Underline, and four false flags give Regular.
    ''' </summary>
    Private Shared Function Style(ByVal bBold As Boolean, ByVal bItalic As Boolean, ByVal bUnderline As Boolean, ByVal bStrikeout As Boolean) As FontStyle
        Dim nStyle As FontStyle = FontStyle.Regular
        If bBold Then nStyle = nStyle Or FontStyle.Bold
        If bItalic Then nStyle = nStyle Or FontStyle.Italic
        If bUnderline Then nStyle = nStyle Or FontStyle.Underline
        If bStrikeout Then nStyle = nStyle Or FontStyle.Strikeout
        Return nStyle
    End Function

    Public Shared Function FontFromIFontDisp(ByVal oFont As stdole.IFontDisp) As Font
        ' The IFontDisp size is taken as points as it stands. The charset is masked to its low
        ' byte because Font takes a Byte GdiCharSet, so a Short of -1 becomes 255 rather than
        ' overflowing CByte.
        Return New Font(oFont.Name, CSng(oFont.Size), Style(oFont.Bold, oFont.Italic, oFont.Underline, oFont.Strikethrough), GraphicsUnit.Point, CByte(oFont.Charset And &HFF))
    End Function

    ''' <summary>
    ''' IFont gives its size as an OLE currency, in ten-thousandths of a point.
    ''' </summary>
    Public Shared Function FontFromIFont(ByVal oFont As stdole.IFont) As Font
        ' Dividing by 10000 turns the raw size into points: a value of 120000 gives a 12-point
        ' font. Style and charset are handled as in FontFromIFontDisp.
        Return New Font(oFont.Name, CSng(oFont.Size / 10000.0), Style(oFont.Bold, oFont.Italic, oFont.Underline, oFont.Strikethrough), GraphicsUnit.Point, CByte(oFont.Charset And &HFF))
    End Function

    Public Shared Function IFontFromFont(ByVal oFont As Font) As stdole.IFontDisp
        ' A missing font gives a missing OLE font instead of an exception from reading its
        ' members.
        If oFont Is Nothing Then
            Return Nothing
        End If
        Return New COleFont(oFont)
    End Function

    ''' <summary>
    ''' An OLE font holding the values of a .NET font.
    ''' </summary>
    Private Class COleFont
        Implements stdole.IFontDisp, stdole.Font

        ''' <summary>
        ''' The fields are a snapshot taken at construction; setting a property changes only this
        ''' object, never the Font it came from.
        ''' </summary>
        Private msName As String
        Private mdSize As Decimal
        Private mbBold As Boolean
        Private mbItalic As Boolean
        Private mbUnderline As Boolean
        Private mbStrikethrough As Boolean
        Private mnCharset As Short

        Public Sub New(ByVal oFont As Font)
            msName = oFont.Name
            ' SizeInPoints is used so that a Font made in pixels or other units still gives its
            ' OLE size in points.
            mdSize = CDec(oFont.SizeInPoints)
            mbBold = oFont.Bold
            mbItalic = oFont.Italic
            mbUnderline = oFont.Underline
            mbStrikethrough = oFont.Strikeout
            mnCharset = oFont.GdiCharSet
        End Sub

        Public Property Name() As String Implements stdole.IFontDisp.Name, stdole.Font.Name
            Get
                Return msName
            End Get
            Set(ByVal Value As String)
                msName = Value
            End Set
        End Property

        Public Property Size() As Decimal Implements stdole.IFontDisp.Size, stdole.Font.Size
            Get
                Return mdSize
            End Get
            Set(ByVal Value As Decimal)
                mdSize = Value
            End Set
        End Property

        Public Property Bold() As Boolean Implements stdole.IFontDisp.Bold, stdole.Font.Bold
            Get
                Return mbBold
            End Get
            Set(ByVal Value As Boolean)
                mbBold = Value
            End Set
        End Property

        Public Property Italic() As Boolean Implements stdole.IFontDisp.Italic, stdole.Font.Italic
            Get
                Return mbItalic
            End Get
            Set(ByVal Value As Boolean)
                mbItalic = Value
            End Set
        End Property

        Public Property Underline() As Boolean Implements stdole.IFontDisp.Underline, stdole.Font.Underline
            Get
                Return mbUnderline
            End Get
            Set(ByVal Value As Boolean)
                mbUnderline = Value
            End Set
        End Property

        Public Property Strikethrough() As Boolean Implements stdole.IFontDisp.Strikethrough, stdole.Font.Strikethrough
            Get
                Return mbStrikethrough
            End Get
            Set(ByVal Value As Boolean)
                mbStrikethrough = Value
            End Set
        End Property

        Public Property Weight() As Short Implements stdole.IFontDisp.Weight, stdole.Font.Weight
            Get
                ' Weight has no field of its own and is read from the bold flag, so a font set to
                ' weight 300 reads back as 400.
                Return CShort(If(mbBold, 700, 400))
            End Get
            Set(ByVal Value As Short)
                ' 600 and above count as bold: setting 600 and then reading gives 700, while
                ' setting 500 gives 400.
                mbBold = Value >= 600
            End Set
        End Property

        Public Property Charset() As Short Implements stdole.IFontDisp.Charset, stdole.Font.Charset
            Get
                Return mnCharset
            End Get
            Set(ByVal Value As Short)
                mnCharset = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' An OLE picture of a cursor's image, as VB6 callers read a form's MouseIcon.
    ''' </summary>
    Public Shared Function IPictureDispFromCursor(ByVal oCursor As System.Windows.Forms.Cursor) As stdole.IPictureDisp
        ' The bitmap takes the cursor's own size, and the cursor is drawn over its whole area.
        Dim oImage As New Bitmap(oCursor.Size.Width, oCursor.Size.Height)
        ' The Using block disposes the Graphics before the bitmap is converted, so the drawing is
        ' complete when the picture is made.
        Using oGraphics As Graphics = Graphics.FromImage(oImage)
            oCursor.Draw(oGraphics, New Rectangle(Point.Empty, oCursor.Size))
        End Using
        Return CType(COleHost.PictureFromImage(oImage), stdole.IPictureDisp)
    End Function

    ''' <summary>
    ''' AxHost holds the framework's conversion of an image to an OLE picture.
    ''' </summary>
    Private Class COleHost
        Inherits System.Windows.Forms.AxHost

        Private Sub New()
            ' AxHost's constructor requires a class id string. The empty Guid is enough here
            ' because PictureFromImage is Shared and works without an instance.
            MyBase.New(Guid.Empty.ToString)
        End Sub

        Public Shared Function PictureFromImage(ByVal oImage As Image) As Object
            ' GetIPictureDispFromPicture is a protected shared member of AxHost, reachable only
            ' from a subclass, which is why this nested class exists.
            Return GetIPictureDispFromPicture(oImage)
        End Function
    End Class

End Class
