' Wraps a native DirectDraw clipper that belongs to a DirectDrawDevice and can tie clipping to a
' window handle. The constructors either have the device create the clipper or wrap an existing
' one, given as an interface or as a raw IUnknown pointer. Every constructor except the
' one-argument one registers the wrapper in the device's ClipperListM. Dispose removes the wrapper
' from that list and releases the COM reference once.
Imports MngDDraw.DirectDraw
Imports MngDDraw.DirectDraw.API

Namespace DirectDraw7


<DebuggerStepThrough()> Public Class DirectDrawClipper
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
    Private DDClp As IDirectDrawClipper
#End Region

#Region "破棄メソッド"
    ''' <summary>
    ''' Set at the end of every Dispose call, even when no native clipper is held, so later calls
    ''' skip the release.
    ''' </summary>
    Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには

    Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Any error in the list removal or the release moves on to the next statement, so the
        ' disposed flag is always set.
        On Error Resume Next
        If Not Me.disposedValue Then
            If DDClp IsNot Nothing Then
                ' The wrapper may not be in the device's list, as the one-argument constructor
                ' never adds it, so membership is checked first.
                If DD.ClipperListM.Contains(Me) Then DD.ClipperListM.Remove(Me)
                DXLibMng.COM.ReleaseInstance(DDClp)
                DDClp = Nothing
                DD = Nothing
            End If
        End If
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

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice)
        Me.DD = DirectDrawDevice
        Me.DDClp = Me.DD.CreateClipper
    End Sub 'DirectDrawClipper

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByVal Parent As System.Windows.Forms.Control)
        Me.DD = DirectDrawDevice
        Me.DDClp = Me.DD.CreateClipper
        ' The raw interface is taken out of the device's ClipperList and this wrapper is put in
        ' ClipperListM. The device then tracks the clipper through the wrapper, whose Dispose
        ' removes it again.
        Me.DD.ClipperList.Remove(Me.DDClp)
        Me.DD.ClipperListM.Add(Me)
        ' Reading Parent.Handle creates the control's window if it does not have one yet. The
        ' flags are 0.
        Me.DDClp.SetHWnd(0, Parent.Handle)
    End Sub 'DirectDrawClipper

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByVal Pointer As IntPtr)
        ' The runtime wrapper holds its own reference, so the caller still owns, and must release,
        ' its reference on Pointer.
        Me.DDClp = DirectCast(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(Pointer), DirectDraw.API.IDirectDrawClipper)
        DirectDrawDevice.ClipperListM.Add(Me)
        Me.DD = DirectDrawDevice
    End Sub 'DirectDrawClipper

    Public Sub New(ByVal DirectDrawDevice As DirectDrawDevice, ByVal IDDC As IDirectDrawClipper)
        Me.DDClp = IDDC
        DirectDrawDevice.ClipperListM.Add(Me)
        Me.DD = DirectDrawDevice
    End Sub 'DirectDrawClipper

#Region "プロパティ"
    Public ReadOnly Property NativeInterface() As IDirectDrawClipper
        Get
            Return DDClp
        End Get
    End Property 'NativeInterface

    Public ReadOnly Property NativePointer() As IntPtr
        Get
            ' Each read adds a COM reference to the returned pointer, which the caller must
            ' release.
            Return System.Runtime.InteropServices.Marshal.GetComInterfaceForObject(DDClp, GetType(IDirectDrawClipper))
        End Get
    End Property 'NativePointer

    Public Property Handle() As IntPtr
        Get
            ' Zero is returned if GetHWnd leaves r unset.
            Dim r As IntPtr = IntPtr.Zero
            Me.DDClp.GetHWnd(r)
            Return r
        End Get
        Set(ByVal value As IntPtr)
            Me.DDClp.SetHWnd(0, value)
        End Set
    End Property 'Handle
#End Region

End Class 'DirectDrawClipper

End Namespace
