''' <summary>
''' Holds a rectangle as an origin point plus width and height, all Single.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("C31DEEB7-4BCD-4AC5-9D3C-3D8844D44D9C")> Public Structure tScale
    Public fOriginX As Single
    Public fOriginY As Single
    Public fWidth As Single
    Public fHeight As Single
End Structure
