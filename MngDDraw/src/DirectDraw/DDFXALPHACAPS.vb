Namespace DirectDraw
''' <summary>
''' Alpha capability bits for Blt and overlays. Each OVERLAY value is its BLT counterpart shifted
''' left five bits, so the two halves never overlap. For example, BLTALPHAEDGEBLEND &amp;H1 pairs
''' with OVERLAYALPHAEDGEBLEND &amp;H20, and BLTALPHASURFACESNEG &amp;H10 with
''' OVERLAYALPHASURFACESNEG &amp;H200.
''' </summary>
Public Enum DDFXALPHACAPS
     '/*
     ' * supports alpha blending around the edge of a source color keyed surface
     ' * for Blt
     ' */
     BLTALPHAEDGEBLEND = &H1
     '/*
     ' * supports alpha information in the pixel format
     ' * for Blt
     ' */
     BLTALPHAPIXELS = &H2
    '/*
    ' * supports alpha information in the pixel format
    ' * for Blt. The amount of alpha increases as the pixel value
    ' * increases. This is the reverse of the normal behavior
    ' * assumed by DirectDraw.
    ' */
    BLTALPHAPIXELSNEG = &H4
     '/*
     ' * supports alpha only information
     ' * for Blt
     ' */
     BLTALPHASURFACES = &H8

     '/*
     ' * The depth of the alpha data increases as the value
     ' * increases. This is the reverse of the normal behavior
     ' * assumed by DirectDraw.
     ' */
     BLTALPHASURFACESNEG = &H10

     '/*
     ' * supports alpha blending around the edge of a source color keyed surface
     ' * for Overlays
     ' */
    OVERLAYALPHAEDGEBLEND = &H20

    '/*
    ' * supports alpha information in the pixel format
    ' * for Overlays
    ' */
    OVERLAYALPHAPIXELS = &H40

    '/*
    ' * supports alpha information in the pixel format
    ' * for Overlays. The amount of alpha increases as the pixel value
    ' * increases. This is the reverse of the normal behavior
    ' * assumed by DirectDraw.
    ' */
    OVERLAYALPHAPIXELSNEG = &H80
    '/*
    ' * supports alpha only information
    ' * for Overlays
    ' */
    OVERLAYALPHASURFACES = &H100
    '/*
    ' * The depth of the alpha data increases as the value
    ' * increases. This is the reverse of the normal behavior
    ' * assumed by DirectDraw.
    ' */
    OVERLAYALPHASURFACESNEG = &H200
End Enum
End Namespace
