Imports System.Runtime.InteropServices
Namespace DirectDraw
''' <summary>
''' 256 entries a channel.
''' </summary>
<ComVisible(False)> _
Public Structure DDGAMMARAMP
     ''' <summary>
     ''' A fresh instance leaves all three arrays Nothing, as nothing here allocates them; the
     ''' marshaller lays out 256 UShorts each, 1536 bytes in all.
     ''' </summary>
     <MarshalAs(UnmanagedType.ByValArray, SizeConst:=256)> Public red() As UShort
     <MarshalAs(UnmanagedType.ByValArray, SizeConst:=256)> Public green() As UShort
     <MarshalAs(UnmanagedType.ByValArray, SizeConst:=256)> Public blue() As UShort
End Structure
End Namespace
