Imports System.Runtime.InteropServices
Namespace DirectDraw
<ComVisible(False)> _
Public Structure PALETTEENTRY
     ''' <summary>
     ''' Field order red, green, blue, flags gives the native four-byte layout.
     ''' </summary>
     Public peRed As Byte
     Public peGreen As Byte
     Public peBlue As Byte
     Public peFlags As Byte
End Structure
End Namespace
