' A Windows Forms front end that loads a file through the ExMidi class, saves it, and plays it
' frame by frame on the BackgroundWorker bwPlayMidi. The worker advances BWTime once per frame,
' paced by a Stopwatch against BWFps, and reports progress so the UI thread can update the label
' and TrackBar1. Frame rate, loop flag and loop bounds are shared fields: UI handlers write them
' and the worker reads them on each pass. The ExMidi instance is created on Load and disposed on
' closing, but only after the worker has stopped.
Imports ExMidi

Public Class Form1
    Private ExMid As ExMidi.ExMidi
    ''' <summary>
    ''' BWFps is the frame rate in frames per second that paces playback. BWTime is the current
    ''' frame index passed to PlayExMidi, shown in the label and moved by seeking.
    ''' </summary>
    Private BWFps As ULong = 60, BWTime As ULong
    Private BWLoopFlag As Boolean = False
    ''' <summary>
    ''' Loop start and end frames are copied from nudLoopS and nudLoopE. An end of zero disables the
    ''' jump back to the start in the worker.
    ''' </summary>
    Private m_midiLoopS As ULong = Nothing
    Private m_midiLoopE As ULong = Nothing
    Private PlaybackMove As Boolean = False
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Close()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The form waits, pumping messages, until the worker has exited, so that ExMid is not
        ' disposed while the worker still calls it.
        bwPlayMidi.CancelAsync()
        Do While bwPlayMidi.IsBusy
            System.Windows.Forms.Application.DoEvents()
        Loop
        ExMid.Dispose()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ExMid = New ExMidi.ExMidi
        ExMid.SetMidiVolume()
    End Sub

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Playback is cancelled and awaited before loading, so the worker does not read
            ' MidiData while ReadExMidi replaces it.
            If bwPlayMidi.IsBusy Then
                bwPlayMidi.CancelAsync()
            End If
            Do While bwPlayMidi.IsBusy
                System.Windows.Forms.Application.DoEvents()
            Loop
            TrackBar1.Maximum = 0
            Text = "ExMidi"
            ExMid.ReadExMidi(ofd.FileName, 60)
            If ExMid.MidiData IsNot Nothing AndAlso ExMid.MidiData.Length >= 0 Then
                TrackBar1.Maximum = ExMid.MidiData.Length - 1
            End If
            Text = "ExMidi - " & ofd.FileName
            'initial value
            TrackBar1.Maximum = 0
            ' Setting the spin box raises its ValueChanged handler when the value changes, which
            ' also updates BWFps and trkFps.
            NumericUpDown1.Value = ExMid.GetDeltaTime()
            ' The loop bounds are capped at the loaded length, and the current spin values are
            ' then copied so the loop fields match the controls.
            nudLoopS.Maximum = ExMid.Length
            nudLoopE.Maximum = ExMid.Length
            m_midiLoopS = (nudLoopS.Value)
            m_midiLoopE = (nudLoopE.Value)
        End If
    End Sub
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ExMid.WriteExMidi(sfd.FileName)
        End If
    End Sub

    Private Sub PlayToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlayToolStripMenuItem.Click, _
                                                                                                                ButtonPlay.Click
        ' Playback starts only when the worker is idle. It begins at frame zero after StopExMidi,
        ' and the bar's range becomes the frame count.
        If bwPlayMidi.IsBusy = False Then
            BWTime = 0
            TrackBar1.Maximum = ExMid.Length
            ExMid.StopExMidi()
            bwPlayMidi.RunWorkerAsync()
        End If
    End Sub

    Private Sub StopToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopToolStripMenuItem.Click, ButtonStop.Click
        If bwPlayMidi.IsBusy Then
            bwPlayMidi.CancelAsync()
        End If
        TrackBar1.Maximum = 0
    End Sub

    ''' <summary>
    ''' Each pass plays frame BWTime. A True result ends playback unless looping is on, in which
    ''' case BWTime returns to the loop start. After each frame the worker waits until 1/BWFps
    ''' seconds have passed since the last stopwatch restart, which is about 16.7 ms at 60 fps.
    ''' ResetExMidi runs on every exit, including after a caught exception.
    ''' </summary>
    Private Sub bwPlayMidi_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwPlayMidi.DoWork
        Dim sw As Stopwatch
        If ExMid.MidiData Is Nothing Then Return
        Try
            sw = New Stopwatch
            sw.Start()
            Do While True
                If ExMid.PlayExMidi(BWTime) = True Then
                    If BWLoopFlag = False Then Exit Do
                    BWTime = m_midiLoopS
                    bwPlayMidi.ReportProgress(0)
                    Do : System.Windows.Forms.Application.DoEvents() : Loop While sw.ElapsedTicks / Stopwatch.Frequency < (1 / (BWFps))
                    sw.Reset()
                    sw.Start()
                Else
                    ' The test is equality, so the jump happens only when BWTime lands exactly on
                    ' the end frame. With start 10 and end 50, frame 50 plays, BWTime is set to 10
                    ' and then incremented, so frame 11 plays next.
                    If (m_midiLoopE) > 0 AndAlso BWTime = m_midiLoopE Then
                        If chkLoopReset.Checked Then
                            ExMid.StopExMidi()
                        End If
                        BWTime = m_midiLoopS
                    End If

                    bwPlayMidi.ReportProgress(0)
                    Do While sw.ElapsedTicks / Stopwatch.Frequency < (1 / (BWFps)) : System.Windows.Forms.Application.DoEvents() : Loop
                    sw.Reset()
                    sw.Start()
                    BWTime += 1
                    ' Cancellation is checked only on this branch, after the frame wait.
                    If bwPlayMidi.CancellationPending Then Exit Do
                End If
            Loop
        Catch ex As Exception
        End Try
        ExMid.ResetExMidi()
    End Sub

    Private Sub bwPlayMidi_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bwPlayMidi.ProgressChanged
        Label1.Text = BWTime & "/" & ExMid.Length
        ' PlaybackMove marks the TrackBar change as coming from playback, so the handler below
        ' does not treat it as a seek.
        PlaybackMove = True
        ' A TrackBar rejects values above Maximum, and Maximum is zero when stopped or just after
        ' opening.
        If TrackBar1.Maximum >= BWTime Then
            TrackBar1.Value = BWTime
        End If
        PlaybackMove = False
    End Sub

    Private Sub TrackBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        ' Only user moves seek: BWTime jumps to the bar position and StopExMidi is called, while
        ' the worker continues from the new frame.
        If PlaybackMove = False Then
            BWTime = CULng(TrackBar1.Value)
            ExMid.StopExMidi()
        End If
    End Sub

    Private Sub NumericUpDown1_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NumericUpDown1.KeyUp
        BWFps = Convert.ToUInt64(NumericUpDown1.Value)
        trkFps.Value = CInt(BWFps)
    End Sub


    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        BWFps = Convert.ToUInt64(NumericUpDown1.Value)
        trkFps.Value = CInt(BWFps)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        NumericUpDown1.Value = 60
        BWFps = 60
    End Sub

    Private Sub chkLoop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLoop.CheckedChanged
        ' The worker reads this flag each time PlayExMidi reports the end.
        BWLoopFlag = chkLoop.Checked
    End Sub
    Public Sub New()
        Try
            ' Visual styles are set before InitializeComponent so the controls are created with
            ' them. Any failure here is ignored.
            Application.VisualStyleState = System.Windows.Forms.VisualStyles.VisualStyleState.ClientAndNonClientAreasEnabled
            Application.EnableVisualStyles()
        Catch ex As Exception

        End Try

        InitializeComponent()
    End Sub

    Private Sub TrackBar2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar2.ValueChanged
        ' Volume changes are skipped until Load has created ExMid.
        If ExMid Is Nothing = False Then
            ExMid.Volume = TrackBar2.Value
        End If
    End Sub

    Private Sub trkFps_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkFps.Scroll
        ' Setting the spin box also raises NumericUpDown1_ValueChanged.
        NumericUpDown1.Value = trkFps.Value
        BWFps = Convert.ToUInt64(NumericUpDown1.Value)
    End Sub

    Private Sub MaxToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' This also runs on KeyUp, so the loop start follows typing as well as spinning.
    ''' </summary>
    Private Sub nudLoopS_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudLoopS.ValueChanged, nudLoopS.KeyUp
        m_midiLoopS = nudLoopS.Value
    End Sub

    Private Sub nudLoopE_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudLoopE.ValueChanged, nudLoopE.KeyUp
        m_midiLoopE = nudLoopE.Value
    End Sub
End Class
