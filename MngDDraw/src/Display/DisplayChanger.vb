' Lists the display modes reported for the current display device, remembers the mode active at
' start, switches to a chosen mode and switches back on Dispose. The constructor runs
' GetDisplayMode once. That call fills ModeList and sets OldMode and _NowModeIndex by matching the
' screen's size, colour depth and refresh value. SearchDisplayMode or the by-size
' ChangeDisplayMode pick an index into that list, and ChangeDisplayMode(n) tests and then applies
' that mode, moving _NowModeIndex on success. RestoreDisplayMode compares OldMode with the mode at
' _NowModeIndex and reapplies OldMode only when they differ.
Imports MngDDraw.modDispMode

Namespace Display

Public Class DisplayChanger
    Implements IDisposable

#Region "内部変数"
    ''' <summary>
    ''' Mode found at start by GetDisplayMode; it stays an empty DEVMODE when no listed mode matched
    ''' the screen.
    ''' </summary>
    Private OldMode As DEVMODE
    Private ModeList As New List(Of DEVMODE)
    ''' <summary>
    ''' Index into ModeList of the mode taken as active, -1 when none; ChangeDisplayMode(n) moves
    ''' it, RestoreDisplayMode does not.
    ''' </summary>
    Private _NowModeIndex As Integer
#End Region


    ''' <summary>
    ''' サポートしているディスプレイモードのリスト
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Modes() As List(Of DEVMODE)
        Get
            ' Each read builds a new list, so callers cannot add, remove or reorder the stored
            ' modes, and each Modes(i) or Modes.Count in a loop makes another copy.
            Return New List(Of DEVMODE)(ModeList.ToArray)
        End Get
    End Property

    ''' <summary>
    ''' 現在のディスプレイモードを示す数値（開始時の値）
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>-1で、開始時のディスプレイモードがModesに無い事を示す</remarks>
    Public ReadOnly Property NowModeIndex() As Integer
        Get
            Return _NowModeIndex
        End Get
    End Property

    ''' <summary>
    ''' 現在のディスプレイモード
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>実行されたResizeModeによって変わる</remarks>
    Public ReadOnly Property NowMode() As DEVMODE
        Get
            ' With no known current mode, a default DEVMODE is returned instead of indexing with
            ' -1.
            If _NowModeIndex = -1 Then Return New DEVMODE
            Return Modes(_NowModeIndex)
        End Get
    End Property

    ''' <summary>
    ''' 指定されたディスプレイモードを検索します
    ''' </summary>
    ''' <param name="ModeIndex"></param>
    ''' <param name="w"></param>
    ''' <param name="h"></param>
    ''' <param name="b"></param>
    ''' <param name="r"></param>
    ''' <param name="no256"></param>
    ''' <returns>見つかった場合はTrue、見つからなかった場合はFalseを返します</returns>
    ''' <remarks></remarks>
    Public Function SearchDisplayMode(ByRef ModeIndex As Integer, ByVal w As Integer, ByVal h As Integer, _
                                      ByVal b As Integer, Optional ByVal r As Integer = 0, _
                                      Optional ByVal no256 As Boolean = False) As Boolean
        ' ModeIndex stays -1 only when neither pass finds a mode, so False with ModeIndex >= 0
        ' means a mode of the same aspect ratio, not the same size, was found.
        ModeIndex = -1
        For i As Integer = 0 To Modes.Count - 1
            ' First pass needs exact width and height; b = 0 and r = 0 accept any depth or rate,
            ' and no256 rejects modes of 8 bits per pixel or less. The first match in list order
            ' wins.
            If Modes(i).dmPelsWidth = w And Modes(i).dmPelsHeight = h _
                    And (b = 0 Or Modes(i).dmBitsPerPel = b) _
                    And (r = 0 Or Modes(i).dmDisplayFrequency = r) _
                    And (no256 = False Or Modes(i).dmBitsPerPel > 8) Then
                ModeIndex = i
                Return True
            End If
        Next
        For i As Integer = 0 To Modes.Count - 1
            ' Second pass compares aspect ratios by cross-multiplying, e.g. for 800x600 a 1024x768
            ' mode passes because 1024*600 = 800*768 = 614400; the depth, rate and no256 filters
            ' apply as before.
            If Modes(i).dmPelsWidth * h = w * Modes(i).dmPelsHeight _
                    And (b = 0 Or Modes(i).dmBitsPerPel = b) _
                    And (r = 0 Or Modes(i).dmDisplayFrequency = r) _
                    And (no256 = False Or Modes(i).dmBitsPerPel > 8) Then
                ModeIndex = i
                Return False
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' モード一覧を取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDisplayMode() As Integer
        ModeList.Clear()
        Dim NowPCMode As New DEVMODE
        Dim ModeCount As Integer = 0
        Dim nDC As IntPtr
        nDC = GetDC(IntPtr.Zero)
        ' The refresh value is read from the screen DC, which is released straight after because
        ' only this number is needed.
        Dim nDispFrq As Integer = GetDeviceCaps(nDC, 116)
        OldMode = New DEVMODE
        ' Both are reset before the scan, so a rescan never keeps a start mode from an earlier
        ' list.
        _NowModeIndex = -1

        ReleaseDC(IntPtr.Zero, nDC)
        'サポートしているVGAモードを取得する
        Do While EnumDisplaySettings(vbNullString, ModeCount, NowPCMode)
            Me.ModeList.Add(NowPCMode)
            If (NowPCMode.dmPelsWidth = My.Computer.Screen.Bounds.Width) And _
                                       (NowPCMode.dmPelsHeight = My.Computer.Screen.Bounds.Height) And _
                                       (NowPCMode.dmBitsPerPel = My.Computer.Screen.BitsPerPixel) And _
                                       (nDispFrq = 0 Or nDispFrq = 1 Or NowPCMode.dmDisplayFrequency = nDispFrq) Then
                Me.OldMode = NowPCMode
                _NowModeIndex = ModeCount
            End If
            ModeCount += 1
        Loop

        Return ModeCount

    End Function 'GetDisplayMode

    ''' <summary>
    ''' ディスプレイモードを変更します
    ''' </summary>
    ''' <param name="n"></param>
    ''' <remarks></remarks>
    Public Function ChangeDisplayMode(ByRef n As Integer) As DISPResult
        If n >= 0 And n < Modes.Count Then
            ' The mode is first tried with flag 2 and applied with flag 4 only if that try
            ' succeeds; a failed try gives FAILED, while a failed apply returns its own result.
            Dim Result As DISPResult
            'ディスプレイ設定をテストする
            If ChangeDisplaySettings(ModeList(n), 2) = DISPResult.SUCCESSFUL Then
                'ディスプレイ設定を実行する
                Result = ChangeDisplaySettings(ModeList(n), 4)
                If Result = DISPResult.SUCCESSFUL Then
                    ' _NowModeIndex moves only on success, so RestoreDisplayMode later sees a mode
                    ' that differs from OldMode and switches back.
                    _NowModeIndex = n
                    'ディスプレイモードの反映を待つ
                    Dim Mode As New DEVMODE
                    ' Polls with index -1 until EnumDisplaySettings returns non-zero, sleeping 1
                    ' ms per try, with no time limit.
                    While EnumDisplaySettings(vbNullString, -1, Mode) = 0
                        System.Threading.Thread.Sleep(1)
                    End While
                End If
                Return Result
            End If
            Return DISPResult.FAILED
        End If
        Return DISPResult.FAILED
    End Function

    ''' <summary>
    ''' ディスプレイモードを変更します
    ''' </summary>
    ''' <param name="w"></param>
    ''' <param name="h"></param>
    ''' <param name="b"></param>
    ''' <param name="r"></param>
    ''' <remarks></remarks>
    Public Function ChangeDisplayMode(ByRef w As Integer, ByRef h As Integer, ByRef b As Integer, Optional ByVal r As Integer = 0) As DISPResult
        ' Only an exact width, height and depth match is taken; unlike in SearchDisplayMode, b is
        ' no wildcard here, while r = 0 still accepts any rate.
        For i As Integer = 0 To Modes.Count - 1
            With Modes(i)
                If .dmPelsWidth = w And .dmPelsHeight = h And .dmBitsPerPel = b And (r = 0 Or .dmDisplayFrequency = r) Then
                    Return ChangeDisplayMode(i)
                End If
            End With
        Next
        ' BADMODE here means no listed mode matched, as distinct from FAILED, which comes from
        ' ChangeDisplayMode(n).
        Return DISPResult.BADMODE
    End Function 'ChangeDisplayMode

    ''' <summary>
    ''' 開始時のディスプレイモードに復元する
    ''' </summary>
    ''' <remarks></remarks>
    Public Function RestoreDisplayMode() As DISPResult
        ' If the mode at _NowModeIndex equals OldMode, nothing is changed, e.g. when
        ' ChangeDisplayMode never succeeded.
        If CheckNowSetting(Me.OldMode) Then
            Return DISPResult.SUCCESSFUL
        Else
            If ChangeDisplaySettings(OldMode, 2) = DISPResult.SUCCESSFUL Then
                ' Applied with flag 0 after a successful test; _NowModeIndex is left pointing at
                ' the mode that was set before.
                Return ChangeDisplaySettings(OldMode, 0)
            Else
                Return DISPResult.FAILED
            End If
        End If
    End Function 'RestoreDisplayMode

    Private Function CheckNowSetting(ByVal d As DEVMODE) As Boolean
        ' With no known current mode the two are treated as different, so RestoreDisplayMode
        ' always tries to apply OldMode.
        If _NowModeIndex = -1 Then Return False
        CheckNowSetting = (d.dmBitsPerPel = Modes(_NowModeIndex).dmBitsPerPel) And _
                           (d.dmPelsWidth = Modes(_NowModeIndex).dmPelsWidth) And _
                           (d.dmPelsHeight = Modes(_NowModeIndex).dmPelsHeight) And _
                           (d.dmDisplayFrequency = Modes(_NowModeIndex).dmDisplayFrequency)
    End Function 'CheckNowSetting

#Region "初期化・破棄イベント"

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Initialize_Renamed()
        GetDisplayMode()
    End Sub

    Private Sub Class_Terminate_Renamed()
        RestoreDisplayMode()
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには

    ' IDisposableの実装

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' The start mode is restored on the first Dispose only; later calls just set
            ' disposedValue again.
            Class_Terminate_Renamed()
        End If

        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Visual Basic は、この Dispose を正しく実装できるよう追加されました。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class

End Namespace
