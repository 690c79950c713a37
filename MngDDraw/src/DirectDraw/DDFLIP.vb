' Bit flags, combined with Or, that choose how a surface flip behaves.
Namespace DirectDraw
Public Enum DDFLIP

     NONE = &H0
     WAIT = &H1
     EVEN = &H2
     ODD = &H4
     NOVSYNC = &H8
     INTERVAL2 = &H2000000
     INTERVAL3 = &H3000000
     INTERVAL4 = &H4000000
     STEREO = &H10
     DONOTWAIT = &H20
End Enum
End Namespace
