Namespace DirectDraw
''' <summary>
''' BltFast flags; combine them with Or.
''' </summary>
Public Enum DDBLTFAST
     SRCCOLORKEY = &H1
     DESTCOLORKEY = &H2
     WAIT = &H10
     DONOTWAIT = &H20
End Enum
End Namespace
