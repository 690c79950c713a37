Imports System.Runtime.InteropServices
Namespace DirectDraw
''' <summary>
''' Fields map in declaration order onto ten 32-bit integers, 40 bytes; nothing here sets dwSize, so
''' it stays zero until assigned.
''' </summary>
<ComVisible(False)> _
Public Structure DDCOLORCONTROL
     Public dwSize As Integer
     Public dwFlags As Integer
     Public lBrightness As Integer
     Public lContrast As Integer
     Public lHue As Integer
     Public lSaturation As Integer
     Public lSharpness As Integer
     Public lGamma As Integer
     Public lColorEnable As Integer
     Public dwReserved1 As Integer
End Structure
End Namespace
