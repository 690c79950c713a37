' Flags for a surface description's dwFlags that mark which of its fields are filled in or
' requested.
Namespace DirectDraw
Public Enum DDSD
     CAPS = &H1
     HEIGHT = &H2
     WIDTH = &H4
     PITCH = &H8
     BACKBUFFERCOUNT = &H20
     ZBUFFERBITDEPTH = &H40
     ALPHABITDEPTH = &H80
     LPSURFACE = &H800
     PIXELFORMAT = &H1000
     CKDESTOVERLAY = &H2000
     CKDESTBLT = &H4000
     CKSRCOVERLAY = &H8000
     CKSRCBLT = &H10000
     MIPMAPCOUNT = &H20000
     REFRESHRATE = &H40000
     LINEARSIZE = &H80000
     TEXTURESTAGE = &H100000
     FVF = &H200000
     SRCVBHANDLE = &H400000
     [DEPTH] = &H800000
     ''' <summary>
     ''' &amp;HFFF9EE leaves bit &amp;H1 clear, so CAPS And ALL is zero.
     ''' </summary>
     ALL = &HFFF9EE
End Enum
End Namespace
