' Gives managed code access to DirectDraw. P/Invoke entry points in ddraw.dll create the
' DirectDraw object or enumerate drivers. COM interface declarations let the returned object
' create and drive surfaces, clippers and palettes. A caller usually creates an IDirectDraw7 with
' DirectDrawCreateEx, sets a cooperative level, creates surfaces, then locks, blits or flips them.
' Because every method is PreserveSig, each failure comes back as a DDResult to check rather than
' as an exception. Shared helpers with no state also map colors to and from a fixed twenty-entry
' index table and flatten a GDI+ bitmap's alpha.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports DXLibMng

Namespace DirectDraw
	''' <summary>
	''' Holds only shared helpers and nested interop types. The private constructor prevents
	''' instances, so every member is reached as API.Name.
	''' </summary>
	Public Class API
		Private Sub New()
		End Sub
		''' <summary>
		''' Looks a color up among twenty fixed RGB values and returns its index, 0–9 or 246–255.
		''' Alpha is masked off first, so a half-transparent color matches its opaque twin. A color
		''' not in the table returns 0, the same as black, so a 0 result cannot tell black from a
		''' miss. Example: Color.Red has ToArgb &amp;HFFFF0000, masking leaves &amp;HFF0000, and the
		''' function returns 249.
		''' </summary>
		Public Shared Function Get256Index(ByVal C As System.Drawing.Color) As Integer
			' Masking with &HFFFFFF keeps only the red, green and blue bytes, so every comparison
			' below sees a non-negative value whatever the alpha was.
			Dim RGB As Integer = C.ToArgb() And &HFFFFFF
			' The first ten checks fill indices upward from 0. Each RGB value here must match the
			' one Get256Color returns for the same index, or a round trip through both functions
			' changes the color.
			If RGB = &H0 Then Return 0
			If RGB = &H800000 Then Return 1
			If RGB = &H8000 Then Return 2
			If RGB = &H808000 Then Return 3
			If RGB = &H80 Then Return 4
			If RGB = &H800080 Then Return 5
			If RGB = &H8080 Then Return 6
			If RGB = &HC0C0C0 Then Return 7
			If RGB = &HC0DCC0 Then Return 8
			If RGB = &HA6CAF0 Then Return 9
			' From here the table fills indices downward from 255, again mirroring the Case blocks
			' in Get256Color.
			If RGB = &HFFFFFF Then Return 255
			If RGB = &HFFFF Then Return 254
			If RGB = &HFF00FF Then Return 253
			If RGB = &HFF Then Return 252
			If RGB = &HFFFF00 Then Return 251
			If RGB = &HFF00 Then Return 250
			If RGB = &HFF0000 Then Return 249
			If RGB = &H808080 Then Return 248
			If RGB = &HA0A0A4 Then Return 247
			If RGB = &HFFFBF0 Then Return 246
			' Fallback for any unmatched color. To detect a miss, a caller must compare
			' Get256Color of the result with the input, since 0 is also black's real index.
			Return 0
		End Function
		''' <summary>
		''' Inverse of Get256Index for the twenty indices it knows, and always returns a fully
		''' opaque color. Indices 10–245, negative numbers and values above 255 fall to Case Else
		''' and give opaque black. Example: 249 selects &amp;HFF0000, ORing in &amp;HFF000000 gives
		''' &amp;HFFFF0000, and FromArgb turns that into opaque red.
		''' </summary>
		Public Shared Function Get256Color(ByVal I As Integer) As System.Drawing.Color
			Dim RGB As Integer = 0
			' Each Case must hold the same RGB value as the matching If in Get256Index. Editing
			' one side only makes the two functions disagree.
			Select Case I
				Case 0
					RGB = &H0
				Case 1
					RGB = &H800000
				Case 2
					RGB = &H8000
				Case 3
					RGB = &H808000
				Case 4
					RGB = &H80
				Case 5
					RGB = &H800080
				Case 6
					RGB = &H8080
				Case 7
					RGB = &HC0C0C0
				Case 8
					RGB = &HC0DCC0
				Case 9
					RGB = &HA6CAF0

				' The upper block mirrors Get256Index's second group, which counts down from 255.
				Case 255
					RGB = &HFFFFFF
				Case 254
					RGB = &HFFFF
				Case 253
					RGB = &HFF00FF
				Case 252
					RGB = &HFF
				Case 251
					RGB = &HFFFF00
				Case 250
					RGB = &HFF00
				Case 249
					RGB = &HFF0000
				Case 248
					RGB = &H808080
				Case 247
					RGB = &HA0A0A4
				Case 246
					RGB = &HFFFBF0
				' Covers the unmapped indices, so the function never throws for an out-of-range
				' argument.
				Case Else
					RGB = &H0
			End Select
			' ORing in &HFF000000 sets the alpha byte, so every result is opaque. FromArgb with a
			' single Integer reads it as AARRGGBB.
			Return System.Drawing.Color.FromArgb(RGB Or CInt(&HFF000000))
		End Function

		''' <summary>
		''' Returns a new bitmap in which pixels with alpha at or below TransparentAlphaMax become
		''' opaque BackColor, partly transparent pixels above it become opaque, and fully opaque
		''' pixels stay as drawn. The source is never modified, and the caller owns and must dispose
		''' the returned bitmap. Example with TransparentAlphaMax 16: alpha 10 becomes BackColor;
		''' alpha 128 becomes ChangeColor if ChangeColor is opaque, else keeps its RGB with alpha
		''' raised to 255; alpha 255 is unchanged.
		''' </summary>
		Public Shared Function CreateDDBitmap(ByVal src As Bitmap, ByVal TransparentAlphaMax As Integer, _
			ByVal ChangeColor As Color, ByVal BackColor As Color) As Bitmap

			' A null source comes back as Nothing instead of raising, so callers still need to
			' check the result.
			If src Is Nothing Then
				Return src
			End If

			' A zero threshold skips all processing and returns an untouched clone, so transparent
			' pixels survive in that case. A negative threshold takes the full path, but then no
			' alpha can be at or below it, so only partly transparent pixels change.
			If TransparentAlphaMax = 0 Then
				Return CType(src.Clone(), Bitmap)
			End If

			' Working on a 32bpp ARGB copy lets the loop read each pixel as one Int32 at offset
			' i*4, whatever the source's own pixel format is, indexed formats included.
			Dim dest As New Bitmap(src.Width, src.Height, Imaging.PixelFormat.Format32bppArgb)

			Using g As Graphics = Graphics.FromImage(dest)
				' SourceCopy writes the source pixels, alpha included, instead of blending them
				' over the blank destination. The alpha tests below therefore see the source's own
				' alpha values.
				g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
				' Drawing at the destination's exact size with nearest-neighbor sampling keeps
				' neighboring pixels from being averaged. Averaging would create new partly
				' transparent values along edges.
				g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
				' Passing the destination width and height makes the copy cover the bitmap pixel
				' for pixel, so the source's resolution setting cannot shrink or enlarge the
				' drawing.
				g.DrawImage(src, 0, 0, dest.Width, dest.Height)
			End Using

			With dest
				Dim pixel As Integer
				' ReadWrite mode exposes the pixels at Scan0, with rows Stride bytes apart. The
				' bitmap stays locked until UnlockBits just before the return.
				Dim bmd As BitmapData = .LockBits(New Rectangle(New Point(0, 0), dest.Size), Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)

				' -16777216 is &HFF000000, so backCol is BackColor's RGB with alpha forced to 255,
				' in the same AARRGGBB layout that ReadInt32 yields. BackColor.A is ignored.
				Dim backCol As Integer = -16777216 Or CInt(BackColor.R) << 16 Or CInt(BackColor.G) << 8 Or BackColor.B

				' Packs ChangeColor the same way: its RGB with full alpha, ready to write as one
				' Int32.
				Dim baseCol As Integer = -16777216 Or CInt(ChangeColor.R) << 16 Or CInt(ChangeColor.G) << 8 Or ChangeColor.B
				' changeAlp and baseAlp only choose the branch below: equal means ChangeColor is fully
				' opaque.
				Dim changeAlp As Byte = ChangeColor.A
				Dim baseAlp As Byte = 255
				' Every pixel offset below is computed from this base address plus i*4 + j*Stride
				' rather than by advancing a pointer, so no running pointer can drift.
				Dim basePtr As IntPtr = bmd.Scan0

				' Rows are the outer loop and columns the inner one. Multiplying j by Stride
				' instead of Width*4 accounts for any padding at the end of a row.
				For j As Integer = 0 To bmd.Height - 1
					For i As Integer = 0 To bmd.Width - 1
						' Format32bppArgb stores each pixel in memory as blue, green, red, alpha.
						' Reading it as a little-endian Int32 yields AARRGGBB, with alpha in the
						' top byte.
						pixel = System.Runtime.InteropServices.Marshal.ReadInt32(basePtr, i * 4 + j * bmd.Stride)
						' Shifting an Integer right keeps the sign bit, so an alpha of 128 or more
						' would come out negative without the &HFF mask. With the mask, alpha
						' reads as 0–255. A threshold of 255 or more sends every pixel to this
						' branch.
						If ((pixel >> 24) And &HFF) <= TransparentAlphaMax Then
							System.Runtime.InteropServices.Marshal.WriteInt32(basePtr, i * 4 + j * bmd.Stride, backCol)
						ElseIf ((pixel >> 24) And &HFF) <> &HFF Then
							' The two alphas are equal only when ChangeColor is opaque. In that
							' case the whole pixel is replaced; otherwise only its alpha byte is
							' raised.
							If changeAlp = baseAlp Then
								System.Runtime.InteropServices.Marshal.WriteInt32(basePtr, i * 4 + j * bmd.Stride, baseCol)
							Else
								' Offset +3 is the alpha byte of the blue-green-red-alpha pixel.
								' Writing 255 there makes the pixel opaque while keeping its
								' existing color bytes.
								System.Runtime.InteropServices.Marshal.WriteByte(basePtr, i * 4 + j * bmd.Stride + 3, baseAlp)
							End If
						End If
					Next
				Next

				' Unlocking writes the edits back. The bitmap cannot be drawn or locked again
				' while its bits are still locked.
				.UnlockBits(bmd)
				Return dest
			End With
		End Function

#Region "Define DDEDM"
		''' <summary>
		''' Integer division gives 8: eight 32-bit words hold one bit for each of the 256 raster
		''' operations.
		''' </summary>
		Public Const DD_ROP_SPACE As Integer = (256 \ 32)
#End Region

#Region "Dll ddraw.dll"

        ''' <summary>
        ''' Creates the DirectDraw object and returns its IDirectDraw7 interface. lpGUID picks the
        ''' display driver, and iid names the interface wanted, so it must be the IDirectDraw7 IID
        ''' to match lplpDD's type. pUnkOuter is passed as IntPtr.Zero. Failure comes back as a
        ''' DDResult, and lplpDD is then unusable.
        ''' </summary>
        <DllImport("ddraw.dll", EntryPoint:="DirectDrawCreateEx")> _
        Public Shared Function DirectDrawCreateEx(<[In]()> ByRef lpGUID As Guid, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef lplpDD As IDirectDraw7, <[In]()> ByRef iid As Guid, <[In]()> ByVal pUnkOuter As IntPtr) As DDResult
        End Function

        ''' <summary>
        ''' Same export, but the GUID is a raw pointer. A ByRef Guid cannot express a null pointer,
        ''' and passing IntPtr.Zero here selects the active display driver.
        ''' </summary>
        <DllImport("ddraw.dll", EntryPoint:="DirectDrawCreateEx")> _
        Public Shared Function DirectDrawCreateExPtr(<[In]()> ByVal lpGUID As IntPtr, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef lplpDD As IDirectDraw7, <[In]()> ByRef iid As Guid, <[In]()> ByVal pUnkOuter As IntPtr) As DDResult
        End Function

        ''' <summary>
        ''' Older creation export with no iid argument. Like the Ex pair, it comes in a ByRef Guid
        ''' form and a pointer form.
        ''' </summary>
        <DllImport("ddraw.dll", EntryPoint:="DirectDrawCreate")> _
        Public Shared Function DirectDrawCreate(<[In]()> ByRef lpGUID As Guid, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef lplpDD As IDirectDraw4, <[In]()> ByVal pUnkOuter As IntPtr) As DDResult
        End Function

        ''' <summary>
        ''' Pointer form of DirectDrawCreate, used to pass IntPtr.Zero for the default driver.
        ''' </summary>
        <DllImport("ddraw.dll", EntryPoint:="DirectDrawCreate")> _
        Public Shared Function DirectDrawCreatePtr(<[In]()> ByVal lpGUID As IntPtr, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef lplpDD As IDirectDraw4, <[In]()> ByVal pUnkOuter As IntPtr) As DDResult
        End Function

        ''' <summary>
        ''' Enumerates DirectDraw drivers through the ANSI export, which is why the callback's
        ''' strings are marshaled as LPStr. The delegate is called once per driver during this call,
        ''' and lpContext is handed back to it unchanged.
        ''' </summary>
        <DllImport("ddraw.dll", EntryPoint:="DirectDrawEnumerateA")> _
        Public Shared Function DirectDrawEnumerate(<MarshalAs(UnmanagedType.FunctionPtr)> ByVal lpCallback As dDDEnumCallback, ByVal lpContext As IntPtr) As DDResult
        End Function

        ''' <summary>
        ''' Extended enumeration: dwFlags chooses which kinds of devices are listed, and each
        ''' callback also gets a monitor handle.
        ''' </summary>
        <DllImport("ddraw.dll", EntryPoint:="DirectDrawEnumerateExA")> _
        Public Shared Function DirectDrawEnumerateEx(<MarshalAs(UnmanagedType.FunctionPtr)> ByVal lpCallback As dDDEnumCallbackEX, ByVal lpContext As IntPtr, ByVal dwFlags As DDDevENUM) As DDResult
        End Function

#End Region

#Region "Directdraw"

#Region "GUIDS"
		''' <summary>
		''' These IID strings are constants, so the Guid attributes on the interfaces below can use
		''' them. They can also be passed to New Guid to build the iid argument of
		''' DirectDrawCreateEx.
		''' </summary>
		Public Const IID_IDirectDraw As String = "6C14DB80-A733-11CE-A521-0020AF0BE560"
		Public Const IID_IDirectDraw2 As String = "B3A6F3E0-2B43-11CF-A2DE-00AA00B93356"
		Public Const IID_IDirectDraw4 As String = "9c59509a-39bd-11d1-8c4a-00c04fd930c5"
		Public Const IID_IDirectDraw7 As String = "15e65ec0-3b9c-11d2-b92f-00609797ea5b"
		Public Const IID_IDirectDrawSurface As String = "6C14DB81-A733-11CE-A521-0020AF0BE560"
		Public Const IID_IDirectDrawSurface2 As String = "57805885-6eec-11cf-9441-a82303c10e27"
		Public Const IID_IDirectDrawSurface3 As String = "DA044E00-69B2-11D0-A1D5-00AA00B8DFBB"
		''' <summary>
		''' Each surface IID must belong to the interface that carries it. Casting a COM object to
		''' an interface queries the object for that IID, so a mismatch makes the cast fail.
		''' </summary>
		Public Const IID_IDirectDrawSurface4 As String = "0B2B8630-AD35-11D0-8EA6-00609797EA5B"
		Public Const IID_IDirectDrawSurface7 As String = "06675a80-3b9b-11d2-b92f-00609797ea5b"
		Public Const IID_IDirectDrawPalette As String = "6c14db84-a733-11ce-a521-0020af0be560"
		Public Const IID_IDirectDrawClipper As String = "6C14DB85-A733-11CE-A521-0020AF0BE560"
		''' <summary>
		''' The color and gamma controls are not created by the DirectDraw object; they are reached
		''' by casting an existing surface to these interfaces.
		''' </summary>
		Public Const IID_IDirectDrawColorControl As String = "4B9F0EE0-0D7E-11D0-9B06-00A0C903A3B8"
		Public Const IID_IDirectDrawGammaControl As String = "69C11C3E-B46B-11D1-AD7A-00C04FC29B4E"
