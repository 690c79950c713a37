Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports MngDDraw.DirectDraw
Imports MngDDraw.DirectDraw7
Imports Xunit

' Through DirectDrawDevice, DirectDrawSurface and the ddraw stand-in, whose surfaces are 32-bit
' pixels in memory; DDRAW_LOG names the file where it notes each Blt and BltFast.
Public Class DirectDrawTests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run before the constructor body, so the device exists before DDRAW_LOG is
    ''' set. Dispose disposes it before the log is deleted.
    ''' </summary>
    Private ReadOnly LogPath As String = Path.GetTempFileName()
    Private ReadOnly Dev As New DirectDrawDevice()

    Public Sub New()
        Environment.SetEnvironmentVariable("DDRAW_LOG", LogPath)
        Dev.SetCooperativeLevel(IntPtr.Zero, DDSCL.NORMAL)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dev.Dispose()
        File.Delete(LogPath)
    End Sub

    ' Every pixel of the pattern differs from the others and from 0.
    Private Shared Function Pattern(ByVal x As Integer, ByVal y As Integer) As Integer
        ' Adding one to x and y and setting the low byte to 7 keeps every value non-zero, so 0 in
        ' a check means not drawn. For example, Pattern(1, 1) is &H20207.
        Return (x + 1) << 16 Or (y + 1) << 8 Or 7
    End Function

    Private Function Source(ByVal w As Integer, ByVal h As Integer) As DirectDrawSurface
        Dim s As New DirectDrawSurface(Dev, w, h)
        Dim d = s.Lock()
        For y = 0 To h - 1
            For x = 0 To w - 1
                ' dwLinearSize shares its place in the descriptor with lPitch, so here it is the
                ' row stride in bytes.
                Marshal.WriteInt32(d.lpSurface, y * d.dwLinearSize + x * 4, Pattern(x, y))
            Next
        Next
        s.Unlock()
        Return s
    End Function

    Private Shared Function Pixels(ByVal s As DirectDrawSurface) As Integer(,)
        Dim d = s.Lock()
        Dim p(d.dwWidth - 1, d.dwHeight - 1) As Integer
        For y = 0 To d.dwHeight - 1
            For x = 0 To d.dwWidth - 1
                p(x, y) = Marshal.ReadInt32(d.lpSurface, y * d.dwLinearSize + x * 4)
            Next
        Next
        s.Unlock()
        Return p
    End Function

    ' Checks every pixel of the surface against expected(x, y).
    Private Shared Sub AssertPixels(ByVal s As DirectDrawSurface, ByVal expected As Func(Of Integer, Integer, Integer))
        Dim p = Pixels(s)
        For y = 0 To p.GetLength(1) - 1
            For x = 0 To p.GetLength(0) - 1
                ' Equal runs only on a mismatch, so the failure names the first wrong coordinate
                ' with both values.
                If p(x, y) <> expected(x, y) Then Assert.Equal(String.Format("({0},{1}) {2:X}", x, y, expected(x, y)), String.Format("({0},{1}) {2:X}", x, y, p(x, y)))
            Next
        Next
    End Sub

    Private Function Logged() As String()
        Return File.ReadAllLines(LogPath).Select(Function(l) l.Split(" "c)(0)).ToArray()
    End Function

    <Fact>
    Public Sub DrawSurface_ClipsThePastEdgeAndTrimsTheSourceInProportion()
        Dim src = Source(16, 16)
        Dim dst As New DirectDrawSurface(Dev, 32, 32)
        ' 16x16 stretched to 32x32 at (16, 16): half of it lies past the surface.
        dst.DrawSurface(src, Nothing, New Rectangle(16, 16, 32, 32))
        AssertPixels(dst, Function(x, y) If(x >= 16 And y >= 16, Pattern((x - 16) \ 2, (y - 16) \ 2), 0))
        ' Wholly outside: nothing is drawn.
        dst.DrawSurface(src, Nothing, New Rectangle(40, 0, 16, 16))
    End Sub

    <Fact>
    Public Sub DrawSurface_Mirrors()
        Dim src = Source(8, 4)
        Dim dst As New DirectDrawSurface(Dev, 8, 4)
        ' In a horizontal mirror, column x takes source column 7 - x; the next draw mirrors rows
        ' as 3 - y.
        dst.DrawSurface(src, Nothing, Nothing, DDBLT.WAIT, True, False)
        AssertPixels(dst, Function(x, y) Pattern(7 - x, y))
        dst.DrawSurface(src, Nothing, Nothing, DDBLT.WAIT, False, True)
        AssertPixels(dst, Function(x, y) Pattern(x, 3 - y))
        ' Clipped at the right edge and at the top, a mirrored draw shows there what the same draw
        ' shows unclipped on a larger surface, 8 pixels further right and down.
        Dim square = Source(8, 8)
        Dim clipped As New DirectDrawSurface(Dev, 16, 16)
        ' The target at (8, -4) shows only x 8 to 15 and y 0 to 11. At (16, 4) on the 32x32
        ' surface the same draw lies wholly inside, and its pixel (x + 8, y + 8) must equal
        ' clipped pixel (x, y).
        clipped.DrawSurface(square, Nothing, New Rectangle(8, -4, 16, 16), DDBLT.WAIT, True, True)
        Dim large As New DirectDrawSurface(Dev, 32, 32)
        large.DrawSurface(square, Nothing, New Rectangle(16, 4, 16, 16), DDBLT.WAIT, True, True)
        Dim whole = Pixels(large)
        AssertPixels(clipped, Function(x, y) If(x >= 8 And y < 12, whole(x + 8, y + 8), 0))
    End Sub

    <Fact>
    Public Sub DrawSurfaceUnscaled_UsesBltFastWithoutAClipperAndBltWithOne()
        Dim src = Source(4, 4)
        ' The low and high values are the same, so Pattern(1, 1) is the only key colour.
        src.DDColorKey = New DDCOLORKEY With {.dwColorSpaceLowValue = Pattern(1, 1), .dwColorSpaceHighValue = Pattern(1, 1)}
        Dim dst As New DirectDrawSurface(Dev, 8, 8)
        ' At (-1, 2) the source's columns 1 to 3 land on x 0 to 2 and its rows on y 2 to 5, which
        ' puts the key pixel at (0, 3).
        dst.DrawSurfaceUnscaled(src, Nothing, New Point(-1, 2), DDBLTFAST.SRCCOLORKEY Or DDBLTFAST.WAIT)
        Assert.Equal({"BltFast"}, Logged())
        ' The source's left column falls off the edge, and its key colour is not copied.
        AssertPixels(dst, Function(x, y) If(x < 3 And y >= 2 And y < 6 And Not (x = 0 And y = 3), Pattern(x + 1, y - 2), 0))

        dst.Clipper = New DirectDrawClipper(Dev)
        ' At x 5 the 4-wide source runs one pixel past the 8-wide surface. With a clipper set, the
        ' call goes through Blt, as the log shows.
        dst.DrawSurfaceUnscaled(src, Nothing, New Point(5, 0))
        Assert.Equal({"BltFast", "Blt"}, Logged())
        Assert.Equal(Pattern(0, 0), Pixels(dst)(5, 0))
    End Sub

    <Fact>
    Public Sub DrawSurfaceTiled_CoversItsFillRectangle()
        Dim src = Source(8, 8)
        Dim dst As New DirectDrawSurface(Dev, 64, 64)
        Dim fill As New Rectangle(4, 4, 20, 12)
        dst.DrawSurfaceTiled(src, fill, Point.Empty)
        ' With Point.Empty as the origin the tiles line up with the surface's (0, 0). Pixel (x, y)
        ' takes source (x Mod 8, y Mod 8) even though the fill starts at 4.
        AssertPixels(dst, Function(x, y) If(fill.Contains(x, y), Pattern(x Mod 8, y Mod 8), 0))

        ' Scaled, near the origin and far from it.
        For Each fill In {New Rectangle(3, 5, 40, 30), New Rectangle(40, 36, 20, 20)}
            Dim scaled As New DirectDrawSurface(Dev, 64, 64)
            scaled.DrawSurfaceTiled(src, fill, Point.Empty, DDBLTFAST.WAIT, New Size(16, 16))
            Dim p = Pixels(scaled)
            For y = 0 To 63
                For x = 0 To 63
                    ' Scaled tiles are checked only for coverage: every pixel inside fill is
                    ' non-zero and every pixel outside stays 0, at both positions.
                    Assert.True(fill.Contains(x, y) = (p(x, y) <> 0), String.Format("({0},{1})", x, y))
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub FillAndDrawRectangle_TouchExactlyTheirPixels()
        Dim dst As New DirectDrawSurface(Dev, 16, 16)
        ' Right and bottom are exclusive, so this fills x 2 to 5 and y 3 to 7.
        dst.FillRectangle(&H123456, 2, 3, 6, 8)
        ' The outline covers x 8 to 13 and y 8 to 11, one pixel thick.
        dst.DrawRectangle(&HABCDEF, New Rectangle(8, 8, 6, 4))
        ' Past the right and bottom edges: only the part inside is filled, and nothing throws.
        dst.FillRectangle(&H777777, 12, 14, 20, 20)
        AssertPixels(dst, Function(x, y)
                              If x >= 2 And x < 6 And y >= 3 And y < 8 Then Return &H123456
                              If x >= 12 And y >= 14 Then Return &H777777
                              If x >= 8 And x < 14 And y >= 8 And y < 12 And (x = 8 Or x = 13 Or y = 8 Or y = 11) Then Return &HABCDEF
                              Return 0
                          End Function)
    End Sub

    <Fact>
    Public Sub LockThenUnlock_Unlocks()
        Dim s As New DirectDrawSurface(Dev, 4, 4)
        Dim d = s.Lock()
        Assert.NotEqual(IntPtr.Zero, d.lpSurface)
        ' A second Lock while locked gives an empty descriptor.
        Assert.Equal(0, s.Lock().dwSize)
        ' The surface is still locked from the first Lock, so the fill's Blt fails until the
        ' Unlock below.
        Assert.Throws(Of DirectDrawException)(Sub() s.FillRectangle(1, 0, 0, 1, 1))
        s.Unlock()
        s.FillRectangle(1, 0, 0, 1, 1)
        Assert.Equal(1, Pixels(s)(0, 0))
    End Sub

    ' A subclass makes its surface again at another size through ChangeProperty.
    Private Class ResizableSurface
        Inherits DirectDrawSurface
        Public Sub New(ByVal Dev As DirectDrawDevice)
            MyBase.New(Dev, 4, 4)
        End Sub
        Public Sub Resize(ByVal Width As Integer, ByVal Height As Integer)
            ChangeProperty(Width, Height)
        End Sub
    End Class

    <Fact>
    Public Sub ChangeProperty_MakesTheSurfaceAgainOnTheSameDevice()
        Dim s As New ResizableSurface(Dev)
        ' ChangeProperty is reached through the subclass, and the surface must then be active at
        ' the new size with the same owner.
        s.Resize(8, 6)
        Assert.True(s.IsActive)
        Assert.Equal(New Size(8, 6), s.Size)
        Assert.Same(Dev, s.GetOwner())
    End Sub

    <Fact>
    Public Sub RGBAndToColor_FollowTheDisplayMode()
        Dev.SetDisplayMode(640, 480, 16, 0)
        ' At 16 bits RGB packs 5-6-5: 200 >> 3 = 25, 100 >> 2 = 25, 50 >> 3 = 6, and (25 << 11) +
        ' (25 << 5) + 6 = 52006. ToColor shifts these back to 200, 100, 48, so blue loses its low
        ' bits.
        Assert.Equal(52006, Dev.RGB(Color.FromArgb(200, 100, 50)))
        Assert.Equal(Color.FromArgb(200, 100, 48).ToArgb(), Dev.ToColor(52006).ToArgb())
        Dev.SetDisplayMode(640, 480, 8, 0)
        Assert.Equal(249, Dev.RGB(Color.Red))
        Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), Dev.ToColor(252).ToArgb())
        Dev.RestoreDisplayMode()
        ' After RestoreDisplayMode the colour value comes back unchanged.
        Assert.Equal(&H123456, Dev.RGB(&H123456))
    End Sub

    <Fact>
    Public Sub CheckDisplayMode_TakesZeroAsAnyDepthOrRate()
        ' 0 for depth or rate accepts any value. This device has 800x600 at 16 bits and 75 Hz but
        ' not at 8 bits, nor at 32 bits and 85 Hz, and 0x0 matches no mode.
        Assert.True(Dev.CheckDisplayMode(800, 600, 0, 0))
        Assert.True(Dev.CheckDisplayMode(800, 600, 16, 75))
        Assert.True(Dev.CheckDisplayMode(1024, 768, 8, 0))
        Assert.False(Dev.CheckDisplayMode(800, 600, 8, 0))
        Assert.False(Dev.CheckDisplayMode(800, 600, 32, 85))
        Assert.False(Dev.CheckDisplayMode(0, 0, 0, 0))
    End Sub

    <Fact>
    Public Sub PaletteEntries_RoundTrip()
        Dim entries = Enumerable.Range(0, 256).Select(Function(i) New PALETTEENTRY With {.peRed = CByte(i), .peGreen = CByte(255 - i), .peBlue = CByte(i \ 2)}).ToArray()
        ' The size comes from the bit depth whatever other flags the caps carry.
        Dim pal As New DirectDrawPalette(Dev, DDPCAPS.P8BIT Or DDPCAPS.ALLOW256, entries)
        Assert.Equal(entries, pal.Entries)
        entries(5) = New PALETTEENTRY With {.peRed = 1, .peGreen = 2, .peBlue = 3}
        pal(5) = entries(5)
        Assert.Equal(entries(5), pal(5))
        Assert.Equal(entries(6), pal.Entries(6))
        ' A shorter array sets only as many entries as it holds.
        Dim first = {New PALETTEENTRY With {.peRed = 9}, New PALETTEENTRY With {.peGreen = 9}}
        ' Entries writes Min(256, 2) = 2 entries from index 0. Entries 2 to 255 keep their values,
        ' including the one set through pal(5).
        pal.Entries = first
        Assert.Equal(first.Concat(entries.Skip(2)), pal.Entries)
    End Sub

    <Fact>
    Public Sub GetSurfaces_ListsTheSurfacesMade()
        Dim a As New DirectDrawSurface(Dev, 4, 4)
        Dim b As New DirectDrawSurface(Dev, 8, 8)
        Dim listed = Dev.GetSurfaces(DDENUMSURFACES.ALL Or DDENUMSURFACES.DOESEXIST)
        ' Only the two surfaces made in this test exist on the device, since each test instance
        ' makes its own device.
        Assert.Equal(2, listed.Count)
        Assert.Contains(a.NativeInterface, listed)
        Assert.Contains(b.NativeInterface, listed)
    End Sub

    <Fact>
    Public Sub GetSurfaceFromDC_FindsTheOwnerOrThrowsNotFound()
        Dim s As New DirectDrawSurface(Dev, 40, 30)
        ' The DC from GetDC maps back to the same native interface; ReleaseDC comes after the
        ' failing lookup.
        Assert.Same(s.NativeInterface, Dev.GetSurfaceFromDC(s.GetDC()))
        Dim ex = Assert.Throws(Of DirectDrawException)(Sub() Dev.GetSurfaceFromDC(New IntPtr(12345)))
        Assert.Equal(DDResult.DDERR_NOTFOUND, ex.Result)
        s.ReleaseDC()
    End Sub

    <Fact>
    Public Sub Dispose_ReleasesEveryTrackedSurfacePaletteAndClipper()
        Dim primary As New DirectDrawSurface(Dev, True)
        Dim clipper As New DirectDrawClipper(Dev, New Control())
        primary.Clipper = clipper
        Dim back As New DirectDrawSurface(Dev, primary, New DDSCAPS2struct With {.dwCaps = DDSCAPS.BACKBUFFER})
        Dim plain As New DirectDrawSurface(Dev, 4, 4)
        Dim pal As New DirectDrawPalette(Dev, DDPCAPS.P4BIT, New PALETTEENTRY(15) {})
        Assert.True(back.IsBackBuffer)
        ' Disposing the device alone disposes each surface, the palette and the clipper made on
        ' it, and the surfaces stop being active.
        Dev.Dispose()
        Assert.True(Dev.Disposed)
        For Each s In {primary, back, plain}
            Assert.True(s.Disposed)
            Assert.False(s.IsActive)
        Next
        Assert.True(pal.Disposed)
        Assert.True(clipper.Disposed)
    End Sub
End Class
