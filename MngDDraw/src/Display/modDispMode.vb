Imports System.Runtime.InteropServices

''' <summary>
''' The user32 and gdi32 display-mode calls that DisplayChanger makes, with their structure and
''' results.
''' </summary>
Public Module modDispMode
    ''' <summary>
    ''' Native ANSI DEVMODE (156 bytes); the printer and display unions are laid out as the
    ''' display fields.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Structure DEVMODE
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmDeviceName As String
        Public dmSpecVersion As Short
        Public dmDriverVersion As Short
        Public dmSize As Short
        Public dmDriverExtra As Short
        Public dmFields As Integer
        Public dmPositionX As Integer
        Public dmPositionY As Integer
        Public dmDisplayOrientation As Integer
        Public dmDisplayFixedOutput As Integer
        Public dmColor As Short
        Public dmDuplex As Short
        Public dmYResolution As Short
        Public dmTTOption As Short
        Public dmCollate As Short
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmFormName As String
        Public dmLogPixels As Short
        Public dmBitsPerPel As Integer
        Public dmPelsWidth As Integer
        Public dmPelsHeight As Integer
        Public dmDisplayFlags As Integer
        Public dmDisplayFrequency As Integer
        Public dmICMMethod As Integer
        Public dmICMIntent As Integer
        Public dmMediaType As Integer
        Public dmDitherType As Integer
        Public dmReserved1 As Integer
        Public dmReserved2 As Integer
        Public dmPanningWidth As Integer
        Public dmPanningHeight As Integer
    End Structure

    ''' <summary>
    ''' ChangeDisplaySettings results (DISP_CHANGE).
    ''' </summary>
    Public Enum DISPResult
        SUCCESSFUL = 0
        FAILED = -1
        BADMODE = -2
    End Enum

    ''' <summary>
    ''' Mode iModeNum of the display, or the current mode for -1; 0 past the last mode.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="EnumDisplaySettingsA", CharSet:=CharSet.Ansi)> _
    Public Function EnumDisplaySettings(ByVal lpszDeviceName As String, ByVal iModeNum As Integer, ByRef lpDevMode As DEVMODE) As Integer
    End Function

    ''' <summary>
    ''' dwFlags 2 only tests the mode; 0 or 4 switches to it.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="ChangeDisplaySettingsA", CharSet:=CharSet.Ansi)> _
    Public Function ChangeDisplaySettings(ByRef lpDevMode As DEVMODE, ByVal dwFlags As Integer) As DISPResult
    End Function

    <DllImport("user32.dll", EntryPoint:="GetDC")> _
    Public Function GetDC(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="ReleaseDC")> _
    Public Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' nIndex 116 (VREFRESH) gives the refresh rate of the display.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="GetDeviceCaps")> _
    Public Function GetDeviceCaps(ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer
    End Function
End Module
