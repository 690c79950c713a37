' Wraps one IDirectDraw7 surface interface, DDSur, and its device wrapper, DD, so it can be
' created, queried, drawn on and released. The Init overloads build the surface as a primary,
' sized offscreen, described or back-buffer surface, or adopt an existing interface, and register
' the wrapper in the device's SurfaceListM. ReleaseSurface undoes that registration, and each
' ChangeProperty rebuilds the surface by calling ReleaseSurface and then Init with the same
' device. DrawSurfaceTiled hands each tile to DrawSurfaceUnscaled or DrawSurface,
' DrawSurfaceUnscaled can fall back to DrawSurface, and all of them clip rectangles before calling
' Blt or BltFast. GetDC and ReleaseDC share one cached device context, which DrawString needs, and
' Lock and Unlock share LockPtr, so each pair must be balanced.
Imports System.Runtime.InteropServices
Imports MngDDraw.DirectDraw
Imports MngDDraw.DirectDraw.API
Imports DXLibMng

Namespace DirectDraw7
Partial Public Class DirectDrawSurface
    Implements IDisposable

    ''' <summary>
    ''' Init raises SurfaceCreated and ReleaseSurface raises SurfaceReleased. When a public
    ''' constructor runs Init, no handler can be attached yet, so listeners only see SurfaceCreated
    ''' when Init runs again, for example through ChangeProperty.
    ''' </summary>
    Public Event SurfaceCreated As SurfaceCreatedEventHandler
    Public Event SurfaceReleased As SurfaceReleasedEventHandler

    Public Delegate Sub SurfaceCreatedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub SurfaceReleasedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Protected DD As DirectDrawDevice
    Protected DDSur As IDirectDrawSurface7
    ''' <summary>
    ''' Set only by the DoubleBuffer Init. It is not cleared when a later Init builds a different
    ''' kind of surface.
    ''' </summary>
    Private _IsPrimary As Boolean
    Private _IsBackBuffer As Boolean
    ''' <summary>
    ''' For a back buffer, this holds the surface it was created from, and the Clipper setter uses
    ''' it to pass UseClipper on. ReleaseSurface sets it to Nothing.
    ''' </summary>
    Friend AttachBackSurface As DirectDrawSurface
    ''' <summary>
    ''' DrawSurfaceUnscaled reads this flag. While it is False, a source-color-key request is sent
    ''' through Blt instead of BltFast.
    ''' </summary>
    Private BltFastColorKey As Boolean = True
    Private disposedValue As Boolean
    ''' <summary>
    ''' While this is True, DrawSurfaceUnscaled uses Blt instead of BltFast, because BltFast does
    ''' not honour an attached clipper. Only the Clipper setter and the back-buffer Init set it.
    ''' </summary>
    Private UseClipper As Boolean

    Public ReadOnly Property IsPrimary() As Boolean
        Get
            Return _IsPrimary
        End Get
    End Property

    Public ReadOnly Property IsBackBuffer() As Boolean
        Get
            Return _IsBackBuffer
        End Get
    End Property

    Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' On Error Resume Next lets disposal finish even if releasing the COM interface throws. A
    ''' second call does nothing because disposedValue is already True.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        On Error Resume Next
        If Not disposedValue Then ReleaseSurface()

        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "Initialization"
    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByVal DoubleBuffer As Boolean, Optional ByVal SystemMemory As Boolean = False)
        Init(DirectDrawDevice, DoubleBuffer, SystemMemory)
    End Sub

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByRef Desc As DDSURFACEDESC2, Optional ByVal SystemMemory As Boolean = False)
        Init(DirectDrawDevice, Desc, SystemMemory)
    End Sub

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByVal sSize As Size, Optional ByVal SystemMemory As Boolean = False)
        Init(DirectDrawDevice, sSize.Width, sSize.Height, SystemMemory)
    End Sub

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByVal dwWidth As Integer, ByVal dwHeight As Integer, Optional ByVal SystemMemory As Boolean = False)
        Init(DirectDrawDevice, dwWidth, dwHeight, SystemMemory)
    End Sub

    ''' <summary>
    ''' The bitmap is drawn through GDI+ on the surface's own device context. The Graphics object is
    ''' disposed before ReleaseDC, so GDI+ has finished with the handle before DirectDraw gets the
    ''' DC back.
    ''' </summary>
    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByVal Img As Drawing.Bitmap, Optional ByVal SystemMemory As Boolean = False)
        Init(DirectDrawDevice, Img.Width, Img.Height, SystemMemory)
        Using gr As Drawing.Graphics = Drawing.Graphics.FromHdc(Me.GetDC)
            gr.DrawImage(Img, New Drawing.Rectangle(0, 0, Img.Width, Img.Height))
        End Using
        ReleaseDC()
    End Sub

    ''' <summary>
    ''' Adopts an existing COM pointer or interface and creates a new DirectDrawDevice around the
    ''' IDirectDraw7 that owns it. These paths add nothing to SurfaceListM and raise no
    ''' SurfaceCreated event.
    ''' </summary>
    Public Sub New(ByVal Pointer As IntPtr)
        Init(Pointer)
    End Sub

    Public Sub New(ByVal IDDS As IDirectDrawSurface7)
        Init(IDDS)
    End Sub

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByVal Surface As DirectDrawSurface, ByVal Caps As DDSCAPS2struct)
        Init(DirectDrawDevice, Surface, Caps)
    End Sub

    ''' <summary>
    ''' Leaves DDSur and DD empty, so a derived class must call one of the Init overloads itself.
    ''' </summary>
    Protected Sub New()
        DDSur = Nothing
        DD = Nothing
    End Sub

    ''' <summary>
    ''' Builds the primary surface, with a back buffer when DoubleBuffer is set. Only dwSize and the
    ''' optional SYSTEMMEMORY cap are filled in here; the rest of Desc is left to
    ''' CreatePrimarySurface.
    ''' </summary>
    Protected Sub Init(ByVal DirectDrawDevice As DirectDrawDevice, ByVal DoubleBuffer As Boolean, Optional ByVal SystemMemory As Boolean = False)
        Dim Desc As New DDSURFACEDESC2
        If Desc.dwSize = 0 Then Desc.dwSize = Marshal.SizeOf(Desc)
        If SystemMemory Then Desc.ddsCaps.dwCaps = Desc.ddsCaps.dwCaps Or DDSCAPS.SYSTEMMEMORY
        DD = DirectDrawDevice
        DDSur = DD.CreatePrimarySurface(DoubleBuffer, Desc)
        ' The new interface is removed from the device's SurfaceList and this wrapper is added to
        ' SurfaceListM instead. ReleaseSurface later removes the wrapper from SurfaceListM again.
        DD.SurfaceList.Remove(DDSur)
        DD.SurfaceListM.Add(Me)
        _IsPrimary = True
        disposedValue = False
        RaiseEvent SurfaceCreated(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Desc is passed ByRef, so the caller sees the dwSize and SYSTEMMEMORY values written into it.
    ''' A dwSize already set by the caller is kept as it is.
    ''' </summary>
    Protected Sub Init(ByVal DirectDrawDevice As DirectDrawDevice, ByRef Desc As DDSURFACEDESC2, Optional ByVal SystemMemory As Boolean = False)
        DD = DirectDrawDevice
        If Desc.dwSize = 0 Then Desc.dwSize = Marshal.SizeOf(Desc)
        If SystemMemory Then Desc.ddsCaps.dwCaps = Desc.ddsCaps.dwCaps Or DDSCAPS.SYSTEMMEMORY
        DDSur = DD.CreateSurface(Desc)
        DD.SurfaceList.Remove(DDSur)
        DD.SurfaceListM.Add(Me)
        AttachBackSurface = Nothing
        disposedValue = False
        RaiseEvent SurfaceCreated(Me, New EventArgs)
    End Sub

    Protected Sub Init(ByVal DirectDrawDevice As DirectDrawDevice, ByVal Size As Size, Optional ByVal SystemMemory As Boolean = False)
        Init(DirectDrawDevice, Size.Width, Size.Height, SystemMemory)
    End Sub

    Protected Sub Init(ByVal DirectDrawDevice As DirectDrawDevice, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal SystemMemory As Boolean = False)
        DD = DirectDrawDevice
        Dim Desc As New DDSURFACEDESC2
        ' Desc is freshly created, so these checks only fill in defaults. The resulting flags are
        ' CAPS, HEIGHT and WIDTH, and the caps are the requested offscreen kind.
        If Desc.dwSize = 0 Then Desc.dwSize = Marshal.SizeOf(Desc)
        If Desc.dwFlags = 0 Then Desc.dwFlags = DDSD.CAPS
        If Desc.ddsCaps.dwCaps = DDSCAPS.PRIMARYSURFACELEFT Then Desc.ddsCaps.dwCaps = DDSCAPS.OFFSCREENPLAIN
        If SystemMemory Then Desc.ddsCaps.dwCaps = Desc.ddsCaps.dwCaps Or DDSCAPS.SYSTEMMEMORY
        Desc.dwFlags = Desc.dwFlags Or DDSD.HEIGHT Or DDSD.WIDTH
        Desc.dwHeight = Height
        Desc.dwWidth = Width
        DDSur = DD.CreateSurface(Desc)
        DD.SurfaceList.Remove(DDSur)
        DD.SurfaceListM.Add(Me)
        disposedValue = False
        RaiseEvent SurfaceCreated(Me, New EventArgs)
    End Sub

    Protected Sub Init(ByVal Pointer As IntPtr)
        DDSur = Marshal.GetObjectForIUnknown(Pointer)
        Dim DDInterface As IDirectDraw7 = Nothing
        DDSur.GetDDInterface(DDInterface)
        DD = New DirectDrawDevice(DDInterface)
        disposedValue = False
    End Sub

    Protected Sub Init(ByVal IDDS As IDirectDrawSurface7)
        DDSur = IDDS
        Dim DDInterface As IDirectDraw7 = Nothing
        DDSur.GetDDInterface(DDInterface)
        DD = New DirectDrawDevice(DDInterface)
        disposedValue = False
    End Sub

    ''' <summary>
    ''' Creates a back buffer attached to Surface's interface with the given caps. It inherits
    ''' Surface's UseClipper, so it takes the same Blt-or-BltFast choice. Unlike the other creating
    ''' overloads, it does not remove anything from SurfaceList.
    ''' </summary>
    Protected Sub Init(ByVal DirectDrawDevice As DirectDrawDevice, ByVal Surface As DirectDrawSurface, ByVal Caps As DDSCAPS2struct)
        DD = DirectDrawDevice
        DDSur = DD.CreateBackSurface(Surface.NativeInterface, Caps)
        DD.SurfaceListM.Add(Me)
        _IsBackBuffer = True
        AttachBackSurface = Surface
        UseClipper = Surface.UseClipper
        disposedValue = False
        RaiseEvent SurfaceCreated(Me, New EventArgs)
    End Sub
#End Region

#Region "Delete"
    ''' <summary>
    ''' While this is True, ReleaseSurface leaves the COM interface, the device link and
    ''' SurfaceListM untouched. It still marks the wrapper disposed and drops AttachBackSurface.
    ''' </summary>
    Private _NoReleaseSurface As Boolean = False

    Protected Property NoReleaseSurface() As Boolean
        Get
            Return _NoReleaseSurface
        End Get
        Set(ByVal value As Boolean)

            _NoReleaseSurface = value

        End Set
    End Property


    ''' <summary>
    ''' Releases the COM interface, unregisters the wrapper and clears DD, so every member that
    ''' checks IsActive or DD afterwards returns an empty result. Errors are ignored so that
    ''' disposal can always finish.
    ''' </summary>
    Protected Sub ReleaseSurface()
        On Error Resume Next
        If DD IsNot Nothing AndAlso DDSur IsNot Nothing AndAlso Not NoReleaseSurface Then
            If DD.SurfaceListM.Contains(Me) Then DD.SurfaceListM.Remove(Me)
            DXLibMng.COM.ReleaseInstance(DDSur)
            DDSur = Nothing
            DD = Nothing
            RaiseEvent SurfaceReleased(Me, New EventArgs)
        End If
        ' This is set even when nothing was released, so a wrapper that had no interface also
        ' reports Disposed as True.
        disposedValue = True
        AttachBackSurface = Nothing
    End Sub
#End Region

#Region "Change mode"
    'Change mode
    Protected Sub ChangeProperty(ByVal DoubleBuffer As Boolean)
        ' ReleaseSurface clears DD, so the device is kept for Init.
        Dim Device As DirectDrawDevice = DD
        ReleaseSurface()
        Init(Device, DoubleBuffer)
    End Sub

    ''' <summary>
    ''' Release clears DD first, so the device is saved here. None of these overloads pass
    ''' SystemMemory, so the rebuilt surface is in system memory only when Desc already asks for it.
    ''' </summary>
    Protected Sub ChangeProperty(ByRef Desc As DDSURFACEDESC2)
        Dim Device As DirectDrawDevice = DD
        ReleaseSurface()
        Init(Device, Desc)
    End Sub

    Protected Sub ChangeProperty(ByVal Size As Size)
        Dim Device As DirectDrawDevice = DD
        ReleaseSurface()
        Init(Device, Size.Width, Size.Height)
    End Sub

    Protected Sub ChangeProperty(ByVal Width As Integer, ByVal Height As Integer)
        Dim Device As DirectDrawDevice = DD
        ReleaseSurface()
        Init(Device, Width, Height)
    End Sub

    Protected Sub ChangeProperty(ByVal Surface As DirectDrawSurface, ByVal Caps As DDSCAPS2struct)
        Dim Device As DirectDrawDevice = DD
        ReleaseSurface()
        Init(Device, Surface, Caps)
    End Sub

#End Region

#Region "Get"

    ''' <summary>
    ''' This is the live interface, with no extra reference, and it becomes Nothing after
    ''' ReleaseSurface.
    ''' </summary>
    Public ReadOnly Property NativeInterface() As IDirectDrawSurface7
        Get
            Return DDSur
        End Get
    End Property

    Public ReadOnly Property NativePointer() As IntPtr
        Get
            If DDSur Is Nothing Then
                Return IntPtr.Zero
            End If
            ' Marshal.GetComInterfaceForObject adds a reference on every call, so each pointer
            ' read here must be balanced with Marshal.Release.
            Return Marshal.GetComInterfaceForObject(DDSur, GetType(IDirectDrawSurface7))
        End Get
    End Property

#End Region

#Region "Display Mode"
    'Display mode

    Public ReadOnly Property Width() As Integer
        Get
            ' Reads the size from SurfaceDesc. If the query fails, that property returns a zeroed
            ' description, so a failure also gives 0 here.
            If DDSur Is Nothing Then Return 0
            Return Me.SurfaceDesc.dwWidth
        End Get
    End Property

    Public ReadOnly Property Height() As Integer
        Get
            If DDSur Is Nothing Then Return 0
            Return Me.SurfaceDesc.dwHeight
        End Get
    End Property

    Public ReadOnly Property Size() As System.Drawing.Size
        Get
            ' There is no DDSur check here, but SurfaceDesc returns a zeroed description for an
            ' inactive surface, so the result is an empty Size.
            Dim Desc2 As DDSURFACEDESC2 = Me.SurfaceDesc()
            Return New System.Drawing.Size(Desc2.dwWidth, Desc2.dwHeight)
        End Get
    End Property
#End Region

#Region "Flip"
    ''' <summary>
    ''' Flips this surface with the given back surface's interface. A failed HRESULT is turned into
    ''' an exception by CheckDDHRESULT.
    ''' </summary>
    Public Overridable Sub Flip(ByVal BackSurface As DirectDrawSurface, Optional ByVal Flags As DDFLIP = DDFLIP.WAIT)
        DirectDrawException.CheckDDHRESULT(DDSur.Flip(BackSurface.NativeInterface, Flags))
    End Sub

#End Region

#Region "Clipper"
    <System.ComponentModel.Browsable(False)>
    Public Overridable Property Clipper() As DirectDrawClipper
        Get
            If Not IsActive Then Return Nothing
            If DD Is Nothing Then Return Nothing
            If DDSur Is Nothing Then Return Nothing
            Dim DDClipperI As IDirectDrawClipper = Nothing
            ' Only a missing clipper maps to Nothing. Every other call builds a new
            ' DirectDrawClipper wrapper around the interface it returns.
            If DDSur.GetClipper(DDClipperI) = DDResult.DDERR_NOCLIPPERATTACHED Then Return Nothing
            Return New DirectDrawClipper(DD, DDClipperI)

        End Get
        Set(ByVal value As DirectDrawClipper)
            If Not IsActive Then Return
            If DD Is Nothing Then Return
            If DDSur Is Nothing Then Return
            If value Is Nothing Then Return
            DirectDrawException.CheckDDHRESULT(DDSur.SetClipper(value.NativeInterface))
            ' Once a clipper is set, this surface and its attached surface both switch
            ' DrawSurfaceUnscaled to Blt. Passing Nothing is ignored, so this setter cannot detach
            ' a clipper.
            UseClipper = True
            If AttachBackSurface IsNot Nothing Then AttachBackSurface.UseClipper = True
        End Set
    End Property
#End Region

#Region "Palette"
    <System.ComponentModel.Browsable(False)>
    Public Overridable Property Palette() As DirectDrawPalette
        Get
            If Not IsActive Then Return Nothing
            If DD Is Nothing Then Return Nothing
            If DDSur Is Nothing Then Return Nothing
            Dim DDPalI As IDirectDrawPalette = Nothing
            If DDSur.GetPalette(DDPalI) = DDResult.DDERR_NOPALETTEATTACHED Then Return Nothing
            Return New DirectDrawPalette(DD, DDPalI)
        End Get
        Set(ByVal value As DirectDrawPalette)
            If Not IsActive Then Return
            If DD Is Nothing Then Return
            If DDSur Is Nothing Then Return
            If value Is Nothing Then Return
            DirectDrawException.CheckDDHRESULT(DDSur.SetPalette(value.NativeInterface))
        End Set
    End Property
#End Region

#Region "ColorKey"
    <System.ComponentModel.Browsable(False)>
    Public Overridable Property DDColorKey() As DDCOLORKEY
        Get
            ' For a structure type, Return Nothing gives a zeroed DDCOLORKEY, so an inactive
            ' surface reads as a key of all zeros. This overload always uses the source-blit key.
            If Not IsActive Then Return Nothing
            If DD Is Nothing Then Return Nothing
            If DDSur Is Nothing Then Return Nothing
            Dim DDCK As New DDCOLORKEY
            DirectDrawException.CheckDDHRESULT(DDSur.GetColorKey(DDCKEY.SRCBLT, DDCK))
            Return DDCK
        End Get
        Set(ByVal value As DDCOLORKEY)
            If Not IsActive Then Return
            If DD Is Nothing Then Return
            If DDSur Is Nothing Then Return
            DirectDrawException.CheckDDHRESULT(DDSur.SetColorKey(DDCKEY.SRCBLT, value))
        End Set
    End Property

    ''' <summary>
    ''' Same as DDColorKey, but the caller chooses which key is read or written through dwflag.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Overridable Property DDColorKey(ByVal dwflag As DDCKEY) As DDCOLORKEY
        Get
            If Not IsActive Then Return Nothing
            If DD Is Nothing Then Return Nothing
            If DDSur Is Nothing Then Return Nothing
            Dim DDCK As New DDCOLORKEY
            DirectDrawException.CheckDDHRESULT(DDSur.GetColorKey(dwflag, DDCK))
            Return DDCK
        End Get
        Set(ByVal value As DDCOLORKEY)
            If Not IsActive Then Return
            If DD Is Nothing Then Return
            If DDSur Is Nothing Then Return
            DirectDrawException.CheckDDHRESULT(DDSur.SetColorKey(dwflag, value))
        End Set
    End Property
#End Region

#Region "BltStatus"
    'BltStatus
    Public Overridable Function GetBltStatus(ByVal dwFlags As DDGBS) As DDResult
        ' Returns the raw DDResult without CheckDDHRESULT, so a busy or failing status comes back
        ' as a value rather than an exception.
        Return DDSur.GetBltStatus(dwFlags)
    End Function
#End Region

#Region "Surface caps"

    <System.ComponentModel.Browsable(False)>
    Public Overridable ReadOnly Property SurfaceCaps() As DDSCAPSstruct
        Get
            ' This property does not check IsActive, but the DDSur test covers the same case. It
            ' returns a zeroed caps structure when there is no surface.
            If DD Is Nothing Then Return Nothing
            If DDSur Is Nothing Then Return Nothing
            Dim DDSurCaps As New DDSCAPSstruct
            DirectDrawException.CheckDDHRESULT(DDSur.GetCaps(DDSurCaps))
            Return DDSurCaps
        End Get
    End Property
#End Region

#Region "FlipStatus"
    'FlipStatus
    Public Overridable Function GetFlipStatus(ByVal dwFlags As DDGFS) As DDResult
        Return DDSur.GetFlipStatus(dwFlags)
    End Function
#End Region

#Region "Pixel format"

    <System.ComponentModel.Browsable(False)>
    Public Overridable ReadOnly Property PixelFormat() As DDPIXELFORMAT
        Get
            'DDPIXELFORMAT
            Try
                If DD Is Nothing Then Return Nothing
                If DDSur Is Nothing Then Return Nothing
                Dim DDPF As New DDPIXELFORMAT
                ' DirectDraw requires dwSize to be filled in before the call. Any failure is
                ' caught and turned into a zeroed structure rather than an exception.
                DDPF.dwSize = Marshal.SizeOf(DDPF)
                DirectDrawException.CheckDDHRESULT(DDSur.GetPixelFormat(DDPF))
                Return DDPF
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
#End Region

#Region "GetInfo"

    <System.ComponentModel.Browsable(False)>
    Public Overridable ReadOnly Property SurfaceDesc() As DDSURFACEDESC2
        Get
            Try
                If DD Is Nothing Then Return Nothing
                If DDSur Is Nothing Then Return Nothing
                Dim MDS As DDSURFACEDESC2 = Nothing
                ' As with PixelFormat, dwSize is set before GetSurfaceDesc, and any exception,
                ' including one from CheckDDHRESULT, is swallowed and gives a zeroed description.
                MDS.dwSize = Marshal.SizeOf(MDS)
                DirectDrawException.CheckDDHRESULT(DDSur.GetSurfaceDesc(MDS))
                Return MDS
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

#End Region

#Region "IsLost and Restore"

    ''' <summary>
    ''' Restore gives a lost surface its memory back but not its pixels, so the caller must redraw
    ''' the contents afterwards.
    ''' </summary>
    Public Sub Restore()
        DirectDrawException.CheckDDHRESULT(DDSur.Restore)
    End Sub

    ''' <summary>
    ''' Holds the lpSurface of the current lock, or zero when the surface is not locked. Lock and
    ''' Unlock use it to keep their calls paired.
    ''' </summary>
    Protected LockPtr As IntPtr
    Public Function Lock() As DDSURFACEDESC2
        Dim DDS As New DDSURFACEDESC2
        ' If a lock is already held, this returns a new description with no size or pointer set
        ' instead of locking again, so the caller must keep the first result.
        If LockPtr <> IntPtr.Zero Then Return DDS
        DDS.dwSize = Marshal.SizeOf(DDS)
        DirectDrawException.CheckDDHRESULT(DDSur.Lock(Nothing, DDS, DDLOCK.SURFACEMEMORYPTR, IntPtr.Zero))
        ' Nothing as the rectangle locks the whole surface. The caller must read lPitch from the
        ' returned description to step between rows.
        LockPtr = DDS.lpSurface
        Return DDS
    End Function

    Public Sub Unlock()
        ' When no lock is recorded, Unlock does nothing, so an extra call is harmless.
        If LockPtr = IntPtr.Zero Then Return
        DirectDrawException.CheckDDHRESULT(DDSur.Unlock(LockPtr))
        LockPtr = IntPtr.Zero
    End Sub

    Public Function IsLost() As Boolean
        ' Any result other than DD_OK counts as lost, not only the lost-surface error.
        If DDSur.IsLost = DDResult.DD_OK Then Return False
        Return True
    End Function

    ''' <summary>
    ''' True while the interface is held; it becomes False after ReleaseSurface or the protected
    ''' constructor. Most property accessors check it first and return an empty value when it is
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsActive() As Boolean
        Get
            Return Not DDSur Is Nothing
        End Get
    End Property

    Public Overridable Function GetOwner() As DirectDrawDevice
        Return DD
    End Function
#End Region

#Region "BltSurface"
    ''' <summary>
    ''' A stretching Blt from SurfaceName into this surface. The source is clipped to the source
    ''' surface, and the destination is clipped to this surface with a matching cut on the source,
    ''' before Blt is called.
    ''' </summary>
    Public Sub DrawSurface(ByVal SurfaceName As DirectDrawSurface, ByVal SrcRect As System.Drawing.Rectangle, ByVal DstRect As System.Drawing.Rectangle, ByVal DrawFlags As DDBLT, ByVal MirrorX As Boolean, ByVal MirrorY As Boolean)
        ' A Rectangle compares equal to Nothing when all four of its fields are zero, so an empty
        ' rectangle at the origin means the whole source, and likewise the whole destination on
        ' the next line.
        If SrcRect = Nothing Then SrcRect = New System.Drawing.Rectangle(0, 0, SurfaceName.Width, SurfaceName.Height)
        If DstRect = Nothing Then DstRect = New System.Drawing.Rectangle(0, 0, Me.Width, Me.Height)
        Dim srcSize As New Drawing.Size(SrcRect.Width, SrcRect.Height)
        Dim dstSize As New Drawing.Size(DstRect.Width, DstRect.Height)
        Dim SurSizeR As New System.Drawing.Rectangle(Nothing, SurfaceName.Size)
        ' SrcRect is trimmed to the source surface's bounds, and the clipping ratios below use
        ' this trimmed size.
        SrcRect.Intersect(SurSizeR)
        Dim SrcRectO As New WinAPI.RECT(SrcRect.Location, SrcRect.Size)
        Dim DstRectO As New WinAPI.RECT(DstRect.Location, DstRect.Size)
        Dim DestSize As New System.Drawing.Rectangle(Drawing.Point.Empty, Me.Size)
        If DstRectO.Top < 0 Then
            Dim dT As Integer = -DstRectO.Top
            ' Clipping is carried into the source in proportion to the scale. For example, with a
            ' 100-pixel source height stretched to 200 and a destination top of -20, the
            ' destination gains 20 and the source top gains 20 * (100 / 200) = 10. The Double
            ' product is rounded to the nearest integer on assignment. The ratio uses the source
            ' height after it has been intersected with the source surface. On a mirrored axis the
            ' clipped part comes from the other side of the source, so that side is trimmed instead.
            Dim ddT As Integer = dT * (SrcRect.Height / DstRect.Height)
            DstRectO.Top += dT
            If MirrorY Then SrcRectO.Bottom -= ddT Else SrcRectO.Top += ddT
        End If
        ' Left overhang works the same way as the top case: the part of the source that falls off
        ' the destination's left edge is removed, from the right side when the blit is mirrored.
        If DstRectO.Left < 0 Then
            Dim dL As Integer = -DstRectO.Left
            Dim ddL As Integer = dL * (SrcRect.Width / DstRect.Width)
            DstRectO.Left += dL
            If MirrorX Then SrcRectO.Right -= ddL Else SrcRectO.Left += ddL
        End If
        ' For example, this surface is 150 high and DstRect runs from 0 to 200 with a source
        ' height of 100. Then dB is 50, ddB is 25, and the source bottom moves up by 25.
        If DstRectO.Bottom > DestSize.Bottom Then
            Dim dB As Integer = DstRectO.Bottom - DestSize.Bottom
            Dim ddB As Integer = dB * (SrcRect.Height / DstRect.Height)
            DstRectO.Bottom -= dB
            If MirrorY Then SrcRectO.Top += ddB Else SrcRectO.Bottom -= ddB
        End If
        ' The right edge is clipped in the same way against the width of this surface.
        If DstRectO.Right > DestSize.Right Then
            Dim dR As Integer = DstRectO.Right - DestSize.Right
            Dim ddR As Integer = dR * (SrcRect.Width / DstRect.Width)
            DstRectO.Right -= dR
            If MirrorX Then SrcRectO.Left += ddR Else SrcRectO.Right -= ddR
        End If
        ' If clipping leaves either rectangle empty or inverted, the call returns without drawing
        ' and without an error.
        If DstRectO.Bottom - DstRectO.Top <= 0 Then Exit Sub
        If DstRectO.Right - DstRectO.Left <= 0 Then Exit Sub
        If SrcRectO.Bottom - SrcRectO.Top <= 0 Then Exit Sub
        If SrcRectO.Right - SrcRectO.Left <= 0 Then Exit Sub
        ' Blt reads the mirroring bits from dwDDFX only when the DDFX flag is set, which is why
        ' that flag is added on the next lines whenever either axis is mirrored.
        Dim fx As New LPDDBLTFXINT
        fx.dwSize = Marshal.SizeOf(fx)
        If MirrorX Then fx.dwDDFX = fx.dwDDFX Or DDBLTFX.MIRRORLEFTRIGHT
        If MirrorY Then fx.dwDDFX = fx.dwDDFX Or DDBLTFX.MIRRORUPDOWN
        If MirrorX Or MirrorY Then DrawFlags = DrawFlags Or DDBLT.DDFX
        DirectDrawException.CheckDDHRESULT(DDSur.Blt(DstRectO, SurfaceName.NativeInterface, SrcRectO, DrawFlags, fx))
    End Sub

    Public Sub DrawSurface(ByVal SurfaceName As DirectDrawSurface, ByVal SrcRect As System.Drawing.Rectangle, ByVal DstRect As System.Drawing.Rectangle, ByVal DrawFlags As DDBLT)
        DrawSurface(SurfaceName, SrcRect, DstRect, DrawFlags, False, False)
    End Sub

    Public Sub DrawSurface(ByVal SurfaceName As DirectDrawSurface, ByVal SrcRect As System.Drawing.Rectangle, ByVal DstRect As System.Drawing.Rectangle)
        DrawSurface(SurfaceName, SrcRect, DstRect, DDBLT.WAIT)
    End Sub


    ''' <summary>
    ''' A 1:1 copy placed at DstPoint, clipped to this surface. The source is not clipped to
    ''' SurfaceName's bounds here.
    ''' </summary>
    Public Sub DrawSurfaceUnscaled(ByVal SurfaceName As DirectDrawSurface, ByVal SrcRect As System.Drawing.Rectangle, ByVal DstPoint As System.Drawing.Point, ByVal DrawFlags As DDBLTFAST)
        If SrcRect = Nothing Then SrcRect = New System.Drawing.Rectangle(0, 0, SurfaceName.Width, SurfaceName.Height)
        If DstPoint = Nothing Then DstPoint = New System.Drawing.Point(0, 0)
        Dim DestSize As New System.Drawing.Rectangle(New System.Drawing.Point(0, 0), New System.Drawing.Size(Me.Width, Me.Height))
        ' The destination starts out the same size as the source and is then clipped. Its final
        ' size is copied back to the source, so the scale stays 1:1.
        Dim DstRect As New Drawing.Rectangle(DstPoint, SrcRect.Size)

        ' A negative destination offset moves the source origin forward by the overhang. For
        ' example, with SrcRect (0,0,32,32), DstPoint (-10,5) and a 640x480 surface, SrcRect.X
        ' becomes 10. The intersection then gives DstRect (0,5,22,32), so the final SrcRect is
        ' (10,0,22,32).
        If DstRect.X < 0 Then SrcRect.X -= DstRect.X
        If DstRect.Y < 0 Then SrcRect.Y -= DstRect.Y

        DstRect.Intersect(DestSize)

        SrcRect.Width = DstRect.Width
        SrcRect.Height = DstRect.Height

        Dim _SrcRect As New WinAPI.RECT(SrcRect.Location, SrcRect.Size)

        If SrcRect.Size.Height <= 0 Then Exit Sub
        If SrcRect.Size.Width <= 0 Then Exit Sub
        ' The BltFast flags are converted to their Blt equivalents. The rectangles are already
        ' clipped, so DrawSurface finds nothing more to trim.
        If UseClipper Or (((DrawFlags And DDBLTFAST.SRCCOLORKEY) = DDBLTFAST.SRCCOLORKEY) And Not BltFastColorKey) Then
            Dim Flags As DDBLT
            If (DrawFlags And DDBLTFAST.SRCCOLORKEY) = DDBLTFAST.SRCCOLORKEY Then Flags = Flags Or DDBLT.KEYSRC
            If (DrawFlags And DDBLTFAST.DESTCOLORKEY) = DDBLTFAST.DESTCOLORKEY Then Flags = Flags Or DDBLT.KEYDEST
            If (DrawFlags And DDBLTFAST.WAIT) = DDBLTFAST.WAIT Then Flags = Flags Or DDBLT.WAIT
            If (DrawFlags And DDBLTFAST.DONOTWAIT) = DDBLTFAST.DONOTWAIT Then Flags = Flags Or DDBLT.DONOTWAIT
            DrawSurface(SurfaceName, SrcRect, DstRect, Flags)
        Else
            ' BltFast takes only the top-left corner of the destination; its size comes from
            ' _SrcRect.
            DirectDrawException.CheckDDHRESULT(DDSur.BltFast(DstRect.X, DstRect.Y, SurfaceName.NativeInterface, _SrcRect, DrawFlags))
        End If
    End Sub

    Public Sub DrawSurfaceUnscaled(ByVal SurfaceName As DirectDrawSurface, ByVal SrcRect As System.Drawing.Rectangle, ByVal DstPoint As System.Drawing.Point)
        DrawSurfaceUnscaled(SurfaceName, SrcRect, DstPoint, DDBLTFAST.WAIT)
    End Sub


    ''' <summary>
    ''' Fills DstRect with copies of the SrcRectOrg region, shifted by Offset. Each piece is clipped
    ''' and then drawn with DrawSurfaceUnscaled, or, when SrcSize is given, scaled by SrcSize
    ''' divided by the tile size and drawn with DrawSurface.
    ''' </summary>
    Public Sub DrawSurfaceTiled(ByVal SurfaceName As DirectDrawSurface, ByVal DstRect As Drawing.Rectangle, ByVal Offset As Drawing.Point, ByVal DrawFlags As DDBLTFAST, Optional ByVal SrcSize As System.Drawing.Size = Nothing, Optional ByVal SrcRectOrg As Drawing.Rectangle = Nothing)

        'Проверка SurSize
        With SurfaceName.Size
            If (.Width = 0) Or (.Height = 0) Then Return
        End With

        'Если здесь сделать SrcRectOrg отвосительным, то при всех Offset будет использован только левый верхний угол, из-за особенности алгоритма отрисовки плиткой
        If SrcRectOrg = Nothing Then SrcRectOrg = New Drawing.Rectangle(New Drawing.Point(0, 0), New Drawing.Size(SurfaceName.Width, SurfaceName.Height))

        ' The tile size comes from SrcRectOrg, and the source offset within it is added back only
        ' when each piece is drawn.
        Dim SrcRect As New Drawing.Rectangle(Offset, SrcRectOrg.Size)

        ' FillRect keeps the original target area, because DstRect is shifted below. The scaled
        ' branch uses FillRect for the origin of its scaling and for its right and bottom
        ' clipping.
        Dim FillRect As Drawing.Rectangle = DstRect
        Dim SrcTileRect As Drawing.Rectangle = SrcRect
        Dim ScaleX, ScaleY As Double

        If SrcSize = Nothing Then
            ScaleX = 1
            ScaleY = 1
        Else
            ScaleX = SrcSize.Width / SrcRect.Width   ' ширина тайла
            ScaleY = SrcSize.Height / SrcRect.Height ' высота
        End If

        ' Mod keeps the sign of the dividend, so a negative offset stays negative, for example -5
        ' Mod 32 = -5. The next line then shifts the offset back by one whole tile.
        Offset.X = Offset.X Mod SrcRect.Width
        Offset.Y = Offset.Y Mod SrcRect.Height

        Offset.Offset(-SrcRect.Width, -SrcRect.Height)
        DstRect.Offset(-Offset.X, -Offset.Y)

        ' Loops over every tile index that can touch the shifted DstRect, with one extra row and
        ' column. Tiles that do not touch it are skipped below.
        For iY As Integer = DstRect.Y \ SrcRect.Height To DstRect.Bottom \ SrcRect.Height + 1
            For iX As Integer = DstRect.X \ SrcRect.Width To DstRect.Right \ SrcRect.Width + 1
                Dim TileLocation As Drawing.Rectangle = DstRect
                TileLocation.Offset(-iX * SrcRect.Width, -iY * SrcRect.Height)
                ' For example, with 32x32 tiles, DstRect (0,0,100,50) and Offset (10,0), the
                ' shifted DstRect is (22,32,100,50). Tile iX=0, iY=1 gives the piece (22,0,10,32),
                ' which is drawn at (0,0), and tile iX=1 is drawn at (10,0). So source column 0
                ' lands at x=10: the pattern moves by Offset.
                TileLocation.Intersect(New Drawing.Rectangle(0, 0, SrcRect.Width, SrcRect.Height))
                SrcTileRect = TileLocation
                TileLocation.Offset(iX * SrcRect.Width, iY * SrcRect.Height)
                If Not TileLocation.IntersectsWith(DstRect) Then Continue For
                If (TileLocation.Width = 0) Or (TileLocation.Height = 0) Or (SrcTileRect.Width = 0) Or (SrcTileRect.Height = 0) Then Continue For
                ' Adding the shifted Offset, which is negative, undoes the earlier shift of
                ' DstRect and gives the real destination position.
                TileLocation.Offset(Offset)

                If SrcSize = Nothing Then
                    DrawSurfaceUnscaled(SurfaceName, New Drawing.Rectangle(SrcTileRect.X + SrcRectOrg.X, SrcTileRect.Y + SrcRectOrg.Y, SrcTileRect.Width, SrcTileRect.Height), TileLocation.Location, DrawFlags)
                Else
                    Dim Flags As DDBLT
                    If (DrawFlags And DDBLTFAST.SRCCOLORKEY) = DDBLTFAST.SRCCOLORKEY Then Flags = Flags Or DDBLT.KEYSRC
                    If (DrawFlags And DDBLTFAST.DESTCOLORKEY) = DDBLTFAST.DESTCOLORKEY Then Flags = Flags Or DDBLT.KEYDEST
                    If (DrawFlags And DDBLTFAST.WAIT) = DDBLTFAST.WAIT Then Flags = Flags Or DDBLT.WAIT
                    If (DrawFlags And DDBLTFAST.DONOTWAIT) = DDBLTFAST.DONOTWAIT Then Flags = Flags Or DDBLT.DONOTWAIT

                    ' Tiles are laid out in unscaled units and then scaled about FillRect's
                    ' corner. The covered area is FillRect's size times the scale factors, trimmed
                    ' at FillRect's right and bottom edges.
                    Dim DstRect2 As New System.Drawing.Rectangle
                    DstRect2.X = CInt((TileLocation.X - FillRect.X) * ScaleX + FillRect.X)
                    DstRect2.Y = CInt((TileLocation.Y - FillRect.Y) * ScaleY + FillRect.Y)
                    DstRect2.Width = CInt(TileLocation.Width * ScaleX)
                    DstRect2.Height = CInt(TileLocation.Height * ScaleY)

                    Dim _SrcTileRect As New WinAPI.RECT(New Drawing.Rectangle(SrcTileRect.X + SrcRectOrg.X, SrcTileRect.Y + SrcRectOrg.Y, SrcTileRect.Width, SrcTileRect.Height))
                    Dim _DstRect As New WinAPI.RECT(DstRect2.Location, DstRect2.Size)

                    ' The top and left edges are trimmed at zero, the right and bottom at
                    ' FillRect, and the source is cut by the tile's own source-to-destination
                    ' ratio. DrawSurface then clips the result against this surface again.
                    If _DstRect.Top < 0 Then
                        Dim dT As Integer = -_DstRect.Top
                        Dim ddT As Integer = dT * (SrcTileRect.Height / DstRect2.Height)
                        _DstRect.Top += dT
                        _SrcTileRect.Top += ddT
                    End If
                    If _DstRect.Left < 0 Then
                        Dim dL As Integer = -_DstRect.Left
                        Dim ddL As Integer = dL * (SrcTileRect.Width / DstRect2.Width)
                        _DstRect.Left += dL
                        _SrcTileRect.Left += ddL
                    End If
                    If _DstRect.Bottom > FillRect.Bottom Then
                        Dim dB As Integer = _DstRect.Bottom - FillRect.Bottom
                        Dim ddB As Integer = dB * (SrcTileRect.Height / DstRect2.Height)
                        _DstRect.Bottom -= dB
                        _SrcTileRect.Bottom -= ddB
                    End If
                    If _DstRect.Right > FillRect.Right Then
                        Dim dR As Integer = _DstRect.Right - FillRect.Right
                        Dim ddR As Integer = dR * (SrcTileRect.Width / DstRect2.Width)
                        _DstRect.Right -= dR
                        _SrcTileRect.Right -= ddR
                    End If

                    DrawSurface(SurfaceName, _SrcTileRect.ToRectangle, _DstRect.ToRectangle, Flags)
                End If
            Next
        Next
    End Sub


    Public Sub DrawSurfaceTiled(ByVal SurfaceName As DirectDrawSurface, ByVal DstRect As Drawing.Rectangle, ByVal Offset As Drawing.Point)
        DrawSurfaceTiled(SurfaceName, DstRect, Offset, DDBLTFAST.WAIT)
    End Sub

#End Region

#Region "GetDC"
    ''' <summary>
    ''' This is the DC handed out by GetDC, kept until one of the ReleaseDC overloads clears it.
    ''' DirectDraw keeps the surface locked while a DC is held, so blits into it fail during that
    ''' time.
    ''' </summary>
    Private TmpDC As IntPtr

    Public Function GetDC() As IntPtr
        ' A repeated GetDC returns the cached handle without asking DirectDraw again, so one
        ' ReleaseDC is enough to match any number of calls.
        If TmpDC <> IntPtr.Zero Then Return TmpDC
        DirectDrawException.CheckDDHRESULT(DDSur.GetDC(TmpDC))
        Return TmpDC
    End Function

    ''' <summary>
    ''' Releases the cached DC without CheckDDHRESULT and clears the cache whatever the result.
    ''' </summary>
    Public Sub ReleaseDC()
        DDSur.ReleaseDC(TmpDC)
        Me.TmpDC = IntPtr.Zero
    End Sub

    ''' <summary>
    ''' This overload checks the result. It clears the cache only when hDC is the cached handle, so
    ''' releasing some other DC leaves the cached one in place.
    ''' </summary>
    Public Sub ReleaseDC(ByVal hDC As IntPtr)
        DirectDrawException.CheckDDHRESULT(DDSur.ReleaseDC(hDC))
        If hDC = TmpDC Then TmpDC = IntPtr.Zero
    End Sub

#End Region

#Region "DrawString"
    'DrawString
    Public Sub DrawString(ByVal fon As System.Drawing.Font, ByVal cColor As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal DrawText As String)
        DrawString(fon, cColor, New Drawing.Point(X, Y), DrawText)
    End Sub

    Public Sub DrawString(ByVal fon As System.Drawing.Font, ByVal cColor As Integer, ByVal DrawPoint As Drawing.Point, ByVal DrawText As String)
        ' Draws only between GetDC and ReleaseDC. Without a cached DC, the call does nothing.
        If TmpDC = IntPtr.Zero Then Exit Sub
        ' On a lost surface, the cached handle is dropped without ReleaseDC and nothing is drawn.
        If IsLost() Then
            TmpDC = IntPtr.Zero
            Exit Sub
        End If
        Using gr As Drawing.Graphics = Drawing.Graphics.FromHdc(TmpDC)
            ' Single-bit grid-fitted text produces no antialiased edge pixels, so every text pixel
            ' is either the brush colour or left untouched.
            gr.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
            ' cColor is an ARGB value. For example, &HFFFF0000 is opaque red, and any value with a
            ' zero top byte gives a fully transparent brush.
            Using br As New Drawing.SolidBrush(Drawing.Color.FromArgb(cColor))
                gr.DrawString(DrawText, fon, br, DrawPoint)
            End Using
        End Using
    End Sub

#End Region

#Region "FillRectangle"
    'FillRectangle
    Public Sub FillRectangle(ByVal cColor As Integer, ByVal Point1 As Drawing.Point, ByVal Point2 As Drawing.Point)
        FillRectangle(cColor, Point1.X, Point1.Y, Point2.X, Point2.Y)
    End Sub

    ''' <summary>
    ''' The size form becomes opposite corners, with the second corner at location plus size. For
    ''' example, point (10,10) with size (5,5) is sent as (10,10,15,15), the same as Rectangle.Right
    ''' and Bottom in the next overload.
    ''' </summary>
    Public Sub FillRectangle(ByVal cColor As Integer, ByVal Point1 As Drawing.Point, ByVal Size1 As Drawing.Size)
        FillRectangle(cColor, Point1.X, Point1.Y, Point1.X + Size1.Width, Point1.Y + Size1.Height)
    End Sub

    Public Sub FillRectangle(ByVal cColor As Integer, ByVal Rectangle1 As Drawing.Rectangle)
        FillRectangle(cColor, Rectangle1.X, Rectangle1.Y, Rectangle1.Right, Rectangle1.Bottom)
    End Sub
#End Region

#Region "DrawPrimitives"

    Public Sub DrawRectangle(ByVal cColor As Integer, ByVal Point1 As Drawing.Point, ByVal Point2 As Drawing.Point)
        DrawRectangle(cColor, Point1.X, Point1.Y, Point2.X, Point2.Y)
    End Sub

    ''' <summary>
    ''' Turns the size form into two corners in the same way as FillRectangle, so the same Rectangle
    ''' gives the same corners in both method groups.
    ''' </summary>
    Public Sub DrawRectangle(ByVal cColor As Integer, ByVal Point1 As Drawing.Point, ByVal Size1 As Drawing.Size)
        DrawRectangle(cColor, Point1.X, Point1.Y, Point1.X + Size1.Width, Point1.Y + Size1.Height)
    End Sub

    Public Sub DrawRectangle(ByVal cColor As Integer, ByVal Rectangle1 As Drawing.Rectangle)
        DrawRectangle(cColor, Rectangle1.X, Rectangle1.Y, Rectangle1.Right, Rectangle1.Bottom)
    End Sub

#End Region
End Class
End Namespace
