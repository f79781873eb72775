''' <summary>
''' Lets a user move one servo by hand through a single shared clsServoControl. Picking a controller
''' sets the allowed position range and, for some models, fixes the baud rate. Connect records the
''' card and port and opens the port; Go sends a servo number and position, then a DMX send for DMX
''' cards. The enabled state of the Connect, Disconnect and Go buttons tracks whether the port is
''' open.
''' </summary>
Public Class frmTest

    Public servoController As New clsServoControl

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        ' Both fields must be non-empty; their texts are passed on without conversion.
        If String.IsNullOrEmpty(txtServo.Text) Or String.IsNullOrEmpty(txtPosition.Text) Then
            MessageBox.Show("Please enter a Servo and Position #.", "Missing values", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            servoController.moveOneServo(txtServo.Text, txtPosition.Text)
            ' selectedCard is set on Connect; only names beginning with DMX trigger a send, so
            ' "LOR (DMX)" does not.
            If servoController.selectedCard.StartsWith("DMX") Then
                servoController.sendDMX()
            End If
        End If

    End Sub

    Private Sub frmTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        servoController.listPorts(cmbCOMPort.Items)
        cmbBaudRate.SelectedIndex = 0
        cmbCOMPort.SelectedIndex = 0
        ' When this changes the index, the controller's SelectedIndexChanged handler runs and
        ' loads that controller's range.
        cmbController.SelectedIndex = 0
    End Sub

    Private Sub frmTest_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' An enabled Disconnect button means the port is open, so the Disconnect handler is reused
        ' to close it; it does not use its arguments.
        If btnDisconnect.Enabled Then
            btnDisconnect_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub cmbController_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbController.SelectedIndexChanged

        ' Re-enabled first so that only the cases below can lock it; a controller name not listed
        ' keeps the previous min and max values.
        cmbBaudRate.Enabled = True

        'light-o-rama (single unit control - can't control multiple)
        Select Case cmbController.Text
            Case "miniSSC"
                servoController.minValue = 0
                servoController.maxValue = 254
            Case "SV203"
                servoController.minValue = 1
                servoController.maxValue = 255
            Case "Parallax"
                ' Parallax gets a fixed 38400 baud, so the rate is set and the combo locked.
                cmbBaudRate.Text = "38400"
                cmbBaudRate.Enabled = False
                servoController.minValue = 250
                servoController.maxValue = 1250
            Case "Pololu"
                servoController.minValue = 500
                servoController.maxValue = 5500
            Case "SSC32"
                servoController.minValue = 500
                servoController.maxValue = 2500
            Case "DMX 8bit"
                servoController.minValue = 0
                servoController.maxValue = 255
                cmbBaudRate.Enabled = False
            Case "DMX 16bit"
                servoController.minValue = 250
                servoController.maxValue = 1250
                cmbBaudRate.Enabled = False
            Case "DMX BoC"
                servoController.minValue = 250
                servoController.maxValue = 1250
                cmbBaudRate.Enabled = False
            Case "LOR" ' =  Light-o-Rama
                cmbBaudRate.Text = "57600"
                cmbBaudRate.Enabled = False
                servoController.minValue = 0
                servoController.maxValue = 100
            Case "LOR (DMX)"
                cmbBaudRate.Text = "57600"
                cmbBaudRate.Enabled = False
                servoController.minValue = 0
                servoController.maxValue = 255
        End Select
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        servoController.selectedCard = cmbController.Text
        servoController.selectedPort = cmbCOMPort.Text


        ' Card and port were already stored above, even when the port is refused here and the
        ' handler does nothing else.
        If clsServoControl.refusesPort(cmbController.Text, cmbCOMPort.Text) Then
            Exit Sub

        Else
            If cmbController.Text = "Parallax" Then
                servoController.setParallax38K4(cmbCOMPort.Text)
            End If
            If servoController.openPort(cmbCOMPort.Text, cmbBaudRate.Text) Then
                btnGo.Enabled = True
                btnDisconnect.Enabled = True
                ' Connect is disabled so it cannot be pressed again until Disconnect.
                btnConnect.Enabled = False
            Else
                MessageBox.Show("Unable to open comm port")
            End If
        End If

    End Sub

    Private Sub btnDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisconnect.Click
        ' Disabled before closing so that FormClosing will not run the disconnect a second time.
        btnDisconnect.Enabled = False
        servoController.closePort()
        btnConnect.Enabled = True
        btnGo.Enabled = False
    End Sub


    Private Sub cmbCOMPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCOMPort.SelectedIndexChanged
        ' Entries starting with ENTTEC lock the baud rate; picking a controller afterward
        ' re-enables it unless that controller's case locks it again.
        If cmbCOMPort.Text.StartsWith("ENTTEC") Then
            cmbBaudRate.Enabled = False
        Else
            cmbBaudRate.Enabled = True
        End If

    End Sub
End Class
