Imports System.IO
Imports System.Linq
Imports Xunit

' Runs through ExMidi and the winmm stand-in, whose log (MIDIOUT_LOG) shows what reached the device.
Public Class ExMidiTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own log and MIDI file; GetTempFileName creates both, and Dispose
    ''' deletes them.
    ''' </summary>
    Private ReadOnly LogPath As String = Path.GetTempFileName()
    Private ReadOnly MidiPath As String = Path.GetTempFileName()

    Public Sub New()
        ' The variable is set before any ExMidi is made, so every device call in this test reaches
        ' this log. The tests read it by counting lines before and after a call.
        Environment.SetEnvironmentVariable("MIDIOUT_LOG", LogPath)
        File.WriteAllBytes(MidiPath, TwoTrackFile())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(LogPath)
        File.Delete(MidiPath)
    End Sub

    ' Format 1, 96 ticks a quarter note. Track 0: tempo 500000 at tick 0, channel 1 note 0-96,
    ' tempo 1000000 at tick 192. Track 1: channel 0 mono mode (controller 126) at tick 0, notes
    ' 96-192 and 192-288 in running status.
    ' At 60 fps ticks 96, 192 and 288 fall on frames 30, 60 and 120.
    Private Shared Function TwoTrackFile() As Byte()
        Dim trk0 As Byte() = {0, &HFF, &H51, 3, &H7, &HA1, &H20, 0, &H91, &H40, &H50, &H60, &H81, &H40, 0,
                              &H60, &HFF, &H51, 3, &HF, &H42, &H40, 0, &HFF, &H2F, 0}
        Dim trk1 As Byte() = {0, &HB0, &H7E, 1, &H60, &H90, &H3C, &H64, &H60, &H3C, 0, 0, &H3E, &H64, &H60, &H3E, 0, 0, &HFF, &H2F, 0}
        Dim ms As New MemoryStream
        ms.Write({&H4D, &H54, &H68, &H64, 0, 0, 0, 6, 0, 1, 0, 2, 0, 96}, 0, 14)
        For Each trk In {trk0, trk1}
            ' The chunk length goes out as four bytes, and only the last one comes from
            ' trk.Length, so each track here must stay under 256 bytes.
            ms.Write({&H4D, &H54, &H72, &H6B, 0, 0, 0, CByte(trk.Length)}, 0, 8)
            ms.Write(trk, 0, trk.Length)
        Next
        Return ms.ToArray()
    End Function

    Private Function LogLines() As String()
        Return File.ReadAllLines(LogPath)
    End Function

    Private Shared Function Frames(ByVal trk As ExMidi.ExMidi.MidiTrack) As ULong()
        Return trk.Time.Select(Function(t) t.abst).ToArray()
    End Function

    <Fact>
    Public Sub ReadExMidi_TurnsTicksIntoFramesAcrossTempoChange()
        Using mid As New ExMidi.ExMidi
            mid.ReadExMidi(MidiPath, 60)
            Assert.Equal(60S, mid.GetDeltaTime())
            ' GetOriginalDeltaTime keeps the file's division, while GetDeltaTime reports the fps
            ' that was passed in.
            Assert.Equal(96S, mid.GetOriginalDeltaTime())
            ' At 500000 us a quarter note, 96 ticks last 0.5 s, which is 30 frames at 60 fps, so
            ' tick 192 is frame 60. The tempo then doubles, so the last 96 ticks last 1 s and tick
            ' 288 lands on 60 + 60 = 120.
            Assert.Equal(120UL, mid.Length)
            Assert.Equal({0UL, 0UL, 30UL, 60UL}, Frames(mid.MidiData(0)))
            Assert.Equal({0UL, 30UL, 60UL, 60UL, 120UL}, Frames(mid.MidiData(1)))
            ' Running status: the note-off keeps the note-on status and reads its two data bytes.
            Dim off = mid.MidiData(1).Time(2)
            Assert.Equal({&H90, &H3C, 0}, {off.msg, off.data0, off.data1})

            ' Without an fps the file's own division is the frame rate.
            mid.ReadExMidi(MidiPath)
            ' With 96 as the rate, the first 192 ticks at 0.5 s per 96 give 96 frames. The last 96
            ' ticks at 1 s add 96 more, so Length is 192.
            Assert.Equal(96S, mid.GetDeltaTime())
            Assert.Equal(192UL, mid.Length)

            ' With the first tempo made a text event, no tempo precedes the notes: the default is
            ' 500000 us a quarter note.
            Dim noTempo = TwoTrackFile()
            ' The 14 header bytes and the 8-byte track header put offset 24 at trk0(2).
            noTempo(24) = &H1
            File.WriteAllBytes(MidiPath, noTempo)
            mid.ReadExMidi(MidiPath, 60)
            ' The frames match the first read because the default tempo equals the tempo that was
            ' replaced.
            Assert.Equal({0UL, 0UL, 30UL, 60UL}, Frames(mid.MidiData(0)))
        End Using
    End Sub

    <Fact>
    Public Sub PlayExMidi_SendsEachEventOnItsFrameWithScaledVelocity()
        Using mid As New ExMidi.ExMidi
            mid.ReadExMidi(MidiPath, 60)
            ' At Volume 50 the note-on velocities are halved: 0x50 becomes 0x28 and 0x64 becomes
            ' 0x32. The controller message and the zero-velocity note-offs go out unchanged.
            mid.Volume = 50
            Dim sent As New Dictionary(Of ULong, String)
            ' Frames are stepped one by one, and the log lines added during each call are kept
            ' under that frame. A frame with no event leaves no key.
            For t As ULong = 0 To 120
                Dim before = LogLines().Length
                Assert.False(mid.PlayExMidi(t))
                Dim msgs = LogLines().Skip(before).ToArray()
                If msgs.Length > 0 Then sent(t) = String.Join(" ", msgs)
            Next
            ' PlayExMidi returns False through frame 120, the Length, and True for the first frame
            ' past it.
            Assert.True(mid.PlayExMidi(121))

            ' The tempo change at frame 60 sends nothing to the device; only note and controller
            ' messages appear.
            Assert.Equal({0UL, 30UL, 60UL, 120UL}, sent.Keys.ToArray())
            ' A short message carries the status in its low byte, then the two data bytes, so
            ' 00284091 is 91 40 28. Within one frame, track 0's event goes out before track 1's.
            Assert.Equal("midiOutShortMsg 00284091 midiOutShortMsg 00017EB0", sent(0))
            Assert.Equal("midiOutShortMsg 00004081 midiOutShortMsg 00323C90", sent(30))
            Assert.Equal("midiOutShortMsg 00003C90 midiOutShortMsg 00323E90", sent(60))
            Assert.Equal("midiOutShortMsg 00003E90", sent(120))
        End Using
    End Sub

    <Fact>
    Public Sub StopExMidi_SendsAllSoundOffOnEveryChannel()
        Using mid As New ExMidi.ExMidi
            mid.ReadExMidi(MidiPath, 60)
            Dim before = LogLines().Length
            mid.StopExMidi()
            ' Controller 0x78 with value 0 is sent once per channel, status B0 through BF, in
            ' channel order.
            Dim expected = Enumerable.Range(0, 16).Select(Function(ch) "midiOutShortMsg 000078B" & ch.ToString("X")).ToArray()
            Assert.Equal(expected, LogLines().Skip(before).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub MidiVolume_AndDispose_PutTheDeviceBack()
        Dim mid As New ExMidi.ExMidi
        mid.SetMidiVolume()
        mid.ResetMidiVolume()
        ' A second reset has nothing saved and leaves the device alone.
        mid.ResetMidiVolume()
        mid.SetMidiVolume()
        Dim before = LogLines().Length
        mid.Dispose()
        Dim lines = LogLines()
        Dim start = Array.IndexOf(lines, "midiOutGetVolume 80008000")
        ' SetMidiVolume reads the volume and then sets it to full, and ResetMidiVolume writes back
        ' what was read. The second reset adds no line between the two pairs.
        Assert.Equal({"midiOutGetVolume 80008000", "midiOutSetVolume FFFFFFFF", "midiOutSetVolume 80008000",
                      "midiOutGetVolume 80008000", "midiOutSetVolume FFFFFFFF"}, lines.Skip(start).Take(before - start).ToArray())
        ' Dispose restores the saved volume, then resets the device and closes it, in that order.
        Assert.Equal({"midiOutSetVolume 80008000", "midiOutReset", "midiOutClose"}, lines.Skip(before).ToArray())
    End Sub

    <Fact>
    Public Sub WriteExMidi_IsReadBackOnTheSameFrames()
        Dim saved = Path.GetTempFileName()
        Try
            Using mid As New ExMidi.ExMidi
                mid.ReadExMidi(MidiPath, 60)
                Dim original = mid.MidiData.Select(Function(trk) trk.Time.Select(Function(t) {t.abst, t.msg, t.data0, t.data1}).ToArray()).ToArray()
                Dim length = mid.Length
                mid.WriteExMidi(saved)

                mid.ReadExMidi(saved, 60)
                ' The written file carries 60, the frame rate used for reading, as its division.
                ' The events still read back on the same frames.
                Assert.Equal(60S, mid.GetOriginalDeltaTime())
                Assert.Equal(length, mid.Length)
                Assert.Equal(original, mid.MidiData.Select(Function(trk) trk.Time.Select(Function(t) {t.abst, t.msg, t.data0, t.data1}).ToArray()).ToArray())
            End Using
        Finally
            File.Delete(saved)
        End Try
    End Sub
End Class
