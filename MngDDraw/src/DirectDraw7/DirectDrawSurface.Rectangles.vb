Imports System.Runtime.InteropServices
Imports MngDDraw.DirectDraw
Imports DXLibMng

Namespace DirectDraw7
Partial Public Class DirectDrawSurface

    ''' <summary>
    ''' Fills X1..X2-1, Y1..Y2-1 with cColor, a surface colour as DirectDrawDevice.RGB gives it,
    ''' through Blt's colour fill.
    ''' </summary>
    Public Sub FillRectangle(ByVal cColor As Integer, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        ' Blt without a clipper refuses a rectangle that reaches past the surface, so the fill is
        ' clipped to it first; nothing is drawn when nothing is left.
        Dim FillRect As Drawing.Rectangle = Drawing.Rectangle.FromLTRB(X1, Y1, X2, Y2)
        FillRect.Intersect(New Drawing.Rectangle(Drawing.Point.Empty, Me.Size))
        If FillRect.Width <= 0 Or FillRect.Height <= 0 Then Exit Sub
        Dim DstRect As New WinAPI.RECT(FillRect)
        Dim fx As New LPDDBLTFXINT
        fx.dwSize = Marshal.SizeOf(fx)
        ' lpDDSPattern stands where native DDBLTFX keeps its fill colour.
        fx.lpDDSPattern = New IntPtr(cColor)
        DirectDrawException.CheckDDHRESULT(DDSur.Blt(DstRect, Nothing, Nothing, DDBLT.COLORFILL Or DDBLT.WAIT, fx))
    End Sub

    ''' <summary>
    ''' Outlines X1..X2-1, Y1..Y2-1 with one-pixel lines, as four fills.
    ''' </summary>
    Public Sub DrawRectangle(ByVal cColor As Integer, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        FillRectangle(cColor, X1, Y1, X2, Y1 + 1)
        FillRectangle(cColor, X1, Y2 - 1, X2, Y2)
        FillRectangle(cColor, X1, Y1, X1 + 1, Y2)
        FillRectangle(cColor, X2 - 1, Y1, X2, Y2)
    End Sub

End Class
End Namespace
