' Holds one shared cursor per pattern-view tool, each built from an embedded resource. The
' initialisers run together in the structure's type initialiser, so the first access to any of
' these properties creates all eight. The properties are settable, and a replacement is seen by
' every user.
Namespace Controls
Public Structure PatternViewCursors
    Public Shared Property Cur_Pencil As AdvCursor = New AdvCursor(SMME.Resources.Global_Resources.curPencil)
    Public Shared Property Cur_PencilPlus As AdvCursor = New AdvCursor(SMME.Resources.Global_Resources.curPencilPlus)
    Public Shared Property Cur_PencilMinus As AdvCursor = New AdvCursor(SMME.Resources.Global_Resources.curPencilMinus)
    Public Shared Property Cur_PencilEllipsis As AdvCursor = New AdvCursor(SMME.Resources.Global_Resources.curPencilEllipsis)
    Public Shared Property Cur_Pan As AdvCursor = New AdvCursor(SMME.Resources.Global_Resources.curPan)
    Public Shared Property Cur_Playback As AdvCursor = New AdvCursor(SMME.Resources.Global_Resources.curPlayback)
    Public Shared Property Cur_Select As AdvCursor = New AdvCursor(SMME.Resources.Global_Resources.curSelect)
    Public Shared Property Cur_Zoom As AdvCursor = New AdvCursor(SMME.Resources.Global_Resources.curZoom)
End Structure
End Namespace