#End Region

#Region "IDirectDraw"
		'public HRESULT Compact();
		'public HRESULT CreateClipper(
		'    DWORD dwFlags,
		'    LPDIRECTDRAWCLIPPER FAR* lplpDDClipper,
		'    IUnknown FAR* pUnkOuter
		')
        <ComVisible(True), Guid(IID_IDirectDraw4), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComImport()> Public Interface IDirectDraw4
            ''' <summary>
            ''' Members of a ComImport interface fill vtable slots in declaration order after
            ''' IUnknown's three. This list must therefore keep the native order: renaming a method
            ''' is harmless, but inserting, removing or reordering one calls the wrong native
            ''' function.
            ''' </summary>
            <PreserveSig()> Function Compact() As DDResult
            ''' <summary>
            ''' pUnkOuter is an IntPtr so IntPtr.Zero can be passed. The new clipper comes back as a
            ''' managed interface reference.
            ''' </summary>
            <PreserveSig()> Function CreateClipper(<[In]()> ByVal dwFlags As Integer, <Out()> ByRef lplpDDClipper As IDirectDrawClipper, <[In]()> ByVal pUnkOuter As IntPtr) As DDResult
            '
            ' Public HRESULT CreatePalette(
            '    DWORD dwFlags,
            '    LPPALETTEENTRY lpDDColorArray,
            '    LPDIRECTDRAWPALETTE FAR* lplpDDPalette,
            '    IUNKNOWN FAR* pUnkOuter
            ')
            <PreserveSig()> Function CreatePalette(<[In]()> ByVal dwFlags As DDPCAPS, <[In](), Out(), MarshalAs(UnmanagedType.LPArray)> ByVal lpDDColorArray As PALETTEENTRY(), ByRef lplpDDPalette As IDirectDrawPalette, <[In]()> ByVal pUnkOuter As IntPtr) As DDResult
            'Public HRESULT CreateSurface(
            '    LPDDSURFACEDESC2 lpDDSurfaceDesc2,
            '    LPDIRECTDRAWSURFACE7* lplpDDSurface,
            '    IUnknown FAR* pUnkOuter
            ')
            <PreserveSig()> Function CreateSurface(<[In]()> ByRef lpDDSurfaceDesc2 As DDSURFACEDESC2, <Out()> ByRef lplpDDSurface As IDirectDrawSurface4, <[In]()> ByVal pUnkOuter As IntPtr) As DDResult
            '
            'public HRESULT DuplicateSurface(
            '    LPDIRECTDRAWSURFACE7 lpDDSurface,
            '    LPDIRECTDRAWSURFACE7* lplpDupDDSurface
            ')
            <PreserveSig()> Function DuplicateSurface(ByVal lpDDSurface As IDirectDrawSurface4, ByRef lplpDupDDSurface As IDirectDrawSurface4) As DDResult

            ''' <summary>
            ''' The callback runs once for each display mode found. The ByRef description acts as a
            ''' filter on which modes are reported.
            ''' </summary>
            <PreserveSig()> Function EnumDisplayModes(ByVal dwFlags As DDEDM, ByRef lpDDSurfaceDesc As DDSURFACEDESCMON2, ByVal lpContext As IntPtr, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal lpEnumCallback As dEnumCallback) As DDResult
            ''' <summary>
            ''' Uses the version-4 surface callback so that enumerated surfaces arrive as
            ''' IDirectDrawSurface4, matching this interface's CreateSurface.
            ''' </summary>
            <PreserveSig()> Function EnumSurfaces(ByVal dwFlags As DDENUMSURFACES, ByRef lpDDSD As DDSURFACEDESC2, ByVal lpContext As IntPtr, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal lpEnumCallback As dEnumSurfacesCallback4) As DDResult
            <PreserveSig()> Function FlipToGDISurface() As DDResult
            '
            <PreserveSig()> Function GetCaps(ByRef lpDDDriverCaps As DDCAPSstruct, ByRef lpDDHELCaps As DDCAPSstruct) As DDResult
            ''' <summary>
            ''' Fills the description with the current mode's size and pixel format.
            ''' </summary>
            <PreserveSig()> Function GetDisplayMode(ByRef lpDDSurfaceDesc As DDSURFACEDESCMON2) As DDResult
            <PreserveSig()> Function GetFourCCCodes(ByRef lpNumCodes As Integer, ByRef lpCodes As Integer) As DDResult
            ''' <summary>
            ''' Returns the surface that GDI currently draws to.
            ''' </summary>
            <PreserveSig()> Function GetGDISurface(ByRef lplpGDIDDSSurface As IDirectDrawSurface4) As DDResult
            'Public HRESULT GetScanLine(
            '   LPDWORD lpdwScanLine
            ');
            <PreserveSig()> Function GetMonitorFrequency(ByRef lpdwFrequency As Integer) As DDResult

            ''' <summary>
            ''' Reports the scan line the display is currently drawing; returns a failure code while
            ''' in vertical blank.
            ''' </summary>
            <PreserveSig()> Function GetScanLine(ByRef lpdwScanLine As Integer) As DDResult

            ''' <summary>
            ''' Reports whether the display is in vertical blank at the moment of the call.
            ''' </summary>
            <PreserveSig()> Function GetVerticalBlankStatus(ByRef lpbIsInVB As Boolean) As DDResult

            <PreserveSig()> Function Initialize(<[In]()> ByRef lpGUID As Guid) As DDResult
            <PreserveSig()> Function RestoreDisplayMode() As DDResult
            ''' <summary>
            ''' The cooperative level must be set before changing the display mode or creating a
            ''' primary surface. hWnd is the window that owns exclusive access when the DDSCL flags
            ''' request it.
            ''' </summary>
            <PreserveSig()> Function SetCooperativeLevel(ByVal hWnd As IntPtr, ByVal dwFlags As DDSCL) As DDResult
            ''' <summary>
            ''' dwRefreshRate 0 lets the driver choose its default rate for the mode.
            ''' </summary>
            <PreserveSig()> Function SetDisplayMode(ByVal dwWidth As Integer, ByVal dwHeight As Integer, ByVal dwBpp As Integer, ByVal dwRefreshRate As Integer, ByVal dwFlags As DDSDM) As DDResult
            ''' <summary>
            ''' Blocks according to dwFlags until the requested blank phase; hEvent is passed as
            ''' IntPtr.Zero.
            ''' </summary>
            <PreserveSig()> Function WaitForVerticalBlank(ByVal dwFlags As DDWAITVB, ByVal hEvent As IntPtr) As DDResult
            ''' <summary>
            ''' The totals are unsigned DWORDs, so UInteger holds sizes above Integer.MaxValue. The
            ''' caps argument chooses which kind of memory is counted.
            ''' </summary>
            <PreserveSig()> Function GetAvailableVidMem(ByRef lpDDSCaps2 As DDSCAPS2struct, ByRef lpdwTotal As UInteger, ByRef lpdwFree As UInteger) As DDResult
            <PreserveSig()> Function GetSurfaceFromDC(ByVal hdc As IntPtr, ByVal lpDDS As IDirectDrawSurface4) As DDResult
            ''' <summary>
            ''' Restores every surface this object created after a mode change or loss of exclusive
            ''' mode.
            ''' </summary>
            <PreserveSig()> Function RestoreAllSurfaces() As DDResult
            ''' <summary>
            ''' Lets a caller find out whether its cooperative level is still usable before drawing,
            ''' for example after the application was switched away.
            ''' </summary>
            <PreserveSig()> Function TestCooperativeLevel() As DDResult
            <PreserveSig()> Function GetDeviceIdentifier() As DDResult

        End Interface 'IDirectDraw4
#End Region

#Region "IDirectDraw7"
        ''' <summary>
        ''' Same slot order as IDirectDraw4, typed with version-7 surfaces and callbacks, plus
        ''' StartModeTest and EvaluateMode at the end. DirectDrawCreateEx returns this interface.
        ''' </summary>
        <ComVisible(True), Guid(IID_IDirectDraw7), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComImport()> Public Interface IDirectDraw7
            <PreserveSig()> Function Compact() As DDResult

            'public HRESULT CreateClipper(
            '    DWORD dwFlags,
            '    LPDIRECTDRAWCLIPPER FAR* lplpDDClipper,
            '    IUnknown FAR* pUnkOuter
            ')
            <PreserveSig()> Function CreateClipper(<[In](), MarshalAs(UnmanagedType.I4)> ByVal dwFlags As Integer, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef lplpDDClipper As IDirectDrawClipper, <[In]()> ByVal pUnkOuter As IntPtr) As DDResult

            '
            ' Public HRESULT CreatePalette(
            '    DWORD dwFlags,
            '    LPPALETTEENTRY lpDDColorArray,
            '    LPDIRECTDRAWPALETTE FAR* lplpDDPalette,
            '    IUNKNOWN FAR* pUnkOuter
            ')
            <PreserveSig()> Function CreatePalette(<[In](), MarshalAs(UnmanagedType.I4)> ByVal dwFlags As DDPCAPS, <MarshalAs(UnmanagedType.LPArray)> ByVal lpDDColorArray As PALETTEENTRY(), <Out(), MarshalAs(UnmanagedType.Interface)> ByRef lplpDDPalette As IDirectDrawPalette, <[In]()> ByVal pUnkOuter As IntPtr) As DDResult
            'Public HRESULT CreateSurface(
            '    LPDDSURFACEDESC2 lpDDSurfaceDesc2,
            '    LPDIRECTDRAWSURFACE7* lplpDDSurface,
            '    IUnknown FAR* pUnkOuter
            ')
            <PreserveSig()> Function CreateSurface(<[In](), MarshalAs(UnmanagedType.Struct)> ByRef lpDDSurfaceDesc2 As DDSURFACEDESC2, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef lplpDDSurface As IDirectDrawSurface7, <[In]()> ByVal pUnkOuter As IntPtr) As DDResult

            'public HRESULT DuplicateSurface(
            '    LPDIRECTDRAWSURFACE7 lpDDSurface,
            '    LPDIRECTDRAWSURFACE7* lplpDupDDSurface
            ')
            <PreserveSig()> Function DuplicateSurface(ByVal lpDDSurface As IDirectDrawSurface7, ByRef lplpDupDDSurface As IDirectDrawSurface7) As DDResult

            <PreserveSig()> Function EnumDisplayModes(ByVal dwFlags As DDEDM, ByRef lpDDSurfaceDesc As DDSURFACEDESCMON2, ByVal lpContext As IntPtr, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal lpEnumCallback As dEnumCallback) As DDResult
            ''' <summary>
            ''' Enumerated surfaces arrive through the version-7 callback, matching this interface's
            ''' surface type.
            ''' </summary>
            <PreserveSig()> Function EnumSurfaces(ByVal dwFlags As DDENUMSURFACES, ByRef lpDDSD As DDSURFACEDESC2, ByVal lpContext As IntPtr, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal lpEnumCallback As dEnumSurfacesCallback) As DDResult
            <PreserveSig()> Function FlipToGDISurface() As DDResult
            'public HRESULT GetCaps(
            '    LPDDCAPS_DX7 lpDDDriverCaps,
            '    LPDDCAPS_DX7 lpDDHELCaps
            ')
            <PreserveSig()> Function GetCaps(ByRef lpDDDriverCaps As DDCAPSstruct, ByRef lpDDHELCaps As DDCAPSstruct) As DDResult
            <PreserveSig()> Function GetDisplayMode(ByRef lpDDSurfaceDesc As DDSURFACEDESCMON2) As DDResult
            <PreserveSig()> Function GetFourCCCodes(ByRef lpNumCodes As Integer, ByRef lpCodes As Integer) As DDResult
            ''' <summary>
            ''' Out makes the marshaler treat the surface reference purely as a result.
            ''' </summary>
            <PreserveSig()> Function GetGDISurface(<Out()> ByRef lplpGDIDDSSurface As IDirectDrawSurface7) As DDResult
            'Public HRESULT GetScanLine(
            '   LPDWORD lpdwScanLine
            ');
            <PreserveSig()> Function GetMonitorFrequency(ByRef lpdwFrequency As Integer) As DDResult

            <PreserveSig()> Function GetScanLine(ByRef lpdwScanLine As Integer) As DDResult

            <PreserveSig()> Function GetVerticalBlankStatus(ByRef lpbIsInVB As Boolean) As DDResult

            <PreserveSig()> Function Initialize(<[In]()> ByRef lpGUID As Guid) As DDResult
            <PreserveSig()> Function RestoreDisplayMode() As DDResult
            ''' <summary>
            ''' Both arguments are passed by value as 32-bit values, the flags explicitly as I4 to
            ''' match the native DWORD.
            ''' </summary>
            <PreserveSig()> Function SetCooperativeLevel(<[In]()> ByVal hWnd As IntPtr, <[In](), MarshalAs(UnmanagedType.I4)> ByVal dwFlags As DDSCL) As DDResult
            <PreserveSig()> Function SetDisplayMode(ByVal dwWidth As Integer, ByVal dwHeight As Integer, ByVal dwBpp As Integer, ByVal dwRefreshRate As Integer, ByVal dwFlags As DDSDM) As DDResult
            <PreserveSig()> Function WaitForVerticalBlank(<[In](), MarshalAs(UnmanagedType.I4)> ByVal dwFlags As DDWAITVB, ByVal hEvent As IntPtr) As DDResult
            <PreserveSig()> Function GetAvailableVidMem(ByRef lpDDSCaps2 As DDSCAPS2struct, ByRef lpdwTotal As UInteger, ByRef lpdwFree As UInteger) As DDResult
            ''' <summary>
            ''' Finds the surface, created by this DirectDraw object, that owns the given device
            ''' context.
            ''' </summary>
            <PreserveSig()> Function GetSurfaceFromDC(ByVal hdc As IntPtr, <Out()> ByRef lpDDS As IDirectDrawSurface7) As DDResult
            <PreserveSig()> Function RestoreAllSurfaces() As DDResult
            <PreserveSig()> Function TestCooperativeLevel() As DDResult
            <PreserveSig()> Function GetDeviceIdentifier() As DDResult

            ''' <summary>
            ''' Use this function to begin a mode test rather than SetDisplayMode. 
            ''' </summary>
            <PreserveSig()> Function StartModeTest(ByRef lpModesToTest As Size, ByVal dwNumEntries As Integer, ByVal dwFlags As DDSMT) As DDResult
            ''' <summary>
            ''' Called during a mode test started by StartModeTest; pSecondsUntilTimeout receives
            ''' the time left before the test ends.
            ''' </summary>
            <PreserveSig()> Function EvaluateMode(ByVal dwFlags As Integer, ByRef pSecondsUntilTimeout As Integer) As DDResult
        End Interface 'IDirectDraw7
#End Region

#Region "IDirectDrawClipper"
		''' <summary>
		''' A clipper is attached to a surface with SetClipper. SetHWnd makes it follow a window's
		''' visible region, while GetClipList and SetClipList read or set the rectangles directly.
		''' </summary>
		<ComVisible(True), Guid(IID_IDirectDrawClipper), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComImport()> Public Interface IDirectDrawClipper
			''' <summary>
			''' lpdwSize is in and out: it gives the buffer size and receives the size the clip list
			''' needs.
			''' </summary>
			<PreserveSig()> Function GetClipList(ByRef lpRect As WinAPI.RECT, ByRef lpClipList As WinAPI.RGNDATA, ByRef lpdwSize As Integer) As DDResult
			<PreserveSig()> Function GetHWnd(ByRef lphWnd As IntPtr) As DDResult
			''' <summary>
			''' Binds a clipper object to a version-7 DirectDraw object.
			''' </summary>
			<PreserveSig()> Function Initialize(ByVal lpDD As IDirectDraw7, ByVal dwFlags As Integer) As DDResult
			''' <summary>
			''' Lets a caller skip rereading the clip list when the window's visible region has not
			''' changed.
			''' </summary>
			<PreserveSig()> Function IsClipListChanged(ByRef lpbChanged As Boolean) As DDResult
			<PreserveSig()> Function SetClipList(ByRef lpClipList As WinAPI.RGNDATA, ByVal dwFlags As Integer) As DDResult
			<PreserveSig()> Function SetHWnd(ByVal dwFlags As Integer, ByVal hWnd As IntPtr) As DDResult
		End Interface
