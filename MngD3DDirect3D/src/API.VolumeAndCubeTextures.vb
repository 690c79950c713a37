Imports System.Runtime.InteropServices

Partial Public Class API
    ''' <summary>ボリューム テクスチャ インターフェイス</summary>
    <ComImportAttribute()> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid(IID_IDirect3DVolumeTexture9)> _
    Public Interface IDirect3DVolumeTexture9
    End Interface

    ''' <summary>キューブ テクスチャ インターフェイス</summary>
    <ComImportAttribute()> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid(IID_IDirect3DCubeTexture9)> _
    Public Interface IDirect3DCubeTexture9
    End Interface
End Class
