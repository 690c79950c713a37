' Sequential mirror of the surface description; dwFlags, typed as DDSD, marks which fields hold
' valid data.
Imports System.Runtime.InteropServices
Namespace DirectDraw
<ComVisible(False)> _
Public Structure DDSURFACEDESC
     Public dwSize As Integer
     Public dwFlags As DDSD
     Public dwHeight As Integer
     Public dwWidth As Integer
     Public lPitch As Integer
     Public dwBackBufferCount As Integer
     Public dwZBufferBitDepth As Integer
     Public dwAlphaBitDepth As Integer
     Public dwReserved As Integer
     ''' <summary>
     ''' IntPtr follows the process bitness, so this structure is larger in a 64-bit process.
     ''' </summary>
     Public lpSurface As IntPtr
     Public ddckCKDestOverlay As DDCOLORKEY
     Public ddckCKDestBlt As DDCOLORKEY
     Public ddckCKSrcOverlay As DDCOLORKEY
     Public ddckCKSrcBlt As DDCOLORKEY
     Public ddpfPixelFormat As DDPIXELFORMAT
     Public ddsCaps As DDSCAPSstruct
End Structure
End Namespace
