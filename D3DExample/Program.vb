Imports System.Drawing
Imports MngD3D.Direct3D

' Makes a Direct3D device, turns the image named on the command line into a texture and prints
' the texture's size.
Module Program
    Function Main(ByVal args() As String) As Integer
        ' Exit code 2 means wrong arguments, 1 means the device or the texture could not be made,
        ' and 0 means success.
        If args.Length <> 1 Then
            Console.WriteLine("usage: D3DExample.exe IMAGE")
            Return 2
        End If
        Dim d3d As API.IDirect3D9 = API.Direct3DCreate9()
        Dim pp As New D3DPRESENT_PARAMETERS
        pp.Windowed = True
        pp.SwapEffect = 1
        pp.BackBufferFormat = D3DFORMAT.UNKNOWN
        Dim device As API.IDirect3DDevice9 = Nothing
        ' Because the interface uses PreserveSig, failure comes back as a D3DResult rather than an
        ' exception, and device is filled in only when the result is OK.
        If d3d.CreateDevice(0, D3DDEVTYPE.HAL, IntPtr.Zero, D3DCREATE.SOFTWARE_VERTEXPROCESSING, pp, device) <> D3DResult.OK Then
            Console.WriteLine("CreateDevice failed")
            Return 1
        End If
        ' The Finally releases the device before the Direct3D object that created it, and it also
        ' runs when the Return inside the Using leaves early.
        Try
            Using bmp As New Bitmap(args(0))
                Dim texture As API.IDirect3DTexture9 = API.CreateTextureFromBitmap(device, bmp)
                If texture Is Nothing Then
                    Console.WriteLine("The device refused a texture for {0}x{1}", bmp.Width, bmp.Height)
                    Return 1
                End If
                ' This repeats the size calculation CreateTextureFromBitmap used, so the printout
                ' shows the square power-of-two size, e.g. 300x200 gives 512x512.
                Dim size As Size = API.GetCreateTextureSize(bmp.Size)
                Console.WriteLine("{0}x{1} {2} -> texture {3}x{4}", bmp.Width, bmp.Height, bmp.PixelFormat, size.Width, size.Height)
                DXLibMng.COM.ReleaseInstance(texture)
            End Using
        Finally
            DXLibMng.COM.ReleaseInstance(device)
            DXLibMng.COM.ReleaseInstance(d3d)
        End Try
        Return 0
    End Function
End Module
