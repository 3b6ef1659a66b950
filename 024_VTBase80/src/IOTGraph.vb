''' <summary>
''' A chart graph object that Initialize binds to a picture, a graph manager and a price series, and
''' that Terminate releases. Draw renders records nStartRec to nEndRec into a rectangle given by
''' origin, width and height. The mouse, click, key and delete handlers each return a Boolean.
''' Settings, properties addressed by Short id, and a tag are all exchanged as Object values.
''' </summary>
<System.Runtime.InteropServices.Guid("72CB6E29-3E37-40F3-A544-3481F4E48C6F")> _
Public Interface IOTGraph
    Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP)
    Sub Terminate()
    Sub Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
    ''' <summary>
    ''' The mouse handlers get the point fX, fY together with the same origin and size that Draw
    ''' receives; MouseScroll takes only the origin.
    ''' </summary>
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean
    Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function DoSettings(ByVal oParent As Object) As Boolean
    Sub Refresh()
    ''' <summary>
    ''' IsOutdated takes a series, a date range and two points, with the last coordinate named fYy.
    ''' </summary>
    Function IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean
    Function GetProperties(ByVal nPropId As Short) As Object
    Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object)
    ReadOnly Property Type() As enuGraphType
    Property GraphScale() As Integer
    ReadOnly Property Dirty() As Boolean
    Property Selected() As Boolean
    ''' <summary>
    ''' DataObject can be reassigned after Initialize, while PictureObject is read-only.
    ''' </summary>
    Property DataObject() As IOTDP
    ReadOnly Property PictureObject() As IOTPicture
    Function GetSettings() As Object
    Sub SetSettings(ByVal oValue As Object)
    ReadOnly Property IsEmpty() As Boolean
    Function GetTag() As Object
    Sub SetTag(ByVal oValue As Object)
    ReadOnly Property Name() As String
    Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
End Interface
