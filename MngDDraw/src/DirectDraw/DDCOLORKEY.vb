Imports System.Runtime.InteropServices
Namespace DirectDraw
''' <summary>
''' Colour key range; a single key colour has both values equal.
''' </summary>
<ComVisible(False)> _
Public Structure DDCOLORKEY
     Public dwColorSpaceLowValue As Integer
     Public dwColorSpaceHighValue As Integer
End Structure
End Namespace
