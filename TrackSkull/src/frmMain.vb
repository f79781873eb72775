' Runs the main window, which reads head-tracker and joystick values and drives servos through a
' selected controller card in puppet mode. It also records those values into a buffer at a chosen
' rate, with optional audio, and replays them, and it keeps every setting in settings.ini.
' currentReadings gathers the nine channels. The puppet timer and the replay both pass them to
' puppetOutput, and the recording loop stores them row by row in dblReadings. The record and
' replay loops run inside UI events. waitUntil paces them with timeTotal and Application.DoEvents,
' so a Stop click is handled mid-loop by clearing the shared bolRecord/bolRePlay flags and
' stopping timeTotal.
#Region "Imports"
Imports System
Imports System.Threading
Imports FTD2XX_NET
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    'Joystick object
    Dim joystick As clsDXJoystick

    'Servo object
    Dim servoController As New clsServoControl

    'trackIR object
    Dim trackIR As New clsTrackIR

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form is disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SendDebugInfoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UserGuideonlineToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog

#Region "Start and close"

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim handler As New clsThreadExceptionHandler
        ' Comes before LoadSettingsINI, whose loops read and fill the channel control arrays such
        ' as pEnable, pServo and oEnable.
        Initialize()
        AddHandler Application.ThreadException, AddressOf handler.ThreadException
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf handler.UnhandledException

        ' The lists come first, so the saved port and camera can be chosen from them.
        btnRefresh_Click(Nothing, Nothing)
        cmbCamera.Items.AddRange(trackIR.getCameras)
        ' As in Test Communication, 9600 baud until the settings say otherwise; cards without a
        ' baud rate leave the box disabled, but openPort still reads it.
        cmbBaudRate.SelectedIndex = 0
        ' Settings are applied by assigning each combo box's Text. When the text matches a listed
        ' item, that item becomes selected and its SelectedIndexChanged handler runs, so the saved
        ' camera starts and the saved card and filters reach their globals here.
        LoadSettingsINI()

        mainCube = New Cube(100)
        ' Width / 2 is a Double that is converted to Integer for Point, so an odd width rounds,
        ' for example 201 / 2 = 100.5 becomes 100.
        drawOrigin = New Point(PictureBox1.Width / 2, PictureBox1.Height / 2)
        updateCube(Me)

        tmrFPS.Start()
        bolFirst = False
        DebugWriteLine("Started, version " & My.Application.Info.Version.ToString)
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveSettingsINI()
        ' Clearing these flags ends a record or replay loop still running inside an earlier event
        ' at its next pass.
        bolRecord = False
        bolRePlay = False
        tmrRecord.Stop()
        tmrPuppet.Stop()
        tmrJoyStick.Stop()
        tmrFPS.Stop()
        ' Disconnecting also runs the extras of a disconnect, such as letting Helmsman resume.
        If bolPuppet Then btnConnect_Click(Nothing, Nothing)
        ' Runs after the puppet disconnect above, so the extras are switched off before the camera
        ' and joystick are released.
        trackIR.stopCamera()
        If joystick IsNot Nothing Then joystick.Release()
    End Sub

    Private Sub LoadSettingsINI()
        ' A first run has no file yet; ReadKey would answer "0" for every key.
        If Not My.Computer.FileSystem.FileExists(strINIFilePath & "settings.ini") Then SaveSettingsINI()
        ' Loading passes each stored string back through the controls. Numbers and "True"/"False"
        ' are converted implicitly on assignment.
        SettingsINI(False)
    End Sub

    Private Sub SaveSettingsINI()
        SettingsINI(True)
    End Sub

    ''' <summary>
    ''' Saves every setting to settings.ini or loads it from there. Each control is given the value
    ''' iniKey answers, which on saving is its own value, so that nothing changes.
    ''' </summary>
    Private Sub SettingsINI(ByVal save As Boolean)
        cmbCard.Text = iniKey(save, "Main", "Card", cmbCard.Text)
        cmbCOMPort.Text = iniKey(save, "Main", "Port", cmbCOMPort.Text)
        cmbBaudRate.Text = iniKey(save, "Main", "Baud", cmbBaudRate.Text)
        cmbCamera.Text = iniKey(save, "Main", "Camera", cmbCamera.Text)
        cmbFilterHT.Text = iniKey(save, "Main", "FilterHT", cmbFilterHT.Text)
        cmbFilterJS.Text = iniKey(save, "Main", "FilterJS", cmbFilterJS.Text)
        cmbRatio.Text = iniKey(save, "Main", "Ratio", cmbRatio.Text)
        tbSmoothing.Value = iniKey(save, "Main", "Smoothing", tbSmoothing.Value)
        radCamera.Checked = iniKey(save, "Main", "SourceCamera", radCamera.Checked)
        ' The radio pairs are set explicitly from one stored flag, so exactly one of each pair is
        ' checked after loading.
        radJoystick.Checked = Not radCamera.Checked
        rbTimeAdjust.Checked = iniKey(save, "Main", "TimeAdjust", rbTimeAdjust.Checked)
        rbAudioSync.Checked = Not rbTimeAdjust.Checked
        numTimeAdj.Value = iniKey(save, "Main", "TimeAdj", numTimeAdj.Value)

        ' Puppet channels 0-8 follow currentReadings, and 9-12 are the extras used by bocExtras.
        For i = 0 To 12
            pEnable(i).Checked = iniKey(save, "Puppet", "pEnable" & i, pEnable(i).Checked)
            pServo(i).Value = iniKey(save, "Puppet", "pServo" & i, pServo(i).Value)
            pMin(i).Text = iniKey(save, "Puppet", "pMin" & i, pMin(i).Text)
            pDefault(i).Text = iniKey(save, "Puppet", "pDefault" & i, pDefault(i).Text)
            pMax(i).Text = iniKey(save, "Puppet", "pMax" & i, pMax(i).Text)
            pReverse(i).Checked = iniKey(save, "Puppet", "pReverse" & i, pReverse(i).Checked)
        Next
        For i = 0 To 1
            ' pValue(0) is the eye value that bocExtras sends on connect.
            pValue(i).Value = iniKey(save, "Puppet", "pValue" & i, pValue(i).Value)
        Next

        For i = 0 To 8
            oEnable(i).Checked = iniKey(save, "Output", "oEnable" & i, oEnable(i).Checked)
            oServo(i).Value = iniKey(save, "Output", "oServo" & i, oServo(i).Value)
            oMin(i).Text = iniKey(save, "Output", "oMin" & i, oMin(i).Text)
            oDefault(i).Text = iniKey(save, "Output", "oDefault" & i, oDefault(i).Text)
            oMax(i).Text = iniKey(save, "Output", "oMax" & i, oMax(i).Text)
            oReverse(i).Checked = iniKey(save, "Output", "oReverse" & i, oReverse(i).Checked)
        Next
        ' Only oValue(1) is stored; no other oValue index is saved or loaded.
        oValue(1).Value = iniKey(save, "Output", "oValue1", oValue(1).Value)
    End Sub

    ''' <summary>
    ''' On saving writes value under the key and answers it; on loading answers the stored value.
    ''' An empty value is not written, so it loads as "0": the channels' boxes that no dialog shows
    ''' (modVarsFunc.Initialize) start empty, and the exports read them as numbers.
    ''' </summary>
    Private Function iniKey(ByVal save As Boolean, ByVal section As String, ByVal key As String, ByVal value As Object) As String
        If save Then
            ' CStr of a Boolean gives "True" or "False", and a number gives its digits, so a later
            ' load converts them back.
            If CStr(value) <> "" Then WriteKey("settings.ini", section, key, value)
            ' Returns the value as a String, so the caller's assignment leaves the control
            ' unchanged on saving.
            Return value
        End If
        Return ReadKey("settings.ini", section, key)
    End Function

#End Region

#Region "Menus"

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Closing raises FormClosing, which saves the settings and shuts the devices down.
        Me.Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        MessageBox.Show(My.Application.Info.ProductName & vbCrLf & _
                        System.String.Format("Version {0}", My.Application.Info.Version.ToString()) & vbCrLf & _
                        My.Application.Info.Copyright, "About " & My.Application.Info.ProductName)
    End Sub

    Private Sub TestCommunicationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestCommunicationToolStripMenuItem.Click
        frmTest.ShowDialog()
    End Sub

    Private Sub btnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        ' The Using block disposes this throwaway form once its dialog closes.
        Using frmFilter As New Form With {.Text = "Filter Levels", .BackgroundImage = My.Resources.FilterLevels, _
                                          .BackgroundImageLayout = ImageLayout.Zoom, .StartPosition = FormStartPosition.CenterParent}
            frmFilter.ShowDialog(Me)
        End Using
    End Sub

#End Region

#Region "Input"

    Private Sub cmbCamera_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCamera.SelectedIndexChanged
        trackIR.startCamera(cmbCamera.SelectedIndex, Me)
    End Sub

    Private Sub btnCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCenter.Click
        ' The current angles become the stored midpoints for yaw, pitch and roll.
        dblMidYaw = dblYaw
        dblMidPitch = dblPitch
        dblMidRoll = dblRoll
    End Sub

    Private Sub cmbFilterHT_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFilterHT.SelectedIndexChanged
        iFilterHT = cmbFilterHT.SelectedIndex
    End Sub

    Private Sub cmbFilterJS_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFilterJS.SelectedIndexChanged
        iFilterJS = cmbFilterJS.SelectedIndex
    End Sub

    Private Sub cmbRatio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRatio.SelectedIndexChanged
        iRatio = cmbRatio.SelectedIndex
    End Sub

    Private Sub tbSmoothing_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSmoothing.ValueChanged
        intSmooth = tbSmoothing.Value
    End Sub

    Private Sub btnJSConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJSConnect.Click
        ' A fresh object is tried each click. If it finds no device it is dropped, and any earlier
        ' joystick stays in use.
        Dim found As New clsDXJoystick
        If found.Connected Then
            joystick = found
            lblJSStatus.Text = "Joystick" & vbCrLf & "connected"
            bolJoystickConnected = True
            bolSlowJoyStick = True
            tmrJoyStick.Start()
            DebugWriteLine("Joystick connected")
        Else
            DebugWriteLine("No joystick found")
            MessageBox.Show("No joystick was found. Please attach one and try again.", "Joystick", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' The nine channels as they are now: head 0-2, joystick axes 3-5 and buttons 6-8 (1 pressed).
    ''' </summary>
    Private Function currentReadings() As Double()
        ' The order fixes the column of each channel in dblReadings and the channel index in
        ' puppetOutput. Buttons become 1 or 0 so they fit the Double array, and both readers test
        ' for exactly 1.
        Return New Double() {valueX_Yaw, valueY_Pitch, valueZ_Roll, dblAxis(0), dblAxis(1), dblAxis(2), _
                             If(bolBtns(0), 1, 0), If(bolBtns(1), 1, 0), If(bolBtns(2), 1, 0)}
    End Function

