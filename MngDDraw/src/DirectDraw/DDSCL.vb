Namespace DirectDraw
''' <summary>
''' Cooperative-level flags. FULLSCREEN pairs with EXCLUSIVE, whereas NORMAL is used alone for
''' windowed work.
''' </summary>
Public Enum DDSCL
     FULLSCREEN = &H1
     ALLOWREBOOT = &H2
     [NOWINDOWCHANGES] = &H4
     NORMAL = &H8
     EXCLUSIVE = &H10
     ALLOWMODEX = &H40 '/* Win95 */
     SETFOCUSWINDOW = &H80 '/* TS */
     SETDEVICEWINDOW = &H100 '/* TS */
     CREATEDEVICEWINDOW = &H200 '/* TS */
     [MULTITHREADED] = &H400 '/* MT safe */
     [FPUSETUP] = &H800 ' /* optimize for fpu mode */
     [FPUPRESERVE] = &H1000 '/* preserve fpu state */

End Enum
End Namespace
