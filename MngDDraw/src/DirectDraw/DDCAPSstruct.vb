Imports System.Runtime.InteropServices
Namespace DirectDraw
''' <summary>
''' Native DDCAPS of DirectDraw 7 (380 bytes).
''' </summary>
<ComVisible(False)> _
Public Structure DDCAPSstruct
     ''' <summary>
     ''' dwSize must equal the marshalled size of this whole structure; Init fills it from
     ''' Marshal.SizeOf, so adding or reordering fields changes the value automatically.
     ''' </summary>
     Public dwSize As Integer
     Public dwCaps As Integer
     Public dwCaps2 As Integer
     Public dwCKeyCaps As Integer
     Public dwFXCaps As DDFXCAPS
     Public dwFXAlphaCaps As DDFXALPHACAPS
     Public dwPalCaps As DDPCAPS
     Public dwSVCaps As Integer
     Public dwAlphaBltConstBitDepths As Integer
     Public dwAlphaBltPixelBitDepths As Integer
     Public dwAlphaBltSurfaceBitDepths As Integer
     Public dwAlphaOverlayConstBitDepths As Integer
     Public dwAlphaOverlayPixelBitDepths As Integer
     Public dwAlphaOverlaySurfaceBitDepths As Integer
     Public dwZBufferBitDepths As Integer
     Public dwVidMemTotal As Integer
     Public dwVidMemFree As Integer
     Public dwMaxVisibleOverlays As Integer
     Public dwCurrVisibleOverlays As Integer
     Public dwNumFourCCCodes As Integer
     Public dwAlignBoundarySrc As Integer
     Public dwAlignSizeSrc As Integer
     Public dwAlignBoundaryDest As Integer
     Public dwAlignSizeDest As Integer
     Public dwAlignStrideAlign As Integer
     ''' <summary>
     ''' ByValArray with SizeConst embeds exactly API.DD_ROP_SPACE integers inline, so the array's
     ''' managed length must match that count, which Init ensures for this and the four later raster
     ''' operation arrays.
     ''' </summary>
     <MarshalAs(UnmanagedType.ByValArray, SizeConst:=API.DD_ROP_SPACE)> Public dwRops() As Integer
     ''' <summary>
     ''' Field order is the native layout, so ddsOldCaps must stay between the raster operations and
     ''' the stretch fields; moving any field shifts every later offset.
     ''' </summary>
     Public ddsOldCaps As DDSCAPSstruct
     Public dwMinOverlayStretch As Integer
     Public dwMaxOverlayStretch As Integer
     Public dwMinLiveVideoStretch As Integer
     Public dwMaxLiveVideoStretch As Integer
     Public dwMinHwCodecStretch As Integer
     Public dwMaxHwCodecStretch As Integer
     Public dwReserved1 As Integer
     Public dwReserved2 As Integer
     Public dwReserved3 As Integer
     Public dwSVBCaps As Integer
     Public dwSVBCKeyCaps As Integer
     Public dwSVBFXCaps As Integer
     <MarshalAs(UnmanagedType.ByValArray, SizeConst:=API.DD_ROP_SPACE)> Public dwSVBRops() As Integer
     Public dwVSBCaps As Integer
     Public dwVSBCKeyCaps As Integer
     Public dwVSBFXCaps As Integer
     <MarshalAs(UnmanagedType.ByValArray, SizeConst:=API.DD_ROP_SPACE)> Public dwVSBRops() As Integer
     Public dwSSBCaps As Integer
     Public dwSSBCKeyCaps As Integer
     Public dwSSBFXCaps As Integer
     <MarshalAs(UnmanagedType.ByValArray, SizeConst:=API.DD_ROP_SPACE)> Public dwSSBRops() As Integer
     Public dwMaxVideoPorts As Integer
     Public dwCurrVideoPorts As Integer
     Public dwSVBCaps2 As Integer
     Public dwNLVBCaps As Integer
     Public dwNLVBCaps2 As Integer
     Public dwNLVBCKeyCaps As Integer
     Public dwNLVBFXCaps As Integer
     <MarshalAs(UnmanagedType.ByValArray, SizeConst:=API.DD_ROP_SPACE)> Public dwNLVBRops() As Integer
     Public ddsCaps As DDSCAPS2struct

     ''' <summary>
     ''' Sets dwSize and makes the raster operation arrays, as GetCaps needs before it is called.
     ''' </summary>
     Public Sub Init()
          ' Marshal.SizeOf reads the declared SizeConst values rather than the arrays, so it works
          ' even while they are still Nothing; as this is a value type, Init must run on the very
          ' variable later passed on, not on a copy.
          dwSize = Marshal.SizeOf(GetType(DDCAPSstruct))
          ' The upper bound is inclusive, so DD_ROP_SPACE - 1 yields DD_ROP_SPACE elements, for
          ' example 0 to 7 when the constant is 8; ReDim without Preserve also leaves them all
          ' zero.
          ReDim dwRops(API.DD_ROP_SPACE - 1)
          ReDim dwSVBRops(API.DD_ROP_SPACE - 1)
          ReDim dwVSBRops(API.DD_ROP_SPACE - 1)
          ReDim dwSSBRops(API.DD_ROP_SPACE - 1)
          ReDim dwNLVBRops(API.DD_ROP_SPACE - 1)
     End Sub
End Structure
End Namespace
