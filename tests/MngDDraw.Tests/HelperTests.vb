Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Linq
Imports MngDDraw.DirectDraw
Imports Xunit

' The colour and bitmap helpers and the result check, which need no device.
Public Class HelperTests

    <Fact>
    Public Sub Get256IndexAndColor_MapTheTwentySystemColoursBothWays()
        Dim fixedIndices = Enumerable.Range(0, 10).Concat(Enumerable.Range(246, 10)).ToArray()
        For Each i In fixedIndices
            Dim c = API.Get256Color(i)
            Assert.Equal(255, CInt(c.A))
            Assert.Equal(i, API.Get256Index(c))
            ' Alpha is ignored on the way in.
            Assert.Equal(i, API.Get256Index(Color.FromArgb(0, c)))
        Next
        Assert.Equal(20, fixedIndices.Select(Function(i) API.Get256Color(i).ToArgb()).Distinct().Count())
        Assert.Equal(Color.FromArgb(128, 0, 0).ToArgb(), API.Get256Color(1).ToArgb())
        Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), API.Get256Color(252).ToArgb())

        Assert.Equal(0, API.Get256Index(Color.FromArgb(1, 2, 3)))
        For Each i In {10, 245, -1, 256}
            Assert.Equal(Color.Black.ToArgb(), API.Get256Color(i).ToArgb())
        Next
    End Sub

    ' One pixel each: alpha 10, alpha 64 (the maximum), alpha 200, opaque. The partly transparent
    ' pixel is black, which GDI+'s premultiplied copy keeps exactly.
    Private Shared Function Source() As Bitmap
        Dim bmp As New Bitmap(4, 1, PixelFormat.Format32bppArgb)
        bmp.SetPixel(0, 0, Color.FromArgb(10, 1, 2, 3))
        bmp.SetPixel(1, 0, Color.FromArgb(64, 4, 5, 6))
        bmp.SetPixel(2, 0, Color.FromArgb(200, 0, 0, 0))
        bmp.SetPixel(3, 0, Color.FromArgb(255, 10, 11, 12))
        Return bmp
    End Function

    Private Shared Function Pixels(ByVal bmp As Bitmap) As Integer()
        Return Enumerable.Range(0, bmp.Width).Select(Function(x) bmp.GetPixel(x, 0).ToArgb()).ToArray()
    End Function

    <Fact>
    Public Sub CreateDDBitmap_ReplacesTransparentPixelsAndMakesTheRestOpaque()
        Using src = Source()
            Using dd = API.CreateDDBitmap(src, 64, Color.Lime, Color.Red)
                Assert.Equal({Color.Red.ToArgb(), Color.Red.ToArgb(), Color.Lime.ToArgb(), Color.FromArgb(10, 11, 12).ToArgb()}, Pixels(dd))
            End Using
            ' A change colour that is not opaque only makes partly transparent pixels opaque.
            Using dd = API.CreateDDBitmap(src, 64, Color.FromArgb(100, Color.Lime), Color.Blue)
                Assert.Equal({Color.Blue.ToArgb(), Color.Blue.ToArgb(), Color.Black.ToArgb(), Color.FromArgb(10, 11, 12).ToArgb()}, Pixels(dd))
            End Using
            ' A maximum of 0 keeps the source as it is.
            Using dd = API.CreateDDBitmap(src, 0, Color.Lime, Color.Red)
                Assert.NotSame(src, dd)
                Assert.Equal(Pixels(src), Pixels(dd))
            End Using
            Assert.Equal(10, CInt(src.GetPixel(0, 0).A))
        End Using
        Assert.Null(API.CreateDDBitmap(Nothing, 64, Color.Lime, Color.Red))
    End Sub

    <Fact>
    Public Sub CheckDDHRESULT_RaisesForAFailureOnly()
        DirectDrawException.CheckDDHRESULT(DDResult.DD_OK)
        Dim ex = Assert.Throws(Of DirectDrawException)(Sub() DirectDrawException.CheckDDHRESULT(DDResult.DDERR_SURFACELOST))
        Assert.Equal(DDResult.DDERR_SURFACELOST, ex.Result)
    End Sub
End Class
