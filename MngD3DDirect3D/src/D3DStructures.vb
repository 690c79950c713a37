Imports System.Runtime.InteropServices

' The native side reads and writes these whole, so each keeps the native layout field for field.

<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
Public Structure D3DADAPTER_IDENTIFIER9
    ''' <summary>
    ''' CharSet.Ansi makes each ByValTStr field an inline block of SizeConst single-byte characters,
    ''' one of which holds the terminating null, so Driver and Description read back at most 511
    ''' characters and DeviceName at most 31.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=512)> Public Driver As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=512)> Public Description As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public DeviceName As String
    ''' <summary>
    ''' Long is 64 bits here, matching the native LARGE_INTEGER; the 1056 bytes of text before it
    ''' end on an eight-byte boundary, so no padding is inserted.
    ''' </summary>
    Public DriverVersion As Long
    Public VendorId As Integer
    Public DeviceId As Integer
    Public SubSysId As Integer
    Public Revision As Integer
    ''' <summary>
    ''' Guid is 16 bytes laid out like the native GUID.
    ''' </summary>
    Public DeviceIdentifier As Guid
    Public WHQLLevel As Integer
End Structure

''' <summary>
''' D3DVSHADERCAPS2_0 and D3DPSHADERCAPS2_0 stand inline as their VS20 and PS20 fields.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DCAPS9
    ''' <summary>
    ''' The native side fills this block by offset, so adding, removing or reordering a field shifts
    ''' every later offset and values land in the wrong fields.
    ''' </summary>
    Public DeviceType As D3DDEVTYPE
    Public AdapterOrdinal As Integer
    Public Caps As Integer
    Public Caps2 As Integer
    Public Caps3 As Integer
    Public PresentationIntervals As Integer
    Public CursorCaps As Integer
    Public DevCaps As Integer
    Public PrimitiveMiscCaps As Integer
    Public RasterCaps As Integer
    Public ZCmpCaps As Integer
    Public SrcBlendCaps As Integer
    Public DestBlendCaps As Integer
    Public AlphaCmpCaps As Integer
    Public ShadeCaps As Integer
    Public TextureCaps As Integer
    Public TextureFilterCaps As Integer
    Public CubeTextureFilterCaps As Integer
    Public VolumeTextureFilterCaps As Integer
    Public TextureAddressCaps As Integer
    Public VolumeTextureAddressCaps As Integer
    Public LineCaps As Integer
    Public MaxTextureWidth As Integer
    Public MaxTextureHeight As Integer
    Public MaxVolumeExtent As Integer
    Public MaxTextureRepeat As Integer
    Public MaxTextureAspectRatio As Integer
    Public MaxAnisotropy As Integer
    Public MaxVertexW As Single
    Public GuardBandLeft As Single
    Public GuardBandTop As Single
    Public GuardBandRight As Single
    Public GuardBandBottom As Single
    Public ExtentsAdjust As Single
    Public StencilCaps As Integer
    Public FVFCaps As Integer
    Public TextureOpCaps As Integer
    Public MaxTextureBlendStages As Integer
    Public MaxSimultaneousTextures As Integer
    Public VertexProcessingCaps As Integer
    Public MaxActiveLights As Integer
    Public MaxUserClipPlanes As Integer
    Public MaxVertexBlendMatrices As Integer
    Public MaxVertexBlendMatrixIndex As Integer
    Public MaxPointSize As Single
    Public MaxPrimitiveCount As Integer
    Public MaxVertexIndex As Integer
    Public MaxStreams As Integer
    Public MaxStreamStride As Integer
    ''' <summary>
    ''' The version holds the major number in bits 8 to 15 and the minor in bits 0 to 7, with the
    ''' high word set, so as an Integer it is negative; vertex shader 3.0 reads &amp;HFFFE0300, and
    ''' (value &gt;&gt; 8) And &amp;HFF gives 3.
    ''' </summary>
    Public VertexShaderVersion As Integer
    Public MaxVertexShaderConst As Integer
    Public PixelShaderVersion As Integer
    Public PixelShader1xMaxValue As Single
    Public DevCaps2 As Integer
    Public MaxNpatchTessellationLevel As Single
    Public Reserved5 As Integer
    Public MasterAdapterOrdinal As Integer
    Public AdapterOrdinalInGroup As Integer
    Public NumberOfAdaptersInGroup As Integer
    Public DeclTypes As Integer
    Public NumSimultaneousRTs As Integer
    Public StretchRectFilterCaps As Integer
    ''' <summary>
    ''' From here to PS20NumInstructionSlots the fields stand for the two nested caps structures,
    ''' four Integers for vertex shaders and then five for pixel shaders, so the total size still
    ''' matches the native structure.
    ''' </summary>
    Public VS20Caps As Integer
    Public VS20DynamicFlowControlDepth As Integer
    Public VS20NumTemps As Integer
    Public VS20StaticFlowControlDepth As Integer
    Public PS20Caps As Integer
    Public PS20DynamicFlowControlDepth As Integer
    Public PS20NumTemps As Integer
    Public PS20StaticFlowControlDepth As Integer
    Public PS20NumInstructionSlots As Integer
    Public VertexTextureFilterCaps As Integer
    Public MaxVShaderInstructionsExecuted As Integer
    Public MaxPShaderInstructionsExecuted As Integer
    Public MaxVertexShader30InstructionSlots As Integer
    Public MaxPixelShader30InstructionSlots As Integer
End Structure

''' <summary>
''' SwapEffect 1 is DISCARD; Windowed, a BOOL, marshals as four bytes.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DPRESENT_PARAMETERS
    ''' <summary>
    ''' A width or height of zero in windowed mode lets the device take the size of the window's
    ''' client area.
    ''' </summary>
    Public BackBufferWidth As Integer
    Public BackBufferHeight As Integer
    Public BackBufferFormat As D3DFORMAT
    Public BackBufferCount As Integer
    Public MultiSampleType As D3DMULTISAMPLE_TYPE
    Public MultiSampleQuality As Integer
    Public SwapEffect As Integer
    ''' <summary>
    ''' IntPtr is 4 bytes in a 32-bit process and 8 in a 64-bit one, so the offsets of every later
    ''' field depend on the process bitness.
    ''' </summary>
    Public hDeviceWindow As IntPtr
    Public Windowed As Boolean
    ''' <summary>
    ''' Like Windowed, this Boolean marshals as a four-byte BOOL; AutoDepthStencilFormat only
    ''' matters when it is True.
    ''' </summary>
    Public EnableAutoDepthStencil As Boolean
    Public AutoDepthStencilFormat As D3DFORMAT
    Public Flags As Integer
    Public FullScreen_RefreshRateInHz As Integer
    Public PresentationInterval As Integer
End Structure

<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DDISPLAYMODE
    ''' <summary>
    ''' Four 32-bit fields, 16 bytes in all, so the layout is the same in 32-bit and 64-bit
    ''' processes.
    ''' </summary>
    Public Width As Integer
    Public Height As Integer
    Public RefreshRate As Integer
    Public Format As D3DFORMAT
End Structure

<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DDEVICE_CREATION_PARAMETERS
    ''' <summary>
    ''' hFocusWindow is pointer-sized, so this structure is 16 bytes in a 32-bit process and 24 in a
    ''' 64-bit one, where four bytes of tail padding follow BehaviorFlags.
    ''' </summary>
    Public AdapterOrdinal As Integer
    Public DeviceType As D3DDEVTYPE
    Public hFocusWindow As IntPtr
    Public BehaviorFlags As D3DCREATE
End Structure

<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DRASTER_STATUS
    ''' <summary>
    ''' Boolean marshals as a four-byte BOOL, so ScanLine starts at offset 4 as in the native
    ''' layout.
    ''' </summary>
    Public InVBlank As Boolean
    Public ScanLine As Integer
End Structure

<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DGAMMARAMP
    ''' <summary>
    ''' Each array is laid out inline as exactly 256 values, so allocate all three with 256 elements
    ''' before passing the structure; the whole ramp is 3 × 256 × 2 = 1536 bytes.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=256)> Public red() As UShort
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=256)> Public green() As UShort
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=256)> Public blue() As UShort
End Structure