#End Region

#Region "Puppet mode"

    Private Sub cmbCard_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCard.SelectedIndexChanged
        servoController.selectedCard = cmbCard.Text
        ' These cards run at one baud rate only, as in Test Communication.
        Select Case cmbCard.Text
            Case "Parallax"
                cmbBaudRate.Text = "38400"
            Case "LOR", "LOR (DMX)"
                cmbBaudRate.Text = "57600"
        End Select
        ' The options stay editable only while not connected, the same state btnConnect sets on
        ' connect and disconnect.
        setPuppetOptions(Not bolPuppet)
    End Sub

    Private Sub cmbCOMPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCOMPort.SelectedIndexChanged
        ' ENTTEC entries take no baud setting.
        cmbBaudRate.Enabled = Not cmbCOMPort.Text.StartsWith("ENTTEC")
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        servoController.listPorts(cmbCOMPort.Items)
    End Sub

    Private Sub btnPuppetOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPuppetOptions.Click
        dlgPuppetOptions.ShowDialog()
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        If bolPuppet Then
            ' The timer stops first so no tick sends moves while the extras are reset and the port
            ' closes.
            tmrPuppet.Stop()
            bocExtras(False)
            servoController.closePort()
            bolPuppet = False
            btnConnect.Text = "Connect"
            lblStatus.Text = "Currently not connected..."
            setPuppetOptions(True)
            DebugWriteLine("Puppet mode disconnected")
            Exit Sub
        End If

        servoController.selectedCard = cmbCard.Text
        servoController.selectedPort = cmbCOMPort.Text
        ' When the card refuses this port, the click does nothing and the state stays
        ' disconnected.
        If Not clsServoControl.refusesPort(cmbCard.Text, cmbCOMPort.Text) Then
            ' Parallax is switched to 38400 before the port is opened at that rate.
            If cmbCard.Text = "Parallax" Then servoController.setParallax38K4(cmbCOMPort.Text)
            If servoController.openPort(cmbCOMPort.Text, cmbBaudRate.Text) Then
                bolPuppet = True
                btnConnect.Text = "Disconnect"
                lblStatus.Text = "Connected to " & cmbCard.Text & " on " & cmbCOMPort.Text
                setPuppetOptions(False)
                ' The extras are sent only after the port is open and before the timer starts
                ' sending readings.
                bocExtras(True)
                tmrPuppet.Start()
                DebugWriteLine("Puppet mode connected: " & cmbCard.Text & " on " & cmbCOMPort.Text & " at " & cmbBaudRate.Text)
            Else
                MessageBox.Show("Unable to open comm port")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The enabled extras of channels 9 to 12 on connect (True) and on disconnect (False): the
    ''' power relay, the battle switch, the eyes' default value, and the link that stops Helmsman
    ''' while the puppet is live and lets it resume afterwards.
    ''' </summary>
    Private Sub bocExtras(ByVal connect As Boolean)
        ' The relay channel gets 255 on connect and 0 on disconnect.
        If pEnable(9).Checked Then servoController.toggleBOC8bit(pServo(9).Value, If(connect, 255, 0))
        If pEnable(10).Checked Then
            If connect Then servoController.toggleBattleSwitch_On(pServo(10).Value) Else servoController.toggleBattleSwitch_Off(pServo(10).Value)
        End If
        ' Eye brightness is set only on connect; on disconnect it is left as it was.
        If pEnable(11).Checked AndAlso connect Then servoController.setEyeBrightness(pServo(11).Value, pValue(0).Value)
        ' Sent on every call, whether or not any extra above was enabled.
        servoController.sendDMX()
        If pEnable(12).Checked Then
            Dim message() As Byte = System.Text.Encoding.ASCII.GetBytes(If(connect, "STOP", "PLAY"))
            ' Helmsman gets "STOP" while the puppet is live and "PLAY" after, as ASCII over UDP to
            ' its port on localhost.
            udpClient.Send(message, message.Length, "localhost", My.Settings.HelmsmanPort)
        End If
    End Sub

    Private Sub tmrPuppet_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPuppet.Tick
        ' A replay sends its own readings.
        If Not bolRePlay Then puppetOutput(currentReadings)
    End Sub

    ''' <summary>
    ''' Sends each enabled channel of reading: channels 0-5 (-1 to 1) between their minimum,
    ''' default and maximum, reversed when ticked; buttons 6-8 at their maximum when pressed (1),
    ''' else at their minimum.
    ''' </summary>
    Private Sub puppetOutput(ByVal reading() As Double)
        Dim value As Double
        For i = 0 To 8
            If pEnable(i).Checked Then
                value = reading(i)
                If i > 5 Then
                    ' A button sends its maximum when pressed (1) and its minimum otherwise. No
                    ' midpoint is used.
                    value = If(value = 1, CInt(pMax(i).Text), CInt(pMin(i).Text))
                Else
                    If pReverse(i).Checked Then value = -value
                    ' Each side of the default scales separately, so -1 reaches the minimum, 0 the
                    ' default and 1 the maximum. Example with min 1000, default 1500, max 2000:
                    ' 0.5 gives 1500 + 0.5 × 500 = 1750, -0.5 gives 1500 - 0.5 × 500 = 1250, and
                    ' ticking reverse turns 0.5 into 1250.
                    value = CInt(pDefault(i).Text) + value * If(value < 0, CInt(pDefault(i).Text) - CInt(pMin(i).Text), CInt(pMax(i).Text) - CInt(pDefault(i).Text))
                End If
                ' Math.Round on a Double rounds halves to even, so 1250.5 becomes 1250.
                servoController.moveOneServo(pServo(i).Value, Math.Round(value))
            End If
        Next
        ' DMX cards get the moves as one send after all channels are set.
        If cmbCard.Text.StartsWith("DMX") Then servoController.sendDMX()
    End Sub

