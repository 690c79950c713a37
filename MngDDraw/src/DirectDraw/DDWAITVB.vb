' Flags choosing how a wait for vertical blank behaves.
Namespace DirectDraw
Public Enum DDWAITVB
     BLOCKBEGIN = &H1
     BLOCKBEGINEVENT = &H2
     BLOCKEND = &H4
End Enum
End Namespace
