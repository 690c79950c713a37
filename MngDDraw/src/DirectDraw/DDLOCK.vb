' Surface lock flags, combined with Or; SURFACEMEMORYPTR is zero and adds no bit, and
' DISCARDCONTENTS and OKTOSWAP are the same value.
Namespace DirectDraw
Public Enum DDLOCK
     SURFACEMEMORYPTR = &H0 ' default
     WAIT = &H1
     [EVENT] = &H2 ' not used
     [READONLY] = &H10
     [WRITEONLY] = &H20
     NOSYSLOCK = &H800
     NOOVERWRITE = &H1000
     DISCARDCONTENTS = &H2000
     OKTOSWAP = &H2000 ' obsolete
     DONOTWAIT = &H4000
     HASVOLUMETEXTUREBOXRECT = &H8000
     NODIRTYUPDATE = &H10000
End Enum
End Namespace
