Namespace DirectDraw
''' <summary>
''' EnumSurfaces flags: which surfaces are listed.
''' </summary>
Public Enum DDENUMSURFACES
     ALL = &H1
     DOESEXIST = &H10
End Enum
End Namespace
