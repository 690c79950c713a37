Namespace DirectDraw
''' <summary>
''' Effects in the blit effects block (dwDDFX), applied when Blt is given DDBLT.DDFX.
''' </summary>
Public Enum DDBLTFX
     MIRRORLEFTRIGHT = &H2
     MIRRORUPDOWN = &H4
End Enum
End Namespace
