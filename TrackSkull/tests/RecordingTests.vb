''' <summary>
''' Record, replay and export.
''' </summary>
Public Class RecordingTests
    ''' <summary>
    ''' Records for about seconds with joystick axis 1 at axis, as the Record and Stop buttons do.
    ''' </summary>
    Private Sub Record(ByVal form As frmMain, ByVal seconds As Double, ByVal axis As Double)
        dblAxis(0) = axis
        Click(form, "picStart_Click")
        ' The stop timer fires half a second after the requested time. It runs on the form's
        ' message loop, which WaitFor keeps pumping, and the wait allows five seconds beyond the
        ' recording time.
        Dim stopper As New Timer With {.Interval = 500 + seconds * 1000}
        AddHandler stopper.Tick, Sub()
                                     stopper.Stop()
                                     Click(form, "picStop_Click")
                                 End Sub
        stopper.Start()
        ' bolRecord turning false means Stop has ended the recording.
        WaitFor(Function() Not bolRecord, seconds + 5)
    End Sub

    <Fact>
    Public Sub WithAudioLoadedRecordTakesThirtyReadingsASecondAndReplayPlaysThemBack()
        Dim form = StartMain()
        Dim song = Path.Combine(Work, "song.wav")
        ' 44 zero bytes give the player a file to load, with no sound in it.
        File.WriteAllBytes(song, New Byte(43) {})
        form.LoadAudioFile.FileName = song
        Using New Dialogs()
            Click(form, "picBrowse_Click")
        End Using
        Assert.Equal(song, form.wmPlayer.URL)
        Assert.True(audioLoaded)
        Record(form, 2, 0.5)
        ' The range 50 to 70 brackets 60, which is two seconds at thirty readings a second.
        Assert.InRange(intReadingsTotal, 50, 70)
        ' Column 3 of each reading holds joystick axis 1, so the last reading is 0.5.
        Assert.Equal(0.5, dblReadings(intReadingsTotal - 1, 3))
        Assert.True(form.picStart.Enabled)
        Assert.False(form.picStop.Enabled)

        dblAxis(0) = 0
        Click(form, "picReplay_Click")
        ' Replay restores axis 1 from the readings, and the cube turns -40 times that value, which
        ' is -20.
        Assert.Equal(0.5, dblAxis(0))
        Assert.Equal(-20, mainCube.RotateY, 6)
        form.Close()
    End Sub

    <Fact>
    Public Sub APositiveTimeAdjustmentTakesMoreReadings()
        Dim form = StartMain()
        form.rbTimeAdjust.Checked = True
        form.numTimeAdj.Value = 10
        Record(form, 1, 0)
        ' An adjustment of 10 takes the rate from 30 to 33 readings a second: 30 * 1.1 = 33.
        Assert.Equal(33, dblFPS, 6)
        form.Close()
    End Sub

    <Fact>
    Public Sub ExportWritesVsaAndLorFilesThatFollowTheRecording()
        Dim form = StartMain()
        Using shown As New Dialogs()
            Click(form, "picSave_Click")
            Assert.Contains("Output file for Import into VSA or LOR", shown.All)
        End Using
        Dim export = Global.TrackSkull.My.MyProject.Forms.dlgOutput
        export.Show()
        Using shown As New Dialogs()
            Click(export, "OK_Button_Click")
            Assert.Contains("No recording found", shown.All)
            ' An eleven-digit minimum is too large, so Validating cancels; 2400 is then restored
            ' for the export below.
            export.txtMinX.Text = "99999999999"
            Dim check As New ComponentModel.CancelEventArgs
            Run(export, "Number_Validating", export.txtMinX, check)
            Assert.True(check.Cancel)
            export.txtMinX.Text = "2400"
        End Using

        ' Three readings of axis 1: 0, 0 and 0.5.
        intReadingsTotal = 3
        For n = 0 To 2
            dblReadings(n, 3) = {0, 0, 0.5}(n)
        Next
        ' Channel 3 exports on servo 4.
        oEnable(3).Checked = True
        oServo(3).Value = 4
        export.txtFile.Text = Path.Combine(Work, "motion.txt")
        Using New Dialogs()
            Click(export, "OK_Button_Click")
        End Using
        ' The first line gives the count of event lines. Readings 0 and 1 are equal and share one
        ' line at 3000, while readings 2 to 3 give 3300 for axis 0.5, which is 300 above 3000.
        Assert.Equal({" 2", "0  4  0  1  3000  3000", "0  4  2  3  3300  3300"}, File.ReadAllLines(export.txtFile.Text))

        ' The dialog's own reverse box decides, whatever puppet mode's says.
        export = Global.TrackSkull.My.MyProject.Forms.dlgOutput
        ' Each export run takes dlgOutput's default instance again before showing it.
        export.Show()
        export.txtFile.Text = Path.Combine(Work, "motion.txt")
        oReverse(3).Checked = True
        Using New Dialogs()
            Click(export, "OK_Button_Click")
        End Using
        Assert.Equal("0  4  2  3  2700  2700", File.ReadAllLines(export.txtFile.Text).Last)

        export = Global.TrackSkull.My.MyProject.Forms.dlgOutput
        export.Show()
        export.txtFile.Text = Path.Combine(Work, "motion.lms")
        export.radLOR.Checked = True
        ' oReverse(3) is still checked from the run above, so the LOR ramp on circuit 4 ends at
        ' 2700, the value 300 below 3000.
        pReverse(3).Checked = True
        Using New Dialogs()
            Click(export, "OK_Button_Click")
        End Using
        Dim lms = File.ReadAllText(export.txtFile.Text)
        Assert.Contains("circuit=""4""", lms)
        Assert.Contains("startCentisecond=""0"" endCentisecond=""7"" startIntensity=""3000"" endIntensity=""2700""", lms)
        form.Close()
    End Sub
End Class
