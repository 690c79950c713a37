Namespace DirectDraw
''' <summary>
''' DirectDrawEnumerateEx flags: which further devices are listed.
''' </summary>
Public Enum DDDevENUM
     ATTACHEDSECONDARYDEVICES = &H1
End Enum
End Namespace
