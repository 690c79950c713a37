Namespace DirectDraw
''' <summary>
''' Device selector passed to DirectDrawCreateEx in place of a driver GUID pointer.
''' </summary>
Public Enum DDCREATE
     HARDWAREONLY = &H1
End Enum
End Namespace
