Namespace DirectDraw
''' <summary>
''' Mode-enumeration flags. DEFAULT is zero, meaning no flag set, and cannot be tested with And.
''' </summary>
Public Enum DDSDM
     [DEFAULT] = &H0 '/* use heuristics to enumerate the mode list */
     '/*
     ' * This mode is the standard vga mode, and sometimes it is necessary to
     ' * enumerate it as it might not show up in the heuristic mode list.
     ' * The mode 320x200x8 is the canonical form, although variants of this
     ' * would often show up in this list if they exist. Typically you
     ' * should attempt to enumerate this mode last since on some drivers
     ' * this is expensive to set.
     ' */
     STANDARDVGAMODE = &H1
End Enum

''' <summary>
''' Separate enum in this file; its only member shares the value 1 with DDSDM.STANDARDVGAMODE.
''' </summary>
Public Enum DDSMT
     ' /*
     ' * The same as the flag DDENUMMODES_RADIXTEST, used in DirectX versions 3.0, 5.0a, and 5.0.
     ' * Identifies modes suggested to be used  for calls to the DirectX op-level
     ' * interfaces to test DirectX applications for display adapter compatibility.
     ' */
     ISTESTREQUIRED = &H1

End Enum
End Namespace
