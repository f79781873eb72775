' Drives servos and lights through one of several controller types, either over a serial port or
' through an ENTTEC DMX interface held in a clsDMX instance. The caller sets selectedCard and
' picks a port: listPorts fills the choices and refusesPort checks the pairing. Then openPort
' resets the per-channel position cache and opens the serial port or the interface. moveOneServo
' chooses a packet builder by card name and skips repeated positions. DMX cards go through
' updateDMX, and sendDMX or sendDMXwWait call the interface's send. closePort releases whichever
' side the stored port name points to.
Imports System.IO.Ports

Public Class clsServoControl
    Private _port As New SerialPort
    Private _comPort As String
    Private _curCard As String

    ''' <summary>
    ''' One interface object serves probing, opening and every DMX write. getENTTECs calls Done
    ''' right after a successful Init, and openPort calls Done before calling Init again.
    ''' </summary>
    Private _openDMX As New clsDMX

    Private _intMax As Integer
    Private _intMin As Integer

    ''' <summary>
    ''' Last position sent on each channel, indexes 0 to 128. A value of -1 means unknown, so the
    ''' next move always goes out. A servo number outside this range makes moveOneServo throw.
    ''' </summary>
    Private _prevVal(0 To 128) As Integer

    ''' <summary>
    ''' Unit byte placed in the LOR packets and in LORStop, read again from pValue(1) on every
    ''' openPort call.
    ''' </summary>
    Private _unit As Byte

    Public Sub New()
        _comPort = ""
    End Sub

    Public ReadOnly Property isConnected() As Boolean
        Get
            ' The answer follows the prefix of the stored port name, not which device was last
            ' opened.
            If (_comPort.StartsWith("ENTTEC")) Then
                Return _openDMX.Connected
            Else
                Return _port.IsOpen
            End If
        End Get
    End Property

    Public ReadOnly Property getPorts() As String()
        Get
            Return SerialPort.GetPortNames
        End Get
    End Property

    Public ReadOnly Property getENTTECs() As Boolean
        Get
            ' Reading this property opens the interface and, when that works, releases it again at
            ' once. It answers True only when Init succeeds.
            If (_openDMX.Init(False, False)) Then
                _openDMX.Done(False)
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Fills a port list: the serial ports, then the ENTTEC entries when an interface answers.
    ''' </summary>
    Public Sub listPorts(ByVal items As ComboBox.ObjectCollection)
        items.Clear()
        items.AddRange(getPorts)
        Try
            ' Any error while probing is swallowed, so the list still holds the serial ports.
            If getENTTECs Then
                items.Add("ENTTEC_Open")
                items.Add("ENTTEC_Pro")
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Tells the user and answers True when card cannot go on port. Checks run in order: both are
    ''' needed, controllers whose name starts with "DMX" need an ENTTEC entry, and all others need
    ''' a serial port; "LOR (DMX)" counts as non-DMX here.
    ''' </summary>
    Public Shared Function refusesPort(ByVal card As String, ByVal port As String) As Boolean
        If String.IsNullOrEmpty(card) Or String.IsNullOrEmpty(port) Then
            MessageBox.Show("Please select a Controller and Port.", "Controller/Port Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf card.StartsWith("DMX") And Not port.StartsWith("ENTTEC") Then
            MessageBox.Show("DMX controllers must be connected via an ENTTEC port.")
        ElseIf Not card.StartsWith("DMX") And port.StartsWith("ENTTEC") Then
            MessageBox.Show("Non-DMX controllers must be connected via a com port (not ENTTEC).")
        Else
            Return False
        End If
        ' Each of the three refusal branches shows its message and then falls through to here.
        Return True
    End Function

    Public Property selectedCard() As String
        Get
            Return _curCard
        End Get
        Set(ByVal value As String)
            _curCard = value
        End Set
    End Property

    Public Property selectedPort() As String
        Get
            Return _comPort
        End Get
        Set(ByVal Value As String)
            _comPort = Value
        End Set
    End Property

    Public Property minValue() As Integer
        Get
            Return _intMin
        End Get
        Set(ByVal value As Integer)
            _intMin = value
        End Set
    End Property

    Public Property maxValue() As Integer
        Get
            Return _intMax
        End Get
        Set(ByVal value As Integer)
            _intMax = value
        End Set
    End Property

    Public Function openPort(ByVal CommPort As String, Optional ByVal BaudRate As Integer = 9600) As Boolean
        ' Resets the repeat cache so that the first move after opening is always written.
        For i = 0 To 128
            _prevVal(i) = -1
        Next

        _unit = Convert.ToByte(pValue(1).Value)

        ' The name is stored before opening, so isConnected and closePort follow it even when the
        ' open below fails.
        _comPort = CommPort
        ' closePort then releases only the interface, so an open serial port is closed here.
        If (CommPort.StartsWith("ENTTEC") And _port.IsOpen) Then _port.Close()

        If (CommPort = "ENTTEC_Open") Then
            If (_openDMX.Connected) Then _openDMX.Done(False)
            ' The Pro entry differs only in passing True as Init's first argument. When Init
            ' fails, control reaches the end and the function returns its default False.
            If (_openDMX.Init(False, True)) Then Return True
        ElseIf (CommPort = "ENTTEC_Pro") Then
            If (_openDMX.Connected) Then _openDMX.Done(False)
            If (_openDMX.Init(True, True)) Then Return True
        Else
            With _port
                If (.IsOpen) Then .Close()

                .PortName = CommPort
                .BaudRate = BaudRate
                .Parity = Parity.None
                .DataBits = 8
                .RtsEnable = False

                ' Parallax is framed with two stop bits and DTR low, and every other serial card
                ' gets one stop bit and DTR high. selectedCard must therefore be set before this
                ' call.
                If (_curCard = "Parallax") Then
                    .StopBits = StopBits.Two
                    .DtrEnable = False
                Else
                    .StopBits = StopBits.One
                    .DtrEnable = True
                End If

                Try
                    .Open()
                Catch ex As Exception
                    ' A port that cannot be opened, for example a missing or busy one, makes the
                    ' function return False.
                    Return False
                End Try

                openPort = True
            End With

            ' Discards whatever is already in the receive buffer so old bytes are not read later.
            _port.ReadExisting()
        End If
    End Function

    Public Sub closePort()
        ' This path passes True to Done, while the probe and reopen paths pass False.
        If (_comPort.StartsWith("ENTTEC")) Then
            If (_openDMX.Connected) Then _openDMX.Done(True)
        Else
            If (_port.IsOpen) Then _port.Close()
        End If
    End Sub

    Public Sub toggleBOC8bit(ByVal servo As Integer, ByVal pos As Integer)
        Dim cmbVal() As Byte

        ' BitConverter gives little-endian bytes on the usual Windows platforms, so index 0 is the
        ' low byte and 300 is sent as 44.
        cmbVal = BitConverter.GetBytes(pos)

        _openDMX.updateDMX(servo, cmbVal(0))
    End Sub

    Public Sub setEyeColors(ByVal servo As Integer, ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer)
        ' Red, green and blue go to the three channels after servo, each cut to its low byte.
        _openDMX.updateDMX(servo + 1, BitConverter.GetBytes(red)(0))
        _openDMX.updateDMX(servo + 2, BitConverter.GetBytes(green)(0))
        _openDMX.updateDMX(servo + 3, BitConverter.GetBytes(blue)(0))
    End Sub

    Public Sub setEyeBrightness(ByVal servo As Integer, ByVal value As Integer)
        _openDMX.updateDMX(servo, BitConverter.GetBytes(value)(0))
    End Sub

    ''' <summary>
    ''' Steps from 250 to 1250 in 21 increments of 50. Each step is followed by a 0.1 s pause and a
    ''' DMX send, so the sweep takes about 2.1 s. The off sweep runs the same steps in reverse.
    ''' </summary>
    Public Sub toggleBattleSwitch_On(ByVal servo As Integer)
        moveOneServo(servo, 250)
        sendDMXwWait()
        moveOneServo(servo, 300)
        sendDMXwWait()
        moveOneServo(servo, 350)
        sendDMXwWait()
        moveOneServo(servo, 400)
        sendDMXwWait()
        moveOneServo(servo, 450)
        sendDMXwWait()
        moveOneServo(servo, 500)
        sendDMXwWait()
        moveOneServo(servo, 550)
        sendDMXwWait()
        moveOneServo(servo, 600)
        sendDMXwWait()
        moveOneServo(servo, 650)
        sendDMXwWait()
        moveOneServo(servo, 700)
        sendDMXwWait()
        moveOneServo(servo, 750)
        sendDMXwWait()
        moveOneServo(servo, 800)
        sendDMXwWait()
        moveOneServo(servo, 850)
        sendDMXwWait()
        moveOneServo(servo, 900)
        sendDMXwWait()
        moveOneServo(servo, 950)
        sendDMXwWait()
        moveOneServo(servo, 1000)
        sendDMXwWait()
        moveOneServo(servo, 1050)
        sendDMXwWait()
        moveOneServo(servo, 1100)
        sendDMXwWait()
        moveOneServo(servo, 1150)
        sendDMXwWait()
        moveOneServo(servo, 1200)
        sendDMXwWait()
        moveOneServo(servo, 1250)
        sendDMXwWait()
    End Sub

    Public Sub toggleBattleSwitch_Off(ByVal servo As Integer)
        moveOneServo(servo, 1250)
        sendDMXwWait()
        moveOneServo(servo, 1200)
        sendDMXwWait()
        moveOneServo(servo, 1150)
        sendDMXwWait()
        moveOneServo(servo, 1100)
        sendDMXwWait()
        moveOneServo(servo, 1050)
        sendDMXwWait()
        moveOneServo(servo, 1000)
        sendDMXwWait()
        moveOneServo(servo, 950)
        sendDMXwWait()
        moveOneServo(servo, 900)
        sendDMXwWait()
        moveOneServo(servo, 850)
        sendDMXwWait()
        moveOneServo(servo, 800)
        sendDMXwWait()
        moveOneServo(servo, 750)
        sendDMXwWait()
        moveOneServo(servo, 700)
        sendDMXwWait()
        moveOneServo(servo, 650)
        sendDMXwWait()
        moveOneServo(servo, 600)
        sendDMXwWait()
        moveOneServo(servo, 550)
        sendDMXwWait()
        moveOneServo(servo, 500)
        sendDMXwWait()
        moveOneServo(servo, 450)
        sendDMXwWait()
        moveOneServo(servo, 400)
        sendDMXwWait()
        moveOneServo(servo, 350)
        sendDMXwWait()
        moveOneServo(servo, 300)
        sendDMXwWait()
        moveOneServo(servo, 250)
        sendDMXwWait()
    End Sub

    Public Sub Wait()
        Dim sw As New Stopwatch
        sw.Start()

        ' Elapsed.Ticks counts 100-nanosecond units, so 1,000,000 ticks is 0.1 s. DoEvents keeps
        ' the window responsive, which also lets other UI handlers run during the pause.
        Do While (sw.Elapsed.Ticks < 1000000)
            Application.DoEvents()
        Loop

        sw.Stop()
    End Sub

    Public Sub moveOneServo(ByVal servo As Integer, ByVal pos As Integer)
        ' Repeated positions are skipped to cut traffic. An unmatched card name sends nothing but
        ' still records the position.
        If (_prevVal(servo) = pos) Then Return

        With Me
            Select Case _curCard
                Case "miniSSC"
                    .MiniSSC(servo, pos)
                Case "SV203"
                    ' SV203 numbers servos and positions one higher, so servo 0 at 100 goes out as
                    ' SV1M101.
                    .SV203(servo + 1, pos + 1)
                Case "Parallax"
                    .Parallax(servo, pos)
                Case "Pololu"
                    .Pololu(servo, pos, 0)
                Case "SSC32"
                    .SSC32(servo, pos)
                Case "DMX 8bit"
                    ' Only the low byte is sent, so 8-bit DMX wraps any position above 255: 300
                    ' becomes 44.
                    _openDMX.updateDMX(servo, BitConverter.GetBytes(pos)(0))
                Case "DMX 16bit"
                    Dim cmbVal() As Byte

                    cmbVal = BitConverter.GetBytes(pos)

                    ' The high byte goes to servo and the low byte to the next channel: 1000
                    ' (0x03E8) puts 3 on servo and 232 on servo+1. DMX BoC uses the same split.
                    _openDMX.updateDMX(servo + 0, cmbVal(1))
                    _openDMX.updateDMX(servo + 1, cmbVal(0))
                Case "DMX BoC"
                    Dim cmbVal() As Byte

                    cmbVal = BitConverter.GetBytes(pos)

                    _openDMX.updateDMX(servo + 0, cmbVal(1))
                    _openDMX.updateDMX(servo + 1, cmbVal(0))
                Case "LOR"
                    .LOR(servo, pos)
                Case "LOR (DMX)"
                    .LOR_DMX(servo, pos)
            End Select
        End With

        _prevVal(servo) = pos
    End Sub

    Public Sub sendDMX()
        _openDMX.sendDMX()
    End Sub

    Public Sub sendDMXwWait()
        Wait()
        _openDMX.sendDMX()
    End Sub

    Public Sub setParallax38K4(ByVal ComPort As String)
        ' Opens at 2400 baud, sends a fixed 8-byte packet and closes. The packet's stop bits
        ' follow selectedCard as in any other open.
        openPort(ComPort, 2400)
        _port.Write(New Byte() {33, 83, 67, 83, 66, 82, 1, 13}, 0, 8)
        closePort()
    End Sub

#Region "Servo Commands"

    Private Sub MiniSSC(ByVal ServoNumber As Integer, ByVal ServoPos As Integer)
        Dim bPos() As Byte = BitConverter.GetBytes(ServoPos)
        Dim bServo() As Byte = BitConverter.GetBytes(ServoNumber)

        ' The frame is 255 followed by the low bytes of servo and position, so positions above 255
        ' wrap.
        _port.Write(New Byte() {255, bServo(0), bPos(0)}, 0, 3)
    End Sub

    Private Sub LOR(ByVal ServoNumber As Integer, ByVal ServoPos As Integer)
        ' Maps the position to 226 - 1.96 * pos: 0 gives 226, 50 gives 128 and 100 gives 30. CInt
        ' rounds the result to a whole number.
        Dim bPos() As Byte = BitConverter.GetBytes(CInt(196 - ServoPos * 1.96 + 30))
        ' The channel byte is the servo number plus 127, so servo 1 goes out as 128.
        Dim bServo() As Byte = BitConverter.GetBytes(ServoNumber + 127)

        DebugWriteLine(ServoPos & " -> " & bPos(0))
        _port.Write(New Byte() {0, _unit, 3, bPos(0), bServo(0), 0}, 0, 6)
    End Sub

    Private Sub LOR_DMX(ByVal ServoNumber As Integer, ByVal ServoPos As Integer)
        Dim bPos() As Byte = BitConverter.GetBytes(ServoPos)
        Dim bServo() As Byte = BitConverter.GetBytes(ServoNumber + 127)

        ' Uses the same frame as LOR, but with the position's raw low byte instead of the mapped
        ' value.
        _port.Write(New Byte() {0, _unit, 3, bPos(0), bServo(0), 0}, 0, 6)
    End Sub

    Public Sub LORPing()
        _port.Write(New Byte() {0, 255, &H81, &H56, 0}, 0, 5)
    End Sub

    Public Sub LORStart()
        _port.Write(New Byte() {0, 1, 51, 128, 19}, 0, 5)
    End Sub

    Public Sub LORStop()
        _port.Write(New Byte() {0, _unit, 65, 0, 0}, 0, 5)
    End Sub

    Private Sub SV203(ByVal ServoNumber As Integer, ByVal ServoPos As Integer)
        _port.Write("BD0" & vbCr + "SV" & ServoNumber & "M" & ServoPos & vbCr)
    End Sub

    Private Sub Parallax(ByVal ServoNumber As Integer, ByVal ServoPos As Integer)
        Dim bPos() As Byte = BitConverter.GetBytes(ServoPos)
        Dim bServo() As Byte = BitConverter.GetBytes(ServoNumber)

        ' The eleven-byte frame carries the servo's low byte and the position as low byte then
        ' high byte, so 750 goes out as 238, 2.
        _port.Write(New Byte() {33, 83, 67, bServo(0), 0, bPos(0), bPos(1), 13, 0, 0, 0}, 0, 11)
    End Sub

    Private Sub Pololu(ByVal ServoNumber As Integer, ByVal ServoPos As Integer, ByVal ServoSpeed As Integer)
        Dim p1(12) As Integer  'Number array for position calculation 
        Dim p2(5) As Integer
        Dim n1 As Integer
        Dim p3(6) As Integer
        Dim n As Integer
        Dim n2 As Integer
        Dim n3 As Integer

        p1(0) = 0
        p1(1) = 0
        p1(2) = 0
        p1(3) = 0
        p1(4) = 0

        p1(5) = 0
        p1(6) = 0
        p1(7) = 0
        p1(8) = 0
        p1(9) = 0

        p1(10) = 0
        p1(11) = 0
        p1(12) = 0

        Dim sD(12) As String 'String array to hold binary values

        Dim lc As Integer
        lc = 4096

        ' Splits ServoPos into 13 bits, most significant first, with p1(0) holding the 4096 bit
        ' and p1(12) the 1 bit. ServoPos is reduced to the remainder as the loop runs.
        For n = 0 To 12
            If ServoPos >= lc Then   'Binary conversion
                p1(n) = 1
                ServoPos -= lc
                sD(n) = "1"

            End If
            lc /= 2
        Next n

        ' p3 takes the low seven bits, and n2 rebuilds their value, which is the position mod 128.
        For n = 6 To 12 Step 1
            p3(n - 6) = p1(n)
        Next n
        n3 = 1
        For n = 6 To 0 Step -1
            If p3(n) = 1 Then
                n2 = n2 + n3
            End If
            n3 = n3 * 2
        Next n
        ' p2 takes the six high bits, and n1 rebuilds the position divided by 128. For 3000 this
        ' gives n1 = 23 and n2 = 56, since 23*128 + 56 = 3000.
        For n = 0 To 5 Step 1
            p2(n) = p1(n)
        Next n
        n3 = 1
        For n = 5 To 0 Step -1
            If p2(n) = 1 Then
                n1 = n1 + n3
            End If
            n3 = n3 * 2
        Next n

        Dim p2B() As Byte = BitConverter.GetBytes(n1)

        Dim n2B() As Byte = BitConverter.GetBytes(n2)
        Dim TC As Integer

        If ServoPos > 127 Then
            TC = 1
            ServoPos = ServoPos - 128
        End If

        Dim TCB() As Byte = BitConverter.GetBytes(TC)
        Dim SS() As Byte = BitConverter.GetBytes(ServoSpeed)
        Dim SN() As Byte = BitConverter.GetBytes(ServoNumber)

        ' A command-1 packet carrying the speed (0 when called from moveOneServo) comes before the
        ' command-4 packet that holds the two 7-bit halves.
        _port.Write(New Byte() {128, 1, 1, SN(0), SS(0)}, 0, 5)
        _port.Write(New Byte() {128, 1, 4, SN(0), p2B(0), n2B(0)}, 0, 6)
    End Sub

    Private Sub SSC32(ByVal ServoNumber As Integer, ByVal ServoPos As Integer)
        ' Sends a text command: servo 3 at 1500 goes out as #3 P1500 followed by a carriage
        ' return.
        _port.Write("#" & ServoNumber & " P" & ServoPos & vbCr)
    End Sub
#End Region


End Class
