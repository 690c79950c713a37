Imports System.Runtime.InteropServices
Namespace DirectDraw
''' <summary>
''' Native DDSCAPS2; dwCaps4 shares its place with the volume depth.
''' </summary>
<ComVisible(False)> _
Public Structure DDSCAPS2struct
     Public dwCaps As DDSCAPS
     Public dwCaps2 As Integer
     Public dwCaps3 As Integer
     Public dwCaps4 As Integer
End Structure
End Namespace
