''' <summary>HRESULT of the Direct3D 9 methods; failures are negative.</summary>
Public Enum D3DResult
    OK = 0
End Enum

''' <summary>Surface and buffer formats.</summary>
Public Enum D3DFORMAT
    UNKNOWN = 0
    A8R8G8B8 = 21
End Enum

''' <summary>Memory pool of a resource.</summary>
Public Enum D3DPOOL
    [DEFAULT] = 0
End Enum

''' <summary>Usage flags of a resource.</summary>
Public Enum D3DUSAGE
    DYNAMIC = &H200
End Enum

''' <summary>Lock flags.</summary>
Public Enum D3DLOCK
    DISCARD = &H2000
End Enum

''' <summary>Device type.</summary>
Public Enum D3DDEVTYPE
    HAL = 1
End Enum

''' <summary>CreateDevice behaviour flags.</summary>
Public Enum D3DCREATE
    SOFTWARE_VERTEXPROCESSING = &H20
End Enum

Public Enum D3DMULTISAMPLE_TYPE
    NONE = 0
End Enum

Public Enum D3DBACKBUFFER_TYPE
    MONO = 0
End Enum

Public Enum D3DCLEAR
    TARGET = &H1
End Enum

''' <summary>Transform state.</summary>
Public Enum D3DTS
    VIEW = 2
End Enum

Public Enum D3DRENDERSTATETYPE
    ZENABLE = 7
End Enum

Public Enum D3DTEXTURESTAGESTATETYPE
    COLOROP = 1
End Enum

''' <summary>Value of a texture stage state.</summary>
Public Enum D3DTSSVALUE
    DISABLE = 1
End Enum

Public Enum D3DSAMPLERSTATETYPE
    ADDRESSU = 1
End Enum

''' <summary>Primitive type.</summary>
Public Enum D3DPT
    POINTLIST = 1
End Enum

''' <summary>Flexible vertex format flags.</summary>
Public Enum D3DFVF
    XYZ = &H2
End Enum

Public Enum D3DRESOURCETYPE
    SURFACE = 1
End Enum
