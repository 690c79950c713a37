' Bit flags asking whether a flip can start or has finished.
Namespace DirectDraw
Public Enum DDGFS
     CANFLIP = &H1
     ISFLIPDONE = &H2
End Enum
End Namespace
