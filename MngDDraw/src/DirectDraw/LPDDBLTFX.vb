' Two layouts of the blit effects record with identical field order. LPDDBLTFX holds the Z, alpha
' and pattern surfaces as IDirectDrawSurface7 interface references, which the marshaler converts
' to interface pointers. LPDDBLTFXINT holds the same slots as raw IntPtr values, so a caller can
' pass IntPtr.Zero or a pointer it already has, and it types dwDDFX as DDBLTFX.
Imports System.Runtime.InteropServices
Namespace DirectDraw
<ComVisible(False)> _
Public Structure LPDDBLTFX
     Public dwSize As Integer
     Public dwDDFX As Integer
     Public dwROP As Integer
     Public dwDDROP As Integer
     Public dwRotationAngle As Integer
     Public dwZBufferOpCode As Integer
     Public dwZBufferLow As Integer
     Public dwZBufferHigh As Integer
     Public dwZBufferBaseDest As Integer
     Public dwZDestConstBitDepth As Integer
     ''' <summary>
     ''' A field left as Nothing marshals as a null interface pointer.
     ''' </summary>
     Public lpDDSZBufferDest As API.IDirectDrawSurface7
     Public dwZSrcConstBitDepth As Integer
     Public lpDDSZBufferSrc As API.IDirectDrawSurface7
     Public dwAlphaEdgeBlendBitDepth As Integer
     Public dwAlphaEdgeBlend As Integer
     Public dwReserved As Integer
     Public dwAlphaDestConstBitDepth As Integer
     Public lpDDSAlphaDest As API.IDirectDrawSurface7
     Public dwAlphaSrcConstBitDepth As Integer
     Public lpDDSAlphaSrc As API.IDirectDrawSurface7
     Public lpDDSPattern As API.IDirectDrawSurface7
     Public ddckDestColorkey As DDCOLORKEY
     Public ddckSrcColorkey As DDCOLORKEY
End Structure

<ComVisible(False)> _
Public Structure LPDDBLTFXINT
    Public dwSize As Integer
    ''' <summary>
    ''' Typed as DDBLTFX where LPDDBLTFX uses a plain Integer, so flag values can be assigned
    ''' without conversion.
    ''' </summary>
    Public dwDDFX As DDBLTFX
    Public dwROP As Integer
    Public dwDDROP As Integer
    Public dwRotationAngle As Integer
    Public dwZBufferOpCode As Integer
    Public dwZBufferLow As Integer
    Public dwZBufferHigh As Integer
    Public dwZBufferBaseDest As Integer
    Public dwZDestConstBitDepth As Integer
    ''' <summary>
    ''' No reference is held through this IntPtr, so the lifetime of the surface it points to is
    ''' managed outside this structure.
    ''' </summary>
    Public lpDDSZBufferDest As IntPtr
    Public dwZSrcConstBitDepth As Integer
    Public lpDDSZBufferSrc As IntPtr
    Public dwAlphaEdgeBlendBitDepth As Integer
    Public dwAlphaEdgeBlend As Integer
    Public dwReserved As Integer
    Public dwAlphaDestConstBitDepth As Integer
    Public lpDDSAlphaDest As IntPtr
    Public dwAlphaSrcConstBitDepth As Integer
    Public lpDDSAlphaSrc As IntPtr
    Public lpDDSPattern As IntPtr
    Public ddckDestColorkey As DDCOLORKEY
    Public ddckSrcColorkey As DDCOLORKEY
End Structure
End Namespace
