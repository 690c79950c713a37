' Describes one display mode: size, flags and refresh frequency, followed by an inline
' DDSURFACEDESC2 for the mode's surface.
Imports System.Runtime.InteropServices
Namespace DirectDraw
<ComVisible(False)> _
Public Structure DDMODEDESC
     Public dwSize As Integer
     Public dwFlags As Integer
     Public dwMonitorFrequency As Integer
     <MarshalAs(UnmanagedType.Struct)> _
     Public dsdSurfaceDesc As DDSURFACEDESC2
End Structure
End Namespace
