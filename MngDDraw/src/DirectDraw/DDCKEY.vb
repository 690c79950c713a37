Namespace DirectDraw
''' <summary>
''' Which colour key of a surface is read or set.
''' </summary>
Public Enum DDCKEY
     SRCBLT = &H8
End Enum
End Namespace