<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DVIEWPORT9
    Public X As Integer
    Public Y As Integer
    Public Width As Integer
    Public Height As Integer
    ''' <summary>
    ''' MinZ and MaxZ map depth into the range 0 to 1; for example, MinZ 0 and MaxZ 1 use the whole
    ''' depth buffer.
    ''' </summary>
    Public MinZ As Single
    Public MaxZ As Single
End Structure

''' <summary>
''' Each colour is a D3DCOLORVALUE: r, g, b, a.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DMATERIAL9
    ''' <summary>
    ''' Each array is four inline Singles, so with Power the structure is 4 × 16 + 4 = 68 bytes;
    ''' allocate every array with four elements.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public Diffuse() As Single
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public Ambient() As Single
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public Specular() As Single
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public Emissive() As Single
    Public Power As Single
End Structure

''' <summary>
''' Colours are D3DCOLORVALUEs (r, g, b, a), Position and Direction D3DVECTORs (x, y, z).
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DLIGHT9
    ''' <summary>
    ''' Type takes 4 bytes, the three colours 16 each, the two vectors 12 each and the seven
    ''' trailing Singles 4 each, for a total of 104 bytes.
    ''' </summary>
    Public Type As Integer
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public Diffuse() As Single
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public Specular() As Single
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public Ambient() As Single
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> Public Position() As Single
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> Public Direction() As Single
    Public Range As Single
    Public Falloff As Single
    Public Attenuation0 As Single
    Public Attenuation1 As Single
    Public Attenuation2 As Single
    Public Theta As Single
    Public Phi As Single
End Structure

''' <summary>
''' Pitch is the byte distance between rows; pBits points at the locked level.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DLOCKED_RECT
    ''' <summary>
    ''' The byte offset of pixel (x, y) is y × Pitch + x × bytes per pixel; for A8R8G8B8 with Pitch
    ''' 1024, pixel (3, 2) is at 2 × 1024 + 3 × 4 = 2060. Pitch can exceed width times pixel size,
    ''' so step rows by Pitch.
    ''' </summary>
    Public Pitch As Integer
    Public pBits As IntPtr
End Structure

<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DVERTEXBUFFER_DESC
    Public Format As D3DFORMAT
    Public Type As D3DRESOURCETYPE
    Public Usage As D3DUSAGE
    Public Pool As D3DPOOL
    ''' <summary>
    ''' Size is counted in bytes.
    ''' </summary>
    Public Size As Integer
    Public FVF As Integer
End Structure

''' <summary>
''' Passed by value where the native method takes a pointer to a D3DMATRIX: Matrix is that
''' pointer, to sixteen Singles row by row.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure D3DMATRIXptr
    ''' <summary>
    ''' The sixteen Singles take 64 bytes; element (row r, column c) sits at byte (r × 4 + c) × 4,
    ''' so row 3 column 0 is at byte 48. The memory must stay allocated and unmoved for the whole
    ''' native call.
    ''' </summary>
    Public Matrix As IntPtr
End Structure
