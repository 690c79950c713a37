' Pixel format flags stored in DDPIXELFORMAT.dwFlags; they tell which of that structure's
' overlapping fields hold meaning for a given format.
Namespace DirectDraw
Public Enum DDPF
     ALPHAPIXELS = &H1
     ALPHA = &H2
     FOURCC = &H4
     PALETTEINDEXED4 = &H8
     PALETTEINDEXEDTO8 = &H10
     PALETTEINDEXED8 = &H20
     RGB = &H40
     COMPRESSED = &H80
     RGBTOYUV = &H100
     YUV = &H200
     ZBUFFER = &H400
     PALETTEINDEXED1 = &H800
     PALETTEINDEXED2 = &H1000
     ZPIXELS = &H2000
     STENCILBUFFER = &H4000
     ALPHAPREMULT = &H8000
     LUMINANCE = &H20000
     BUMPLUMINANCE = &H40000
     BUMPDUDV = &H80000
End Enum
End Namespace
