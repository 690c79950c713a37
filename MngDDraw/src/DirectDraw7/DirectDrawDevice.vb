' Wraps a DirectDraw 7 COM object so managed code can create surfaces, palettes and clippers,
' enumerate display modes, query capabilities and video memory, and convert colours between
' System.Drawing.Color and the current display pixel format. Every Create* call records the new
' COM object in a tracking list. ReleaseMngSurface walks those lists, and ReleaseObjects (reached
' from Dispose) frees them all before the device itself. Display-mode and surface enumeration go
' through native callbacks that append to a shared list field, so each enumeration overwrites the
' previous result. SetCooperativeLevel must be called before Dispose can return the window to
' normal cooperative level, because it stores the window handle that Dispose reuses.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports MngDDraw.DirectDraw.API
Imports MngDDraw.DirectDraw

Namespace DirectDraw7
Public Class DirectDrawDevice
    Implements IDisposable

    Public Event CooperativeLevelChanged(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' The underlying IDirectDraw7 instance; each constructor fills it, and almost every member
    ''' calls through it.
    ''' </summary>
    Protected DD As IDirectDraw7
    ''' <summary>
    ''' Window handle from the last successful SetCooperativeLevel; ReleaseObjects passes it back
    ''' with DDSCL.NORMAL during teardown.
    ''' </summary>
    Private mainFrmHwnd As IntPtr

    ''' <summary>
    ''' Raw COM objects returned by CreateSurface, CreatePalette and CreateClipper;
    ''' ReleaseMngSurface releases each one and then clears the list.
    ''' </summary>
    Friend SurfaceList As New List(Of MngDDraw.DirectDraw.API.IDirectDrawSurface7)
    Friend PaletteList As New List(Of MngDDraw.DirectDraw.API.IDirectDrawPalette)
    Friend ClipperList As New List(Of MngDDraw.DirectDraw.API.IDirectDrawClipper)

    ''' <summary>
    ''' Managed wrapper objects that ReleaseMngSurface disposes before it releases the raw COM
    ''' lists.
    ''' </summary>
    Friend SurfaceListM As New List(Of DirectDrawSurface)
    Friend PaletteListM As New List(Of DirectDrawPalette)
    Friend ClipperListM As New List(Of DirectDrawClipper)
    ''' <summary>
    ''' Set by Dispose(Boolean) even when teardown raised errors, so a second Dispose does nothing.
    ''' </summary>
    Private disposedValue As Boolean

    Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' With On Error Resume Next, a failure anywhere in teardown cannot stop disposedValue from
        ' being set.
        On Error Resume Next
        If Not Me.disposedValue Then
            ReleaseObjects()
        End If
        Me.disposedValue = True

    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Teardown order: restore normal cooperative level, release every tracked object and the
    ''' display mode, then release the DirectDraw object itself so nothing it owns outlives it.
    ''' </summary>
    Protected Sub ReleaseObjects()
        ' ReleaseSurfaces has no handler of its own, so any error raised inside it resumes here at
        ' the next statement and DD is still released.
        On Error Resume Next

        If Not DD Is Nothing Then
            DD.SetCooperativeLevel(mainFrmHwnd, MngDDraw.DirectDraw.DDSCL.NORMAL)
        End If
        ReleaseSurfaces()
        DXLibMng.COM.ReleaseInstance(DD)
        DD = Nothing
        _IsActive = False
    End Sub

    ''' <summary>
    ''' Disposes the managed wrappers first, then releases the raw COM objects, then clears the
    ''' cached primary surface so CreatePrimarySurface builds a new one next time.
    ''' </summary>
    Public Sub ReleaseMngSurface()
        On Error Resume Next
        If SurfaceListM.Count <> 0 Then
            ' Loops over an array copy, so the loop does not depend on the list staying unchanged
            ' while each wrapper is disposed.
            Dim SurfaceArr() As DirectDrawSurface = SurfaceListM.ToArray
            Dim I As Integer
            For I = 0 To SurfaceArr.Length - 1
                If Not SurfaceArr(I) Is Nothing Then
                    SurfaceArr(I).Dispose()
                    SurfaceArr(I) = Nothing
                End If
            Next
            SurfaceListM.Clear()
        End If

        If PaletteListM.Count <> 0 Then
            Dim PaletteArr() As DirectDrawPalette = PaletteListM.ToArray
            Dim I As Integer
            For I = 0 To PaletteArr.Length - 1
                If Not PaletteArr(I) Is Nothing Then
                    PaletteArr(I).Dispose()
                    PaletteArr(I) = Nothing
                End If
            Next
            PaletteListM.Clear()
        End If

        If ClipperListM.Count <> 0 Then
            Dim ClipperArr() As DirectDrawClipper = ClipperListM.ToArray
            Dim I As Integer
            For I = 0 To ClipperArr.Length - 1
                If Not ClipperArr(I) Is Nothing Then
                    ClipperArr(I).Dispose()
                    ClipperArr(I) = Nothing
                End If
            Next
            ClipperListM.Clear()
        End If

        If SurfaceList.Count <> 0 Then
            For I = 0 To SurfaceList.Count - 1
                If Not SurfaceList(I) Is Nothing Then
                    ' If the cached primary surface is about to be released, the cache is dropped
                    ' as well, so it never holds a released object.
                    If SurfaceList(I).Equals(PSurface) Then PSurface = Nothing
                    DXLibMng.COM.ReleaseInstance(SurfaceList(I))
                    SurfaceList(I) = Nothing
                End If
            Next
            SurfaceList.Clear()
        End If

        If PaletteList.Count <> 0 Then
            For I = 0 To PaletteList.Count - 1
                If Not PaletteList(I) Is Nothing Then
                    DXLibMng.COM.ReleaseInstance(PaletteList(I))
                    PaletteList(I) = Nothing
                End If
            Next
            PaletteList.Clear()
        End If
        If ClipperList.Count <> 0 Then
            For I = 0 To ClipperList.Count - 1
                If Not ClipperList(I) Is Nothing Then
                    Call DXLibMng.COM.ReleaseInstance(ClipperList(I))
                    ClipperList(I) = Nothing
                End If
            Next
            ClipperList.Clear()
        End If
        ' Cleared unconditionally as well, which also covers a primary surface that is not in
        ' SurfaceList.
        PSurface = Nothing
    End Sub

    ''' <summary>
    ''' Calls DD directly, so it needs a live device; ReleaseObjects calls it before releasing DD.
    ''' </summary>
    Protected Sub ReleaseSurfaces()
        ReleaseMngSurface()
        DD.RestoreDisplayMode()
    End Sub

    Public Sub ReleaseAllSurface()
        ReleaseSurfaces()
    End Sub

    ''' <summary>
    ''' Does nothing after Dispose. Otherwise the display mode is restored twice: once here and once
    ''' more inside ReleaseSurfaces.
    ''' </summary>
    Public Sub Reset()
        If Not Me.Disposed Then
            DD.RestoreDisplayMode()
            ReleaseSurfaces()
        End If
    End Sub

    ''' <summary>
    ''' Each constructor obtains the IDirectDraw7 differently. CheckDDHRESULT turns a failing result
    ''' into an exception, so a constructed device always holds an interface.
    ''' </summary>
    Public Sub New()
        MngDDraw.DirectDraw.DirectDrawException.CheckDDHRESULT(DirectDrawCreateEx(New Guid(), DD, New Guid(IID_IDirectDraw7), IntPtr.Zero))
    End Sub

    Public Sub New(ByRef lpGuid As Guid)
        MngDDraw.DirectDraw.DirectDrawException.CheckDDHRESULT(DirectDrawCreateEx(lpGuid, DD, New Guid(IID_IDirectDraw7), IntPtr.Zero))
    End Sub

    Public Sub New(ByVal dwDDCreate As MngDDraw.DirectDraw.DDCREATE)
        ' The DDCREATE flag value is passed as a pointer-sized number instead of a GUID.
        MngDDraw.DirectDraw.DirectDrawException.CheckDDHRESULT(DirectDrawCreateExPtr(New IntPtr(dwDDCreate), DD, New Guid(IID_IDirectDraw7), IntPtr.Zero))
    End Sub

    Public Sub New(ByVal pointer As IntPtr)
        ' Wraps an existing native IDirectDraw7 pointer in a runtime callable wrapper instead of
        ' creating a new device.
        DD = Marshal.GetObjectForIUnknown(pointer)
    End Sub

    Public Sub New(ByVal IDD As IDirectDraw7)
        DD = IDD
    End Sub

    Public ReadOnly Property NativeInterface() As IDirectDraw7
        Get
            NativeInterface = DD
        End Get
    End Property

    Public ReadOnly Property NativePointer() As IntPtr
        Get
            ' Marshal.GetComInterfaceForObject adds a reference on every read, so each returned
            ' pointer must be released by the caller.
            NativePointer = Marshal.GetComInterfaceForObject(DD, GetType(MngDDraw.DirectDraw.API.IDirectDraw7))
        End Get
    End Property

    ''' <summary>
    ''' Each Create* method throws before tracking anything if creation fails; on success the object
    ''' is added to its tracking list and released later by ReleaseMngSurface.
    ''' </summary>
    Public Overridable Function CreateClipper() As MngDDraw.DirectDraw.API.IDirectDrawClipper
        Dim DDC As MngDDraw.DirectDraw.API.IDirectDrawClipper = Nothing
        MngDDraw.DirectDraw.DirectDrawException.CheckDDHRESULT(DD.CreateClipper(0, DDC, IntPtr.Zero))
        ClipperList.Add(DDC)
        Return DDC
    End Function

    Public Overridable Function CreatePalette(ByVal dwFlags As MngDDraw.DirectDraw.DDPCAPS, ByVal lpDDColorArray() As MngDDraw.DirectDraw.PALETTEENTRY) As MngDDraw.DirectDraw.API.IDirectDrawPalette
        Dim DDP As MngDDraw.DirectDraw.API.IDirectDrawPalette = Nothing
        MngDDraw.DirectDraw.DirectDrawException.CheckDDHRESULT(DD.CreatePalette(dwFlags, lpDDColorArray, DDP, IntPtr.Zero))
        PaletteList.Add(DDP)
        Return DDP
    End Function

    Public Overridable Function CreateSurface(ByRef lpDDSurfaceDesc2 As MngDDraw.DirectDraw.DDSURFACEDESC2) As MngDDraw.DirectDraw.API.IDirectDrawSurface7
        Dim DDS As MngDDraw.DirectDraw.API.IDirectDrawSurface7 = Nothing
        MngDDraw.DirectDraw.DirectDrawException.CheckDDHRESULT(DD.CreateSurface(lpDDSurfaceDesc2, DDS, IntPtr.Zero))
        SurfaceList.Add(DDS)
        Return DDS
    End Function

    ''' <summary>
    ''' Cached primary surface; it is created once by CreatePrimarySurface and cleared by
    ''' ReleaseMngSurface.
    ''' </summary>
    Dim PSurface As IDirectDrawSurface7

    ''' <summary>
    ''' Returns the cached surface if one exists, and then BaseDesc and DoubleBuffer are ignored.
    ''' Otherwise it fills in dwSize if it is zero, adds the caps flag and primary-surface cap, and
    ''' for double buffering requests one attached back buffer with flip and complex caps.
    ''' </summary>
    Public Function CreatePrimarySurface(DoubleBuffer As Boolean, ByRef BaseDesc As DDSURFACEDESC2) As IDirectDrawSurface7
        If PSurface Is Nothing Then
            If BaseDesc.dwSize = 0 Then BaseDesc.dwSize = Marshal.SizeOf(BaseDesc)
            BaseDesc.dwFlags = BaseDesc.dwFlags Or DDSD.CAPS
            BaseDesc.ddsCaps.dwCaps = BaseDesc.ddsCaps.dwCaps Or DDSCAPS.PRIMARYSURFACE
            If DoubleBuffer Then
                BaseDesc.dwFlags = BaseDesc.dwFlags Or DDSD.BACKBUFFERCOUNT
                BaseDesc.dwBackBufferCount = 1
                BaseDesc.ddsCaps.dwCaps = BaseDesc.ddsCaps.dwCaps Or DDSCAPS.FLIP Or DDSCAPS.COMPLEX
            End If
            PSurface = CreateSurface(BaseDesc)
        End If
        CreatePrimarySurface = PSurface
    End Function

    ''' <summary>
    ''' An exact PRIMARYSURFACELEFT request is replaced with BACKBUFFER before the lookup. The
    ''' attached surface returned is not added to SurfaceList, so ReleaseMngSurface does not release
    ''' it.
    ''' </summary>
    Public Function CreateBackSurface(PrimarySurface As IDirectDrawSurface7, ByRef BaseCaps As DDSCAPS2struct) As MngDDraw.DirectDraw.API.IDirectDrawSurface7
        If BaseCaps.dwCaps = DDSCAPS.PRIMARYSURFACELEFT Then BaseCaps.dwCaps = DDSCAPS.BACKBUFFER
        Dim Temp As IDirectDrawSurface7 = Nothing
        DirectDrawException.CheckDDHRESULT(PrimarySurface.GetAttachedSurface(BaseCaps, Temp))
        Return Temp
    End Function

    ''' <summary>
    ''' Shared buffer for cbEnumDisp. Each GetDisplayModes call replaces it, so overlapping
    ''' enumerations would mix results.
    ''' </summary>
    Protected DMode As List(Of DisplayMode)

    Public Overridable ReadOnly Property GetDisplayModes(ByVal dwFlags As DirectDraw.DDEDM) As List(Of DisplayMode)
        Get
            Dim ddsd2 As New DDSURFACEDESCMON2

            ddsd2.dwSize = Marshal.SizeOf(ddsd2)
            DMode = New List(Of DisplayMode)
            DirectDrawException.CheckDDHRESULT(DD.EnumDisplayModes(dwFlags, ddsd2, IntPtr.Zero, AddressOf cbEnumDisp))
            Return DMode
        End Get
    End Property

    Public Overridable ReadOnly Property GetDisplayModes() As List(Of DisplayMode)
        Get
            Dim ddsd2 As New DDSURFACEDESCMON2

            ddsd2.dwSize = Marshal.SizeOf(ddsd2)
            DMode = New List(Of DisplayMode)
            ' Tries enumeration with refresh rates first and, on any result other than DD_OK,
            ' enumerates standard VGA modes into the same list, so modes added before the first
            ' failure remain.
            If (DD.EnumDisplayModes(MngDDraw.DirectDraw.DDEDM.REFRESHRATES, ddsd2, IntPtr.Zero, AddressOf cbEnumDisp) <> MngDDraw.DirectDraw.DDResult.DD_OK) Then
                DirectDrawException.CheckDDHRESULT(DD.EnumDisplayModes(MngDDraw.DirectDraw.DDEDM.STANDARDVGAMODES, ddsd2, IntPtr.Zero, AddressOf cbEnumDisp))
            End If
            Return DMode
        End Get
    End Property

    ''' <summary>
    ''' Native enumeration callback: copies width, height, RGB bit count and refresh rate into
    ''' DMode, and returns OK so enumeration continues through every mode.
    ''' </summary>
    Private Function cbEnumDisp(ByRef lpDDModeDesc As DDSURFACEDESCMON2, ByVal lpContext As IntPtr) As DDENUMRET
        DMode.Add(New DisplayMode(lpDDModeDesc.dwWidth, lpDDModeDesc.dwHeight, lpDDModeDesc.ddpfPixelFormat.dwRGBBitCount, lpDDModeDesc.dwRefreshRate))
        Return DDENUMRET.OK
    End Function

    ''' <summary>
    ''' Shared buffer that cbEnumSurface fills during GetSurfaces, replaced on each call.
    ''' </summary>
    Protected SurList As List(Of IDirectDrawSurface7)

    Public Overridable ReadOnly Property GetSurfaces(ByVal dwFlags As DDENUMSURFACES) As List(Of IDirectDrawSurface7)
        Get
            Dim ddsd2 As New DDSURFACEDESC2

            ddsd2.dwSize = Marshal.SizeOf(ddsd2)
            SurList = New List(Of IDirectDrawSurface7)

            DirectDrawException.CheckDDHRESULT(DD.EnumSurfaces(dwFlags, ddsd2, IntPtr.Zero, AddressOf cbEnumSurface))
            Return SurList
        End Get
    End Property

    ''' <summary>
    ''' Surfaces gathered here are not added to SurfaceList, so ReleaseMngSurface does not release
    ''' them.
    ''' </summary>
    Private Function cbEnumSurface(ByVal lpDDSurface As IDirectDrawSurface7, ByRef pDDSurfaceDesc As DDSURFACEDESC2, ByVal lpContext As IntPtr) As DDENUMRET
        SurList.Add(lpDDSurface)
        Return DDENUMRET.OK
    End Function

    Public Overridable Sub FlipToGDISurface()
        DirectDrawException.CheckDDHRESULT(DD.FlipToGDISurface())
    End Sub

    ''' <summary>
    ''' GetCaps fills two structures in one call; DeviceCaps returns the first and HELCaps the
    ''' second. Both are initialised before the call.
    ''' </summary>
    Public Overridable ReadOnly Property DeviceCaps() As MngDDraw.DirectDraw.DDCAPSstruct
        Get
            Dim DDCap1 As New MngDDraw.DirectDraw.DDCAPSstruct
            Dim DDCap2 As New MngDDraw.DirectDraw.DDCAPSstruct
            DDCap1.Init()
            DDCap2.Init()
            DirectDrawException.CheckDDHRESULT(DD.GetCaps(DDCap1, DDCap2))
            Return DDCap1
        End Get
    End Property

    Public Overridable ReadOnly Property HELCaps() As MngDDraw.DirectDraw.DDCAPSstruct
        Get
            Dim DDCap1 As New MngDDraw.DirectDraw.DDCAPSstruct
            Dim DDCap2 As New MngDDraw.DirectDraw.DDCAPSstruct
            DDCap1.Init()
            DDCap2.Init()
            DirectDrawException.CheckDDHRESULT(DD.GetCaps(DDCap1, DDCap2))
            Return DDCap2
        End Get
    End Property

    Public Overridable Function GetDisplayMode() As MngDDraw.DirectDraw.DDSURFACEDESCMON2
        Dim DDSD As New MngDDraw.DirectDraw.DDSURFACEDESCMON2
        DDSD.dwSize = Marshal.SizeOf(DDSD)
        DirectDrawException.CheckDDHRESULT(DD.GetDisplayMode(DDSD))
        Return DDSD
    End Function

    Public Overridable Function GetGDISurface() As MngDDraw.DirectDraw.API.IDirectDrawSurface7
        Dim DDS As MngDDraw.DirectDraw.API.IDirectDrawSurface7 = Nothing
        DirectDrawException.CheckDDHRESULT(DD.GetGDISurface(DDS))
        Return DDS
    End Function

    Public Overridable Function GetMonitorFrequency() As Integer
        Dim I As Integer = 0
        DirectDrawException.CheckDDHRESULT(DD.GetMonitorFrequency(I))
        Return I
    End Function

    Public Overridable Function GetScanLine() As Integer
        Dim I As Integer = 0
        DirectDrawException.CheckDDHRESULT(DD.GetScanLine(I))
        Return I
    End Function

    Public Overridable Function GetVerticalBlankStatus() As Boolean
        Dim B As Boolean = False
        DirectDrawException.CheckDDHRESULT(DD.GetVerticalBlankStatus(B))
        Return B
    End Function

    Public Overridable Sub RestoreDisplayMode()
        DirectDrawException.CheckDDHRESULT(DD.RestoreDisplayMode())
    End Sub

    ''' <summary>
    ''' IsActive and the stored handle change only after the call succeeds. The event is raised only
    ''' on success, after both are updated.
    ''' </summary>
    Public Sub SetCooperativeLevel(ByVal hWnd As IntPtr, ByVal dwFlags As MngDDraw.DirectDraw.DDSCL)
        DirectDrawException.CheckDDHRESULT(DD.SetCooperativeLevel(hWnd, dwFlags))
        _IsActive = True
        mainFrmHwnd = hWnd

        RaiseEvent CooperativeLevelChanged(Me, New EventArgs())
    End Sub

    Public Overridable Sub SetDisplayMode(ByVal dwWidth As Integer, ByVal dwHeight As Integer, ByVal dwBpp As Integer, ByVal dwRefreshRate As Integer, Optional ByVal dwFlags As MngDDraw.DirectDraw.DDSDM = MngDDraw.DirectDraw.DDSDM.DEFAULT)
        DirectDrawException.CheckDDHRESULT(DD.SetDisplayMode(dwWidth, dwHeight, dwBpp, dwRefreshRate, dwFlags))
    End Sub

    Public Overridable Sub SetDisplayMode(ByVal DispMode As MngDDraw.DirectDraw.DisplayMode, Optional ByVal dwFlags As MngDDraw.DirectDraw.DDSDM = MngDDraw.DirectDraw.DDSDM.DEFAULT)
        DirectDrawException.CheckDDHRESULT(DD.SetDisplayMode(DispMode.Width, DispMode.Height, DispMode.BPP, DispMode.RefreshRate, dwFlags))
    End Sub

    Public Overridable Sub WaitForVerticalBlank(ByVal dwFlags As MngDDraw.DirectDraw.DDWAITVB)
        DirectDrawException.CheckDDHRESULT(DD.WaitForVerticalBlank(dwFlags, IntPtr.Zero))
    End Sub

#Region "Video Memory"
    Public ReadOnly Property VideoMemoryTotal() As UInt32
        Get
            Dim dwFree As UInt32
            Dim dwTotal As UInt32
            Dim ddsCaps As New MngDDraw.DirectDraw.DDSCAPS2struct
            ' The HRESULT is not checked here. If the call fails, both counts stay at their
            ' default of zero.
            DD.GetAvailableVidMem(ddsCaps, dwTotal, dwFree)
            Return dwTotal
        End Get
    End Property

    ''' <summary>
    ''' Computed as total minus free from a single GetAvailableVidMem call with empty caps.
    ''' </summary>
    Public ReadOnly Property VideoMemoryUsage() As UInt32
        Get
            Dim dwFree As UInt32
            Dim dwTotal As UInt32
            Dim ddsCaps As New MngDDraw.DirectDraw.DDSCAPS2struct
            DD.GetAvailableVidMem(ddsCaps, dwTotal, dwFree)
            Return dwTotal - dwFree
        End Get
    End Property

    Public ReadOnly Property VideoMemoryFree() As UInt32
        Get
            Dim dwFree As UInt32
            Dim dwTotal As UInt32
            Dim ddsCaps As New MngDDraw.DirectDraw.DDSCAPS2struct
            DD.GetAvailableVidMem(ddsCaps, dwTotal, dwFree)
            Return dwFree
        End Get
    End Property
#End Region

    Public Overridable Function GetSurfaceFromDC(ByVal hdc As IntPtr) As MngDDraw.DirectDraw.API.IDirectDrawSurface7
        Dim DDS As MngDDraw.DirectDraw.API.IDirectDrawSurface7 = Nothing
        DirectDrawException.CheckDDHRESULT(DD.GetSurfaceFromDC(hdc, DDS))
        Return DDS
    End Function

    Public Overridable Sub RestoreAllSurfaces()
        DirectDrawException.CheckDDHRESULT(DD.RestoreAllSurfaces())
    End Sub

    ''' <summary>
    ''' Returns the raw result without CheckDDHRESULT, so lost-device codes come back as values
    ''' instead of exceptions.
    ''' </summary>
    Public Overridable Function TestCooperativeLevel() As MngDDraw.DirectDraw.DDResult
        Return DD.TestCooperativeLevel()
    End Function

    Protected _IsActive As Boolean = False

    Public ReadOnly Property IsActive() As Boolean
        Get
            IsActive = _IsActive
        End Get
    End Property

    ''' <summary>
    ''' Reads the current display mode on every call. For 8-bit palettised modes it returns
    ''' Get256Index. For RGB modes it scales each 8-bit channel into its mask's bit width and shifts
    ''' it to the mask's lowest set bit. For any other format it returns the ARGB value unchanged.
    ''' </summary>
    Public Function RGB(ByVal cColor As Color) As Integer
        Dim ddsd2 As DirectDraw.DDSURFACEDESCMON2
        ddsd2 = GetDisplayMode()
        With ddsd2.ddpfPixelFormat
            If (.dwFlags And MngDDraw.DirectDraw.DDPF.PALETTEINDEXED8) = MngDDraw.DirectDraw.DDPF.PALETTEINDEXED8 Then
                Return Get256Index(cColor)
            ElseIf (.dwFlags And MngDDraw.DirectDraw.DDPF.RGB) = MngDDraw.DirectDraw.DDPF.RGB Then
                Dim bpp, rCount, gCount, bCount, tempR, tempG, tempB, rShift, gShift, bShift As Integer
                Dim tempRMask, tempGMask, tempBMask, bit As Integer
                bpp = .dwRGBBitCount
                tempRMask = .dwRBitMask
                rCount = 0
                rShift = -1
                tempGMask = .dwGBitMask
                gCount = 0
                gShift = -1
                tempBMask = .dwBBitMask
                bCount = 0
                bShift = -1
                ' Scans only the low bpp bits of each mask. The shift is the position of the first
                ' set bit, and the count is the number of set bits. For RGB565 the red mask F800
                ' gives shift 11 and count 5.
                For bit = 0 To bpp - 1
                    If (tempRMask And 1) = 1 Then
                        If rShift = -1 Then rShift = bit
                        rCount = rCount + 1
                    End If
                    If (tempGMask And 1) = 1 Then
                        If gShift = -1 Then gShift = bit
                        gCount = gCount + 1
                    End If
                    If (tempBMask And 1) = 1 Then
                        If bShift = -1 Then bShift = bit
                        bCount = bCount + 1
                    End If
                    tempRMask = tempRMask >> 1
                    tempGMask = tempGMask >> 1
                    tempBMask = tempBMask >> 1
                Next
                ' Scales the channel as 2^count * c \ 256. For red 255 with 5 bits this gives
                ' 32*255\256 = 31, which is shifted left 11 to F800. Green with 6 bits gives 63 <<
                ' 5 = 07E0, and blue gives 31, so white becomes FFFF.
                tempR = CInt(Math.Pow(2, rCount)) * cColor.R \ 256
                tempG = CInt(Math.Pow(2, gCount)) * cColor.G \ 256
                tempB = CInt(Math.Pow(2, bCount)) * cColor.B \ 256
                tempR = tempR << rShift
                tempG = tempG << gShift
                tempB = tempB << bShift
                Return tempR Or tempG Or tempB
            Else
                Return cColor.ToArgb()
            End If
        End With
    End Function

    Public Function RGB(ByVal cColor As Integer) As Integer
        Return RGB(Color.FromArgb(cColor))
    End Function

    ''' <summary>
    ''' Reverses RGB: isolates each channel with its mask, shifts it down to bit 0, and widens it
    ''' back to 8 bits. 8-bit palettised modes go through Get256Color instead.
    ''' </summary>
    Public Function ToColor(ByVal intColor As Integer) As Color
        Dim ddsd2 As DirectDraw.DDSURFACEDESCMON2
        ddsd2 = GetDisplayMode()
        With ddsd2.ddpfPixelFormat
            If (.dwFlags And MngDDraw.DirectDraw.DDPF.PALETTEINDEXED8) = MngDDraw.DirectDraw.DDPF.PALETTEINDEXED8 Then
                Return Get256Color(intColor)
            ElseIf (.dwFlags And MngDDraw.DirectDraw.DDPF.RGB) = MngDDraw.DirectDraw.DDPF.RGB Then
                Dim bpp, rCount, gCount, bCount, tempR, tempG, tempB, rShift, gShift, bShift As Integer
                Dim tempRMask, tempGMask, tempBMask, bit As Integer
                bpp = .dwRGBBitCount
                tempRMask = .dwRBitMask
                rCount = 0
                rShift = -1
                tempGMask = .dwGBitMask
                gCount = 0
                gShift = -1
                tempBMask = .dwBBitMask
                bCount = 0
                bShift = -1
                ' The channels are taken before the loop, because the loop shifts the mask
                ' variables down to zero.
                tempR = intColor And tempRMask
                tempG = intColor And tempGMask
                tempB = intColor And tempBMask
                For bit = 0 To bpp - 1
                    If (tempRMask And 1) = 1 Then
                        If rShift = -1 Then rShift = bit
                        rCount = rCount + 1
                    End If
                    If (tempGMask And 1) = 1 Then
                        If gShift = -1 Then gShift = bit
                        gCount = gCount + 1
                    End If
                    If (tempBMask And 1) = 1 Then
                        If bShift = -1 Then bShift = bit
                        bCount = bCount + 1
                    End If
                    tempRMask = tempRMask >> 1
                    tempGMask = tempGMask >> 1
                    tempBMask = tempBMask >> 1
                Next
                tempR = tempR >> rShift
                tempG = tempG >> gShift
                tempB = tempB >> bShift
                ' Widens as v*256 \ 2^count, so low bits are lost. In RGB565, F800 gives red
                ' 31*256\32 = 248, and full white comes back as (248, 252, 248).
                tempR = tempR * 256 \ CInt(Math.Pow(2, rCount))
                tempG = tempG * 256 \ CInt(Math.Pow(2, gCount))
                tempB = tempB * 256 \ CInt(Math.Pow(2, bCount))
                Return Color.FromArgb(tempR, tempG, tempB)
            Else
                ' Forces the alpha byte to FF, so the colour is always opaque.
                Return Color.FromArgb(intColor Or &HFF000000)
            End If
        End With
    End Function

    ''' <summary>
    ''' 检查指定显示模式是否可用
    ''' </summary>
    ''' <param name="dwWidth">宽，若为0匹配所有</param>
    ''' <param name="dwHeight">高，若为0匹配所有</param>
    ''' <param name="dwBpp">颜色位数，若为0匹配所有</param>
    ''' <param name="dwRefreshRate">刷新率，若为0匹配所有</param>
    ''' <returns>若可用返回True，否则False</returns>
    ''' <remarks>检查全屏显示模式是否可用</remarks>
    Public Function CheckDisplayMode(ByVal dwWidth As Integer, ByVal dwHeight As Integer, ByVal dwBpp As Integer, ByVal dwRefreshRate As Integer) As Boolean
        ' Re-enumerates the modes through the parameterless GetDisplayModes on every call. Width
        ' and height are compared directly, while a bpp or refresh rate of 0 accepts any value. It
        ' returns True at the first matching mode.
        Dim DMode() As DisplayMode = GetDisplayModes.ToArray
        Dim I As Integer
        For I = 0 To DMode.Length - 1
            If DMode(I).Width = dwWidth And DMode(I).Height = dwHeight And (dwBpp = 0 Or DMode(I).BPP = dwBpp) And (dwRefreshRate = 0 Or DMode(I).RefreshRate = dwRefreshRate) Then Return True
        Next
        Return False
    End Function

End Class
End Namespace
