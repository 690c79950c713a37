Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports MngD3D.Direct3D
Imports Xunit

' Through API.CreateTextureFromBitmap and the d3d9 stand-in.
Public Class CreateTextureTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance creates its own Direct3D object and device. Dispose releases the device
    ''' before the object that made it.
    ''' </summary>
    Private ReadOnly D3D As API.IDirect3D9 = API.Direct3DCreate9()
    Private Device As API.IDirect3DDevice9

    Public Sub New()
        Dim pp As New D3DPRESENT_PARAMETERS
        pp.Windowed = True
        pp.SwapEffect = 1
        ' The device is windowed, with no window handle and software vertex processing. Creation
        ' must return OK or the test fails here.
        Assert.Equal(D3DResult.OK, D3D.CreateDevice(0, D3DDEVTYPE.HAL, IntPtr.Zero, D3DCREATE.SOFTWARE_VERTEXPROCESSING, pp, Device))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Marshal.ReleaseComObject(Device)
        Marshal.ReleaseComObject(D3D)
    End Sub

    ' A bitmap whose every pixel differs from its neighbours.
    Private Shared Function Pattern(ByVal w As Integer, ByVal h As Integer, ByVal format As PixelFormat) As Bitmap
        Dim bmp As New Bitmap(w, h, format)
        For y = 0 To h - 1
            For x = 0 To w - 1
                ' Alpha varies only for 32bppArgb, from 55 to 254. Other formats are opaque, so
                ' GetPixel's ToArgb is what their texture must hold.
                bmp.SetPixel(x, y, Color.FromArgb(If(format = PixelFormat.Format32bppArgb, 55 + (x + y) Mod 200, 255), x Mod 256, y Mod 256, (x * 3 + y * 7) Mod 256))
            Next
        Next
        Return bmp
    End Function

    ' Locks level 0 of the texture and compares it with the bitmap, pixel for pixel.
    Private Shared Sub AssertTextureHolds(ByVal texture As API.IDirect3DTexture9, ByVal bmp As Bitmap, ByVal textureSize As Integer)
        Dim lr As New D3DLOCKED_RECT
        Assert.Equal(D3DResult.OK, texture.LockRect(0, lr, IntPtr.Zero, 0))
        ' A pitch of exactly four bytes a texel means 32-bit texels with no row padding, e.g. 2048
        ' bytes for 512.
        Assert.Equal(textureSize * 4, lr.Pitch)
        Dim row(bmp.Width - 1) As Integer
        For y = 0 To bmp.Height - 1
            ' Only bmp.Width texels of each row are read, so the unused right part of a larger
            ' texture is not checked.
            Marshal.Copy(New IntPtr(lr.pBits.ToInt64() + lr.Pitch * y), row, 0, bmp.Width)
            For x = 0 To bmp.Width - 1
                ' Equal runs only on a mismatch, so the failure shows the first wrong pixel as hex
                ' strings rather than making one assertion per pixel.
                If row(x) <> bmp.GetPixel(x, y).ToArgb() Then Assert.Equal(bmp.GetPixel(x, y).ToArgb().ToString("X8"), row(x).ToString("X8"))
            Next
        Next
        Assert.Equal(D3DResult.OK, texture.UnlockRect(0))
    End Sub

    <Fact>
    Public Sub Argb32WithStrideEqualToPitch_IsCopiedWhole()
        Using bmp = Pattern(256, 256, PixelFormat.Format32bppArgb)
            Dim texture = API.CreateTextureFromBitmap(Device, bmp)
            AssertTextureHolds(texture, bmp, 256)
            Assert.Equal(256, bmp.Width)
            Marshal.ReleaseComObject(texture)
        End Using
    End Sub

    <Fact>
    Public Sub Rgb24_IsClonedAndCopiedRowByRowIntoALargerTexture()
        Using bmp = Pattern(300, 200, PixelFormat.Format24bppRgb)
            Dim texture = API.CreateTextureFromBitmap(Device, bmp)
            ' GetCreateTextureSize takes the larger side, 300, up to 512 for both sides.
            AssertTextureHolds(texture, bmp, 512)
            ' The clone is disposed, the caller's bitmap is not.
            Assert.Equal(PixelFormat.Format24bppRgb, bmp.PixelFormat)
            Marshal.ReleaseComObject(texture)
        End Using
    End Sub

    <Fact>
    Public Sub SizeTheDeviceRefuses_GivesNothing()
        Using bmp As New Bitmap(5000, 2, PixelFormat.Format32bppArgb)
            ' 5000 goes up to an 8192 square, which the device does not create. The function gives
            ' Nothing and leaves the bitmap untouched.
            Assert.Null(API.CreateTextureFromBitmap(Device, bmp))
            Assert.Equal(5000, bmp.Width)
        End Using
    End Sub

    <Fact>
    Public Sub GetCreateTextureSize_GivesTheSquarePowerOfTwoAtLeastTwo()
        ' 1x1 is raised to the minimum of 2, and 256, already a power of two, stays as it is.
        Assert.Equal(New Size(2, 2), API.GetCreateTextureSize(New Size(1, 1)))
        Assert.Equal(New Size(256, 256), API.GetCreateTextureSize(New Size(256, 256)))
        Assert.Equal(New Size(512, 512), API.GetCreateTextureSize(New Size(257, 10)))
    End Sub
End Class
