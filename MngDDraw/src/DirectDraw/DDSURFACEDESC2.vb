' Two surface descriptions with the same sequence of field sizes, so one block of memory can be
' read through either. DDSURFACEDESC2 is the form nested in DDMODEDESC. The fifth and sixth
' integers read as linear size and back buffer count here, and as pitch and volume depth in
' DDSURFACEDESCMON2. In both, dwFlags is a plain Integer, so DDSD values must be converted when
' set.
Imports System.Runtime.InteropServices
Namespace DirectDraw
<ComVisible(False)> _
Public Structure DDSURFACEDESC2
     Public dwSize As Integer
     ''' <summary>
     ''' Holds DDSD bits as an Integer; for example CInt(DDSD.WIDTH Or DDSD.HEIGHT) stores 4 Or 2 =
     ''' 6.
     ''' </summary>
     Public dwFlags As Integer
     Public dwHeight As Integer
     Public dwWidth As Integer
     Public dwLinearSize As Integer
     Public dwBackBufferCount As Integer
     Public dwRefreshRate As Integer ' refresh rate (used when display mode is described)
     Public dwAlphaBitDepth As Integer
     Public dwReserved As Integer
     Public lpSurface As IntPtr ' lpVidMemStart, receives pointer to video memory normally
     <MarshalAs(UnmanagedType.Struct)> _
     Public ddckCKDestOverlay As DDCOLORKEY 
     <MarshalAs(UnmanagedType.Struct)> _
     Public ddckCKDestBlt As DDCOLORKEY 
     <MarshalAs(UnmanagedType.Struct)> _
     Public ddckCKSrcOverlay As DDCOLORKEY 
     <MarshalAs(UnmanagedType.Struct)> _
     Public ddckCKSrcBlt As DDCOLORKEY 
     <MarshalAs(UnmanagedType.Struct)> _
     Public ddpfPixelFormat As DDPIXELFORMAT 
     <MarshalAs(UnmanagedType.Struct)> _
     Public ddsCaps As DDSCAPS2struct 
     Public dwTextureStage As Integer
End Structure

<ComVisible(False)> _
Public Structure DDSURFACEDESCMON2
    Public dwSize As Integer
    Public dwFlags As Integer
    Public dwHeight As Integer
    Public dwWidth As Integer
    ''' <summary>
    ''' Sits at byte offset 16, the same place as dwLinearSize in DDSURFACEDESC2.
    ''' </summary>
    Public lPitch As Integer
    ''' <summary>
    ''' Shares bytes 20 to 23 with dwBackBufferCount in DDSURFACEDESC2.
    ''' </summary>
    Public dwDepth As Integer ' volume textures
    Public dwRefreshRate As Integer ' refresh rate (used when display mode is described)
    Public dwAlphaBitDepth As Integer
    Public dwReserved As Integer
    Public lpSurface As IntPtr  ' lpVidMemStart, receives pointer to video memory normally
    <MarshalAs(UnmanagedType.Struct)> _
    Public ddckCKDestOverlay As DDCOLORKEY
    <MarshalAs(UnmanagedType.Struct)> _
    Public ddckCKDestBlt As DDCOLORKEY
    <MarshalAs(UnmanagedType.Struct)> _
    Public ddckCKSrcOverlay As DDCOLORKEY
    <MarshalAs(UnmanagedType.Struct)> _
    Public ddckCKSrcBlt As DDCOLORKEY
    <MarshalAs(UnmanagedType.Struct)> _
    Public ddpfPixelFormat As DDPIXELFORMAT
    <MarshalAs(UnmanagedType.Struct)> _
    Public ddsCaps As DDSCAPS2struct
    Public dwTextureStage As Integer
End Structure
End Namespace
