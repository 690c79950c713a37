' Declares Direct3D 9 COM interop for Visual Basic and a helper that uploads a GDI+ bitmap into a
' texture. Direct3DCreate9 returns an IDirect3D9, and its CreateDevice hands back an
' IDirect3DDevice9. The device's create methods return the texture, buffer and surface interfaces
' declared further down. Every interface method carries PreserveSig, so a failing native call
' comes back as a D3DResult value instead of raising a .NET exception, and callers must check it.
' CreateTextureFromBitmap ties the pieces together: it sizes a texture with GetCreateTextureSize,
' creates it through the device, locks level 0 and fills it with CopyMemory.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports DXLibMng

Partial Public Class API
    ' デバイスによって実装されるインターフェイスの識別子
    Public Const IID_IDirect3D9 As String = "81BDCBCA-64D4-426d-AE8D-AD0147F4275C"
    ''' <summary>
    ''' Each Guid attribute on the interfaces below names one of these strings. When a COM object is
    ''' cast to such an interface, the runtime calls QueryInterface with that identifier, so a wrong
    ''' string makes the cast fail.
    ''' </summary>
    Public Const IID_IDirect3DDevice9 As String = "D0223B96-BF7A-43fd-92BD-A43B0D82B9EB"
    Public Const IID_IDirect3DStateBlock9 As String = "B07C4FE5-310D-4ba8-A23C-4F0F206F218B"
    Public Const IID_IDirect3DResource9 As String = "05EEC05D-8F7D-4362-B999-D1BAF357C704"
    Public Const IID_IDirect3DVertexDeclaration9 As String = "DD13C59C-36FA-4098-A8FB-C7ED39DC8546"
    Public Const IID_IDirect3DVertexShader9 As String = "EFC5557E-6265-4613-8A94-43857889EB36"
    Public Const IID_IDirect3DPixelShader9 As String = "6D3BDBDC-5B02-4415-B852-CE5E8BCCB289"
    Public Const IID_IDirect3DBaseTexture9 As String = "580CA87E-1D3C-4d54-991D-B7D3E3C298CE"
    Public Const IID_IDirect3DTexture9 As String = "85C31227-3DE5-4f00-9B3A-F11AC38C18B5"
    Public Const IID_IDirect3DVolumeTexture9 As String = "2518526C-E789-4111-A7B9-47EF328D13E6"
    Public Const IID_IDirect3DCubeTexture9 As String = "FFF32F81-D953-473a-9223-93D652ABA93F"
    Public Const IID_IDirect3DVertexBuffer9 As String = "B64BB1B5-FD70-4df6-BF91-19D0A12455E3"
    Public Const IID_IDirect3DIndexBuffer9 As String = "7C9DD65E-D3F7-4529-ACEE-785830ACDE35"
    Public Const IID_IDirect3DSurface9 As String = "0CFBAF3A-9FF6-429a-99B3-A2796AF8B89B"
    Public Const IID_IDirect3DVolume9 As String = "24F416E6-1F67-4aa7-B88E-D33F6F3128A1"
    Public Const IID_IDirect3DSwapChain9 As String = "794950F2-ADFC-458a-905E-10A10B0B503B"
    Public Const IID_IDirect3DQuery9 As String = "d9771460-a695-4f26-bbd3-27b840b541cc"

#Region "方法1:関数を使ってデバイスを作成する"
    ''' <summary>
    ''' 実行しているDirect3Dとh/wのバージョン？を指定する定数
    ''' </summary>
    ''' <remarks>現在のh/wとDirect3Dは共にバージョン9</remarks>
    Public Const D3D_SDK_VERSION = 32

    ''' <summary>
    ''' Direct3Dオブジェクトを作成する
    ''' </summary>
    ''' <param name="SDKVersion">指定するDirect3Dのバージョン</param>
    ''' <returns>成功した場合にIDirect3D9を返す</returns>
    <DllImport("d3d9.dll", EntryPoint:="Direct3DCreate9")> _
    Public Shared Function Direct3DCreate9(<[In]()> ByVal SDKVersion As Integer) As IDirect3D9
    End Function

    ''' <summary>
    ''' （多重定義）Direct3Dオブジェクトを作成する
    ''' </summary>
    ''' <returns>成功した場合にIDirect3D9を返す</returns>
    Public Shared Function Direct3DCreate9() As IDirect3D9
        ' Overload that needs no argument: it forwards the class constant D3D_SDK_VERSION, so
        ' every caller that uses it asks for the same version value.
        Return Direct3DCreate9(D3D_SDK_VERSION)
    End Function
