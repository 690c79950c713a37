Namespace DirectDraw
Public Enum DDSCAPS
     D3D = &H1 ' /* ;Internal ;Win95 */
     ALPHA = &H2 '/* alpha only surface ;Win95 */
     BACKBUFFER = &H4 '/* is a back buffer ;Win95 */
     COMPLEX = &H8 '/* complex rectangles ;Win95 */
     FLIP = &H10 '/* part of flipping chain ;Win95 */
     FRONTBUFFER = &H20 '/* is a front buffer ;Win95 */
     OFFSCREENPLAIN = &H40 '/* is an off screen buffer ;Win95 */
     OVERLAY = &H80 '/* overlay ;Win95 */
     PALETTE = &H100 '/* palette ;Win95 */
     PRIMARYSURFACE = &H200 '/* primary ;Win95 */
     RESERVED3 = &H400 '/* Win95 */
     ''' <summary>
     ''' Its value is zero, so an And test with it always yields zero and it cannot be detected in a
     ''' caps word.
     ''' </summary>
     PRIMARYSURFACELEFT = &H0 '/* ;Win95 */
     SYSTEMMEMORY = &H800 '/* system memory ;Win95 */
     TEXTURE = &H1000 '/* d3d texture ;Win95 */
     ''' <summary>
     ''' Prefixed because Visual Basic identifiers cannot start with a digit.
     ''' </summary>
     c3DDEVICE = &H2000 '/* rendering device ;Win95 */
     VIDEOMEMORY = &H4000 '/* video memory ;Win95 */
     VISIBLE = &H8000 '/* currently visible ;Win95 */
     [WRITEONLY] = &H10000 '/* write only access ;Win95 */
     ZBUFFER = &H20000 '/* z buffer ;Win95 */
     OWNDC = &H40000 '/* Win95 */
     LIVEVIDEO = &H80000 '/* live video access ;Win95 */
     HWCODEC = &H100000 '/* hardware codec ;Win95 */
     MODEX = &H200000 '/* mode X surface ;Win95 */
     MIPMAP = &H400000 '/* mipmap (deprecated, use MIPMAPSUBLEVEL) ;Win95 */
     RESERVED2 = &H800000 '/* Win95 */
     ALLOCONLOAD = &H4000000 '/* Win95 */
     VIDEOPORT = &H8000000 '/* video port surface ;Win95 */
     LOCALVIDMEM = &H10000000 '/* See DDCAPS2_LOCALVIDMEM ;Win95 */
     NONLOCALVIDMEM = &H20000000 '/* NOT local to device ; See DDCAPS2_CANBOBNONINTERLEAVED ;Win95 */
     STANDARDVGAMODE = &H40000000 '/* NOT USED IN Win95 */
     ''' <summary>
     ''' &amp;H80000000 is the sign bit of the Integer base type, so OPTIMIZED is negative and
     ''' compares below every other member.
     ''' </summary>
     OPTIMIZED = &H80000000 '/* ;Win95 */
End Enum
End Namespace
