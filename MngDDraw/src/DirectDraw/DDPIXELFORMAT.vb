' Mirrors the native pixel format record as a 32-byte union: fields with the same FieldOffset
' occupy the same bytes, and dwFlags decides which reading applies.
Imports System.Runtime.InteropServices
Namespace DirectDraw
<StructLayout(LayoutKind.Explicit), ComVisible(False)> _
Public Structure DDPIXELFORMAT
     <FieldOffset(0)> Public dwSize As Integer
     <FieldOffset(4)> Public dwFlags As DDPF
     <FieldOffset(8)> Public dwFourCC As Integer
     <FieldOffset(12)> Public dwRGBBitCount As Integer
     <FieldOffset(12)> Public dwYUVBitCount As Integer
     <FieldOffset(12)> Public dwZBufferBitDepth As Integer
     <FieldOffset(12)> Public dwAlphaBitDepth As Integer
     ''' <summary>
     ''' Each colour mask shares its four bytes with a YUV or alpha counterpart, so writing
     ''' dwRBitMask also changes dwYBitMask.
     ''' </summary>
     <FieldOffset(16)> Public dwRBitMask As Integer
     <FieldOffset(16)> Public dwYBitMask As Integer
     <FieldOffset(20)> Public dwGBitMask As Integer
     <FieldOffset(20)> Public dwUBitMask As Integer
     <FieldOffset(24)> Public dwBBitMask As Integer
     <FieldOffset(24)> Public dwVBitMask As Integer
     <FieldOffset(28)> Public dwRGBAlphaBitMask As Integer
     <FieldOffset(28)> Public dwYUVAlphaBitMask As Integer
End Structure
End Namespace
