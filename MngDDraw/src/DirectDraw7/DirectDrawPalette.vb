' Wraps a DirectDraw palette COM interface owned by a DirectDrawDevice, reading and writing its
' colour entries and releasing the interface on disposal. Each constructor gets the interface in a
' different way: created by the device, taken from a raw pointer, or passed in directly. Each one
' then registers the wrapper in the device's PaletteListM and derives PalLen from the palette
' caps. Entries uses PalLen to size its reads and clamp its writes, while the indexer reads or
' writes one entry. Dispose removes the wrapper from the same list before releasing the interface.
Imports MngDDraw.DirectDraw
Imports MngDDraw.DirectDraw.API

Namespace DirectDraw7


<DebuggerStepThrough()> Public Class DirectDrawPalette
    Implements IDisposable

#Region "内部設定"
    ''' <summary>
    ''' 親DirectDrawDeviceインスタンス
    ''' </summary>
    ''' <remarks></remarks>
    Private DD As DirectDrawDevice
    ''' <summary>
    ''' コンポーネント本体
    ''' </summary>
    ''' <remarks></remarks>
    Private DDPal As IDirectDrawPalette
    ''' <summary>
    ''' Number of palette entries, set from the caps by GetPalLen. It stays 0 when the caps hold none
    ''' of the four bit-depth flags.
    ''' </summary>
    Private PalLen As Integer = 0
#End Region


#Region "破棄メソッド"
    Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには

    Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Errors from the list removal or the COM release are skipped, so disposal still reaches
        ' the line that sets disposedValue.
        On Error Resume Next
        If Not Me.disposedValue Then
            ' A wrapper whose interface is already Nothing is only marked disposed; nothing is
            ' removed or released.
            If DDPal IsNot Nothing Then
                If DD.PaletteListM.Contains(Me) Then DD.PaletteListM.Remove(Me)
                DXLibMng.COM.ReleaseInstance(DDPal)
                DDPal = Nothing
                DD = Nothing
            End If
        End If
        ' Set after the first call whatever happened inside it, so every later Dispose does
        ' nothing.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Visual Basic は、この Dispose を正しく実装できるよう追加されました。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByRef lpCaps As DDPCAPS, ByRef lpData() As PALETTEENTRY)
        Me.DD = DirectDrawDevice
        ' The interface from CreatePalette is taken out of the device's PaletteList and this
        ' wrapper goes into PaletteListM instead, so the palette is tracked through the wrapper
        ' that releases it in Dispose.
        Me.DDPal = DD.CreatePalette(lpCaps, lpData)
        DD.PaletteList.Remove(Me.DDPal)
        DD.PaletteListM.Add(Me)
        Me.PalLen = GetPalLen(lpCaps)
    End Sub 'DirectDrawPalette

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByVal Pointer As IntPtr)
        ' GetObjectForIUnknown gives a runtime wrapper for the object behind Pointer; the cast
        ' throws InvalidCastException if that object does not implement IDirectDrawPalette.
        Me.DDPal = DirectCast(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(Pointer), DirectDraw.API.IDirectDrawPalette)
        DirectDrawDevice.PaletteListM.Add(Me)
        Me.DD = DirectDrawDevice
        Dim caps As DDPCAPS
        ' No caps were passed to this constructor, so they are read back from the palette itself.
        DirectDrawException.CheckDDHRESULT(Me.DDPal.GetCaps(caps))
        Me.PalLen = GetPalLen(caps)
    End Sub 'DirectDrawPalette

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByVal IDDP As IDirectDrawPalette)
        Me.DDPal = IDDP
        DirectDrawDevice.PaletteListM.Add(Me)
        Me.DD = DirectDrawDevice
        Dim caps As DDPCAPS
        DirectDrawException.CheckDDHRESULT(Me.DDPal.GetCaps(caps))
        Me.PalLen = GetPalLen(caps)
    End Sub 'DirectDrawPalette

    ''' <summary>
    ''' Maps the caps' bit-depth flag to a size, e.g. P8BIT gives 256. Other flags such as ALLOW256
    ''' are left out of the comparison.
    ''' </summary>
    Public Function GetPalLen(ByVal lpCaps As DDPCAPS) As Integer
        ' Masking keeps only the four depth flags before the compare; a value holding two of them,
        ' e.g. P4BIT Or P8BIT, matches no Case and gives 0.
        Select Case lpCaps And (DDPCAPS.P1BIT Or DDPCAPS.P2BIT Or DDPCAPS.P4BIT Or DDPCAPS.P8BIT)
            Case (DDPCAPS.[P1BIT])
                Return 2
            Case (DDPCAPS.[P2BIT])
                Return 4
            Case (DDPCAPS.[P4BIT])
                Return 16
            Case (DDPCAPS.[P8BIT])
                Return 256
            Case Else
                Return 0
        End Select
    End Function 'GetPalLen

#Region "プロパティ"
    Public ReadOnly Property NativeInterface() As IDirectDrawPalette
        Get
            Return DDPal
        End Get
    End Property

    Public ReadOnly Property NativePointer() As IntPtr
        Get
            ' GetComInterfaceForObject adds a reference on every read, so each pointer returned
            ' here is owned by the caller, who must release it.
            Return System.Runtime.InteropServices.Marshal.GetComInterfaceForObject(DDPal, GetType(IDirectDrawPalette))
        End Get
    End Property

    Default Public Property [Entry](ByVal Index As Integer) As PALETTEENTRY
        Get
            ' GetEntries fills an array, so a one-element array carries the single entry starting
            ' at Index, with a count of 1.
            Dim PE(0) As PALETTEENTRY
            DirectDrawException.CheckDDHRESULT(Me.DDPal.GetEntries(0, Index, 1, PE))
            Return PE(0)
        End Get
        Set(ByVal value As PALETTEENTRY)
            DirectDrawException.CheckDDHRESULT(Me.DDPal.SetEntries(0, Index, 1, New PALETTEENTRY(0) {value}))
        End Set
    End Property

    Public Property Entries() As PALETTEENTRY()
        Get
            ' With PalLen 0 this declares d(-1), an empty array, and GetEntries is asked for zero
            ' entries.
            Dim d(PalLen - 1) As PALETTEENTRY
            DirectDrawException.CheckDDHRESULT(Me.DDPal.GetEntries(0, 0, Me.PalLen, d))
            Return d
        End Get
        Set(ByVal value As PALETTEENTRY())
            ' Writes from index 0 as many entries as value holds, at most PalLen.
            DirectDrawException.CheckDDHRESULT(Me.DDPal.SetEntries(0, 0, Math.Min(Me.PalLen, value.Length), value))
        End Set
    End Property
#End Region

End Class 'DirectDrawPalette

End Namespace
