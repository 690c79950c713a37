Namespace DirectDraw
''' <summary>
''' EnumDisplayModes flags.
''' </summary>
Public Enum DDEDM
     REFRESHRATES = &H1
     STANDARDVGAMODES = &H2
End Enum
End Namespace
