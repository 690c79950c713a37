' Bit flags asking whether a blit can start or has finished.
Namespace DirectDraw
Public Enum DDGBS
     CANBLT = &H1
     DDGBS_ISBLTDONE = &H2
End Enum
End Namespace
