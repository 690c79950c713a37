Namespace DirectDraw
''' <summary>
''' Blt flags; combine them with Or.
''' </summary>
Public Enum DDBLT
     COLORFILL = &H400
     DDFX = &H800
     KEYDEST = &H2000
     KEYSRC = &H8000
     WAIT = &H1000000
     DONOTWAIT = &H8000000
End Enum
End Namespace
