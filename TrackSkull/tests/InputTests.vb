''' <summary>
''' Head tracking through the camera stand-in, and the joystick through the DirectInput stand-in.
''' </summary>
Public Class InputTests
    Private ReadOnly _poses As String = Path.Combine(Work, "poses.txt")
    Private ReadOnly _joystick As String = Path.Combine(Work, "joystick.txt")

    Public Sub New()
        Environment.SetEnvironmentVariable("QUATADOR_POSES", _poses)
        Environment.SetEnvironmentVariable("DIRECTINPUT_FILE", _joystick)
        ' Only the joystick file is deleted, because StartCamera rewrites the poses file.
        File.Delete(_joystick)
    End Sub

    ''' <summary>
    ''' Writes the first pose and starts the main window on the first camera with smoothing at 0, so
    ''' yaw, pitch and roll can be waited for as exact values.
    ''' </summary>
    Private Function StartCamera(ByVal pose As String) As frmMain
        File.WriteAllText(_poses, pose & vbLf)
        Dim form = StartMain()
        form.tbSmoothing.Value = 0
        form.radCamera.Checked = True
        form.cmbCamera.SelectedIndex = 0
        Return form
    End Function

    Private Sub Pose(ByVal line As String)
        File.AppendAllText(_poses, line & vbLf)
    End Sub

    <Fact>
    Public Sub ThePoseTurnsTheCubeAndCenterMakesItTheMiddle()
        ' Each of the first three numbers divided by 40 gives yaw, pitch and roll: 10 gives 0.25,
        ' -4 gives -0.1 and 2 gives 0.05. The cube turns -40 times the yaw.
        Dim form = StartCamera("10 -4 2 0 0 600")
        WaitFor(Function() valueX_Yaw = 0.25)
        Assert.Equal(-0.1, valueY_Pitch, 6)
        Assert.Equal(0.05, valueZ_Roll, 6)
        Assert.Equal(-10, mainCube.RotateY, 6)
        Assert.False(form.lblNoDots.Visible)

        Click(form, "btnCenter_Click")
        WaitFor(Function() valueX_Yaw = 0 And valueY_Pitch = 0 And valueZ_Roll = 0)
        ' After Center, a pose of 10 is the middle, so 30 gives (30 - 10) / 40 = 0.5. The 1:2
        ' ratio halves that to 0.25, and Filter 2 takes 0.25 to 0.0625, its square.
        Pose("30 -4 2 0 0 600")
        WaitFor(Function() valueX_Yaw = 0.5)
        form.cmbRatio.Text = "1:2"
        WaitFor(Function() valueX_Yaw = 0.25)
        form.cmbFilterHT.Text = "Filter 2"
        WaitFor(Function() valueX_Yaw = 0.0625)
        form.Close()
    End Sub

    <Fact>
    Public Sub TheClipOutOfViewShowsTheLabelAndTurnsLimitAtOne()
        Dim form = StartCamera("lost")
        WaitFor(Function() form.lblNoDots.Visible)
        ' Divided by 40, 90 and -60 would go past 1 and -1, so they are held at those limits.
        Pose("90 0 -60 0 0 600")
        WaitFor(Function() Not form.lblNoDots.Visible)
        WaitFor(Function() valueX_Yaw = 1 And valueZ_Roll = -1)
        form.Close()
    End Sub

    <Fact>
    Public Sub WithoutAJoystickConnectSaysSoAndNothingChanges()
        Dim form = StartMain()
        Using shown As New Dialogs()
            Click(form, "btnJSConnect_Click")
            Assert.Contains("No joystick", shown.All)
        End Using
        Assert.False(bolSlowJoyStick)
        Assert.False(form.tmrJoyStick.Enabled)
        form.Close()
    End Sub

    <Fact>
    Public Sub TheJoysticksAxesAndButtonsFollowTheFile()
        ' The line gives axes A, B and C, then three buttons. With 65535 shown as 100, 32767 shows
        ' as 50.
        File.WriteAllText(_joystick, "65535 0 32767 1 0 1" & vbLf)
        Dim form = StartMain()
        Click(form, "btnJSConnect_Click")
        Assert.True(bolJoystickConnected)
        WaitFor(Function() form.tbAxisA.Value = 100 And form.tbAxisB.Value = 0)
        Assert.Equal(50, form.tbAxisC.Value)
        Assert.Equal({True, False, True}, bolBtns.Take(3))
        Assert.Equal(Color.Green, form.pnl1.BackColor)

        ' 49151 is about three quarters of the range, or axis 0.5, and Filter 2 takes it to 0.25,
        ' the same squaring the camera filter showed.
        File.WriteAllText(_joystick, "49151 32767 32767 0 0 0" & vbLf)
        form.cmbFilterJS.Text = "Filter 2"
        WaitFor(Function() Math.Abs(dblAxis(0) - 0.25) < 0.001)
        Assert.False(bolBtns(0))
        form.Close()
    End Sub
End Class