#End Region

#Region "IDirectDrawColorControl"
		<ComVisible(True), Guid(IID_IDirectDrawColorControl), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComImport()> Public Interface IDirectDrawColorControl
			''' <summary>
			''' Reads and writes the settings held in a DDCOLORKEY-style control structure,
			''' DDCOLORCONTROL, whose flags say which fields are valid.
			''' </summary>
			<PreserveSig()> Function GetColorControls(ByRef lpColorControl As DDCOLORCONTROL) As DDResult
			<PreserveSig()> Function SetColorControls(ByRef lpColorControl As DDCOLORCONTROL) As DDResult
		End Interface
#End Region

#Region "IDirectDrawGammaControl"
		<ComVisible(True), Guid(IID_IDirectDrawGammaControl), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComImport()> Public Interface IDirectDrawGammaControl
			''' <summary>
			''' Reads or replaces the whole red, green and blue ramp in one DDGAMMARAMP structure.
			''' </summary>
			<PreserveSig()> Function GetGammaRamp(ByVal dwFlags As Integer, ByRef lpRampData As DDGAMMARAMP) As DDResult
			<PreserveSig()> Function SetGammaRamp(ByVal dwFlags As Integer, ByRef lpRampData As DDGAMMARAMP) As DDResult
		End Interface
#End Region

#Region "IDirectDrawPalette"
		''' <summary>
		''' Palette objects come from CreatePalette and are attached to a surface with SetPalette.
		''' </summary>
		<ComVisible(True), Guid(IID_IDirectDrawPalette), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComImport()> Public Interface IDirectDrawPalette
			<PreserveSig()> Function GetCaps(ByRef lpdwCaps As DDPCAPS) As DDResult
			''' <summary>
			''' The array is passed as a pointer to its first element and the native side fills
			''' dwNumEntries entries starting at dwBase. The array must hold at least that many
			''' entries.
			''' </summary>
			<PreserveSig()> Function GetEntries(ByVal dwFlags As Integer, ByVal dwBase As Integer, ByVal dwNumEntries As Integer, <MarshalAs(UnmanagedType.LPArray)> ByVal lpEntries As PALETTEENTRY()) As DDResult
			<PreserveSig()> Function Initialize(ByVal lpDD As IDirectDraw7, ByVal dwFlags As Integer, ByRef lpDDColorTable As PALETTEENTRY) As DDResult
			''' <summary>
			''' Same rule as GetEntries: the array must contain at least dwCount entries, written
			''' from dwStartingEntry on.
			''' </summary>
			<PreserveSig()> Function SetEntries(ByVal dwFlags As Integer, ByVal dwStartingEntry As Integer, ByVal dwCount As Integer, <MarshalAs(UnmanagedType.LPArray)> ByVal lpEntries As PALETTEENTRY()) As DDResult

		End Interface
#End Region

#Region "IDirectDrawSurface4"
        ''' <summary>
        ''' Same slot order as IDirectDrawSurface7 up to ChangeUniquenessValue, with parameters
        ''' typed as version-4 surfaces and DirectDraw objects.
        ''' </summary>
        <ComVisible(True), Guid(IID_IDirectDrawSurface4), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComImport()> Public Interface IDirectDrawSurface4
            ''' <summary>
            ''' Attaches another surface, typically a back buffer or Z-buffer, to this one.
            ''' </summary>
            <PreserveSig()> Function AddAttachedSurface(ByVal lpDDSAttachedSurface As IDirectDrawSurface4) As DDResult
            'public HRESULT AddOverlayDirtyRect (
            '    LPRECT lpRect
            ')
            <PreserveSig()> Function AddOverlayDirtyRect(ByRef lpRect As WinAPI.RECT) As DDResult

            'public HRESULT Blt(
            '    LPRECT lpDestRect,
            '    LPDIRECTDRAWSURFACE7 lpDDSrcSurface,
            '    LPRECT lpSrcRect,
            '    DWORD dwFlags,
            '    LPDDBLTFX lpDDBltFX
            ')
            <PreserveSig()> Function Blt(<[In]()> ByRef lpDestRect As WinAPI.RECT, ByVal lpDDSrcSurface As IDirectDrawSurface4, <[In]()> ByRef lpSrcRect As WinAPI.RECT, ByVal dwFlags As DDBLT, <[In]()> ByRef lpDDBltFX As LPDDBLTFXINT) As DDResult

            'public HRESULT BltBatch (
            '    LPDDBLTBATCH lpDDBltBatch,
            '    DWORD dwCount,
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function BltBatch(ByRef lpDDBltBatch As DDBLTBATCH, ByVal dwCount As Integer, ByVal dwFlags As Integer) As DDResult

            'public HRESULT BltFast (
            '    DWORD dwX,
            '    DWORD dwY,
            '    LPDIRECTDRAWSURFACE7 lpDDSrcSurface,
            '    LPRECT lpSrcRect,
            '    DWORD dwTrans)
            <PreserveSig()> Function BltFast(ByVal dwX As Integer, ByVal dwY As Integer, ByVal lpDDSrcSurface As IDirectDrawSurface4, ByRef lpSrcRect As WinAPI.RECT, ByVal dwTrans As DDBLTFAST) As DDResult

            'public HRESULT DeleteAttachedSurface (
            '    DWORD dwFlags,
            '    LPDIRECTDRAWSURFACE7 lpDDSAttachedSurface
            ')
            <PreserveSig()> Function DeleteAttachedSurface(ByVal dwFlags As Integer, ByVal lpDDSAttachedSurface As IDirectDrawSurface4) As DDResult

            'public HRESULT EnumAttachedSurfaces (
            ' LPVOID lpContext,
            '    LPDDENUMSURFACESCALLBACK7 lpEnumSurfacesCallback
            ')
            <PreserveSig()> Function EnumAttachedSurfaces(ByVal lpContext As IntPtr, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal lpEnumSurfacesCallback As dEnumSurfacesCallback4) As DDResult

            'public HRESULT EnumOverlayZOrders (
            '    DWORD dwFlags,
            '    LPVOID lpContext,
            '    LPDDENUMSURFACESCALLBACK7 lpfnCallback
            ')
            <PreserveSig()> Function EnumOverlayZOrders(ByVal dwFlags As Integer, ByVal lpContext As IntPtr, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal lpfnCallback As dEnumSurfacesCallback4) As DDResult

            'public HRESULT Flip (
            '    LPDIRECTDRAWSURFACE7 lpDDSurfaceTargetOverride,
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function Flip(ByVal lpDDSurfaceTargetOverride As IDirectDrawSurface4, ByVal dwFlags As DDFLIP) As DDResult

            'public HRESULT GetAttachedSurface (
            '    LPDDSCAPS2 lpDDSCaps,
            '    LPDIRECTDRAWSURFACE7 * lplpDDAttachedSurface
            ')
            <PreserveSig()> Function GetAttachedSurface(ByRef lpDDSCaps As DDSCAPS2struct, ByRef lplpDDAttachedSurface As IDirectDrawSurface4) As DDResult

            'public HRESULT GetBltStatus (
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function GetBltStatus(ByVal dwFlags As DDGBS) As DDResult

            'public HRESULT GetCaps (
            '    LPDDSCAPS2 lpDDSCaps
            ')
            <PreserveSig()> Function GetCaps(ByRef lpDDSCaps As DDSCAPSstruct) As DDResult

            'public HRESULT GetClipper (
            '    LPDIRECTDRAWCLIPPER* lplpDDClipper
            ')
            <PreserveSig()> Function GetClipper(ByRef lplpDDClipper As IDirectDrawClipper) As DDResult

            'public HRESULT GetColorKey(
            '    DWORD dwFlags,
            '    LPDDCOLORKEY lpDDColorKey
            ')
            <PreserveSig()> Function GetColorKey(ByVal dwFlags As DDCKEY, ByRef lpDDColorKey As DDCOLORKEY) As DDResult

            'public HRESULT GetDC (
            '    HDC* lphDC
            ')
            <PreserveSig()> Function GetDC(ByRef hDC As IntPtr) As DDResult

            'public HRESULT GetFlipStatus (
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function GetFlipStatus(ByVal dwFlags As DDGFS) As DDResult

            'public HRESULT GetOverlayPosition (
            '    LPLONG lplX,
            '    LPLONG lplY
            ')
            <PreserveSig()> Function GetOverlayPosition(ByRef lplX As Integer, ByRef lplY As Integer) As DDResult

            'public HRESULT GetPalette (
            '    LPDIRECTDRAWPALETTE lplpDDPalette
            ')
            <PreserveSig()> Function GetPalette(ByRef lplpDDPalette As IDirectDrawPalette) As DDResult

            'public HRESULT GetPixelFormat (
            '    LPDDPIXELFORMAT lpDDPixelFormat
            ')
            <PreserveSig()> Function GetPixelFormat(ByRef lpDDPixelFormat As DDPIXELFORMAT) As DDResult

            'public HRESULT GetSurfaceDesc (
            '    LPDDSURFACEDESC2 lpDDSurfaceDesc
            ')
            <PreserveSig()> Function GetSurfaceDesc(ByRef lpDDSurfaceDesc As DDSURFACEDESC2) As DDResult

            'public HRESULT Initialize (
            '   LPDIRECTDRAW lpDD,
            '    LPDDSURFACEDESC2 lpDDSurfaceDesc
            ')
            <PreserveSig()> Function Initialize(ByVal lpDD As IDirectDraw4, ByRef lpDDSurfaceDesc As DDSURFACEDESC2) As DDResult

            'public HRESULT IsLost ( )
            <PreserveSig()> Function IsLost() As DDResult

            'public HRESULT Lock(
            '    LPRECT lpDestRect,
            '    LPDDSURFACEDESC2 lpDDSurfaceDesc,
            '    DWORD dwFlags,
            '    HANDLE hEvent
            ')
            <PreserveSig()> Function Lock(ByRef lpDestRect As WinAPI.RECT, ByRef lpDDSurfaceDesc As DDSURFACEDESC2, ByVal dwFlags As DDLOCK, ByVal hEvent As IntPtr) As DDResult

            'public HRESULT ReleaseDC (
            '    HDC hDC
            ')
            <PreserveSig()> Function ReleaseDC(ByVal hDC As IntPtr) As DDResult

            'public HRESULT Restore ( )
            <PreserveSig()> Function Restore() As DDResult

            'public HRESULT SetClipper(
            '    LPDIRECTDRAWCLIPPER lpDDClipper
            ')
            <PreserveSig()> Function SetClipper(ByVal lpDDClipper As IDirectDrawClipper) As DDResult

            'public HRESULT SetColorKey(
            '    DWORD dwFlags,
            '    LPDDCOLORKEY lpDDColorKey
            ')
            <PreserveSig()> Function SetColorKey(ByVal dwFlags As DDCKEY, ByRef lpDDColorKey As DDCOLORKEY) As DDResult

            'public HRESULT SetOverlayPosition(
            '    LONG lX,
            '    LONG lY
            ')
            <PreserveSig()> Function SetOverlayPosition(ByVal lX As Integer, ByVal lY As Integer) As DDResult

            'public HRESULT SetPalette (
            '    LPDIRECTDRAWPALETTE lpDDPalette
            ');
            <PreserveSig()> Function SetPalette(ByVal lpDDPalette As IDirectDrawPalette) As DDResult

            'public HRESULT Unlock (
            '    LPRECT lpRect
            ')
            <PreserveSig()> Function Unlock(ByVal lpSurfaceData As IntPtr) As DDResult

            'public HRESULT UpdateOverlay(
            '    LPRECT lpSrcRect,
            '    LPDIRECTDRAWSURFACE7 lpDDDestSurface,
            '    LPRECT lpDestRect,
            '    DWORD dwFlags,
            '    LPDDOVERLAYFX lpDDOverlayFx
            ')
            <PreserveSig()> Function UpdateOverlay() As Integer

            'public HRESULT UpdateOverlayDisplay (
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function UpdateOverlayDisplay() As Integer

            'public HRESULT UpdateOverlayZOrder(
            '    DWORD dwFlags,
            '    LPDIRECTDRAWSURFACE7 lpDDSReference
            ')
            <PreserveSig()> Function UpdateOverlayZOrder() As Integer

            ''' <summary>
            ''' Returns the DirectDraw object that created this surface, as IDirectDraw4.
            ''' </summary>
            <PreserveSig()> Function GetDDInterface(ByRef lplpDD As IDirectDraw4) As Integer

            ' public HRESULT PageLock(
            '   DWORD dwFlags
            ')
            <PreserveSig()> Function PageLock() As Integer

            'public HRESULT PageUnlock(
            '   DWORD dwFlags
            ')
            <PreserveSig()> Function PageUnlock() As Integer

            'public HRESULT SetSurfaceDesc(
            '    LPDDSURFACEDESC2 lpddsd2,
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function SetSurfaceDesc(ByRef lpddsd2 As DDSURFACEDESC2, ByVal dwFlags As Integer) As Integer

            ''' <summary>
            ''' Every declaration here holds one vtable slot whether or not it is ever called.
            ''' Removing an entry shifts every later method onto the wrong native function.
            ''' </summary>
            <PreserveSig()> Function SetPrivateData() As Integer

            'public HRESULT GetPrivateData (
            '    REFGUID guidTag,
            '    LPVOID lpBuffer,
            '    LPDWORD lpBuffersize
            ')
            <PreserveSig()> Function GetPrivateData() As Integer

            'public HRESULT FreePrivateData(
            '    REFGUID guidTag
            ')

            <PreserveSig()> Function FreePrivateData() As Integer

            'public HRESULT GetUniquenessValue(
            '    LPDWORD lplpValue
            ')
            <PreserveSig()> Function GetUniquenessValue() As Integer

            'public HRESULT ChangeUniquenessValue(
            <PreserveSig()> Function ChangeUniquenessValue() As Integer
        End Interface
#End Region

#Region "IDirectDrawSurface7"
        ''' <summary>
        ''' Version-7 surface interface returned by IDirectDraw7.CreateSurface. Lock must be paired
        ''' with Unlock and GetDC with ReleaseDC. After IsLost reports a lost surface, Restore must
        ''' succeed before the surface is drawn again.
        ''' </summary>
        <ComVisible(True), Guid(IID_IDirectDrawSurface7), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComImport()> Public Interface IDirectDrawSurface7
            ''' <summary>
            ''' Attaches another version-7 surface, such as a back buffer, to this one.
            ''' </summary>
            <PreserveSig()> Function AddAttachedSurface(ByVal lpDDSAttachedSurface As IDirectDrawSurface7) As DDResult
            'public HRESULT AddOverlayDirtyRect (
            '    LPRECT lpRect
            ')
            <PreserveSig()> Function AddOverlayDirtyRect(ByRef lpRect As WinAPI.RECT) As DDResult


            'public HRESULT Blt(
            '    LPRECT lpDestRect,
            '    LPDIRECTDRAWSURFACE7 lpDDSrcSurface,
            '    LPRECT lpSrcRect,
            '    DWORD dwFlags,
            '    LPDDBLTFX lpDDBltFX
            ')
            <PreserveSig()> Function Blt(<[In](), MarshalAs(UnmanagedType.Struct)> ByRef lpDestRect As WinAPI.RECT, <[In](), MarshalAs(UnmanagedType.Interface)> ByVal lpDDSrcSurface As IDirectDrawSurface7, <[In](), MarshalAs(UnmanagedType.Struct)> ByRef lpSrcRect As WinAPI.RECT, <[In](), MarshalAs(UnmanagedType.I4)> ByVal dwFlags As DDBLT, <[In](), MarshalAs(UnmanagedType.Struct)> ByRef lpDDBltFX As LPDDBLTFXINT) As DDResult

            'public HRESULT BltBatch (
            '    LPDDBLTBATCH lpDDBltBatch,
            '    DWORD dwCount,
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function BltBatch(<MarshalAs(UnmanagedType.LPArray)> ByVal lpDDBltBatch As DDBLTBATCH(), ByVal dwCount As Integer, ByVal dwFlags As Integer) As DDResult


            'public HRESULT BltFast (
            '    DWORD dwX,
            '    DWORD dwY,
            '    LPDIRECTDRAWSURFACE7 lpDDSrcSurface,
            '    LPRECT lpSrcRect,
            '    DWORD dwTrans)

            <PreserveSig()> Function BltFast(<[In](), MarshalAs(UnmanagedType.I4)> ByVal dwX As Integer, <[In](), MarshalAs(UnmanagedType.I4)> ByVal dwY As Integer, <[In](), MarshalAs(UnmanagedType.Interface)> ByVal lpDDSrcSurface As IDirectDrawSurface7, <[In](), MarshalAs(UnmanagedType.Struct)> ByRef lpSrcRect As WinAPI.RECT, <[In](), MarshalAs(UnmanagedType.I4)> ByVal dwTrans As DDBLTFAST) As DDResult

            'public HRESULT DeleteAttachedSurface (
            '    DWORD dwFlags,
            '    LPDIRECTDRAWSURFACE7 lpDDSAttachedSurface
            ')
            <PreserveSig()> Function DeleteAttachedSurface(ByVal dwFlags As Integer, ByVal lpDDSAttachedSurface As IDirectDrawSurface7) As DDResult

            'public HRESULT EnumAttachedSurfaces (
            ' LPVOID lpContext,
            '    LPDDENUMSURFACESCALLBACK7 lpEnumSurfacesCallback
            ')
            <PreserveSig()> Function EnumAttachedSurfaces(ByVal lpContext As IntPtr, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal lpEnumSurfacesCallback As dEnumSurfacesCallback) As DDResult

            'public HRESULT EnumOverlayZOrders (
            '    DWORD dwFlags,
            '    LPVOID lpContext,
            '    LPDDENUMSURFACESCALLBACK7 lpfnCallback
            ')
            <PreserveSig()> Function EnumOverlayZOrders(ByVal dwFlags As Integer, ByVal lpContext As IntPtr, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal lpfnCallback As dEnumSurfacesCallback) As DDResult

            'public HRESULT Flip (
            '    LPDIRECTDRAWSURFACE7 lpDDSurfaceTargetOverride,
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function Flip(ByVal lpDDSurfaceTargetOverride As IDirectDrawSurface7, ByVal dwFlags As DDFLIP) As DDResult

            'public HRESULT GetAttachedSurface (
            '    LPDDSCAPS2 lpDDSCaps,
            '    LPDIRECTDRAWSURFACE7 * lplpDDAttachedSurface
            ')
            <PreserveSig()> Function GetAttachedSurface(ByRef lpDDSCaps As DDSCAPS2struct, <Out()> ByRef lplpDDAttachedSurface As IDirectDrawSurface7) As DDResult

            'public HRESULT GetBltStatus (
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function GetBltStatus(ByVal dwFlags As DDGBS) As DDResult

            'public HRESULT GetCaps (
            '    LPDDSCAPS2 lpDDSCaps
            ')
            <PreserveSig()> Function GetCaps(ByRef lpDDSCaps As DDSCAPSstruct) As DDResult

            'public HRESULT GetClipper (
            '    LPDIRECTDRAWCLIPPER* lplpDDClipper
            ')
            <PreserveSig()> Function GetClipper(<Out()> ByRef lplpDDClipper As IDirectDrawClipper) As DDResult

            'public HRESULT GetColorKey(
            '    DWORD dwFlags,
            '    LPDDCOLORKEY lpDDColorKey
            ')
            <PreserveSig()> Function GetColorKey(ByVal dwFlags As DDCKEY, ByRef lpDDColorKey As DDCOLORKEY) As DDResult

            'public HRESULT GetDC (
            '    HDC* lphDC
            ')
            <PreserveSig()> Function GetDC(ByRef hDC As IntPtr) As DDResult

            'public HRESULT GetFlipStatus (
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function GetFlipStatus(ByVal dwFlags As DDGFS) As DDResult

            'public HRESULT GetOverlayPosition (
            '    LPLONG lplX,
            '    LPLONG lplY
            ')
            <PreserveSig()> Function GetOverlayPosition(ByRef lplX As Integer, ByRef lplY As Integer) As DDResult

            'public HRESULT GetPalette (
            '    LPDIRECTDRAWPALETTE lplpDDPalette
            ')
            <PreserveSig()> Function GetPalette(<Out()> ByRef lplpDDPalette As IDirectDrawPalette) As DDResult

            'public HRESULT GetPixelFormat (
            '    LPDDPIXELFORMAT lpDDPixelFormat
            ')
            <PreserveSig()> Function GetPixelFormat(ByRef lpDDPixelFormat As DDPIXELFORMAT) As DDResult

            'public HRESULT GetSurfaceDesc (
            '    LPDDSURFACEDESC2 lpDDSurfaceDesc
            ')
            <PreserveSig()> Function GetSurfaceDesc(ByRef lpDDSurfaceDesc As DDSURFACEDESC2) As DDResult

            'public HRESULT Initialize (
            '   LPDIRECTDRAW lpDD,
            '    LPDDSURFACEDESC2 lpDDSurfaceDesc
            ')
            <PreserveSig()> Function Initialize(ByVal lpDD As IDirectDraw7, ByRef lpDDSurfaceDesc As DDSURFACEDESC2) As DDResult

            'public HRESULT IsLost ( )
            <PreserveSig()> Function IsLost() As DDResult

            'public HRESULT Lock(
            '    LPRECT lpDestRect,
            '    LPDDSURFACEDESC2 lpDDSurfaceDesc,
            '    DWORD dwFlags,
            '    HANDLE hEvent
            ')
            <PreserveSig()> Function Lock(ByRef lpDestRect As WinAPI.RECT, ByRef lpDDSurfaceDesc As DDSURFACEDESC2, ByVal dwFlags As DDLOCK, ByVal hEvent As IntPtr) As DDResult

            'public HRESULT ReleaseDC (
            '    HDC hDC
            ')
            <PreserveSig()> Function ReleaseDC(ByVal hDC As IntPtr) As DDResult

            'public HRESULT Restore ( )
            <PreserveSig()> Function Restore() As DDResult

            'public HRESULT SetClipper(
            '    LPDIRECTDRAWCLIPPER lpDDClipper
            ')
            <PreserveSig()> Function SetClipper(ByVal lpDDClipper As IDirectDrawClipper) As DDResult

            'public HRESULT SetColorKey(
            '    DWORD dwFlags,
            '    LPDDCOLORKEY lpDDColorKey
            ')
            <PreserveSig()> Function SetColorKey(ByVal dwFlags As DDCKEY, ByRef lpDDColorKey As DDCOLORKEY) As DDResult

            'public HRESULT SetOverlayPosition(
            '    LONG lX,
            '    LONG lY
            ')
            <PreserveSig()> Function SetOverlayPosition(ByVal lX As Integer, ByVal lY As Integer) As DDResult

            'public HRESULT SetPalette (
            '    LPDIRECTDRAWPALETTE lpDDPalette
            ');
            <PreserveSig()> Function SetPalette(ByVal lpDDPalette As IDirectDrawPalette) As DDResult

            'public HRESULT Unlock (
            '    LPRECT lpRect
            ')
            <PreserveSig()> Function Unlock(ByVal lpSurfaceData As IntPtr) As DDResult

            'public HRESULT UpdateOverlay(
            '    LPRECT lpSrcRect,
            '    LPDIRECTDRAWSURFACE7 lpDDDestSurface,
            '    LPRECT lpDestRect,
            '    DWORD dwFlags,
            '    LPDDOVERLAYFX lpDDOverlayFx
            ')
            <PreserveSig()> Function UpdateOverlay() As Integer

            'public HRESULT UpdateOverlayDisplay (
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function UpdateOverlayDisplay() As Integer

            'public HRESULT UpdateOverlayZOrder(
            '    DWORD dwFlags,
            '    LPDIRECTDRAWSURFACE7 lpDDSReference
            ')
            <PreserveSig()> Function UpdateOverlayZOrder() As Integer

            ''' <summary>
            ''' Returns the IDirectDraw7 that created this surface; Out makes the reference a pure
            ''' result.
            ''' </summary>
            <PreserveSig()> Function GetDDInterface(<Out()> ByRef lplpDD As IDirectDraw7) As Integer

            ' public HRESULT PageLock(
            '   DWORD dwFlags
            ')
            <PreserveSig()> Function PageLock() As Integer

            'public HRESULT PageUnlock(
            '   DWORD dwFlags
            ')
            <PreserveSig()> Function PageUnlock() As Integer

            'public HRESULT SetSurfaceDesc(
            '    LPDDSURFACEDESC2 lpddsd2,
            '    DWORD dwFlags
            ')
            <PreserveSig()> Function SetSurfaceDesc(ByRef lpddsd2 As DDSURFACEDESC2, ByVal dwFlags As Integer) As Integer

            ''' <summary>
            ''' These private-data entries keep their slots so the version-7-only members that
            ''' follow sit at the right positions.
            ''' </summary>
            <PreserveSig()> Function SetPrivateData() As Integer

            'public HRESULT GetPrivateData (
            '    REFGUID guidTag,
            '    LPVOID lpBuffer,
            '    LPDWORD lpBuffersize
            ')
            <PreserveSig()> Function GetPrivateData() As Integer

            'public HRESULT FreePrivateData(
            '    REFGUID guidTag
            ')

            <PreserveSig()> Function FreePrivateData() As Integer

            'public HRESULT GetUniquenessValue(
            '    LPDWORD lplpValue
            ')
            <PreserveSig()> Function GetUniquenessValue() As Integer

            'public HRESULT ChangeUniquenessValue(
            <PreserveSig()> Function ChangeUniquenessValue() As Integer

            ''' <summary>
            ''' SetPriority, GetPriority, SetLOD and GetLOD exist only on IDirectDrawSurface7. They
            ''' make it four slots longer than IDirectDrawSurface4.
            ''' </summary>
            <PreserveSig()> Function SetPriority() As Integer
            <PreserveSig()> Function GetPriority() As Integer
            <PreserveSig()> Function SetLOD() As Integer
            <PreserveSig()> Function GetLOD() As Integer


        End Interface
#End Region


#Region "Callbacks"
		''' <summary>
		''' Callback for DirectDrawEnumerate. lpGUID identifies the driver and can be passed on to
		''' DirectDrawCreateEx; lpContext is whatever the caller supplied to the enumeration.
		''' </summary>
		Public Delegate Function dDDEnumCallback(ByRef lpGUID As Guid, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDriverDescription As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDriverName As String, ByVal lpContext As IntPtr) As DDResult
		''' <summary>
		''' Callback for DirectDrawEnumerateEx: the same as the plain form plus hm, the monitor
		''' handle for the device.
		''' </summary>
		Public Delegate Function dDDEnumCallbackEX(ByRef lpGUID As Guid, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDriverDescription As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDriverName As String, ByVal lpContext As IntPtr, ByVal hm As IntPtr) As DDResult
		''' <summary>
		''' Called once per display mode by EnumDisplayModes; the DDENUMRET result tells DirectDraw
		''' whether to keep enumerating.
		''' </summary>
		Public Delegate Function dEnumCallback(ByRef lpDDModeDesc As DDSURFACEDESCMON2, ByVal lpContext As IntPtr) As DDENUMRET
		''' <summary>
		''' Surface callback for the version-7 enumeration methods. The surface and description
		''' belong to the current item.
		''' </summary>
		Public Delegate Function dEnumSurfacesCallback(ByVal lpDDSurface As IDirectDrawSurface7, ByRef pDDSurfaceDesc As DDSURFACEDESC2, ByVal lpContext As IntPtr) As DDENUMRET
		''' <summary>
		''' Version-4 twin of dEnumSurfacesCallback, used by IDirectDraw4 and IDirectDrawSurface4
		''' enumerations.
		''' </summary>
		Public Delegate Function dEnumSurfacesCallback4(ByVal lpDDSurface As IDirectDrawSurface4, ByRef pDDSurfaceDesc As DDSURFACEDESC2, ByVal lpContext As IntPtr) As DDENUMRET
#End Region

#End Region

	End Class
End Namespace
