Imports MngDDraw
Imports MngDDraw.Display
Imports MngDDraw.modDispMode
Imports Xunit

' Through DisplayChanger and the display stand-in, which starts in 1024x768, 32 bits, 60 Hz: the
' mode My.Computer.Screen reports for the Xvfb display the tests run on.
Public Class DisplayChangerTests

    ''' <summary>
    ''' Reads the display's current mode by passing mode number -1 (ENUM_CURRENT_SETTINGS) to
    ''' EnumDisplaySettings, and fails the test if the call returns 0.
    ''' </summary>
    Private Shared Function StandInMode() As String
        Dim dm As New DEVMODE
        Assert.NotEqual(0, EnumDisplaySettings(Nothing, -1, dm))
        Return Describe(dm)
    End Function

    ''' <summary>
    ''' Formats a mode as width, height, depth and rate, e.g. "800x600x32@60", so that whole modes
    ''' compare as one string.
    ''' </summary>
    Private Shared Function Describe(ByVal dm As DEVMODE) As String
        Return String.Format("{0}x{1}x{2}@{3}", dm.dmPelsWidth, dm.dmPelsHeight, dm.dmBitsPerPel, dm.dmDisplayFrequency)
    End Function

    <Fact>
    Public Sub Start_ListsTheModesAndFindsTheCurrentOne()
        Using dc As New DisplayChanger
            ' Eleven modes are listed, starting at 640x480x8@60, and the current 1024x768x32@60
            ' sits at index 8.
            Assert.Equal(11, dc.Modes.Count)
            Assert.Equal("640x480x8@60", Describe(dc.Modes(0)))
            Assert.Equal(8, dc.NowModeIndex)
            Assert.Equal("1024x768x32@60", Describe(dc.NowMode))
        End Using
    End Sub

    <Fact>
    Public Sub SearchDisplayMode_ExactThenSameAspectThenNone()
        Using dc As New DisplayChanger
            Dim i As Integer
            ' An exact match needs width, height, depth and rate, so 75 Hz gives index 5 rather
            ' than the 60 Hz entry at index 4.
            Assert.True(dc.SearchDisplayMode(i, 800, 600, 32, 75))
            Assert.Equal(5, i)
            ' 0 takes any rate, and any depth.
            Assert.True(dc.SearchDisplayMode(i, 800, 600, 32))
            Assert.Equal(4, i)
            Assert.True(dc.SearchDisplayMode(i, 1024, 768, 0))
            Assert.Equal(6, i)
            ' no256 skips the 8-bit modes.
            Assert.True(dc.SearchDisplayMode(i, 1024, 768, 0, 0, True))
            Assert.Equal(7, i)
            ' Same aspect only: the index of the first 4:3 mode, but False.
            Assert.False(dc.SearchDisplayMode(i, 1600, 1200, 32))
            Assert.Equal(2, i)
            ' 1280x720 has no listed mode of its aspect, so i becomes -1.
            Assert.False(dc.SearchDisplayMode(i, 1280, 720, 32))
            Assert.Equal(-1, i)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeDisplayMode_SwitchesTheModeAndDisposeRestoresIt()
        Using dc As New DisplayChanger
            ' Mode changes work both by list index and by size and depth, and NowMode and
            ' NowModeIndex follow each switch.
            Assert.Equal(DISPResult.SUCCESSFUL, dc.ChangeDisplayMode(4))
            Assert.Equal("800x600x32@60", StandInMode())
            Assert.Equal("800x600x32@60", Describe(dc.NowMode))

            Assert.Equal(DISPResult.SUCCESSFUL, dc.ChangeDisplayMode(640, 480, 16))
            Assert.Equal("640x480x16@60", StandInMode())
            Assert.Equal(1, dc.NowModeIndex)

            ' An unlisted size gives BADMODE, and indices outside 0 to 10 give FAILED; neither
            ' alters the current mode.
            Assert.Equal(DISPResult.BADMODE, dc.ChangeDisplayMode(1234, 567, 32))
            Assert.Equal(DISPResult.FAILED, dc.ChangeDisplayMode(11))
            Assert.Equal(DISPResult.FAILED, dc.ChangeDisplayMode(-1))
            Assert.Equal("640x480x16@60", StandInMode())
        End Using
        ' Disposing the changer at End Using puts back the mode that was current when it was
        ' created.
        Assert.Equal("1024x768x32@60", StandInMode())
    End Sub
End Class
