Imports System.Runtime.InteropServices
Namespace DirectDraw
''' <summary>
''' Native DDSCAPS.
''' </summary>
<ComVisible(False)> _
Public Structure DDSCAPSstruct
     Public dwCaps As DDSCAPS
End Structure
End Namespace