#End Region

    ''' <summary>
    ''' C ランタイムのメモリーコピー関数（"memcpy"）の別名定義
    ''' </summary>
    <DllImport("msvcrt.dll", _
   EntryPoint:="memcpy", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Sub CopyMemory(ByVal Destination As IntPtr, _
      ByVal Source As IntPtr, ByVal Length As Integer)
    End Sub

    ''' <summary>
    ''' The constructor is private, so code outside the class cannot create an API instance; its
    ''' shared functions and nested interfaces are reached through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Direct3Dオブジェクトが取得する（複数回呼び出し可能）</summary>
    <ComImportAttribute()> _
    <ComVisibleAttribute(True)> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid(IID_IDirect3D9)> _
   Public Interface IDirect3D9
        ''' <summary>
        ''' With InterfaceIsIUnknown, the runtime maps each declared member to the next vtable slot
        ''' after QueryInterface, AddRef and Release. Declaration order must therefore match the
        ''' native interface exactly, and inserting, removing or reordering a line shifts every call
        ''' after it.
        ''' </summary>
        <PreserveSig()> Function RegisterSoftwareDevice(ByVal pInitializeFunction As IntPtr) As D3DResult
        <PreserveSig()> Function GetAdapterCount() As Integer
        ''' <summary>
        ''' pIdentifier is ByRef, so the native call writes the adapter description straight into
        ''' the caller's D3DADAPTER_IDENTIFIER9 structure.
        ''' </summary>
        <PreserveSig()> Function GetAdapterIdentifier(ByVal [Adapter] As Integer, _
          ByVal Flags As Integer, ByRef pIdentifier As D3DADAPTER_IDENTIFIER9) _
          As D3DResult
        ''' <summary>
        ''' Returns the count directly as an Integer rather than a D3DResult, so no failure code
        ''' comes back from this call.
        ''' </summary>
        <PreserveSig()> Function GetAdapterModeCount(ByVal [Adapter] As Integer, ByVal Format As Direct3D.D3DFORMAT) As Integer
        ''' <summary>
        ''' This entry and the three after it declare no parameters, but they still occupy their
        ''' slots, which keeps CheckDeviceMultiSampleType, GetDeviceCaps and CreateDevice on the
        ''' right vtable positions.
        ''' </summary>
        <PreserveSig()> Function EnumAdapterModes() As D3DResult
        <PreserveSig()> Function GetAdapterDisplayMode() As D3DResult
        <PreserveSig()> Function CheckDeviceType() As D3DResult
        <PreserveSig()> Function CheckDeviceFormat() As D3DResult
        ''' <summary>
        ''' Windowed is a .NET Boolean, which the marshaler passes as a four-byte Win32 BOOL.
        ''' pQualityLevels receives the number of quality levels through a reference.
        ''' </summary>
        <PreserveSig()> Function CheckDeviceMultiSampleType(ByVal [Adapter] As Integer, _
          ByVal DeviceType As D3DDEVTYPE, ByVal SurfaceFormat As D3DFORMAT, _
          ByVal Windowed As Boolean, _
          ByVal MultiSampleType As D3DMULTISAMPLE_TYPE, _
          ByRef pQualityLevels As Integer) As D3DResult
        ''' <summary>
        ''' Like the entries at 75, these two have no declared parameters and serve here to keep
        ''' slot order.
        ''' </summary>
        <PreserveSig()> Function CheckDepthStencilMatch() As D3DResult
        <PreserveSig()> Function CheckDeviceFormatConversion() As D3DResult
        ''' <summary>
        ''' The adapter's capabilities are written into the caller's D3DCAPS9 through the ByRef
        ''' parameter; the device interface has its own GetDeviceCaps with no adapter or device-type
        ''' arguments.
        ''' </summary>
        <PreserveSig()> Function GetDeviceCaps(ByVal [Adapter] As Integer, _
          ByVal DeviceType As D3DDEVTYPE, ByRef pCaps As D3DCAPS9) _
          As D3DResult
        ''' <summary>
        ''' Returns the native monitor handle as a raw IntPtr with no D3DResult wrapper.
        ''' </summary>
        <PreserveSig()> Function GetAdapterMonitor() As IntPtr
        ''' <summary>
        ''' The presentation parameters go by reference, so native code reads the caller's structure
        ''' in place and can write values back into it. The new device arrives through the Out
        ''' parameter only when the result is success, so check the D3DResult before using it.
        ''' </summary>
        <PreserveSig()> Function CreateDevice(ByVal [Adapter] As Integer, ByVal DeviceType As D3DDEVTYPE, _
          ByVal hFocusWindow As IntPtr, _
          ByVal BehaviorFlags As D3DCREATE, _
          ByRef pPresentationParameters As D3DPRESENT_PARAMETERS, _
          <Out()> ByRef ppReturnedDeviceInterface As IDirect3DDevice9) As D3DResult
    End Interface

    ''' <summary>
    ''' Direct3Dのデバイス関連を操作する
    ''' </summary>
    ''' <remarks>Direct3Dの現在のデバイスにアクセスするインターフェイス</remarks>
    <ComImportAttribute()> _
    <ComVisibleAttribute(True)> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid(IID_IDirect3DDevice9)> _
    Public Interface IDirect3DDevice9

        '－－－現在の描画に関する情報－－－

        ''' <summary>描画に必要な情報が現在使用環境で有効であるかどうかを返す</summary>
        ''' <returns>成功した場合にD3DOK_NOAUTOGEN（正）</returns>
        ''' <remarks>[指定した場合] ウィンドウモードを変更した場合や、[指定しない場合] 指定したウィンドウに対する描画の準備が整った場合に使用できる</remarks>
        <PreserveSig()> Function TestCooperativeLevel() As D3DResult
        ''' <summary>描画に使用できる残りグラフィックメモリーを返す</summary>
        ''' <returns>描画に使用できる残りメモリー量をバイトで返す</returns>
        <PreserveSig()> Function GetAvailableTextureMem() As Integer
        ''' <summary>
        ''' Takes no arguments and only reports success or failure as a D3DResult.
        ''' </summary>
        <PreserveSig()> Function EvictManagedResources() As D3DResult
        ''' <summary>IDirect3D9オブジェクトへのポインタを返す</summary>
        ''' <returns>D3D_OKが返る</returns>
        ''' <remarks>この関数を呼ぶとインターフェイス参照カウンタが一つ増えるので、インターフェイスを使い終わったら破棄するべし</remarks>
        <PreserveSig()> Function GetDirect3D(ByRef ppD3D9 As IDirect3D9) As D3DResult
        ''' <summary>
        ''' The device-level capability query fills the caller's D3DCAPS9 and needs no adapter
        ''' index, unlike the IDirect3D9 version.
        ''' </summary>
        <PreserveSig()> Function GetDeviceCaps(ByRef pCaps As D3DCAPS9) As D3DResult
        ''' <summary>
        ''' iSwapChain selects which swap chain's display mode is copied into the caller's
        ''' D3DDISPLAYMODE.
        ''' </summary>
        <PreserveSig()> Function GetDisplayMode(ByVal iSwapChain As Integer, ByRef pMode As D3DDISPLAYMODE) As D3DResult
        ''' <summary>
        ''' Copies the values the device was created with into the caller's structure by reference.
        ''' </summary>
        <PreserveSig()> Function GetCreationParameters(ByRef pParameters As D3DDEVICE_CREATION_PARAMETERS) _
          As D3DResult
        ''' <summary>デバイスが描画に使用するカーソルを設定する</summary>
        ''' <param name="XHotSpot">[カーソルのプロパティ] x 座標</param>
        ''' <param name="YHotSpot">[カーソルのプロパティ] y 座標</param>
        ''' <param name="pCursorBitmap">32bit RGB、A8RGB、A8R8G8B8 ビットマップを持つオフスクリーン サーフェイス</param>
        <PreserveSig()> Function SetCursorProperties( _
          ByVal XHotSpot As Integer, ByVal YHotSpot As Integer, _
          ByVal pCursorBitmap As IDirect3DSurface9) As D3DResult
        ''' <summary>指定した座標にカーソルを移動する</summary>
        ''' <param name="X">x 座標</param>
        ''' <param name="Y">y 座標</param>
        <PreserveSig()> Sub SetCursorPosition(ByVal X As Integer, ByVal Y As Integer)
        ''' <summary>
        ''' The argument and the return value are both .NET Booleans marshalled as four-byte BOOLs.
        ''' The return value is a visibility flag, not a D3DResult.
        ''' </summary>
        <PreserveSig()> Function ShowCursor(ByVal bShow As Boolean) As Boolean
        ''' <summary>
        ''' These two entries declare no parameters; GetNumberOfSwapChains returns its count
        ''' directly as an Integer.
        ''' </summary>
        <PreserveSig()> Function CreateAdditionalSwapChain() As D3DResult
        <PreserveSig()> Function GetSwapChain() As D3DResult
        <PreserveSig()> Function GetNumberOfSwapChains() As Integer
        ''' <summary>
        ''' Takes the same D3DPRESENT_PARAMETERS structure type as CreateDevice, also by reference,
        ''' so the caller's structure is read and may be updated in place.
        ''' </summary>
        <PreserveSig()> Function Reset(ByRef pPresentationParameters As D3DPRESENT_PARAMETERS) As D3DResult
        ''' <summary>バックバッファの内容をプライマリー サーフェイスに転送し、デバイス内部の状態を完成させる</summary>
        ''' <param name="pSourceRect">転送するサーフェイス上の四角領域（最大値は サーフェイスのサイズ）。 NULL を指定した場合はサーフェス全体</param>
        ''' <param name="pDestRect">ターゲット スワップ チェインが示すサーフェイス上の領域（最大値はバックバッファのサイズ）。 NULLを指定した場合はサーフェス全体</param>
        ''' <param name="hDestWindowOverride">プレゼンテーション パラメータに指定されたウィンドウを上書きします。</param>
        ''' <param name="pDirtyRegion">NULL</param>
        ''' <remarks>
        ''' CreateDevice関数に設定したD3DPRESENT_PARAMETERS―SwapEffect値が、
        ''' D3DSWAPEFFECT_DISCARD values（デフォルト）以外の場合にエラーになります
        ''' </remarks>
        <PreserveSig()> Function Present(ByVal pSourceRect As IntPtr, _
          ByVal pDestRect As IntPtr, ByVal hDestWindowOverride As IntPtr, _
          ByVal pDirtyRegion As IntPtr) As D3DResult
        ''' <summary>指定したバックバッファのサーフェイス解説子を返す</summary>
        ''' <param name="iSwapChain">スワップチェイン上のインデックス</param>
        ''' <param name="iBackBuffer">バックバッファ ストリーム上のインデックス</param>
        ''' <param name="type">バックバッファのタイプ。D3DBACKBUFFER_TYPE_MONO 常に D3DBACKBUFFER_TYPE_MONO。</param>
        ''' <param name="ppBackBuffer">IDirect3DSurface9 インターフェイスへのポインタ</param>
        ''' <returns>D3D_OK</returns>
        ''' <remarks>
        ''' この関数でサーフェイス解説子を取得すると
        ''' 関数ｘを呼び出しATLｘを解除するまでスワップチェインのプレゼンテーションは不可能
        ''' </remarks>
        <PreserveSig()> Function GetBackBuffer(ByVal iSwapChain As Integer, _
          ByVal iBackBuffer As Integer, ByVal type As D3DBACKBUFFER_TYPE, _
          ByRef ppBackBuffer As IDirect3DSurface9) As D3DResult
        ''' <summary>
        ''' Fills the caller's D3DRASTER_STATUS for the given swap chain index.
        ''' </summary>
        <PreserveSig()> Function GetRasterStatus(ByVal iSwapChain As Integer, _
          ByRef pRasterStatus As D3DRASTER_STATUS) As D3DResult
        ''' <summary>
        ''' bEnableDialogs goes to native code as a four-byte BOOL.
        ''' </summary>
        <PreserveSig()> Function SetDialogBoxMode(ByVal bEnableDialogs As Boolean) As D3DResult
        ''' <summary>キャリブレーション ガンマ ランプを変更する</summary>
        ''' <param name="iSwapChain">ガンマ ランプの変更対象となるスワップチェインのインデックス</param>
        ''' <param name="Flags">使用されない</param>
        ''' <param name="pRamp">D3DGAMMARAMP 構造体へのポインタ</param>
        <PreserveSig()> Function SetGammaRamp(ByVal iSwapChain As Integer, _
           ByVal Flags As Integer, ByRef pRamp As D3DGAMMARAMP) As D3DResult
        ''' <summary>
        ''' Reads the current ramp into the caller's D3DGAMMARAMP by reference, mirroring
        ''' SetGammaRamp without its Flags argument.
        ''' </summary>
        <PreserveSig()> Function GetGammaRamp(ByVal iSwapChain As Integer, _
          ByRef pRamp As D3DGAMMARAMP) As D3DResult

        '－－－作成メソッド－－－

        ''' <summary>テクスチャ リソースを生成する</summary>
        ''' <param name="Width">テクスチャの幅。テクスチャの幅はすべて2のべき乗である必要があります。</param>
        ''' <param name="Height">テクスチャの高さ。高さはすべて2のべき乗である必要があります。</param>
        ''' <param name="Levels">
        '''  生成するミップレベルの数（基本レベルを含む）
        ''' ・0を指定した場合、ミップ チェインの完全なセットが作成される。
        '''  ミップレベルのサイズは、高さ、幅、深さの最大値が1になるまで各次元において1/2に削減される
        ''' ・1を指定した場合、基本テクスチャのみ（つまり、ミップレベルのない場合）が作成される
        ''' ・ミップレベル レベルの数を指定する
        ''' この値はデバイスで使用可能な最大レベル数以下であることが必要です
        '''  D3DCAPS2_CANAUTOGENMIPMAP が D3DCAPS9 ステータス フラグで指定されている場合、D3DUSAGE_AUTOGENMIPMAP フラグをUsage パラメータに渡すことにより生成されるミップマップ サブレベルを使用できます。
        '''  この場合、 Levels パラメータは1を指定するか、または0にする必要があります。
        ''' </param>
        ''' <param name="Usage">一般には 0 または D3DUSAGE 値の組み合わせを指定する</param>
        ''' <param name="Format">
        ''' テクスチャー サーフェイスのフォーマット。
        ''' フォーマットを指定する場合は D3DFORMAT 列挙型のメンバーを指定する。
        ''' テクスチャーに必要なデータ量は指定するフォーマットによって変わる為各フォーマットが必要とする
        ''' データ量については D3DFORMAT をの項目を参照する事</param>
        ''' <param name="Pool">テクスチャを保持するメモリーの種類 D3DPOOL 列挙型のMemberを指定する</param>
        ''' <param name="ppTexture">IDirect3DTexture9のインターフェイスポインタ変数</param>
        ''' <param name="pSharedHandle">リソースの共有ハンドルではないので常にNULL</param>
        ''' <returns>D3D_OK</returns>
        <PreserveSig()> Function CreateTexture( _
          ByVal Width As Integer, ByVal Height As Integer, _
          ByVal Levels As Integer, ByVal Usage As D3DUSAGE, _
          ByVal Format As D3DFORMAT, ByVal Pool As D3DPOOL, _
          <Out()> ByRef ppTexture As IDirect3DTexture9, _
          ByVal pSharedHandle As IntPtr) As D3DResult
        ''' <summary>
        ''' Follows the same argument pattern as CreateTexture, with an added Depth. The created
        ''' interface comes back through ppVolumeTexture, and IntPtr.Zero is what callers pass for
        ''' pSharedHandle when no shared handle is wanted.
        ''' </summary>
        <PreserveSig()> Function CreateVolumeTexture(ByVal Width As Integer, _
          ByVal Height As Integer, ByVal Depth As Integer, _
          ByVal Levels As Integer, ByVal Usage As D3DUSAGE, _
          ByVal Format As D3DFORMAT, ByVal Pool As D3DPOOL, _
          ByRef ppVolumeTexture As IDirect3DVolumeTexture9, _
          ByVal pSharedHandle As IntPtr) As D3DResult
        ''' <summary>
        ''' A cube texture takes a single EdgeLength instead of a width and height; all other
        ''' arguments match CreateTexture.
        ''' </summary>
        <PreserveSig()> Function CreateCubeTexture(ByVal EdgeLength As Integer, _
          ByVal Levels As Integer, ByVal Usage As D3DUSAGE, _
          ByVal Format As D3DFORMAT, ByVal Pool As D3DPOOL, _
          ByRef ppCubeTexture As IDirect3DCubeTexture9, _
          ByVal pSharedHandle As IntPtr) As D3DResult
        ''' <summary>頂点バッファを作成する</summary>
        ''' <param name="Length">確保する頂点バッファサイズをバイトで指定する</param>
        ''' <param name="Usage">ストレージ要求を定義する Usage を指定する。こちらを参照する事</param>
        ''' <param name="FVF">格納する頂点データ形式。</param>
        ''' <param name="Pool">バッファーの場所を定義するメモリー プール。D3DPOOL 列挙型のメンバーを 1 つ指定する</param>
        ''' <param name="ppVertexBuffer">IDirect3DVertexBuffer9 インターフェイスへのポインタ</param>
        ''' <param name="pSharedHandle">共有リソースは Direct3D 9Ex でのみサポートされており、この値は、共有リソースを作成する場合には NULL 以外を指定し、そうでない場合は、NULL である必要があります。</param>
        ''' <returns>D3D_OK</returns>
        ''' <remarks>
        ''' 頂点バッファの理解の為にこの関数の呼び出し例を書きます
        ''' 以下の関数で3D空間上の頂点が格納されるバッファーを作成する
        ''' この関数内でバッファーの記憶領域を宣言する前に各頂点のデータ形式構造体を作る必要があります。
        ''' これは通常構造体にて作成され、頂点構造体と呼ばれる。
        ''' 
        ''' Structure Vertex
        '''     Dim pos as D3DXVECTOR3    '頂点の座標は D3DXVECTOR3値として定義（３次元の座標値）
        '''     Dim color as D3DXCOLOR    '頂点の色は D3DXCOLORとして定義
        '''     Dim tu As single          'テクスチャー座標。UV座標
        '''     Dim tv As single
        ''' End Structure
        ''' 
        ''' 頂点が示す情報を宣言したらバッファの記憶領域を宣言します。
        ''' 尚、バッファの記憶領域は コンピュータの処理速度が上がる分管理するメモリーも大きくなります。
        ''' その為 最初はバッファが格納する頂点数は必要最低限にしておきます。
        ''' 
        ''' Dim VB AS IDirect3DVertexBuffer9
        ''' 
        ''' Sub OnResetDevice()
        '''     Dim hr As Long
        ''' 
        ''' 'ここでrect（四角形）ポリゴンに必要な頂点数4を指定してバッファを確保している。
        ''' '各頂点の情報は頂点構造体で確保されているので
        ''' '"VertexSize * 4"（※VertexSizeは頂点構造体の更新）でバッファ全体のサイズは求められる。
        ''' hr=API.m_pD3D9Dev.CreateVertexBuffer(VertexSize * 4,_
        '''   0,VertexFVF,API.D3DPOOL_DEFAULT,_
        '''   rc.VertexBuffer,Nothing)
        ''' End Sub
        ''' 
        ''' 
        ''' </remarks>
        <PreserveSig()> Function CreateVertexBuffer(ByVal Length As Integer, ByVal Usage As D3DUSAGE, _
          ByVal FVF As Integer, ByVal Pool As D3DPOOL, _
          ByRef ppVertexBuffer As IDirect3DVertexBuffer9, _
          ByVal pSharedHandle As IntPtr) As D3DResult
        ''' <summary>
        ''' Mirrors CreateVertexBuffer, but the third argument is a D3DFORMAT that gives the index
        ''' element format instead of an FVF code. The out parameter keeps the name ppVertexBuffer
        ''' even though its type is IDirect3DIndexBuffer9.
        ''' </summary>
        <PreserveSig()> Function CreateIndexBuffer(ByVal Length As Integer, ByVal Usage As D3DUSAGE, _
          ByVal Format As D3DFORMAT, ByVal Pool As D3DPOOL, _
          ByRef ppVertexBuffer As IDirect3DIndexBuffer9, _
          ByVal pSharedHandle As IntPtr) As D3DResult
        ''' <summary>
        ''' Lockable is a Boolean marshalled as a four-byte BOOL. The new surface arrives through
        ''' the Out parameter.
        ''' </summary>
        <PreserveSig()> Function CreateRenderTarget(ByVal Width As Integer, _
          ByVal Height As Integer, ByVal Format As D3DFORMAT, _
          ByVal MultiSample As D3DMULTISAMPLE_TYPE, _
          ByVal MultisampleQuality As Integer, ByVal Lockable As Boolean, _
          <Out()> ByRef ppSurface As IDirect3DSurface9, ByVal pSharedHandle As IntPtr) _
          As D3DResult
        ''' <summary>
        ''' Shares CreateRenderTarget's shape, with Discard in place of Lockable.
        ''' </summary>
        <PreserveSig()> Function CreateDepthStencilSurface(ByVal Width As Integer, _
          ByVal Height As Integer, ByVal Format As D3DFORMAT, _
         ByVal MultiSample As D3DMULTISAMPLE_TYPE, ByVal MultisampleQuality As Integer, _
         ByVal Discard As Boolean, ByRef ppSurface As IDirect3DSurface9, _
         ByVal pSharedHandle As IntPtr) As D3DResult

        '－－－サーフェイス操作メソッド－－－

        ''' <summary>指定されたサーフェイスの内容を転送する</summary>
        ''' <param name="pSourceSurface">転送元となるIDirect3DSurface9のポインタ</param>
        ''' <param name="pSourceRect">転送するサーフェイス上の四角領域（最大値は サーフェイスのサイズ）を指定する</param>
        ''' <param name="pDestinationSurface">転送先となるIDirect3DSurface9のポインタ</param>
        ''' <param name="pDestPoint">ターゲット サーフェイス上の左上隅の点。 その点を含む長方形のサイズは、ソース長方形と同じサイズになります。 NULLにすると、ターゲットとなるサーフェイス上の(0,0)が使用されます</param>
        ''' <remarks>このメソッドは、D3DPOOL_SYSTEMMEMタイプのオフスクリーン プレーン サーフェイスからD3DPOOL_DEFAULTタイプのレンダーターゲット およびテクスチャー サーフェイスへのコピーに使用されます。 </remarks>
        <PreserveSig()> Function UpdateSurface(ByVal pSourceSurface As IDirect3DSurface9, _
           ByRef pSourceRect As WinAPI.RECT,
           ByVal pDestinationSurface As IDirect3DSurface9, _
           ByRef pDestPoint As Point) As D3DResult
        ''' <summary>クラウドサーフェイスをローカルサーフェイスに転送する</summary>
        ''' <param name="pSourceTexture">クラウドサーフェイス</param>
        ''' <param name="pDestinationTexture">ローカルテクスチャーサーフェイス</param>
        ''' <remarks>
        ''' D3DPOOL_SYSTEMMEM タイプのテクスチャーから D3DPOOL_DEFAULT タイプのテクスチャーへの転送に使用できる
        ''' そしてソース テクスチャーのすべてのダーティ フラグを検索し、再帰的に IDirect3D9Device.UpdateSurface が D3DPOOL_SYSTEMMEM タイプのサーフェイスから D3DPOOL_DEFAULT の対応するサーフェイスへのダーティ フラグを持つすべてのサーフェイスをコピーします。
        ''' </remarks>
        <PreserveSig()> Function UpdateTexture(ByVal pSourceTexture As IDirect3DBaseTexture9, _
          ByVal pDestinationTexture As IDirect3DBaseTexture9) As D3DResult
        ''' <summary>
        ''' This entry and the two after it declare no parameters and keep their places so that
        ''' ColorFill and the later members keep their vtable offsets.
        ''' </summary>
        <PreserveSig()> Function GetRenderTargetData() As D3DResult
        <PreserveSig()> Function GetFrontBufferData() As D3DResult
        <PreserveSig()> Function StretchRect() As D3DResult
        ''' <summary>指定した色で矩形領域を塗りつぶす</summary>
        ''' <param name="pSurface">塗りつぶすIDirect3DSurface9インターフェイスポインタ</param>
        ''' <param name="pRect">塗りつぶす領域またはNULL（nothing）すると全体を塗りつぶす</param>
        ''' <param name="color">塗りつぶす色</param>
        <PreserveSig()> Function ColorFill( _
          ByVal pSurface As IDirect3DSurface9, _
          ByRef pRect As Rectangle, ByVal color As Integer) As D3DResult
        ''' <summary>
        ''' Unlike the other create methods, pSharedHandle here is ByRef. Native code therefore
        ''' receives the address of the caller's IntPtr variable rather than its value.
        ''' </summary>
        <PreserveSig()> Function CreateOffscreenPlainSurface( _
          ByVal Width As Integer, ByVal Height As Integer, ByVal Format As D3DFORMAT, ByVal Pool As D3DPOOL, _
          ByRef ppSurface As IDirect3DSurface9, ByRef pSharedHandle As IntPtr) As D3DResult

        '－－－カラーバッファ操作メソッド－－－

        ''' <summary>デバイスにデフォルトのカラーバッファを設定する</summary>
        ''' <param name="RenderTargetIndex">設定するカラーバッファのインデックス</param>
        ''' <param name="pRenderTarget">Direct3Dデバイス上のカラーバッファ</param>
        ''' <returns>D3D_OK</returns>
        <PreserveSig()> Function SetRenderTarget( _
          ByVal RenderTargetIndex As Integer, ByVal pRenderTarget As IDirect3DSurface9) As D3DResult
        ''' <summary>デバイス上のデフォルトのカラーバッファーをコピーする</summary>
        ''' <param name="RenderTargetIndex">取得するカラーバッファのインデックス </param>
        ''' <param name="ppRenderTarget">IDirect3DSurface9インターフェイスポインタ</param>
        ''' <returns>D3D_OK</returns>
        ''' <remarks>
        ''' ユーザーがこの関数を呼ぶとインターフェイスポインタが返さrるますが実体がコピーなので、
        ''' ユーザープログラムがこの返り値を使い終わった後にインターフェイスポインタを破棄する必要があります。
        ''' </remarks>
        <PreserveSig()> Function GetRenderTarget( _
          ByVal RenderTargetIndex As Integer, ByRef ppRenderTarget As IDirect3DSurface9) As D3DResult
        ''' <summary>デバイスにデフォルトの深度ステンシル バッファを設定する</summary>
        ''' <param name="pNewZStencil">Direct3Dデバイス上の深度ステンシル バッファ</param>
        ''' <returns>D3D_OK が返却される</returns>
        <PreserveSig()> Function SetDepthStencilSurface( _
          ByVal pNewZStencil As IDirect3DSurface9) As D3DResult
        ''' <summary>デバイスのデフォルトの深度ステンシル バッファーを返す</summary>
        ''' <param name="ppZStencilSurface">IDirect3DSurface9 インターフェイスを格納するポインタ</param>
        ''' <returns>D3D_OK が返却される</returns>
        ''' <remarks>この関数を使用すると深度ステンシル バッファー内部のインターフェイス参照カウンタは１つ増加するので
        ''' デバイスの完了後またはこれ以上必要のない場合はインターフェイスを解法する</remarks>
        <PreserveSig()> Function GetDepthStencilSurface( _
          ByRef ppZStencilSurface As IDirect3DSurface9) As D3DResult

        '－－－描画構築用メソッド－－－

        ''' <summary>シーンの描画を開始する</summary>
        ''' <returns>D3D_OK</returns>
        ''' <remarks>この関数を呼び出した後に描画関数などを実行する事が出来る</remarks>
        <PreserveSig()> Function BeginScene() As D3DResult
        ''' <summary>シーンの描画を終了する</summary>
        ''' <returns>D3D_OK</returns>
        ''' <remarks>シーンの描画が終了したことを Direct3D に通知する</remarks>
        <PreserveSig()> Function EndScene() As D3DResult
        ''' <summary>バック バッファー内の一部またはすべてを指定の色、 Z バッファの深度、およびステンシル バッファの内容にクリアする</summary>
        ''' <param name="Count">pRects パラメータで指定した長方形の数。0を指定した場合、pRects パラメーターは無視され、フラグの指定に従いサーフェイス全体がクリアされる</param>
        ''' <param name="pRects">クリアする領域を指定するD3DRECT 構造体の配列。
        ''' 各長方形の座標はサーフェイスを選択した解像度と同じ値を指定する必要がある
        ''' NULL を指定すると、一番上位（ウィンドウまたはスワップ チェイン）のサーフェイス全体をクリアする</param>
        ''' <param name="Flags">クリア対象のサーフェイスの種類を特定する D3DCLEAR値の組み合わせ</param>
        ''' <param name="color">D3DFMT_A8R8G8B8 形式で表した 32 bit ARGB カラー。ウィンドウをクリアするとき、この色が使用される</param>
        ''' <param name="Z">
        ''' Zバッファをクリアする新しい 値。0 ～ 1 の範囲で指定する。
        ''' 値 0 は Z バッファの最小値（Z バッファの最も近くにあるオブジェクトに属する値）を表す。
        ''' 値 1 は Z バッファの最大値（Z バッファの最も遠くにあるオブジェクトに属する値）を表す
        ''' </param>
        ''' <param name="Stencil">ステンシル バッファをクリアする新しい 値</param>
        ''' <returns>D3D_OKが返却される</returns>
        ''' <remarks>
        ''' pRects で指定する長方形は、ステンシル サーフェイスの交差する長方形の終わり（0-relative）を除外する。
        ''' また、同じ方法でレンダーターゲットのサイズも同様に省略される。
        ''' たとえとして、640x480 の深度ステンシルと 320x240 のレンダーターゲット サーフェイスがある場合、
        ''' SetScissorRect を使用して切り抜きの長方形を設定するか、pRects パラメータの長方形を(0,0,320,240) に設定する必要がある。
        ''' 
        ''' 例外：D3DERR_DEVICELOST
        ''' </remarks>
        <PreserveSig()> Function Clear(ByVal Count As Integer, _
          ByVal pRects As IntPtr, ByVal Flags As D3DCLEAR, _
          ByVal color As Integer, ByVal Z As Single, _
          ByVal Stencil As Integer) As D3DResult

        '－－－表示マトリクス操作メソッド－－－

        <PreserveSig()> Function SetTransform(ByVal State As D3DTS, _
          ByVal pMatrix As D3DMATRIXptr) As D3DResult
        ''' <summary>
        ''' Takes the same D3DTS selector and D3DMATRIXptr type as SetTransform, passed ByVal rather
        ''' than as a ByRef structure.
        ''' </summary>
        <PreserveSig()> Function GetTransform(ByVal State As D3DTS, _
          ByVal pMatrix As D3DMATRIXptr) As D3DResult
        ''' <summary>
        ''' Declared with no parameters; it holds the slot between GetTransform and SetViewport.
        ''' </summary>
        <PreserveSig()> Function MultiplyTransform() As D3DResult
        ''' <summary>ビューポート属性を設定する</summary>
        ''' <param name="pViewport">ビューポート属性が格納されたD3DVIEWPORT9構造体へのアドレス</param>
        ''' <returns>D3D_OK</returns>
        ''' <remarks>クリッピング領域の属性を設定する。クリッピング領域を設定することで、指定された長方形サイズの内側にシーンを描画することが可能となる</remarks>
        <PreserveSig()> Function SetViewport(ByRef pViewport As D3DVIEWPORT9) As D3DResult
        ''' <summary>現在のビューポートの設定を取得する</summary>
        ''' <param name="pViewport">結果を返す</param>
        ''' <returns>D3D_OK</returns>
        <PreserveSig()> Function GetViewport(ByRef pViewport As D3DVIEWPORT9) As D3DResult
        ''' <summary>現在のマテリアル属性を設定する</summary>
        ''' <param name="pMaterial">適用する D3DMATERIAL9 構造体へのポインタ</param>
        ''' <returns>D3D_OK</returns>
        <PreserveSig()> Function SetMaterial(ByRef pMaterial As D3DMATERIAL9) As D3DResult
        ''' <summary>
        ''' Copies the device's current material into the caller's D3DMATERIAL9 by reference.
        ''' </summary>
        <PreserveSig()> Function GetMaterial(ByRef pMaterial As D3DMATERIAL9) As D3DResult
        ''' <summary>
        ''' Index picks which light slot the D3DLIGHT9 structure is stored in; the structure goes by
        ''' reference.
        ''' </summary>
        <PreserveSig()> Function SetLight(ByVal Index As Integer, _
          ByRef pLight As D3DLIGHT9) As D3DResult
        ''' <summary>
        ''' Reads the light stored at Index back into the caller's structure.
        ''' </summary>
        <PreserveSig()> Function GetLight(ByVal Index As Integer, _
          ByRef pLight As D3DLIGHT9) As D3DResult
        ''' <summary>
        ''' Enable goes as a four-byte BOOL, and Index refers to the same slot numbers that SetLight
        ''' uses.
        ''' </summary>
        <PreserveSig()> Function LightEnable(ByVal Index As Integer, _
          ByVal Enable As Boolean) As D3DResult
        ''' <summary>
        ''' The enabled state is written back through a ByRef Boolean marshalled as a BOOL.
        ''' </summary>
        <PreserveSig()> Function GetLightEnable(ByVal Index As Integer, _
          ByRef Enable As Boolean) As D3DResult
        ''' <summary>
        ''' pPlane is ByRef Single, so native code receives the address of the caller's Single and
        ''' reads the plane coefficients starting there.
        ''' </summary>
        <PreserveSig()> Function SetClipPlane(ByVal Index As Integer, _
          ByRef pPlane As Single) As D3DResult
        ''' <summary>
        ''' Writes the plane for Index starting at the address of the caller's Single.
        ''' </summary>
        <PreserveSig()> Function GetClipPlane(ByVal Index As Integer, _
          ByRef pPlane As Single) As D3DResult

        '－－－ステートブロック関連メソッド－－－

        ''' <summary>レンダー状態を設定する</summary>
        ''' <param name="State">設定する D3DRENDERSTATETYPE 値。</param>
        ''' <param name="Value">Stateに割り当てられた新しい 値</param>
        ''' <returns>D3D_OK</returns>
        <PreserveSig()> Function SetRenderState(ByVal State As D3DRENDERSTATETYPE, ByVal Value As Integer) As D3DResult
        ''' <summary>現在のレンダー状態の値を返す</summary>
        ''' <param name="State"> 取得する状態変数を識別する D3DRENDERSTATETYPE 素を処方する </param>
        ''' <param name="pValue">指定した状態の値を受け取る</param>
        <PreserveSig()> Function GetRenderState(ByVal State As D3DRENDERSTATETYPE, ByRef pValue As Integer) As D3DResult
        ''' <summary>現在のデバイス状態の変数をすべてキャプチャー し、そのデータを ステート ブロックに記録する</summary>
        ''' <remarks>
        ''' 使用後、IDirect3DStateBlock9 オブジェクトに対する参照がデバイスに解放されます。
        ''' データが記録された状態で、ステート ブロック オブジェクトは、その後に使用するためにデバイス ステートをただちに保存できるようになります
        ''' このメソッドの呼出しによって生じるレンダー ステートをキャプチャーし記録する間、アプリケーションはその他の API 呼出しは行わないでください。
        ''' 記録を開始した後で、呼出し API は、IDirect3DDevice9 の次の 4 つの関数に制限されています。
        ''' SetRenderState、SetTransform、MultiplyTransform、および SetClipPlane.
        ''' 
        '''状態に対する変更は、この時点ではまだ適用されていないことに注意してください。 デバイスに記録された状態へトグルするには、IDirect3DStateBlock9::Apply メソッドを使用します。
        ''' </remarks>
        <PreserveSig()> Function CreateStateBlock() As D3DResult
        ''' <summary>
        ''' This entry and the three after it declare no parameters; each keeps its slot so that
        ''' GetTexture and SetTexture line up.
        ''' </summary>
        <PreserveSig()> Function BeginStateBlock() As D3DResult
        <PreserveSig()> Function EndStateBlock() As D3DResult
        <PreserveSig()> Function SetClipStatus() As D3DResult
        <PreserveSig()> Function GetClipStatus() As D3DResult
        ''' <summary>現在のテクスチャーを返す</summary>
        ''' <param name="Stage">取得するセットのインデックス。 0 から ( MaxSimultaneousTextures - 1) であることが必要です 。</param>
        ''' <param name="Enable">返却されるセットへのポインタ</param>
        ''' <returns>D3D_OK</returns>
        ''' <remarks>この関数を使用した場合AddRef メソッドがテクスチャー インターフェイスのコピーに対して呼ばれ返却されカウントは１増える。
        ''' テクスチャーにより操作が完了している場合は解放する必要がある
        ''' </remarks>
        <PreserveSig()> Function GetTexture(ByVal Stage As Integer, ByRef Enable As IDirect3DBaseTexture9) As D3DResult
        ''' <summary>ステージの現在のテクスチャーを割り当てる</summary>
        ''' <param name="Stage">指定するテクスチャーのステージ ID</param>
        ''' <param name="Enable">デバイスのステージに割り当てるテクスチャー</param>
        ''' <returns>https://msdn.microsoft.com/ja-jp/library/cc308050(v=vs.85).aspx</returns>
        ''' <remarks>Disable にする場合は NULLを指定する</remarks>
        <PreserveSig()> Function SetTexture(ByVal Stage As Integer, _
          ByVal Enable As IDirect3DBaseTexture9) As D3DResult
        ''' <summary>
        ''' The stage state comes back through a ByRef D3DTSSVALUE, matching the type that
        ''' SetTextureStageState takes by value.
        ''' </summary>
        <PreserveSig()> Function GetTextureStageState(ByVal Stage As Integer, _
          ByVal Type As D3DTEXTURESTAGESTATETYPE, _
          ByRef pValue As D3DTSSVALUE) As D3DResult
        ''' <summary>
        ''' Stage is the same stage index that SetTexture and GetTexture use.
        ''' </summary>
        <PreserveSig()> Function SetTextureStageState(ByVal Stage As Integer, _
          ByVal Type As D3DTEXTURESTAGESTATETYPE, _
          ByVal Value As D3DTSSVALUE) As D3DResult
        ''' <summary>
        ''' Sampler state values are plain Integers here, unlike texture stage states, which use
        ''' D3DTSSVALUE.
        ''' </summary>
        <PreserveSig()> Function GetSamplerState(ByVal Sampler As Integer, _
          ByVal type As D3DSAMPLERSTATETYPE, ByRef pValue As Integer) _
          As D3DResult
        ''' <summary>
        ''' Setter that pairs with GetSamplerState; Value is written as a raw Integer.
        ''' </summary>
        <PreserveSig()> Function SetSamplerState(ByVal Sampler As Integer, _
          ByVal type As D3DSAMPLERSTATETYPE, ByVal Value As Integer) As D3DResult
        ''' <summary>現在のレンダー状態をチェックすることにより、指定されたドライバーが現在のパス（現在のSetRenderState、SetStateBlock、SetTextureStageStateなど）をサポートしているかどうかを検証する</summary>
        ''' <returns>D3D_OK</returns>
        ''' <remarks>この関数は、パフォーマンスに影響を与えるような場合（パフォーマンスの低下やシーンが見栄えよく表示されないなど）に呼び出されるもので、コードの回転の間あるいはレンダー状態を変更するたびに繰り返し呼出されるものではありません。 </remarks>
        <PreserveSig()> Function ValidateDevice() As D3DResult
        ''' <summary>
        ''' The palette and scissor entries from here to GetScissorRect declare no parameters and
        ''' keep slot order.
        ''' </summary>
        <PreserveSig()> Function SetPaletteEntries() As D3DResult
        <PreserveSig()> Function GetPaletteEntries() As D3DResult
        <PreserveSig()> Function SetCurrentTexturePalette() As D3DResult
        <PreserveSig()> Function GetCurrentTexturePalette() As D3DResult
        <PreserveSig()> Function SetScissorRect() As D3DResult
        <PreserveSig()> Function GetScissorRect() As D3DResult

        '－－－頂点プロセッシング関連メソッド－－－

        <PreserveSig()> Function SetSoftwareVertexProcessing() As D3DResult
        ''' <summary>
        ''' Returns a Boolean (four-byte BOOL) directly rather than a D3DResult.
        ''' </summary>
        <PreserveSig()> Function GetSoftwareVertexProcessing() As Boolean
        ''' <summary>
        ''' nSegments is a Single that goes by value.
        ''' </summary>
        <PreserveSig()> Function SetNPatchMode(ByVal nSegments As Single) _
          As D3DResult
        ''' <summary>
        ''' Returns the current segment count directly as a Single.
        ''' </summary>
        <PreserveSig()> Function GetNPatchMode() As Single

        '－－－プロセスメソッド－－－

        ''' <summary> インデックスを指定せずにプリミティブを描画する</summary>
        ''' <param name="PrimitiveType">描画するプリミティブのタイプ</param>
        ''' <param name="StartVertex">頂点ストリーム上の最初の頂点</param>
        ''' <param name="PrimitiveCount">描画するプリミティブ数</param>
        ''' <returns>D3D_OK</returns>
        <PreserveSig()> Function DrawPrimitive(ByVal PrimitiveType As D3DPT, _
          ByVal StartVertex As Integer, ByVal PrimitiveCount As Integer) As D3DResult
        ''' <summary>インデックスを使用してプリミティブのリストを描画する</summary>
        ''' <param name="PrimitiveType">描画するプリミティブのタイプ</param>
        ''' <param name="BaseVertexIndex">インデックス付け前にインデックス検索可能頂点バッファーの開始点にある各インデックスに追加された値。</param>
        ''' <param name="MinVertexIndex">頂点を宣言するのに使用されているインデックス</param>
        ''' <param name="NumVertices">このコールに使用される頂点数</param>
        ''' <param name="startIndex">インデックス ストリーム上の開始点。ここからレンダリングが開始します。</param>
        ''' <param name="primCount">描画するプリミティブ数</param>
        ''' <remarks>
        ''' Viewportを表現する為に使用される頂点を定義する。数学上直線が書かれるのは2つの頂点が指定された場合である
        ''' なので、この関数使用時は描画するプリミティブ数は自動的に"<em>VertexCount/2</em>"で制限される。
        ''' </remarks>
        <PreserveSig()> Function DrawIndexedPrimitive(ByVal PrimitiveType As D3DPT, _
          ByVal BaseVertexIndex As Integer, ByVal MinVertexIndex As Integer, _
          ByVal NumVertices As Integer, ByVal startIndex As Integer, _
          ByVal primCount As Integer) As D3DResult
        ''' <summary>インデックスを指定せずに、ユーザー指定の頂点ストリームを使用してプリミティブを描画する</summary>
        ''' <param name="PrimitiveType">描画するプリミティブのタイプ</param>
        ''' <param name="PrimitiveCount">描画するプリミティブ数</param>
        ''' <param name="pVertexStreamZeroData">最初のユーザー指定の頂点ストリームへのポインタ</param>
        ''' <param name="VertexStreamZeroStride">各頂点のバイト数</param>
        ''' <returns>D3D_OKが返却される</returns>
        <PreserveSig()> Function DrawPrimitiveUP(ByVal PrimitiveType As D3DPT, _
          ByVal PrimitiveCount As Integer, ByVal pVertexStreamZeroData As IntPtr, _
          ByVal VertexStreamZeroStride As Integer) As D3DResult
        ''' <summary>
        ''' These two entries declare no parameters and fill the slots after DrawPrimitiveUP.
        ''' </summary>
        <PreserveSig()> Function DrawIndexedPrimitiveUP() As D3DResult
        <PreserveSig()> Function ProcessVertices() As D3DResult

        '－－－頂点シェーダー関連メソッド－－－

        <PreserveSig()> Function CreateVertexDeclaration() As D3DResult
        ''' <summary>
        ''' From this entry down to GetVertexShaderConstantB, only SetFVF and GetFVF declare
        ''' parameters; the rest hold vtable positions.
        ''' </summary>
        <PreserveSig()> Function SetVertexDeclaration() As D3DResult
        <PreserveSig()> Function GetVertexDeclaration() As D3DResult
        ''' <summary>デフォルトの処理に使われる頂点フォーマットのタイプを設定する。頂点処理は静的な頂点フォーマットに限って使われる</summary>
        ''' <param name="FVF">設定する頂点フォーマットを記述する D3DFVF 値の組み合わせ</param>
        ''' <returns>D3D_OKを返す</returns>
        <PreserveSig()> Function SetFVF(ByVal FVF As D3DFVF) As D3DResult
        ''' <summary>デフォルトの処理に使われた頂点フォーマットのタイプを取得する</summary>
        ''' <param name="pFVF">頂点フォーマットのタイプを受け取る</param>
        ''' <returns>D3D_OK</returns>
        <PreserveSig()> Function GetFVF(ByRef pFVF As D3DFVF) As D3DResult
        ''' <summary>
        ''' The vertex shader entries here have no declared parameters; they keep SetStreamSource at
        ''' its correct offset.
        ''' </summary>
        <PreserveSig()> Function CreateVertexShader() As D3DResult
        <PreserveSig()> Function SetVertexShader() As D3DResult
        <PreserveSig()> Function GetVertexShader() As D3DResult
        <PreserveSig()> Function SetVertexShaderConstantF() As D3DResult
        <PreserveSig()> Function GetVertexShaderConstantF() As D3DResult
        <PreserveSig()> Function SetVertexShaderConstantI() As D3DResult
        <PreserveSig()> Function GetVertexShaderConstantI() As D3DResult
        <PreserveSig()> Function SetVertexShaderConstantB() As D3DResult
        <PreserveSig()> Function GetVertexShaderConstantB() As D3DResult

        '－－－ストリーム関連メソッド－－－

        <PreserveSig()> Function SetStreamSource(ByVal StreamNumber As UInteger, _
          ByVal pStreamData As IDirect3DVertexBuffer9, _
          ByVal OffsetInBytes As UInteger, ByVal Stride As UInteger) As D3DResult
        ''' <summary>
        ''' All outputs come back by reference: the bound buffer interface, the byte offset and the
        ''' stride for StreamNumber.
        ''' </summary>
        <PreserveSig()> Function GetStreamSource(ByVal StreamNumber As UInteger, _
          ByRef pStreamData As IDirect3DVertexBuffer9, _
          ByRef OffsetInBytes As UInteger, ByRef Stride As UInteger) As D3DResult
        ''' <summary>
        ''' Setting is an unsigned 32-bit value passed by value for the given stream.
        ''' </summary>
        <PreserveSig()> Function SetStreamSourceFreq(ByVal StreamNumber As UInteger, _
          ByVal [Setting] As UInteger) As D3DResult
        ''' <summary>
        ''' Reads back the value that SetStreamSourceFreq stored for the stream.
        ''' </summary>
        <PreserveSig()> Function GetStreamSourceFreq(ByVal StreamNumber As UInteger, _
          ByRef Setting As UInteger) As D3DResult

        '－－－インデックス関連メソッド－－－

        <PreserveSig()> Function SetIndices(ByVal pIndexData As IDirect3DIndexBuffer9) _
          As D3DResult
        ''' <summary>
        ''' Returns the currently bound index buffer interface through the reference, the
        ''' counterpart of SetIndices.
        ''' </summary>
        <PreserveSig()> Function GetIndices(ByRef pIndexData As IDirect3DIndexBuffer9) _
          As D3DResult

        '－－－ピクセルシェーダー関連メソッド－－－

        <PreserveSig()> Function CreatePixelShader() As D3DResult
        ''' <summary>
        ''' The pixel shader entries declare no parameters and keep slot order up to the patch
        ''' methods.
        ''' </summary>
        <PreserveSig()> Function SetPixelShader() As D3DResult
        <PreserveSig()> Function GetPixelShader() As D3DResult
        <PreserveSig()> Function SetPixelShaderConstantF() As D3DResult
        <PreserveSig()> Function GetPixelShaderConstantF() As D3DResult
        <PreserveSig()> Function SetPixelShaderConstantI() As D3DResult
        <PreserveSig()> Function GetPixelShaderConstantI() As D3DResult
        <PreserveSig()> Function SetPixelShaderConstantB() As D3DResult
        <PreserveSig()> Function GetPixelShaderConstantB() As D3DResult

        '－－－パッチ関連メソッド－－－

        <PreserveSig()> Function DrawRectPatch() As D3DResult
        ''' <summary>
        ''' These last entries declare no parameters; CreateQuery is the final slot of the device
        ''' interface.
        ''' </summary>
        <PreserveSig()> Function DrawTriPatch() As D3DResult
        <PreserveSig()> Function DeletePatch() As D3DResult
        <PreserveSig()> Function CreateQuery() As D3DResult
    End Interface

    ''' <summary>テクスチャ インターフェイス</summary>
    ''' <remarks>
    ''' IDirect3DTexture9 インターフェイス は、IDirect3DBaseTexture9 インターフェイスの拡張です。
    ''' マルチムーブ テクスチャの上に 1 ～ 1 つのセットの正規のサーフェイスが含まれます。
    ''' 他のリソースとは異なり、テクスチャ はその複数サーフェイス構造の一部である各サーフェイスへ直接アクセスできません。 
    ''' </remarks>
    <ComImportAttribute()> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid(IID_IDirect3DTexture9)> _
    Public Interface IDirect3DTexture9

        ''' <summary>
        ''' .NET ComImport interfaces do not carry an inherited vtable layout, so the members of the
        ''' base interfaces are declared again first, starting with GetDevice, to put the
        ''' texture-specific methods at their native offsets.
        ''' </summary>
        <PreserveSig()> Function GetDevice(ByRef ppDevice As IDirect3DDevice9) As D3DResult
        ''' <summary>
        ''' refguid is ByRef, so native code gets a pointer to the Guid. pData and SizeOfData
        ''' describe a caller-owned buffer.
        ''' </summary>
        <PreserveSig()> Function SetPrivateData(ByRef refguid As Guid, _
          ByVal pData As IntPtr, ByVal SizeOfData As Integer, _
          ByVal Flags As Integer) As D3DResult
        ''' <summary>
        ''' pSizeOfData goes by reference, so the native call can report the data size back to the
        ''' caller.
        ''' </summary>
        <PreserveSig()> Function GetPrivateData(ByRef refguid As Guid, _
          ByVal pData As IntPtr, ByRef pSizeOfData As Integer) As D3DResult
        ''' <summary>
        ''' Removes the data stored under the same Guid that SetPrivateData used.
        ''' </summary>
        <PreserveSig()> Function FreePrivateData(ByRef refguid As Guid) As D3DResult

        <PreserveSig()> Function SetPriority(ByVal PriorityNew As Integer, _
          ByRef result As Integer) As D3DResult
        <PreserveSig()> Function GetPriority(ByRef result As Integer) As D3DResult
        ''' <summary>
        ''' Declared as returning a D3DResult.
        ''' </summary>
        <PreserveSig()> Function PreLoad() As D3DResult
        ''' <summary>
        ''' The trailing underscore avoids a clash with Object.GetType, which every .NET type
        ''' already has. The resource type is delivered through the ByRef result.
        ''' </summary>
        <PreserveSig()> Function GetType_(ByRef result As D3DRESOURCETYPE) As D3DResult
        <PreserveSig()> Function SetLOD(ByVal LODNew As Integer, ByRef result As Integer) As D3DResult
        <PreserveSig()> Function GetLOD(ByRef result As Integer) As D3DResult
        ''' <summary>使用可能なミップ レベルの数を返す</summary>
        ''' <param name="result">利用可能なミップ レベル数</param>
        ''' <returns>D3D_OK</returns>
        <PreserveSig()> Function GetLevelCount(ByRef result As Integer) As D3DResult
        ''' <summary>
        ''' These four entries declare no parameters and keep GetSurfaceLevel, LockRect and
        ''' UnlockRect on their slots.
        ''' </summary>
        <PreserveSig()> Function SetAutoGenFilterType() As D3DResult
        <PreserveSig()> Function GetAutoGenFilterType() As D3DResult
        <PreserveSig()> Function GenerateMipSubLevels() As IntPtr
        <PreserveSig()> Function GetLevelDesc() As D3DResult
        ''' <summary>
        ''' Level 0 is the top mip level. The surface interface is returned through the reference.
        ''' </summary>
        <PreserveSig()> Function GetSurfaceLevel(ByVal Level As Integer, _
          ByRef ppSurfaceLevel As IDirect3DSurface9) As D3DResult
        ''' <summary>
        ''' Passing IntPtr.Zero for pRect locks the whole level. On success, the D3DLOCKED_RECT
        ''' receives the row pitch in bytes and the pointer to the first row;
        ''' CreateTextureFromBitmap depends on both.
        ''' </summary>
        <PreserveSig()> Function LockRect(ByVal Level As Integer, _
          ByRef pLockedRect As D3DLOCKED_RECT, _
          <[In]()> ByVal pRect As IntPtr, ByVal Flags As D3DLOCK) As D3DResult
        ''' <summary>
        ''' Level must be the same one that was locked. CreateTextureFromBitmap pairs LockRect(0)
        ''' with UnlockRect(0).
        ''' </summary>
        <PreserveSig()> Function UnlockRect(ByVal Level As Integer) As D3DResult
        ''' <summary>
        ''' Takes the caller's WinAPI.RECT by reference.
        ''' </summary>
        <PreserveSig()> Function AddDirtyRect(ByRef pDirtyRect As WinAPI.RECT) As D3DResult
    End Interface

    ''' <summary>ベース テクスチャ インターフェイス</summary>
    ''' <remarks>
    ''' IDirect3DBaseTexture9 インターフェイス は、特定のタイプのテクスチャから、全てのテクスチャに共通の機能を抽象化する。
    ''' この抽象化は、サーフェイス レイアウトやオクルージョンクエリがテクスチャの使用時にポリゴンによって隠されているかどうかを確認する為）。
    ''' このインターフェイスから直接関連する機能が導き出される。<br />
    ''' </remarks>
    <ComImportAttribute()> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid(IID_IDirect3DBaseTexture9)> _
    Public Interface IDirect3DBaseTexture9

        ''' <summary>IDirect3DDevice9 インターフェイス へポインタ</summary>
        ''' <param name="ppDevice">IDirect3DDevice9 インターフェイス を格納するポインタ</param>
        ''' <remarks>このアクセスメソッドは、この関数へのアクセス回数を正しく増加/減少させなければならない</remarks>
        <PreserveSig()> Function GetDevice(ByRef ppDevice As IDirect3DDevice9) As D3DResult

        ''' <summary>
        ''' These three private-data entries declare no parameters, unlike the texture interface's
        ''' versions.
        ''' </summary>
        <PreserveSig()> Function SetPrivateData() As D3DResult
        <PreserveSig()> Function GetPrivateData() As D3DResult
        <PreserveSig()> Function FreePrivateData() As D3DResult

        ''' <summary>
        ''' Unlike IDirect3DTexture9, SetPriority and GetPriority here return their value directly
        ''' as an Integer instead of through a ByRef result.
        ''' </summary>
        <PreserveSig()> Function SetPriority(ByVal PriorityNew As Integer) As Integer
        <PreserveSig()> Function GetPriority() As Integer
        ''' <summary>
        ''' Declared as returning an IntPtr.
        ''' </summary>
        <PreserveSig()> Function PreLoad() As IntPtr
        ''' <summary>
        ''' Named GetType2 to avoid hiding Object.GetType; it declares no parameters.
        ''' </summary>
        <PreserveSig()> Function GetType2() As D3DResult
        ''' <summary>1つのミップからより低い解像度 ミップマップに読み込む </summary>
        ''' <param name="LODNew">ミップマップ LOD のより低い解像度レベル</param>
        ''' <returns>帰却される値は false（偽）で、値が true（真）の場合は、フレームワークは、すべての模様を含んでおりLODの数はこれまでに設定したLODよりも小さいと、仮定します。 この戻り値の目的は、より低い解像度ミップマップ レベルを取得する際に、オーバヘッドを減少させることです</returns>
        <PreserveSig()> Function SetLOD(ByVal LODNew As Integer) As Integer
        ''' <summary>
        ''' Returns the level of detail as an Integer directly rather than through a reference.
        ''' </summary>
        <PreserveSig()> Function GetLOD() As Integer
        ''' <summary>
        ''' Returns the mip level count as a direct Integer, while the texture interface returns it
        ''' through a ByRef argument.
        ''' </summary>
        <PreserveSig()> Function GetLevelCount() As Integer
        ''' <summary>
        ''' These two entries declare no parameters and sit just before GenerateMipSubLevels.
        ''' </summary>
        <PreserveSig()> Function SetAutoGenFilterType() As D3DResult
        <PreserveSig()> Function GetAutoGenFilterType() As D3DResult
        ''' <summary>再生成が必要なサブ レベルを生成します</summary>
        ''' <returns> この関数は値を返しません。</returns>
        ''' <remarks>このメソッドは、D3DUSAGE_AUTOGENMIPMAP のD3DUSAGE フラグを使用して IDirect3DDevice9::CreateTexture の呼び出しにより作成されたミップマップ リソースを持つテクスチャをサブ レベルのコンテンツの再生成をリフレッシュする呼ぶ必要があります。 これは、D3DUSAGE_DYNAMIC に使用することはできません。 エミュレーションが失敗しても、この関数によるトラブルはありません。 このメソッドは追加の送出をキューに入れauto-generation フィルターを使用して現在のデバイスに設定されます。</remarks>
        <PreserveSig()> Function GenerateMipSubLevels() As IntPtr
    End Interface

    ''' <summary>頂点バッファ インターフェイス</summary>
    ''' <remarks>各頂点への情報は頂点構造体へ格納されるがその複数の頂点構造体が格納できるバッファの
    ''' インターフェイスを提供するオブジェクト
    ''' </remarks>
    <ComImportAttribute()> _
    <ComVisibleAttribute(True)> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid(IID_IDirect3DVertexBuffer9)> _
    Public Interface IDirect3DVertexBuffer9
        ''' <summary>
        ''' Like the texture interface, this one repeats the resource members in native order before
        ''' the buffer-specific Lock, Unlock and GetDesc.
        ''' </summary>
        <PreserveSig()> Function GetDevice(ByRef ppDevice As IDirect3DDevice9) As D3DResult
        ''' <summary>
        ''' Same shape as the texture's SetPrivateData: a Guid by reference plus a caller-owned data
        ''' pointer and size.
        ''' </summary>
        <PreserveSig()> Function SetPrivateData(ByRef refguid As Guid, _
          ByVal pData As IntPtr, ByVal SizeOfData As Integer, _
          ByVal Flags As Integer) As D3DResult
        ''' <summary>
        ''' pSizeOfData goes by reference, so the native call can write a size back.
        ''' </summary>
        <PreserveSig()> Function GetPrivateData(ByRef refguid As Guid, _
          ByVal pData As IntPtr, ByRef pSizeOfData As Integer) As D3DResult
        ''' <summary>
        ''' Removes the data stored under refguid.
        ''' </summary>
        <PreserveSig()> Function FreePrivateData(ByRef refguid As Guid) As D3DResult
        ''' <summary>
        ''' Here the priority value comes back through the ByRef result, matching the texture
        ''' interface rather than the base texture.
        ''' </summary>
        <PreserveSig()> Function SetPriority(ByVal PriorityNew As Integer, _
          ByRef result As Integer) As D3DResult
        ''' <summary>
        ''' The priority comes back through the ByRef result.
        ''' </summary>
        <PreserveSig()> Function GetPriority(ByRef result As Integer) As D3DResult
        ''' <summary>
        ''' Declared as returning a D3DResult.
        ''' </summary>
        <PreserveSig()> Function PreLoad() As D3DResult
        ''' <summary>
        ''' Named with a trailing underscore so it does not clash with Object.GetType.
        ''' </summary>
        <PreserveSig()> Function GetType_(ByRef result As D3DRESOURCETYPE) As D3DResult
        ''' <summary>バッファをロックしてポインタを取得する。ロック状態でない場合、バッファにアクセスすることは出来ない</summary>
        ''' <param name="OffsetToLock">ロックする部分のスタートポインタ</param>
        ''' <param name="SizeToLock">ロックする頂点バッファのサイズをバイト数で指定する<br />
        ''' 部分的にロックするときは、”0”を指定する
        ''' </param>
        ''' <param name="ppbData">ロックを取得したバッファの部分へのポインタを受け取る</param>
        ''' <param name="Flags">ロックの種類を定義するフラグを D3DLOCK から1つ以上。下記へ<br />
        ''' 例えば、D3DLOCK_READONLY | D3DLOCK_NO_DIRTY_UPDATE
        ''' </param>
        <PreserveSig()> Function Lock(ByVal OffsetToLock As Integer, ByVal SizeToLock As Integer, _
          ByRef ppbData As IntPtr, ByVal Flags As Integer) As D3DResult
        ''' <summary>バッファのロックを解除する</summary>
        ''' <returns>D3D_OK</returns>
        <PreserveSig()> Function Unlock() As D3DResult
        ''' <summary>頂点バッファに関する情報を取得する</summary>
        ''' <param name="pDesc">頂点バッファーの、 D3DVERTEXBUFFER_DESC 記述が保存されます</param>
        ''' <returns>D3D_OK</returns>
        <PreserveSig()> Function GetDesc(ByRef pDesc As D3DVERTEXBUFFER_DESC) As D3DResult
    End Interface

    ''' <summary>インデックスバッファ インターフェイス</summary>
    <ComImportAttribute()> _
    <ComVisibleAttribute(True)> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid(IID_IDirect3DIndexBuffer9)> _
    Public Interface IDirect3DIndexBuffer9
        ''' <summary>
        ''' Declared in the same order and with the same signatures as IDirect3DVertexBuffer9; only
        ''' the Guid differs.
        ''' </summary>
        <PreserveSig()> Function GetDevice(ByRef ppDevice As IDirect3DDevice9) As D3DResult
        ''' <summary>
        ''' Shares the vertex buffer's private-data signature.
        ''' </summary>
        <PreserveSig()> Function SetPrivateData(ByRef refguid As Guid, _
          ByVal pData As IntPtr, ByVal SizeOfData As Integer, _
          ByVal Flags As Integer) As D3DResult
        ''' <summary>
        ''' pSizeOfData goes by reference.
        ''' </summary>
        <PreserveSig()> Function GetPrivateData(ByRef refguid As Guid, _
          ByVal pData As IntPtr, ByRef pSizeOfData As Integer) As D3DResult
        ''' <summary>
        ''' Removes the data stored under refguid.
        ''' </summary>
        <PreserveSig()> Function FreePrivateData(ByRef refguid As Guid) As D3DResult
        ''' <summary>
        ''' As with the vertex buffer, the priority travels through the ByRef result.
        ''' </summary>
        <PreserveSig()> Function SetPriority(ByVal PriorityNew As Integer, _
          ByRef result As Integer) As D3DResult
        ''' <summary>
        ''' Priority read-back through the reference.
        ''' </summary>
        <PreserveSig()> Function GetPriority(ByRef result As Integer) As D3DResult
        ''' <summary>
        ''' Declared as returning a D3DResult.
        ''' </summary>
        <PreserveSig()> Function PreLoad() As D3DResult
        ''' <summary>
        ''' Underscore added for the same Object.GetType reason as in the other interfaces.
        ''' </summary>
        <PreserveSig()> Function GetType_(ByRef result As D3DRESOURCETYPE) As D3DResult
        ''' <summary>
        ''' Flags is a plain Integer, and on success the pointer to the locked region comes back in
        ''' ppbData. That pointer is usable only until Unlock is called.
        ''' </summary>
        <PreserveSig()> Function Lock(ByVal OffsetToLock As Integer, ByVal SizeToLock As Integer, _
          ByRef ppbData As IntPtr, ByVal Flags As Integer) As D3DResult
        ''' <summary>
        ''' Ends the lock taken by Lock, after which the pointer from ppbData must not be used.
        ''' </summary>
        <PreserveSig()> Function Unlock() As D3DResult
        ''' <summary>
        ''' Writes the buffer description into the caller's structure by reference.
        ''' </summary>
        <PreserveSig()> Function GetDesc(ByRef pDesc As D3DVERTEXBUFFER_DESC) As D3DResult
    End Interface

    ''' <summary>
    ''' Surface interface, returned by GetBackBuffer, GetSurfaceLevel, the render-target and
    ''' depth-stencil getters, and the surface create methods. Its members repeat the resource
    ''' methods first and then the surface-specific ones, in native vtable order.
    ''' </summary>
    <ComImportAttribute()> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid(IID_IDirect3DSurface9)> _
    <ComVisibleAttribute(True)> _
    Public Interface IDirect3DSurface9
        ''' <summary>
        ''' Returns the owning device through the reference.
        ''' </summary>
        <PreserveSig()> Function GetDevice(ByRef ppDevice As IDirect3DDevice9) _
          As D3DResult
        ''' <summary>
        ''' These three entries declare no parameters.
        ''' </summary>
        <PreserveSig()> Function SetPrivateData() As D3DResult
        <PreserveSig()> Function GetPrivateData() As D3DResult
        <PreserveSig()> Function FreePrivateData() As D3DResult
        ''' <summary>
        ''' Priority is exchanged as a direct Integer return, the same as on the base texture
        ''' interface.
        ''' </summary>
        <PreserveSig()> Function SetPriority(ByVal PriorityNew As Integer) As Integer
        <PreserveSig()> Function GetPriority() As Integer   'UINT
        ''' <summary>
        ''' Declared as a Sub, so it has no return value to check.
        ''' </summary>
        <PreserveSig()> Sub PreLoad()
        ''' <summary>
        ''' Named GetType2 to avoid hiding Object.GetType.
        ''' </summary>
        <PreserveSig()> Function GetType2() As D3DResult    'D3DRESOURCETYPE
        ''' <summary>サーフェイスを含むコンテナへのポインタを取得する</summary>
        ''' <returns>D3D_OK</returns>
        ''' <remarks>サーフェイスが単体で作成された場合は返却される</remarks>
        <PreserveSig()> Function GetContainer() As D3DResult
        ''' <summary>
        ''' Declared with no parameters, like LockRect and UnlockRect that follow it.
        ''' </summary>
        <PreserveSig()> Function GetDesc() As D3DResult
        ''' <summary>サーフェスをロックし、そのサーフェスのビット境界内のデータを直接的に参照する</summary>
        ''' <remarks>同一のサーフェスを同時に2回ロックすることはできない</remarks>
        <PreserveSig()> Function LockRect() As D3DResult
        ''' <summary>
        ''' Declared with no parameters; it sits between LockRect and GetDC.
        ''' </summary>
        <PreserveSig()> Function UnlockRect() As D3DResult
        ''' <summary>
        ''' On success, the device-context handle arrives in phdc as a raw IntPtr.
        ''' </summary>
        <PreserveSig()> Function GetDC(ByRef phdc As IntPtr) As D3DResult
        ''' <summary>
        ''' Takes back the handle obtained from GetDC, so the two calls are used as a pair on the
        ''' same surface.
        ''' </summary>
        <PreserveSig()> Function ReleaseDC(ByVal hdc As IntPtr) As D3DResult
    End Interface

    'System.Drawing.Bitmap をテクスチャー化する-----------------------------------
    ''' <summary>System.Drawing.Bitmapをテクスチャ化する</summary>
    ''' <param name="pDevice">作成対象のテクスチャを格納するデバイス</param>
    ''' <param name="src">使用するビットマップ</param>
    ''' <returns>テクスチャ オブジェクト</returns>
    Public Shared Function CreateTextureFromBitmap(ByVal pDevice As IDirect3DDevice9, ByVal src As Bitmap) As IDirect3DTexture9
        'テクスチャ化するBitmapの32bit化
        Dim isClone As Boolean = True
        ' Holds the bitmap whose pixels are actually read: either the caller's bitmap itself or a
        ' 32bppArgb copy of it.
        Dim b32 As Bitmap
        ' Format32bppArgb is stored in memory as 32-bit little-endian ARGB values, the same byte
        ' layout as D3DFORMAT.A8R8G8B8. That is why the rows can later be copied byte for byte
        ' without converting any channels.
        If src.PixelFormat = Imaging.PixelFormat.Format32bppArgb Then
            ' No copy is made, so the cleanup code must leave the caller's bitmap undisposed.
            isClone = False  '32bit画像
            ' The caller's bitmap is used directly, so LockBits below locks the caller's own
            ' object for the length of the copy.
            b32 = src
        Else
            ' The clone covers the whole image, so b32 has the same width and height as src, and
            ' the texture size worked out from src.Size fits both.
            b32 = src.Clone(New System.Drawing.Rectangle(0, 0, src.Width, src.Height), _
                        Imaging.PixelFormat.Format32bppArgb)
        End If

        'Bitmapのメモリーアクセス用意
        Dim d As Imaging.BitmapData = b32.LockBits( _
          New Rectangle(0, 0, b32.Width, b32.Height), _
          Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)

        'テクスチャの作成
        Dim texture As IDirect3DTexture9 = Nothing
        ' The texture is square with a power-of-two side at least as large as the image. For
        ' example, a 100x60 bitmap gives a 128x128 texture, and only its top-left 100x60 area
        ' receives pixels.
        Dim ts As Size = GetCreateTextureSize(src.Size)
        ' The texture is created with one mip level, dynamic usage and the default pool. If
        ' creation fails, texture keeps the Nothing it started with and is returned as Nothing.
        If pDevice.CreateTexture(ts.Width, ts.Height, 1, D3DUSAGE.DYNAMIC, _
            D3DFORMAT.A8R8G8B8, D3DPOOL.DEFAULT, texture, IntPtr.Zero) = D3DResult.OK Then
            'Textureのメモリーアクセス用意
            Dim tr As New D3DLOCKED_RECT()
            ' Locking level 0 with IntPtr.Zero covers the whole texture, and DISCARD requests a
            ' fresh buffer. If the lock fails, the created texture is still returned but none of
            ' the bitmap is copied into it.
            If texture.LockRect(0, tr, IntPtr.Zero, D3DLOCK.DISCARD) = D3DResult.OK Then
                'テクスチャ化
                If d.Stride = tr.Pitch Then
                    '1回転送
                    CopyMemory(tr.pBits, d.Scan0, Math.Min(d.Stride * d.Height, _
                      tr.Pitch * b32.Height))
                Else
                    '1ラインずつデータ転送
                    For y As Integer = 0 To b32.Height - 1
                        ' Each row starts at its own pitch or stride offset, and only the shorter
                        ' of the two row lengths is copied. For example, a 100-pixel-wide bitmap
                        ' has a stride of 400 bytes; with a 512-byte texture pitch, each of the 60
                        ' rows copies 400 bytes.
                        CopyMemory(New IntPtr(tr.pBits.ToInt64() + tr.Pitch * y), _
                          New IntPtr(d.Scan0.ToInt64() + d.Stride * y), _
                          Math.Min(d.Stride, tr.Pitch))
                    Next
                End If
                ' Releases the lock taken above, and it runs only when that lock succeeded.
                texture.UnlockRect(0)
            End If
        End If

        'メモリの解放
        b32.UnlockBits(d)
        ' UnlockBits runs on every path, including the one where texture creation fails, and it
        ' has to come before the clone is disposed. isClone is True only when b32 is the clone
        ' made above, so a caller's bitmap is never disposed here; a 32bppArgb source is only
        ' unlocked.
        If isClone Then
            ' Only the 32-bit clone made in this function is released here; the existing comment
            ' above explains why the caller's bitmap never is.
            b32.Dispose()
        End If
        ' Returns the filled texture, or the unfilled one if locking failed, or Nothing if
        ' creation failed; the caller then owns the COM reference.
        CreateTextureFromBitmap = texture
    End Function

    ''' <summary>サーフェイスの大きさに見合うテクスチャ サイズを返す</summary>
    ''' <param name="srcSize">基本となるサイズを渡す</param>
    ''' <returns>2のべき乗にして返します</returns>
    Public Shared Function GetCreateTextureSize(ByVal srcSize As Size) As Size
        ' The search starts at p = 1, so the smallest size returned is 2x2, even for a 1x1 or an
        ' empty source.
        Dim p As Integer = 1
        ' Width and height are checked against the same power, so the larger dimension decides the
        ' size. For 300x200, p runs 1, 2, …, 9 and stops at 512, because 256 is smaller than 300.
        While Not ((srcSize.Width <= Math.Pow(2, p)) And _
                    (srcSize.Height <= Math.Pow(2, p)))
            ' Moves to the next power of two until both dimensions fit.
            p = p + 1
        End While
        ' Both sides use the same power, so the result is always square, for example 512x512 for a
        ' 300x200 source.
        Return New Size(CInt(Math.Pow(2, p)), CInt(Math.Pow(2, p)))
    End Function


End Class
