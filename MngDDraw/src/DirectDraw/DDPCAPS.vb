' Palette capability flags; INITIALIZE is zero, so Or-ing it in changes nothing.
Namespace DirectDraw
Public Enum DDPCAPS
     P4BIT = &H1
     P8BITENTRIES = &H2
     P8BIT = &H4
     INITIALIZE = &H0
     PRIMARYSURFACE = &H10
     PRIMARYSURFACELEFT = &H20
     ALLOW256 = &H40
     VSYNC = &H80
     P1BIT = &H100
     P2BIT = &H200
     ALPHA = &H400
End Enum
End Namespace
