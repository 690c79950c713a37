Namespace DirectDraw
''' <summary>
''' What an enumeration callback returns: CANCEL stops the enumeration, OK goes on.
''' </summary>
Public Enum DDENUMRET
     CANCEL = &H0
     OK = &H1
End Enum
End Namespace
