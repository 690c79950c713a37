Imports System.Drawing
Imports System.Windows.Forms
Imports MngDDraw.DirectDraw
Imports MngDDraw.DirectDraw7
Imports MngDDraw.Display

' Draws the image named on the command line onto a DirectDraw back buffer in several ways, flips
' it to the primary surface, then lists the display modes and changes to another one.
Module Program
    Function Main(ByVal args() As String) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("usage: DDrawExample.exe IMAGE")
            Return 2
        End If
        ' The form supplies the window handle for the cooperative level and the clipper; the form
        ' and the bitmap are disposed at End Using.
        Using frm As New Form, bmp As New Bitmap(args(0))
            Dim dev As New DirectDrawDevice()
            dev.SetCooperativeLevel(frm.Handle, DDSCL.NORMAL)
            Dim primary As New DirectDrawSurface(dev, True)
            primary.Clipper = New DirectDrawClipper(dev, frm)
            Dim back As New DirectDrawSurface(dev, primary, New DDSCAPS2struct With {.dwCaps = DDSCAPS.BACKBUFFER})
            ' The image's top left pixel is its key colour.
            Dim img As New DirectDrawSurface(dev, bmp)
            Dim key As Integer = dev.RGB(bmp.GetPixel(0, 0))
            ' With the low and high values equal, exactly one colour, the sampled corner pixel,
            ' counts as transparent.
            img.DDColorKey = New DDCOLORKEY With {.dwColorSpaceLowValue = key, .dwColorSpaceHighValue = key}

            back.FillRectangle(dev.RGB(Color.Navy), New Rectangle(Point.Empty, back.Size))
            ' The first three copies sit side by side with 10-pixel gaps: for a 32x32 image they
            ' start at x = 10, 84 and 126, and the red and yellow rectangles start at 168.
            back.DrawSurface(img, Nothing, New Rectangle(10, 10, 2 * bmp.Width, 2 * bmp.Height))
            back.DrawSurfaceUnscaled(img, Nothing, New Point(20 + 2 * bmp.Width, 10), DDBLTFAST.SRCCOLORKEY Or DDBLTFAST.WAIT)
            back.DrawSurface(img, Nothing, New Rectangle(30 + 3 * bmp.Width, 10, bmp.Width, bmp.Height), DDBLT.WAIT, True, True)
            ' The tiled area starts 10 pixels below the doubled copy; 5 * Width / 2 is a Double
            ' and rounds to even when made Integer, so 33 gives 82.
            back.DrawSurfaceTiled(img, New Rectangle(10, 20 + 2 * bmp.Height, 5 * bmp.Width / 2, 3 * bmp.Height / 2), Point.Empty)
            back.FillRectangle(dev.RGB(Color.Red), 40 + 4 * bmp.Width, 10, 100 + 4 * bmp.Width, 50)
            back.DrawRectangle(dev.RGB(Color.Yellow), 40 + 4 * bmp.Width, 60, 100 + 4 * bmp.Width, 100)
            ' The DC brackets the GDI text drawing and must be released before Flip, because the
            ' surface counts as locked while it is held.
            back.GetDC()
            Using fon As New Font(FontFamily.GenericSansSerif, 16)
                back.DrawString(fon, Color.White.ToArgb(), 20 + 3 * bmp.Width, 30 + 2 * bmp.Height, "MngDDraw")
            End Using
            back.ReleaseDC()
            primary.Flip(back)
            Console.WriteLine("Drew {0} ({1}x{2}) onto a {3}x{4} back buffer and flipped it", args(0), bmp.Width, bmp.Height, back.Width, back.Height)
            ' The device is disposed before the form it was bound to.
            dev.Dispose()
        End Using

        Using dc As New DisplayChanger
            For i As Integer = 0 To dc.Modes.Count - 1
                Console.WriteLine("{0} {1}", If(i = dc.NowModeIndex, "*", " "), Describe(dc.Modes(i)))
            Next
            ' The result is only printed, so a refused mode still reaches the listing of NowMode.
            Dim result As MngDDraw.modDispMode.DISPResult = dc.ChangeDisplayMode(800, 600, 32)
            Console.WriteLine("Change to 800x600x32: {0}, now {1}", result, Describe(dc.NowMode))
        End Using
        Dim current As New MngDDraw.modDispMode.DEVMODE
        ' Mode -1 asks Windows for the current settings, read after the DisplayChanger has been
        ' disposed.
        MngDDraw.modDispMode.EnumDisplaySettings(Nothing, -1, current)
        Console.WriteLine("Restored: {0}", Describe(current))
        Return 0
    End Function

    Private Function Describe(ByVal m As MngDDraw.modDispMode.DEVMODE) As String
        Return String.Format("{0}x{1}, {2} bits, {3} Hz", m.dmPelsWidth, m.dmPelsHeight, m.dmBitsPerPel, m.dmDisplayFrequency)
    End Function
End Module
