''' <summary>
''' Loads a Standard MIDI File into per-track event arrays, converts event times from ticks to
''' frames at a chosen rate, plays the events through a winmm MIDI output device, and can write them
''' back out. The device is opened in the constructor. ReadExMidi makes two passes over the tracks:
''' the first gathers the tempo changes from all tracks, and the second rebuilds each track with
''' frame times and sets Length to the latest frame. PlayExMidi is then called with a frame number;
''' each track's NowIndex holds the next event to send, and a return to 0 or a larger jump
''' repositions it. StopExMidi and ResetExMidi silence the device and rewind the tracks, and Dispose
''' restores any volume changed by SetMidiVolume before closing the handle.
''' </summary>
Public Class ExMidi
    Implements IDisposable

    ''' <summary>
    ''' One track's events in playback order, plus the cursor that PlayExMidi advances; NowIndex is
    ''' the index of the next event to send.
    ''' </summary>
    Public Structure MidiTrack
        Public Time As MidiTime()
        Public NowIndex As Integer
        ''' <summary>
        ''' True when there is no event array or the cursor has passed the last event; PlayExMidi
        ''' checks this before each Time(NowIndex) read so the index stays in range.
        ''' </summary>
        Public Function isEnd() As Boolean
            If Time Is Nothing OrElse NowIndex > (Time.Length - 1) Then Return True
            Return False
        End Function
    End Structure
    ''' <summary>
    ''' One event. After ReadExMidi, abst is in frames, not ticks, and msg is the status byte,
    ''' filled in from the previous status for running-status events. data0 is the meta type or
    ''' first data byte, data1 the second data byte, data2 the top byte of the packed message (left
    ''' 0 by ReadExMidi), and meta the payload of meta and system-exclusive events.
    ''' </summary>
    Public Structure MidiTime
        Public abst As ULong
        Public msg As Byte
        Public data0 As Byte
        Public data1 As Byte
        Public data2 As Byte
        Public meta() As Byte
    End Structure
    ''' <summary>
    ''' One entry per track named in the file header, re-created by each successful load.
    ''' </summary>
    Private _MidiData() As MidiTrack
    Public ReadOnly Property MidiData() As MidiTrack()
        Get
            Return _MidiData
        End Get
    End Property
    ''' <summary>
    ''' Output handle from midiOutOpen; it stays IntPtr.Zero when no device exists, and PlayExMidi
    ''' then does nothing.
    ''' </summary>
    Private hMidi As IntPtr
    Public ReadOnly Property hMo As IntPtr
        Get
            Return hMidi
        End Get
    End Property
    ''' <summary>
    ''' The file's ticks per quarter note, taken from the header division; it is set to 120 when the
    ''' division has its top bit set (SMPTE timing).
    ''' </summary>
    Private dtime As Short = 120

    ''' <summary>
    ''' Frames per second that event times were converted to; WriteExMidi also writes it as the
    ''' division.
    ''' </summary>
    Private dtimeFix As Short = 120

    Public Sub New()
        Volume = 100

        saveVolume = 0

        ' Device -1 is the MIDI mapper, and no callback is registered.
        If (MidiOut.midiOutGetNumDevs() > 0) Then
            MidiOut.midiOutOpen(hMidi, -1, Nothing, 0, 0)
        End If
    End Sub

    Public Function GetDeltaTime() As Short
        Return dtimeFix
    End Function
    Public Function GetOriginalDeltaTime() As Short
        Return dtime
    End Function

    ''' <summary>
    ''' Tracks are replaced only when the file starts with the header chunk tag. Event times become
    ''' frames at stdFps per second, or at the file's division per second when stdFps is 0.
    ''' </summary>
    Public Sub ReadExMidi(ByVal FileName As String, Optional ByVal stdFps As Integer = 0)
        ResetExMidi()

        Dim st As New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Dim sr As New IO.BinaryReader(st)
        Dim pos As Integer
        Dim ret As Integer = sr.ReadInt32
        Dim len As Integer
        Dim leng As Integer
        Dim leng2 As Integer

        ' The SMF header tag is read as a little-endian Int32, so big-endian fields after it are
        ' byte-swapped by hand. Any other leading word skips parsing and leaves the tracks and
        ' Length from the previous load.
        If ret = &H6468544D Then
            len = sr.ReadInt32
            ' The header length is swapped but not used: exactly three 16-bit fields follow
            ' (format, track count and division), and the format is read and dropped.
            len = (len And &HFF) << 24 And &HFF000000 Or (len And &HFF00) << 8 And &HFF0000 Or (len And &HFF0000) >> 8 And &HFF00 Or (len And &HFF000000) >> 24 And &HFF
            ret = sr.ReadInt16

            ret = sr.ReadInt16
            ' The track count sizes _MidiData; a count of 0 gives an empty array, and every later
            ' loop then does nothing.
            ReDim _MidiData(((ret And &HFF00) >> 8 Or (ret And &HFF) << 8) - 1)
            ret = sr.ReadInt16
            dtime = CShort((ret And &HFF00) >> 8 Or (ret And &HFF) << 8)
            If dtime < 0 Then dtime = 120
            If stdFps = 0 Then stdFps = dtime
            dtimeFix = CShort(stdFps)

            ' Parallel lists holding the absolute tick and the microseconds per quarter note of
            ' every positive tempo event in any track, in the order they are met.
            Dim tempoTime As New List(Of ULong)
            Dim tempoList As New List(Of Integer)

            ' Start of the first track, so the second pass can rewind to it.
            pos = CInt(st.Position)
            For i = 0 To _MidiData.Length - 1
                If st.Position >= st.Length Then Exit For
                ret = sr.ReadInt32
                ' Whole 4-byte words are skipped until the track chunk tag turns up.
                Do While ret <> &H6B72544D
                    ret = sr.ReadInt32
                Loop

                len = sr.ReadInt32
                len = (len And &HFF) << 24 And &HFF000000 Or (len And &HFF00) << 8 And &HFF0000 Or (len And &HFF0000) >> 8 And &HFF00 Or (len And &HFF000000) >> 24 And &HFF
                Dim priMsg As Byte = 0
                Dim tpos As Integer = CInt(st.Position)
                Dim absTick As Integer = 0
                ' First pass: events are decoded only to find tempo changes. Nothing is stored,
                ' and absTick turns each delta into an absolute tick.
                Do While st.Position < tpos + len
                    Dim mt2 As New MidiTime
                    FDecode(sr, mt2.abst)
                    mt2.abst += absTick
                    absTick = CInt(mt2.abst)
                    mt2.msg = sr.ReadByte
                    Select Case mt2.msg
                        Case &HFF
                            mt2.data0 = sr.ReadByte
                            Select Case mt2.data0
                                Case &H51
                                    FDecode(sr, leng)
                                    mt2.meta = sr.ReadBytes(leng)
                                    If mt2.meta.Length >= 3 Then
                                        ' The payload is a 24-bit big-endian
                                        ' microseconds-per-quarter value; for example, 0F 42 40
                                        ' gives 1,000,000.
                                        Dim tempo As Integer = CInt(mt2.meta(0)) << 16 Or CInt(mt2.meta(1)) << 8 Or mt2.meta(2)
                                        If tempo > 0 Then
                                            tempoTime.Add(mt2.abst)
                                            tempoList.Add(tempo)
                                        End If
                                    End If
                                Case Else
                                    FDecode(sr, leng)
                                    mt2.meta = sr.ReadBytes(leng)
                            End Select
                            ' End-of-track ends the event loop even if the chunk length counts
                            ' more bytes; the next iteration then searches for the next track tag.
                            If mt2.data0 = &H2F Then Exit Do
                        Case &HF0
                            FDecode(sr, leng)
                            mt2.meta = sr.ReadBytes(leng)
                        Case &HF7
                            FDecode(sr, leng)
                            mt2.meta = sr.ReadBytes(leng)
                        Case Else
                            Dim uppMsg = mt2.msg And &HF0
                            ' Running status: a byte without its top bit is the first data byte of
                            ' a message that reuses the last status byte, so 90 3C 64 3E 00 is
                            ' read as two note-ons.
                            If (mt2.msg And &H80) = &H0 Then
                                uppMsg = priMsg And &HF0
                                mt2.data0 = mt2.msg
                                mt2.msg = priMsg
                            Else
                                uppMsg = mt2.msg And &HF0
                                mt2.data0 = sr.ReadByte
                                priMsg = mt2.msg
                            End If

                            ' Program change and channel pressure carry one data byte; every other
                            ' channel message carries two.
                            If (uppMsg <> &HC0 And uppMsg <> &HD0) Then
                                mt2.data1 = sr.ReadByte

                                If uppMsg = &HB0 And mt2.data0 = 126 Then
                                    Continue Do
                                End If

                                If uppMsg = &HE0 Then
                                    mt2.data2 = mt2.data0
                                    mt2.data0 = mt2.data1
                                    mt2.data1 = mt2.data2
                                    mt2.data2 = 0
                                End If
                            End If

                    End Select
                Loop
            Next

            ' Second pass: every track is re-read and its events are stored with frame times,
            ' using the tempo changes from all tracks.
            Dim maxlen As ULong = 0

            st.Position = pos
            For i = 0 To _MidiData.Length - 1
                If st.Position >= st.Length Then Exit For
                ret = sr.ReadInt32
                Do While ret <> &H6B72544D
                    ret = sr.ReadInt32
                Loop

                Dim repList2 As New List(Of MidiTime)
                leng2 = sr.ReadInt32
                leng2 = (leng2 And &HFF) << 24 And &HFF000000 Or (leng2 And &HFF00) << 8 And &HFF0000 Or (leng2 And &HFF0000) >> 8 And &HFF00 Or (leng2 And &HFF000000) >> 24 And &HFF
                Dim priMsg As Byte = 0
                Dim maxTime As ULong = 0
                Dim tpos As Integer = CInt(st.Position)
                ' tempoTick is the absolute tick of the last tempo change applied and tempoFrame
                ' the frames elapsed up to it. tempoOff counts ticks from that change to the
                ' current event, lastChange holds its tick so each change is applied once, and bpm
                ' is quarter notes per second, starting at 2 for the default 500,000 us tempo.
                Dim tempoFrame As Integer = 0
                Dim tempoTick As Integer = 0
                Dim lastChange As Integer = -1
                Dim tempoOff As Integer = 0
                Dim toChange As Integer
                Dim bpm As Double = 2.0
                Do While st.Position < tpos + leng2
                    Dim mt As New MidiTime
                    FDecode(sr, mt.abst)
                    Dim changeTick As ULong = 0
                    ' For each change between the previous event and this one, the span before it
                    ' is closed at the old bpm: tempoTick moves to the change and its frames are
                    ' added. tempoOff becomes minus the ticks from the previous event to the
                    ' change, so adding the delta leaves the ticks past the change.
                    For ij = 0 To tempoTime.Count - 1
                        If tempoTime(ij) <= tempoTick + tempoOff + mt.abst AndAlso lastChange < tempoTime(ij) Then
                            If changeTick <= tempoTime(ij) Then
                                changeTick = tempoTime(ij)
                                lastChange = CInt(changeTick)
                                toChange = CInt(changeTick - (tempoTick + tempoOff))
                                tempoTick += (tempoOff + toChange)
                                ' Frames = ticks × fps / (division × quarters per second). For
                                ' example, with division 480, fps 60 and bpm 2, 480 ticks give 30
                                ' frames.
                                tempoFrame += Math.Floor((tempoOff + toChange) * (stdFps / (dtime * bpm)))
                                tempoOff = -toChange
                                bpm = 1000000.0 / tempoList(ij)
                            End If
                        End If
                    Next
                    tempoOff += mt.abst
                    ' Continuing that example with a change to 1,000,000 us at tick 480, an event
                    ' at tick 960 gets 30 + floor(480 × 60 / 480) = 90 frames.
                    mt.abst = CType(tempoFrame + Math.Floor(tempoOff * (stdFps / (dtime * bpm))), ULong)

                    mt.msg = sr.ReadByte
                    Select Case mt.msg
                        Case &HFF
                            mt.data0 = sr.ReadByte
                            FDecode(sr, leng)
                            mt.meta = sr.ReadBytes(leng)
                            ' End-of-track is not stored, so the last stored event is the track's
                            ' last real one.
                            If mt.data0 = &H2F Then Exit Do
                        Case &HF0
                            FDecode(sr, leng)
                            mt.meta = sr.ReadBytes(leng)
                        Case &HF7
                            FDecode(sr, leng)
                            mt.meta = sr.ReadBytes(leng)
                        ' Same running-status decoding as the first pass, but here control 126 is
                        ' kept and pitch-bend bytes stay in file order.
                        Case Else
                            Dim uppMsg = mt.msg And &HF0
                            If (mt.msg And &H80) = &H0 Then
                                uppMsg = priMsg And &HF0
                                mt.data0 = mt.msg
                                mt.msg = priMsg
                            Else
                                uppMsg = mt.msg And &HF0
                                mt.data0 = sr.ReadByte
                                priMsg = mt.msg
                            End If

                            If (uppMsg <> &HC0 And uppMsg <> &HD0) Then
                                mt.data1 = sr.ReadByte
                            End If
                    End Select

                    repList2.Add(mt)
                Loop
                ' Length becomes the largest last-event frame over all tracks.
                If repList2.Count > 0 Then maxTime = repList2(repList2.Count - 1).abst
                _MidiData(i).Time = repList2.ToArray
                maxlen = Math.Max(maxTime, maxlen)
            Next

            _Length = maxlen
        End If

        sr.Close()
        st.Close()
    End Sub

    ''' <summary>
    ''' Reads a MIDI variable-length quantity: 7 bits per byte, most significant first, with the top
    ''' bit set on every byte but the last, so 81 00 gives 128. It returns the byte count, or 0 with
    ''' ret left partial once a fifth byte has been read; callers ignore the return.
    ''' </summary>
    Private Function FDecode(ByVal stream As IO.BinaryReader, ByRef ret As Integer) As Byte
        ret = 0
        Dim bret As Integer = 0
        Do While True
            Dim b As Byte = stream.ReadByte
            If bret >= 4 Then
                Return 0
            End If
            ret += (b And &H7F)
            If (b And &H80) <> &H80 Then
                Exit Do
            Else
                ret = ret << 7
                bret += 1
            End If
        Loop
        Return CByte(bret + 1)
    End Function
    ''' <summary>
    ''' Writes a format-1 file from the loaded tracks. Times must not fall within a track, because
    ''' the ULong difference below throws on a negative step.
    ''' </summary>
    Public Sub WriteExMidi(ByVal FileName As String)
        If _MidiData Is Nothing Then Exit Sub

        ' A Standard MIDI File of two ticks a frame: the division is the fps and every tempo is the
        ' default 500,000 us per quarter note, so ReadExMidi at the same fps gives back the same frames.
        Dim st As New IO.FileStream(FileName, IO.FileMode.Create, IO.FileAccess.Write)
        Dim sw As New IO.BinaryWriter(st)
        ' Header chunk: tag, length 6 and format 1, followed by the big-endian track count and
        ' division.
        sw.Write(New Byte() {&H4D, &H54, &H68, &H64, 0, 0, 0, 6, 0, 1})
        sw.Write(New Byte() {CByte(_MidiData.Length >> 8), CByte(_MidiData.Length And &HFF), CByte(dtimeFix >> 8), CByte(dtimeFix And &HFF)})

        For i = 0 To _MidiData.Length - 1
            Dim trk As New IO.MemoryStream
            Dim lastTime As ULong = 0
            If _MidiData(i).Time IsNot Nothing Then
                For Each mt As MidiTime In _MidiData(i).Time
                    ' Ticks are twice the frame step.
                    FEncode(trk, 2UL * (mt.abst - lastTime))
                    lastTime = mt.abst
                    trk.WriteByte(mt.msg)
                    Select Case mt.msg
                        Case &HFF
                            trk.WriteByte(mt.data0)
                            If mt.data0 = &H51 Then
                                FEncode(trk, 3)
                                trk.Write(New Byte() {&H7, &HA1, &H20}, 0, 3)
                            Else
                                FEncode(trk, mt.meta.Length)
                                trk.Write(mt.meta, 0, mt.meta.Length)
                            End If
                        Case &HF0, &HF7
                            FEncode(trk, mt.meta.Length)
                            trk.Write(mt.meta, 0, mt.meta.Length)
                        Case Else
                            ' Each channel message is written with its status byte, so the output
                            ' uses no running status.
                            Dim uppMsg = mt.msg And &HF0
                            trk.WriteByte(mt.data0)
                            If (uppMsg <> &HC0 And uppMsg <> &HD0) Then
                                trk.WriteByte(mt.data1)
                            End If
                    End Select
                Next
            End If
            ' End-of-track is always appended, since ReadExMidi never stores one.
            trk.Write(New Byte() {0, &HFF, &H2F, 0}, 0, 4)

            ' Each track is built in memory first so its big-endian length can be written ahead of
            ' it.
            Dim len As Integer = CInt(trk.Length)
            sw.Write(New Byte() {&H4D, &H54, &H72, &H6B, CByte(len >> 24 And &HFF), CByte(len >> 16 And &HFF), CByte(len >> 8 And &HFF), CByte(len And &HFF)})
            sw.Write(trk.ToArray)
        Next

        sw.Close()
        st.Close()
    End Sub

    ''' <summary>
    ''' Encodes a variable-length quantity by prepending each higher 7-bit group with its top bit
    ''' set; 200 becomes 81 48, and 0 becomes a single 00.
    ''' </summary>
    Private Sub FEncode(ByVal stream As IO.Stream, ByVal value As ULong)
        Dim buf As New List(Of Byte)
        buf.Add(CByte(value And &H7F))
        value >>= 7
        Do While value > 0
            buf.Insert(0, CByte(value And &H7F Or &H80))
            value >>= 7
        Loop
        stream.Write(buf.ToArray, 0, buf.Count)
    End Sub

    ''' <summary>
    ''' Rewinds and silences any loaded tracks, then resets the device; ReadExMidi calls it before
    ''' loading.
    ''' </summary>
    Public Sub ResetExMidi()
        StopExMidi()

        MidiOut.midiOutReset(hMidi)
    End Sub

    Public Sub midiOutReset()
        MidiOut.midiOutReset(hMidi)

    End Sub

    ''' <summary>
    ''' Percentage applied to the second data byte of note-off, note-on and key-pressure messages in
    ''' PlayExMidi; at 100 they are sent unchanged.
    ''' </summary>
    Private _Volume As Integer
    Public Property Volume() As Integer
        Get
            Return _Volume
        End Get
        Set(ByVal Value As Integer)
            _Volume = Value
        End Set
    End Property

    Private _Length As ULong
    Public ReadOnly Property Length() As ULong
        Get
            Return _Length
        End Get
    End Property

    ''' <summary>
    ''' Frame passed on the previous PlayExMidi call, used to detect jumps.
    ''' </summary>
    Dim lastTimer As ULong

    ''' <summary>
    ''' Events fire only when time equals their frame, so stepping time by one per call reaches each
    ''' event. Returns True when there is no device or data, or when no track has events left within
    ''' Length.
    ''' </summary>
    Public Function PlayExMidi(ByVal time As ULong) As Boolean
        If hMidi = IntPtr.Zero Then Return True
        If _MidiData Is Nothing Then Return True

        Dim re As Boolean = True

        ' Time 0 restarts every track from its first event.
        If time = 0 Then
            lastTimer = 0
            For i = 0 To _MidiData.Length - 1
                _MidiData(i).NowIndex = 0
            Next
        End If


        For i = 0 To _MidiData.Length - 1
            ' A step of more than one frame moves each cursor to the first event after time;
            ' events at or before time are not sent, and a track with no later event keeps its
            ' cursor. CDec keeps the difference from going negative as a ULong.
            If _MidiData(i).Time IsNot Nothing AndAlso Math.Abs(CDec(lastTimer) - time) > 1 Then
                For j = 0 To _MidiData(i).Time.Length - 1
                    If time < _MidiData(i).Time(j).abst Then
                        _MidiData(i).NowIndex = j
                        Exit For
                    End If
                Next

            End If

            ' re stays True only if every track has ended or time is past Length.
            If _MidiData(i).isEnd() = False And time <= Me.Length Then
                re = False
                If time = _MidiData(i).Time(_MidiData(i).NowIndex).abst Then
                    Do While time = _MidiData(i).Time(_MidiData(i).NowIndex).abst AndAlso _MidiData(i).isEnd() = False
                        Dim tm As MidiTime = _MidiData(i).Time(_MidiData(i).NowIndex)

                        Select Case tm.msg
                            Case &HFF
                                Select Case tm.data0
                                    Case &H2F
                                        Exit Do
                                End Select
                            Case &HF0
                            Case &HF7
                            Case Else
                                Select Case (tm.msg And &HF0)
                                    Case &H80, &H90, &HA0
                                        ' Packs status, data0, data1 and data2 from low byte to
                                        ' high; data1 is scaled by Volume, so velocity 100 at
                                        ' Volume 50 sends 50.
                                        MidiOut.midiOutShortMsg(hMidi, CInt(CInt(tm.data2) << 24 Or (tm.data1 * (Me.Volume / 100)) << 16 Or CInt(tm.data0) << 8 Or tm.msg))
                                    Case Else
                                        MidiOut.midiOutShortMsg(hMidi, CInt(tm.data2) << 24 Or CInt(tm.data1) << 16 Or CInt(tm.data0) << 8 Or tm.msg)
                                End Select
                        End Select
                        _MidiData(i).NowIndex += 1
                        If _MidiData(i).isEnd() Then Exit Do
                    Loop
                ElseIf time > _MidiData(i).Time(_MidiData(i).NowIndex).abst Then
                    For j = _MidiData(i).NowIndex To _MidiData(i).Time.Length - 1
                        If time < _MidiData(i).Time(j).abst Then
                            _MidiData(i).NowIndex = j
                            Exit For
                        End If
                    Next
                End If
            End If
        Next

        lastTimer = time
        Return re
    End Function

    ''' <summary>
    ''' Does nothing before a load; otherwise it rewinds every track and sends controller 120 (All
    ''' Sound Off) on all 16 channels.
    ''' </summary>
    Public Sub StopExMidi()
        If _MidiData Is Nothing Then Exit Sub
        For i = 0 To _MidiData.Length - 1
            _MidiData(i).NowIndex = 0
        Next

        For i = 0 To 15
            MidiOut.ShortMsg(hMidi, &HB0 Or i, &H78, 0)
        Next

    End Sub

    ''' <summary>
    ''' Device volume saved by SetMidiVolume; 0 means nothing is saved.
    ''' </summary>
    Dim saveVolume As Integer = 0
    ''' <summary>
    ''' Saves the device volume on the first call only, then sets both channels to full;
    ''' ResetMidiVolume puts the saved value back.
    ''' </summary>
    Public Sub SetMidiVolume()
        If saveVolume = 0 Then MidiOut.midiOutGetVolume(hMidi, saveVolume)
        MidiOut.midiOutSetVolume(hMidi, &HFFFFFFFF)

    End Sub

    Public Sub ResetMidiVolume()
        ' Clearing the saved value lets the next SetMidiVolume save afresh.
        If saveVolume = 0 Then Exit Sub
        MidiOut.midiOutSetVolume(hMidi, saveVolume)
        saveVolume = 0

    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean
    ''' <summary>
    ''' Acts only on the first call: restores the device volume, then resets and closes the handle
    ''' if one is open.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Me.ResetMidiVolume()

            If (hMidi <> IntPtr.Zero) Then
                MidiOut.midiOutReset(hMidi)
                MidiOut.midiOutClose(hMidi)
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
