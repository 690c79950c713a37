Imports System.Runtime.InteropServices
Namespace DirectDraw
''' <summary>
''' One blit of a BltBatch; the rectangles, source surface and effects block are pointers.
''' </summary>
<ComVisible(False)> _
Public Structure DDBLTBATCH
     Public lprDest As IntPtr
     Public lpDDSSrc As IntPtr
     Public lprSrc As IntPtr
     Public dwFlags As DDBLT
     Public lpDDBltFx As IntPtr
End Structure
End Namespace
