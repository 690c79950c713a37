''' <summary>
''' Declares winmm MIDI output functions for Platform Invoke and adds helpers that pack status and
''' data bytes into the single 32-bit message that midiOutShortMsg takes, with the status byte
''' lowest. ExMidi opens, resets, closes and sets the volume of its device through these
''' declarations. It sends channel messages either already packed or through the three-value
''' ShortMsg. MIDIHDR and MidiOutProc give the shapes of the header and callback that the
''' long-message and open functions take.
''' </summary>
Class MidiOut
    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="midiOutShortMsg", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function midiOutShortMsg(ByVal hmo As IntPtr, ByVal dwMsg As Integer) As Integer
    End Function
    Public Shared Function midiOutShortMsg(ByVal hmo As IntPtr, ByVal Msg0 As Byte, ByVal Msg1 As Byte, ByVal Msg2 As Byte, ByVal Msg3 As Byte) As Integer
        ' midiOutShortMsg takes one packed dword; Msg0 is its high byte and Msg3 the status byte.
        Return midiOutShortMsg(hmo, CInt(Msg0) << 24 Or CInt(Msg1) << 16 Or CInt(Msg2) << 8 Or Msg3)
    End Function
    ''' <summary>
    ''' The status goes in the low byte, then val1, then val2; StopExMidi's call with &amp;HB3,
    ''' &amp;H78 and 0 packs to &amp;H000078B3.
    ''' </summary>
    Public Shared Sub ShortMsg(ByVal hmo As IntPtr, ByVal msg As Integer, ByVal val1 As Integer, ByVal val2 As Integer)
        midiOutShortMsg(hmo, CInt(msg Or val1 << 8 Or val2 << 16))
    End Sub

    ''' <summary>
    ''' Each group of four bytes is sent as one message, with the group's first byte as the status
    ''' in the low byte.
    ''' </summary>
    Public Shared Sub ShortMsg(ByVal hmo As IntPtr, ByVal ParamArray msg() As Byte)
        ' Rounds the count up to a multiple of four and pads with zeros: 3 bytes become 4 and 5
        ' become 8. An empty array sends nothing.
        Dim cnt As Integer = ((msg.Length + 3) \ 4) * 4
        ReDim Preserve msg(cnt - 1)

        Dim byte0 As Byte
        Dim byte1 As Byte
        Dim byte2 As Byte
        Dim byte3 As Byte
        For i = 0 To msg.Length \ 4 - 1
            If i * &H4 < msg.Length Then
                byte0 = msg(i * 4)
            End If
            If i * &H4 + 1 < msg.Length Then
                byte1 = msg(i * 4 + 1)
            End If
            If i * &H4 + 2 < msg.Length Then
                byte2 = msg(i * 4 + 2)
            End If
            If i * &H4 + 3 < msg.Length Then
                byte3 = msg(i * 4 + 3)
            End If

            ' For bytes 90 3C 64, padded with 00, this sends &H00643C90.
            midiOutShortMsg(hmo, byte3, byte2, byte1, byte0)
        Next
    End Sub

    ''' <summary>
    ''' Number of output devices; ExMidi opens one only when this is above zero.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="midiOutGetNumDevs", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function midiOutGetNumDevs() As Integer
    End Function
    ''' <summary>
    ''' The library name without .dll resolves to the same winmm library. The handle comes back
    ''' through the ByRef argument, and ExMidi passes Nothing for the callback.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("winmm", EntryPoint:="midiOutOpen", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function midiOutOpen(ByRef lphMidiOut As IntPtr, ByVal uDeviceID As Integer, ByVal dwCallback As MidiOutProc, ByVal dwInstance As Integer, ByVal dwFlags As Integer) As Integer

    End Function
    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="midiOutReset", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function midiOutReset(ByVal hmo As IntPtr) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="midiOutClose", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function midiOutClose(ByVal hmo As IntPtr) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="midiOutPrepareHeader", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function midiOutPrepareHeader(ByVal hMidiOut As IntPtr, ByRef lpMidiOutHdr As MIDIHDR, ByVal uSize As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="midiOutUnprepareHeader", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function midiOutUnprepareHeader(ByVal hMidiOut As IntPtr, ByRef lpMidiOutHdr As MIDIHDR, ByVal uSize As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="midiOutLongMsg", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function midiOutLongMsg(ByVal hMidiOut As IntPtr, ByRef lpMidiOutHdr As MIDIHDR, ByVal uSize As Integer) As Integer
    End Function
    ''' <summary>
    ''' Callback shape for midiOutOpen when a function callback is requested.
    ''' </summary>
    Public Delegate Sub MidiOutProc(ByVal hmo As IntPtr, ByVal hwnd As UInt32, ByVal dwInstance As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer)
    ''' <summary>
    ''' Fields are laid out sequentially in declaration order, with dwReserved marshalled inline as
    ''' exactly 8 pointer-sized entries.
    ''' </summary>
    Public Structure MIDIHDR
        Public lpData As IntPtr
        Public dwBufferLength As Integer
        Public dwBytesRecorded As Integer
        Public dwUser As IntPtr
        Public dwFlags As Integer
        Public lpNext As IntPtr
        Public Reserved As IntPtr
        Public dwOffset As Integer
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=8)> Public dwReserved() As IntPtr
    End Structure


    ''' <summary>
    ''' The low word sets the left channel and the high word the right, so -1 (&amp;HFFFFFFFF) sets
    ''' both to full.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="midiOutSetVolume", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function midiOutSetVolume(ByVal hmo As IntPtr, ByVal dwVolume As Integer) As Integer
    End Function

    ''' <summary>
    ''' Writes the current volume, packed the same way, into dwVolume.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="midiOutGetVolume", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function midiOutGetVolume(ByVal hmo As IntPtr, ByRef dwVolume As Integer) As Integer
    End Function
End Class
