''' <summary>
''' Test Communication and puppet mode, through the FTDI stand-in's ENTTEC interface.
''' </summary>
Public Class ControllerTests
    Private ReadOnly _dmx As String = Path.Combine(Work, "dmx.txt")

    Public Sub New()
        Environment.SetEnvironmentVariable("FTD2XX_FILE", _dmx)
        File.Delete(_dmx)
    End Sub

    ''' <summary>
    ''' Opens a Test Communication window connected to card on port. The port is added to the
    ''' private list first when it is absent, so names such as ENTTEC_Pro or /dev/ttyS0 can be
    ''' chosen even when the machine does not list them.
    ''' </summary>
    Private Function ConnectTest(ByVal card As String, ByVal port As String) As frmTest
        Dim test As New frmTest
        test.Show()
        test.cmbController.Text = card
        Dim ports As ComboBox = Part(test, "cmbCOMPort")
        If Not ports.Items.Contains(port) Then ports.Items.Add(port)
        ports.Text = port
        Click(test, "btnConnect_Click")
        Return test
    End Function

    <Fact>
    Public Sub TestCommunicationSendsEachDmxCardsBytes()
        ' The 16-bit card on the Pro interface frames its data: the four header bytes checked
        ' below come first and 231 comes last, so channel data starts at index 4.
        Dim test = ConnectTest("DMX 16bit", "ENTTEC_Pro")
        test.txtServo.Text = "3"
        test.txtPosition.Text = "1000"
        Click(test, "btnGo_Click")
        Dim sent = DmxBytes(_dmx)
        Assert.Equal({126, 6, 1, 2}, sent.Take(4))
        Assert.Equal(231, sent.Last)
        ' Servo 3's position sits at index 4 + 3 as two bytes, high byte then low byte: 1000 = 3 *
        ' 256 + 232.
        Assert.Equal({3, 232}, sent.Skip(4 + 3).Take(2))
        test.Close()

        ' The 8-bit card on the Open interface sends no header, so servo 5's single byte is at
        ' index 5.
        test = ConnectTest("DMX 8bit", "ENTTEC_Open")
        test.txtServo.Text = "5"
        test.txtPosition.Text = "200"
        Click(test, "btnGo_Click")
        Assert.Equal(200, DmxBytes(_dmx)(5))
        test.Close()
        ' Closing the window is expected to bring the channel back to 0, and the wait allows for
        ' that to land after Close returns.
        WaitFor(Function() DmxBytes(_dmx)(5) = 0)
    End Sub

    <Fact>
    Public Sub ACardOnTheWrongKindOfPortIsRefused()
        Using shown As New Dialogs()
            Dim test = ConnectTest("DMX 8bit", "/dev/ttyS0")
            Assert.Contains("DMX controllers must be connected via an ENTTEC port.", shown.All)
            ' A refused connection leaves Go disabled.
            Assert.False(test.btnGo.Enabled)
            test.Close()
            test = ConnectTest("SSC32", "ENTTEC_Open")
            Assert.Contains("Non-DMX controllers must be connected via a com port", shown.All)
            test.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Connects the main window's puppet mode with card on port, refreshing the port list first;
    ''' every caller expects puppet mode to be on afterwards.
    ''' </summary>
    Private Sub ConnectPuppet(ByVal form As frmMain, ByVal card As String, ByVal port As String)
        Click(form, "btnRefresh_Click")
        form.cmbCard.Text = card
        Part(form, "cmbCOMPort").Text = port
        Click(form, "btnConnect_Click")
        Assert.True(bolPuppet)
    End Sub

    <Fact>
    Public Sub PuppetModeSendsEachEnabledChannelBetweenItsLimits()
        Dim form = StartMain()
        ' All thirteen channels are switched off, so only channels 3 and 6 reach the output.
        For i = 0 To 12
            pEnable(i).Checked = False
        Next
        pEnable(3).Checked = True
        pServo(3).Value = 7
        pMin(3).Text = "20"
        pDefault(3).Text = "100"
        pMax(3).Text = "200"
        pEnable(6).Checked = True
        pServo(6).Value = 9
        pMin(6).Text = "10"
        pMax(6).Text = "250"
        ConnectPuppet(form, "DMX 8bit", "ENTTEC_Open")

        ' With button 0 held, channel 3 at axis 0.5 moves from its default toward its maximum: 100
        ' + 0.5 * (200 - 100) = 150 on servo 7. Channel 6 is expected at its maximum, 250, on
        ' servo 9.
        dblAxis(0) = 0.5
        bolBtns(0) = True
        WaitFor(Function() DmxBytes(_dmx)(7) = 150 And DmxBytes(_dmx)(9) = 250)
        dblAxis(0) = -1
        ' Reversing channel 3 turns axis -1 into its maximum, 200.
        pReverse(3).Checked = True
        WaitFor(Function() DmxBytes(_dmx)(7) = 200)
        pReverse(3).Checked = False
        ' With the button released and the axis at -1, both channels fall to their minimums, 20
        ' and 10.
        bolBtns(0) = False
        WaitFor(Function() DmxBytes(_dmx)(7) = 20 And DmxBytes(_dmx)(9) = 10)

        ' The connect button toggles, so a second click leaves puppet mode and restores the
        ' Connect text.
        Click(form, "btnConnect_Click")
        Assert.False(bolPuppet)
        Assert.Equal("Connect", form.btnConnect.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub BocExtrasTheHelmsmanLinkAndTheEyeMenuReachTheirChannels()
        Dim form = StartMain()
        pEnable(9).Checked = True
        pServo(9).Value = 30
        pEnable(11).Checked = True
        pServo(11).Value = 40
        ' Channel 11 is expected to carry this value, 77, on servo 40.
        pValue(0).Value = 77
        pEnable(12).Checked = True
        ' Listens on the port the Helmsman link sends to; the five-second timeout makes a missing
        ' message fail Receive instead of hanging the test.
        Dim helmsman As New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, Global.TrackSkull.My.MySettings.Default.HelmsmanPort))
        helmsman.Client.ReceiveTimeout = 5000
        ConnectPuppet(form, "DMX BoC", "ENTTEC_Pro")
        ' Connecting with the BoC card is expected to send STOP over the link and to put 255 on
        ' servo 30 (channel 9), found after the four header bytes.
        Assert.Equal("STOP", Text.Encoding.ASCII.GetString(helmsman.Receive(Nothing)))
        Assert.Equal(255, DmxBytes(_dmx)(4 + 30))
        Assert.Equal(77, DmxBytes(_dmx)(4 + 40))

        ' The eye menu handlers take the clicked item as sender; sendDMX is then called directly
        ' so the new values are in the file before it is read.
        Run(form, "EyeToolStripMenuItem_Click", form.GreenGOr2ToolStripMenuItem, EventArgs.Empty)
        Run(form, "EyeBrightToolStripMenuItem_Click", form.Dim5ToolStripMenuItem, EventArgs.Empty)
        servoController(form).sendDMX()
        ' These are the four bytes from servo 40 onward.
        Assert.Equal({175, 0, 255, 0}, DmxBytes(_dmx).Skip(4 + 40).Take(4))

        ' Disconnecting is expected to return servo 30 to 0 and to send PLAY.
        Click(form, "btnConnect_Click")
        Assert.Equal(0, DmxBytes(_dmx)(4 + 30))
        Assert.Equal("PLAY", Text.Encoding.ASCII.GetString(helmsman.Receive(Nothing)))
        helmsman.Close()
        form.Close()
    End Sub

    ''' <summary>
    ''' Reads the main window's private servoController field by reflection.
    ''' </summary>
    Private Function servoController(ByVal form As frmMain) As clsServoControl
        Return GetType(frmMain).GetField("servoController", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
    End Function

    <Fact>
    Public Sub ServoSettingsRefuseADuplicateServoAndLimitsOutOfOrder()
        StartMain()
        Dim options = Global.TrackSkull.My.MyProject.Forms.dlgPuppetOptions
        pEnable(0).Checked = True
        pEnable(1).Checked = True
        ' Channels 0 and 1 both on servo 4 must be refused as duplicates.
        pServo(0).Value = 4
        pServo(1).Value = 4
        Using shown As New Dialogs()
            Click(options, "OK_Button_Click")
            Assert.Contains("unique servo number", shown.All)
            pServo(1).Value = 5
            ' A minimum of 3100 lies above the default, so OK reports the limits as out of order.
            pMin(1).Text = "3100"
            Click(options, "OK_Button_Click")
            Assert.Contains("MINIMUM values must be less than or equal to the DEFAULT", shown.All)
            ' An eleven-digit number is too large for the minimum box, so Validating cancels and
            ' shows a message.
            pMin(1).Text = "99999999999"
            Dim check As New ComponentModel.CancelEventArgs
            Run(options, "txtMinX_Validating", pMin(1), check)
            Assert.True(check.Cancel)
            Assert.Contains("Value is too large.", shown.All)
            ' The power relay on a head channel's servo.
            pEnable(9).Checked = True
            ' Servo 5 is now used by both channel 1 and channel 9.
            pServo(9).Value = 5
            ' A minimum of 2400 puts channel 1's limits back in order, leaving only the duplicate.
            ' Texts is cleared so the check sees only the message from this OK.
            pMin(1).Text = "2400"
            shown.Texts.Clear()
            Click(options, "OK_Button_Click")
            Assert.Contains("unique servo number", shown.All)
        End Using
        ' With channel 9 off no duplicate is left, and OK closes the dialog with DialogResult.OK.
        pEnable(9).Checked = False
        Click(options, "OK_Button_Click")
        Assert.Equal(DialogResult.OK, options.DialogResult)
    End Sub
End Class