#End Region

#Region "Recording"

    Private Sub picBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picBrowse.Click
        If LoadAudioFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            wmPlayer.URL = LoadAudioFile.FileName
            audioLoaded = True
        End If
    End Sub

    Private Sub picStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picStart.Click
        ' A positive adjustment takes more readings a second, so the motion lasts longer in VSA.
        If rbTimeAdjust.Checked Then dblFPS = 30 * (1 + numTimeAdj.Value / 100) Else dblFPS = 30
        ' A new recording overwrites the buffer from row 0.
        intReadings = 0
        intFPSCount = 0
        setRecordButtons(False)
        bolRecord = True
        DebugWriteLine("Recording at " & dblFPS & " FPS")
        ' The loop runs from the timer, so this click returns first.
        tmrRecord.Start()
    End Sub

    Private Sub tmrRecord_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRecord.Tick
        Dim reading() As Double
        Dim nextTick As Double
        ' Stopping the timer makes this tick run once; the loop below then keeps control, and
        ' DoEvents keeps the form alive.
        tmrRecord.Stop()
        If audioLoaded Then wmPlayer.Ctlcontrols.play()
        timeTotal.Reset()
        timeTotal.Start()
        ' Ends when the buffer's rows are full or when a Stop click, handled during waitUntil,
        ' clears bolRecord.
        Do While bolRecord AndAlso intReadings <= dblReadings.GetUpperBound(0)
            ' The deadline is measured before the reading is taken, so the time spent reading
            ' counts inside the interval. intTicksPermS turns milliseconds into Elapsed.Ticks
            ' units.
            nextTick = timeTotal.Elapsed.Ticks + dblWaitMS * intTicksPermS
            reading = currentReadings()
            For i = 0 To 8
                dblReadings(intReadings, i) = reading(i)
            Next
            intReadings += 1
            intFPSCount += 1
            waitUntil(nextTick)
        Loop
        ' Only a full buffer leaves bolRecord set here. A Stop click has already run
        ' picStop_Click.
        If bolRecord Then picStop_Click(Nothing, Nothing)
    End Sub

    Private Sub picStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picStop.Click
        If bolRecord Then
            ' The count is kept only after a recording, so stopping a replay does not change the
            ' recorded length.
            intReadingsTotal = intReadings
            DebugWriteLine("Recorded " & intReadingsTotal & " readings in " & timeTotal.Elapsed.TotalSeconds & " s")
        End If
        bolRecord = False
        bolRePlay = False
        tmrRecord.Stop()
        ' Stopping timeTotal also releases any pending waitUntil, which checks IsRunning.
        timeTotal.Stop()
        If audioLoaded Then wmPlayer.Ctlcontrols.stop()
        ' Restarts the joystick timer that a replay stops.
        If bolJoystickConnected Then tmrJoyStick.Start()
        setRecordButtons(True)
    End Sub

    Private Sub picReplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picReplay.Click
        Dim reading(8) As Double
        setRecordButtons(False)
        bolRePlay = True
        ' The joystick would overwrite the replayed axes.
        tmrJoyStick.Stop()
        If audioLoaded Then wmPlayer.Ctlcontrols.play()
        timeTotal.Reset()
        timeTotal.Start()
        ' Plays intReadingsTotal rows, so nothing is replayed before the first recording is
        ' stopped.
        For n = 0 To intReadingsTotal - 1
            If Not bolRePlay Then Exit For
            For i = 0 To 8
                reading(i) = dblReadings(n, i)
            Next
            valueX_Yaw = reading(0)
            valueY_Pitch = reading(1)
            valueZ_Roll = reading(2)
            For i = 0 To 2
                dblAxis(i) = reading(3 + i)
                ' A stored 1 becomes a pressed button again; any other value reads as released.
                bolBtns(i) = reading(6 + i) = 1
            Next
            updateCube(Me)
            ' tmrPuppet skips its own sends while bolRePlay is set, so only these replayed rows
            ' reach the card.
            If bolPuppet Then puppetOutput(reading)
            ' The readings were taken dblFPS times a second.
            waitUntil((n + 1) * 1000 / dblFPS * intTicksPermS)
        Next
        If bolRePlay Then picStop_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Keeps the form responsive until timeTotal reaches ticks, or Stop stops it.
    ''' </summary>
    Private Sub waitUntil(ByVal ticks As Double)
        ' Returns at once when timeTotal is not running, such as after picStop_Click.
        Do While timeTotal.IsRunning AndAlso timeTotal.Elapsed.Ticks < ticks
            ' Lets clicks and the other timers run while a record or replay loop holds the UI
            ' thread.
            Application.DoEvents()
            ' Sleeps briefly so the wait does not spin the CPU between checks.
            Sleep(1)
        Loop
    End Sub

    Private Sub setRecordButtons(ByVal idle As Boolean)
        ' Idle enables every recording button except Stop, and busy enables only Stop.
        picStart.Enabled = idle
        picReplay.Enabled = idle
        picSave.Enabled = idle
        picBrowse.Enabled = idle
        picStop.Enabled = Not idle
    End Sub

    Private Sub picSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picSave.Click
        dlgOutput.ShowDialog()
    End Sub

#End Region

End Class
