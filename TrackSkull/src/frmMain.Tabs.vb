' Runs the form's timers and the handlers behind its tabs. The FPS timer reports the capture rate
' and, while recording, nudges the per-frame wait toward the target rate. The joystick timer
' reads, smooths and shows three axes and three buttons. Axis values sit in the shared dblAxis
' array in the range -1 to 1, written by the joystick timer or by dragging the trackbars, and both
' call updateCube when joystick mode is selected. Other handlers swap button images, import and
' export the settings INI file, email debug output, and turn eye menu picks into colour and
' brightness commands for servo slot 11.
Option Explicit On

Imports System.IO.Ports
Imports System.Drawing.Bitmap
Imports Dimok
Imports System.Runtime.InteropServices
Imports TrackSkull.modVarsFunc
Imports TrackSkull.modINIFile
Imports System.Security.Permissions
Imports HardwareMotherboardID

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Timers n stuff"

    ''' <summary>
    ''' Blends two rate estimates: total readings over elapsed seconds (the player position when
    ''' audio sync is on, otherwise the stopwatch) and intFPSCount doubled. For example, 300
    ''' readings over 10 s and a count of 16 give (30 + 32) / 2 = 31.
    ''' </summary>
    Private Sub tmrFPS_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrFPS.Tick
        Dim FPS As Double
        If audioLoaded And timeSetting Then
            FPS = (intReadings / wmPlayer.Ctlcontrols.currentPosition + intFPSCount * 2) / 2
        Else
            FPS = (intReadings / (timeTotal.ElapsedMilliseconds / 1000) + intFPSCount * 2) / 2
        End If
        ' Resets the per-tick counter so the next tick's estimate counts only new frames.
        intFPSCount = 0
        If bolRecord Then
            ' Leaves the wait alone for the first two seconds, while the overall rate rests on
            ' only a few readings.
            If timeTotal.ElapsedMilliseconds > 2000 Then
                ' Uses a ±0.3 dead band around the target dblFPS and moves the wait by 0.1 ms per
                ' tick. With a target of 30, a measured 29.5 shortens the wait to speed capture
                ' up, and 30.5 lengthens it.
                If FPS < dblFPS - 0.3 Then
                    dblWaitMS = dblWaitMS - 0.1
                ElseIf FPS > dblFPS + 0.3 Then
                    dblWaitMS = dblWaitMS + 0.1
                End If
            End If
        End If
        txt_FPS.Text = Str(frameCountAvgTMR) & " FPS || " & Format(FPS, "0.0") & " | " & Format(dblWaitMS, "0.0") & "ms"
        lblRecording.Text = timeTotal.Elapsed.Minutes & ":" & Format(timeTotal.Elapsed.Seconds, "00") & " | Frames " & intReadings
        ' Smooths the displayed frame count from this tick's count and the old average. For
        ' example, frameCountTMR 20 and an average of 15 give (40 + 30) / 3 ≈ 23.3. The raw count
        ' is then cleared for the next tick.
        frameCountAvgTMR = (frameCountTMR * 2 + frameCountAvgTMR * 2) / 3
        frameCountTMR = 0
    End Sub

    Private Sub tmrJoyStick_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrJoyStick.Tick
        Const JSMax As Double = 65535
        Dim n As Integer
        Dim dblAxisTMP(2) As Double
        ' The device is polled only when this flag is set; otherwise the display below just
        ' refreshes from whatever dblAxis and bolBtns already hold.
        If bolSlowJoyStick Then
            '--------- Get Joystick data
            joystick.UpdateStatus()
            ' Maps a raw axis of 0..65535 onto -1..1 (0 → -1, 32767.5 → 0, 65535 → 1), then passes
            ' it through FilterIt with the joystick filter setting.
            dblAxisTMP(0) = FilterIt((joystick.AxisA / (JSMax / 2)) - 1, iFilterJS)
            dblAxisTMP(1) = FilterIt((joystick.AxisB / (JSMax / 2)) - 1, iFilterJS)
            dblAxisTMP(2) = FilterIt((joystick.AxisC / (JSMax / 2)) - 1, iFilterJS)
            ' Keeps two thirds of the old value and adds one third of the new one, so jitter is
            ' damped. For example, old 0 and new 0.9 give 0.3.
            dblAxis(0) = ((dblAxis(0) * 2) + dblAxisTMP(0)) / 3
            dblAxis(1) = ((dblAxis(1) * 2) + dblAxisTMP(1)) / 3
            dblAxis(2) = ((dblAxis(2) * 2) + dblAxisTMP(2)) / 3
            For n = 0 To 2
                bolBtns(n) = joystick.Buttons(n)
            Next
        End If

        ' The cube follows the joystick only in joystick mode, but the trackbars and button panels
        ' below update in either mode.
        If bolUseJoystick Then updateCube(Me)

        ' Converts -1..1 back to a 0..100 scale for the trackbars; for example, -0.5 gives 25.
        tbAxisA.Value = Math.Round((dblAxis(0) + 1) * 50)
        tbAxisB.Value = Math.Round((dblAxis(1) + 1) * 50)
        tbAxisC.Value = Math.Round((dblAxis(2) + 1) * 50)
        lblAxisA.Text = tbAxisA.Value
        lblAxisB.Text = tbAxisB.Value
        lblAxisC.Text = tbAxisC.Value

        ' Green shows a held button and red a released one.
        If bolBtns(0) = True Then pnl1.BackColor = Color.Green Else pnl1.BackColor = Color.Red
        If bolBtns(1) = True Then pnl2.BackColor = Color.Green Else pnl2.BackColor = Color.Red
        If bolBtns(2) = True Then pnl3.BackColor = Color.Green Else pnl3.BackColor = Color.Red

    End Sub

#End Region

#Region "ToggleSwitch"

    ''' <summary>
    ''' Reverses the trackbar mapping (75 → 0.5) and filters the result. All three axes are
    ''' recomputed whichever bar moved, so dblAxis matches the bars exactly.
    ''' </summary>
    Private Sub AxisABC_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbAxisA.Scroll, tbAxisC.Scroll, tbAxisB.Scroll
        dblAxis(0) = FilterIt(tbAxisA.Value / 50 - 1, iFilterJS)
        dblAxis(1) = FilterIt(tbAxisB.Value / 50 - 1, iFilterJS)
        dblAxis(2) = FilterIt(tbAxisC.Value / 50 - 1, iFilterJS)
        lblAxisA.Text = tbAxisA.Value
        lblAxisB.Text = tbAxisB.Value
        lblAxisC.Text = tbAxisC.Value
        If bolUseJoystick Then updateCube(Me)
    End Sub

    Private Sub CameraOrJoystick_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radCamera.CheckedChanged, radJoystick.CheckedChanged
        ' The mode flag is stored before the bolFirst check so it stays current while settings
        ' load; only the cube redraw is skipped during loading.
        bolUseJoystick = radJoystick.Checked
        If bolFirst Then Exit Sub
        updateCube(Me)
    End Sub

#End Region

#Region "PuppetMasterTab"

    ''' <summary>
    ''' Enables or disables the controller connection controls together. The baud-rate box stays
    ''' disabled for the four listed card types whatever Enable is, and follows Enable for all
    ''' others.
    ''' </summary>
    Private Sub setPuppetOptions(ByVal Enable As Boolean)
        btnPuppetOptions.Enabled = Enable
        btnRefresh.Enabled = Enable
        cmbCard.Enabled = Enable
        cmbCOMPort.Enabled = Enable

        Select Case cmbCard.Text

            Case "Parallax"
                cmbBaudRate.Enabled = False
            Case "DMX 8bit"
                cmbBaudRate.Enabled = False
            Case "DMX 16bit"
                cmbBaudRate.Enabled = False
            Case "DMX BoC"
                cmbBaudRate.Enabled = False
            Case Else
                cmbBaudRate.Enabled = Enable
        End Select

    End Sub

#End Region

#Region "PlayerTab"

    ''' <summary>
    ''' timeSetting picks whether the FPS timer measures elapsed time from the player position or
    ''' from the stopwatch.
    ''' </summary>
    Private Sub rbAudioSync_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAudioSync.CheckedChanged
        timeSetting = rbAudioSync.Checked
    End Sub

    ''' <summary>
    ''' Shows the pressed image while the mouse button is down on any of the five player buttons.
    ''' </summary>
    Private Sub picALL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picStart.MouseDown, picStop.MouseDown, picSave.MouseDown, picReplay.MouseDown, picBrowse.MouseDown
        Select Case sender.Name
            Case picBrowse.Name
                picBrowse.Image = My.Resources.Audio_pressed
            Case picStart.Name
                picStart.Image = My.Resources.Record_pressed
            Case picStop.Name
                picStop.Image = My.Resources.Stop_pressed
            Case picReplay.Name
                picReplay.Image = My.Resources.Replay_pressed
            Case picSave.Name
                picSave.Image = My.Resources.Export_pressed
        End Select
    End Sub

    ''' <summary>
    ''' Only the start, stop and replay buttons are handled here: while disabled they keep the
    ''' pressed image so they look inactive.
    ''' </summary>
    Private Sub picAll_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles picStart.EnabledChanged, picStop.EnabledChanged, picReplay.EnabledChanged
        If sender.enabled Then
            Select Case sender.Name
                Case picStart.Name
                    picStart.Image = My.Resources.Record
                Case picStop.Name
                    picStop.Image = My.Resources._Stop
                Case picReplay.Name
                    picReplay.Image = My.Resources.Replay
            End Select
        Else
            Select Case sender.Name
                Case picStart.Name
                    picStart.Image = My.Resources.Record_pressed
                Case picStop.Name
                    picStop.Image = My.Resources.Stop_pressed
                Case picReplay.Name
                    picReplay.Image = My.Resources.Replay_pressed
            End Select
        End If
    End Sub

    ''' <summary>
    ''' On release, an enabled button goes back to its normal image, while a disabled one keeps the
    ''' pressed image, matching the EnabledChanged handler.
    ''' </summary>
    Private Sub picALL_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picStart.MouseUp, picStop.MouseUp, picSave.MouseUp, picReplay.MouseUp, picBrowse.MouseUp
        If sender.enabled Then
            Select Case sender.Name
                Case picStart.Name
                    picStart.Image = My.Resources.Record
                Case picStop.Name
                    picStop.Image = My.Resources._Stop
                Case picReplay.Name
                    picReplay.Image = My.Resources.Replay
                Case picBrowse.Name
                    picBrowse.Image = My.Resources.Audio
                Case picSave.Name
                    picSave.Image = My.Resources.Export
            End Select
        Else
            Select Case sender.Name
                Case picStart.Name
                    picStart.Image = My.Resources.Record_pressed
                Case picStop.Name
                    picStop.Image = My.Resources.Stop_pressed
                Case picReplay.Name
                    picReplay.Image = My.Resources.Replay_pressed
                Case picBrowse.Name
                    picBrowse.Image = My.Resources.Audio_pressed
                Case picSave.Name
                    picSave.Image = My.Resources.Export_pressed
            End Select
        End If
    End Sub

#End Region

#Region "SettingsTab"

    ''' <summary>
    ''' Overwrites settings.ini in strINIFilePath with the chosen file and reloads it. bolFirst is
    ''' held true during the reload so handlers such as CameraOrJoystick_CheckedChanged skip
    ''' updateCube while controls are being filled.
    ''' </summary>
    Private Sub ImportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportToolStripMenuItem.Click

        If OpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            My.Computer.FileSystem.CopyFile(OpenFileDialog.FileName, strINIFilePath & "settings.ini", True)
            bolFirst = True
            LoadSettingsINI()
            bolFirst = False
            MessageBox.Show("Settings have been successfully imported.", "Import Complete.")
        End If

    End Sub

    ''' <summary>
    ''' Saves the current settings first so the exported copy matches what is on screen.
    ''' </summary>
    Private Sub ExportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportToolStripMenuItem.Click

        If SaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            SaveSettingsINI()
            My.Computer.FileSystem.CopyFile(strINIFilePath & "settings.ini", SaveFileDialog.FileName, True)
            MessageBox.Show("Settings saved to " & SaveFileDialog.FileName, "Export Complete.")
        End If

    End Sub

#End Region

#Region "About"

    Private Sub SendDebugInfoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SendDebugInfoToolStripMenuItem.Click

        Dim strTmpr As String = Now & " -------------------START DEBUG OUPUT(0)---------------------" & vbCrLf

        ' The loop bound is inclusive, so the buffer is read from index 0 through debugBufferSize.
        For n As Integer = 0 To debugBufferSize
            strTmpr = strTmpr & debugBuffer(n)
        Next

        ' Writes settings to disk first so the INI text added to the report is current.
        SaveSettingsINI()

        If MessageBox.Show("This will send to RennoRen the most recent debug information from TrackSkull. This information will be sent anonymously, no personal information will be transmitted.", "Send Debug Report", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
            Dim strFrom As String = InputBox("Please enter your email address if you wish to be contacted. Leave <blank> otherwise.", "(Optional) Email Address")
            ' Any exception, from reading the INI file or from SendEmail, ends in the same generic
            ' failure message.
            Try
                Dim RecipientEmailAddress As String = "support@vendor.example"
                Dim CCEmailAddress As String = " "
                Dim Subject As String = "TrackSkull Debug Info"
                Dim BodyText As String = "From: " & strFrom
                BodyText &= "<br><br>Version: " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
                ' Line breaks become <br> so the INI text and the debug log keep their layout in
                ' the HTML body.
                BodyText &= "<br><br>Settings: " & My.Computer.FileSystem.ReadAllText(strINIFilePath & "settings.ini").Replace(vbCrLf, "<br>")
                BodyText &= "<br><br>" & strTmpr.Replace(vbCrLf, "<br>")
                SendEmail(RecipientEmailAddress, Subject, BodyText, CCEmailAddress)
                MessageBox.Show("The debug report has been sent successfully. Thank you!", "Report Status")
            Catch ex As Exception
                MessageBox.Show("Unable to send the debug report, please make sure you are connected to the internet.", "Report Status")
            End Try
        End If
    End Sub

#End Region

#Region "Servo Tab Eyes"

    Private Sub lblBright_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBright.Click
        ' Opens the eye context menu near the cursor, turning screen coordinates into
        ' form-relative ones with small fixed offsets.
        mnuContextEYES.Show(Me, MousePosition.X - Me.Location.X + 5, MousePosition.Y - Me.Location.Y - 25)
    End Sub

    Private Sub EyeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlackBOr0ToolStripMenuItem.Click, TealTOr9ToolStripMenuItem.Click, PurplePOr8ToolStripMenuItem.Click, MagentaMOr7ToolStripMenuItem.Click, CyanCOr6ToolStripMenuItem.Click, OrangeOOr5ToolStripMenuItem.Click, AmberAOr4ToolStripMenuItem.Click, BlueBOr3ToolStripMenuItem.Click, GreenGOr2ToolStripMenuItem.Click, RedROr1ToolStripMenuItem.Click
        ' Takes the character before the last one in the menu caption, so a caption ending in
        ' "(R)" yields R. That character is then passed on as the code.
        Dim tmpr As String = sender.text
        tmpr = tmpr.Substring(tmpr.Length - 2, 1)
        setEyeColor(tmpr)
    End Sub

    Private Sub EyeBrightToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SlowStrobe1ToolStripMenuItem.Click, FastStrobe2ToolStripMenuItem.Click, Dimmest3ToolStripMenuItem.Click, Dimmer4ToolStripMenuItem.Click, Dim5ToolStripMenuItem.Click, Moderate6ToolStripMenuItem.Click, Bright7ToolStripMenuItem.Click, Brighter8ToolStripMenuItem.Click, Brightest9ToolStripMenuItem.Click, Off0ToolStripMenuItem.Click
        Dim tmpr As String = sender.text
        tmpr = tmpr.Substring(tmpr.Length - 2, 1)
        setEyeBrightness(tmpr)
    End Sub

    ''' <summary>
    ''' Returns False and changes nothing for an unknown letter. A known letter sets the label
    ''' background and the inverted foreground for contrast; for example, O gives (255,128,0) on
    ''' (0,127,255). The colour is sent to the controller only when channel 11 is enabled, using
    ''' that channel's servo value as the target.
    ''' </summary>
    Private Function setEyeColor(ByVal chrColor As Char) As Boolean
        Dim bolTMP As Boolean = True
        Dim intR, intG, intB As Integer

        Select Case chrColor
            Case "R"
                intR = 255 : intG = 0 : intB = 0
            Case "G"
                intR = 0 : intG = 255 : intB = 0
            Case "B"
                intR = 0 : intG = 0 : intB = 255
            Case "A"
                intR = 255 : intG = 255 : intB = 0
            Case "O"
                intR = 255 : intG = 128 : intB = 0
            Case "C"
                intR = 0 : intG = 255 : intB = 255
            Case "M"
                intR = 255 : intG = 0 : intB = 255
            Case "P"
                intR = 255 : intG = 0 : intB = 128
            Case "T"
                intR = 0 : intG = 128 : intB = 255
            Case "X"
                intR = 0 : intG = 0 : intB = 0
            Case Else
                bolTMP = False
                Return bolTMP
        End Select

        lblBright.BackColor = Color.FromArgb(intR, intG, intB)
        lblBright.ForeColor = Color.FromArgb(255 - intR, 255 - intG, 255 - intB)

        If pEnable(11).Checked Then
            servoController.setEyeColors(pServo(11).Value, intR, intG, intB)
            DebugWriteLine(chrColor)
        End If

        Return bolTMP
    End Function

    ''' <summary>
    ''' Maps digits to brightness levels: 0 is off, 1 and 2 give 25 and 50, and 3 to 9 step by 20
    ''' from 135 up to 255. Any other character returns False without effect.
    ''' </summary>
    Private Function setEyeBrightness(ByVal chrBright As Char) As Boolean

        Dim bolTMP As Boolean = True
        Dim bright As Integer
        Select Case chrBright
            Case "0"
                bright = 0
            Case "1"
                bright = 25
            Case "2"
                bright = 50
            Case "3"
                bright = 135
            Case "4"
                bright = 155
            Case "5"
                bright = 175
            Case "6"
                bright = 195
            Case "7"
                bright = 215
            Case "8"
                bright = 235
            Case "9"
                bright = 255
            Case Else
                bolTMP = False
                Return bolTMP
        End Select
        ' The label shows the numeric level even when channel 11 is disabled and nothing is sent.
        lblBright.Text = bright.ToString

        If pEnable(11).Checked Then
            servoController.setEyeBrightness(pServo(11).Value, bright)
            DebugWriteLine(chrBright)
        End If
        Return bolTMP
    End Function

    ''' <summary>
    ''' Turns on file debugging and marks the title; each click appends the marker again.
    ''' </summary>
    Private Sub DebugToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DebugToolStripMenuItem.Click
        debugToFile = True
        Me.Text = Me.Text & " {DEBUG MODE}"
    End Sub

#End Region

    ''' <summary>
    ''' Opens the user guide with the system's default handler for the address.
    ''' </summary>
    Private Sub UserGuideonlineToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserGuideonlineToolStripMenuItem.Click
        Process.Start("http://www.vendor.example/TrackSkull_User_Guide.pdf")
    End Sub


End Class
