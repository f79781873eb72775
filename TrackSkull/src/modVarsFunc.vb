' Holds the program's shared global state and a few helpers. DebugWriteLine sends each message to
' a file or to the debugger and also stores it in a fixed-size ring buffer. Initialize copies
' references to the option dialogs' controls into arrays with the same index layout, so each
' channel can be handled by index in a loop. updateCube reads either the tracker angles or the
' joystick axes, turns them into cube rotations and redraws the cube. mainCube and drawOrigin must
' be assigned, and Initialize must run, before code reads the cube or the control arrays.
Imports System.Drawing.Drawing2D
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Collections.Specialized


Module modVarsFunc
    Public debugCnt As Integer

    ''' <summary>
    ''' When True, every message is appended to a fixed file on drive C; when False, it goes to the
    ''' Debug output.
    ''' </summary>
    Public debugToFile As Boolean = False

    Public debugBufferSize As Integer = 500
    ''' <summary>
    ''' The bound is an upper index, so the array has 501 slots, 0 through 500.
    ''' </summary>
    Public debugBuffer(debugBufferSize) As String

    Public bolFirst As Boolean = True

    ''' <summary>
    ''' The timestamped text is written out first and then stored at the next ring-buffer slot, so
    ''' older entries are overwritten in a circle.
    ''' </summary>
    Public Sub DebugWriteLine(msg As String)
        If debugToFile Then
            My.Computer.FileSystem.WriteAllText("C:\TrackSkullDebug.txt", Now & " - " & msg & vbCrLf, True)
        Else
            Debug.WriteLine(Now & " - " & msg)
        End If
        ' The index moves before the write, so the first message goes to slot 1. When debugCnt is
        ' 500, the next call resets it to 0 and writes slot 0. Slot 0 is only used after the first
        ' wrap.
        If debugCnt < debugBufferSize Then
            debugCnt += 1
        Else
            debugCnt = 0
        End If

        debugBuffer(debugCnt) = Now & " - " & msg & vbCrLf
    End Sub


    Public frameCountTMR As Long
    Public frameCountAvgTMR As Long
    Public mainCube As Cube
    Public drawOrigin As Point
    Public timeTotal As New Stopwatch
    Public valueX_Yaw As Double = 0
    Public valueY_Pitch As Double = 0
    Public valueZ_Roll As Double = 0
    Public dblRoll As Double
    Public dblPitch As Double
    Public dblYaw As Double
    Public dblMidRoll As Double
    Public dblMidPitch As Double
    Public dblMidYaw As Double
    Public intFPSCount As Integer = 0
    Public intSmooth As Integer = 0
    Public bolRecord As Boolean = False
    Public bolPuppet As Boolean = False
    Public bolUseJoystick As Boolean = True
    Public bolRePlay As Boolean = False
    ''' <summary>
    ''' This is the .NET tick rate, where one tick is 100 ns, so Stopwatch or TimeSpan ticks divided
    ''' by this value give milliseconds.
    ''' </summary>
    Public Const intTicksPermS As Integer = 10000
    ''' <summary>
    ''' This call blocks the calling thread for the given number of milliseconds.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    Public dblWaitMS As Double = 31.5
    Public dblFPS As Double = 30
    ''' <summary>
    ''' There are 50001 rows (0..50000) and 9 columns (0..8) per reading.
    ''' </summary>
    Public dblReadings(50000, 8) As Double
    Public intReadings As Integer = 0
    Public intReadingsTotal As Integer = 0
    Public timeSetting As Boolean = True
    Public audioLoaded As Boolean
    Public bolJoystickConnected As Boolean = False
    Public bolSlowJoyStick As Boolean = False
    ''' <summary>
    ''' There are four axis slots (0..3). updateCube reads only 0 to 2.
    ''' </summary>
    Public dblAxis(3) As Double
    Public bolBtns(3) As Boolean
    Public bolTwist As Boolean = False
    Public bolVJoy As Boolean = False


#Region "CheckBoxes"
    ''' <summary>
    ''' In both dialogs, index 0-2 is X/Y/Z, 3-5 is JS1-JS3 and 6-8 is JSB1-JSB3. The puppet dialog
    ''' adds 9-12. A slot with no matching control gets a new control that is not on any form, so
    ''' loops over all indices do not meet Nothing.
    ''' </summary>
    Public Sub Initialize()
        With dlgPuppetOptions
            pEnable(0) = .chkEnX
            pEnable(1) = .chkEnY
            pEnable(2) = .chkEnZ
            pEnable(3) = .chkEnJS1
            pEnable(4) = .chkEnJS2
            pEnable(5) = .chkEnJS3
            pEnable(6) = .chkEnJSB1
            pEnable(7) = .chkEnJSB2
            pEnable(8) = .chkEnJSB3
            pEnable(9) = .chkEnPWR
            pEnable(10) = .chkEnBS
            pEnable(11) = .chkEYE
            pEnable(12) = .chkEnHSync

            pServo(0) = .numX
            pServo(1) = .numY
            pServo(2) = .numZ
            pServo(3) = .numJS1
            pServo(4) = .numJS2
            pServo(5) = .numJS3
            pServo(6) = .numJSB1
            pServo(7) = .numJSB2
            pServo(8) = .numJSB3
            pServo(9) = .numPWR
            pServo(10) = .numBS
            pServo(11) = .numEye
            ' HSync has an enable checkbox but no servo number, so a new NumericUpDown fills this
            ' slot.
            pServo(12) = New NumericUpDown

            pMax(0) = .txtMaxX
            pMax(1) = .txtMaxY
            pMax(2) = .txtMaxZ
            pMax(3) = .txtMaxJS1
            pMax(4) = .txtMaxJS2
            pMax(5) = .txtMaxJS3
            pMax(6) = .txtMaxJSB1
            pMax(7) = .txtMaxJSB2
            pMax(8) = .txtMaxJSB3
            pMax(9) = New TextBox
            pMax(10) = New TextBox
            pMax(11) = New TextBox
            pMax(12) = New TextBox

            pDefault(0) = .txtDfltX
            pDefault(1) = .txtDfltY
            pDefault(2) = .txtDfltZ
            pDefault(3) = .txtDfltJS1
            pDefault(4) = .txtDfltJS2
            pDefault(5) = .txtDfltJS3
            pDefault(6) = New TextBox
            pDefault(7) = New TextBox
            pDefault(8) = New TextBox
            pDefault(9) = New TextBox
            pDefault(10) = New TextBox
            pDefault(11) = New TextBox
            pDefault(12) = New TextBox

            pMin(0) = .txtMinX
            pMin(1) = .txtMinY
            pMin(2) = .txtMinZ
            pMin(3) = .txtMinJS1
            pMin(4) = .txtMinJS2
            pMin(5) = .txtMinJS3
            pMin(6) = .txtMinJSB1
            pMin(7) = .txtMinJSB2
            pMin(8) = .txtMinJSB3
            pMin(9) = New TextBox
            pMin(10) = New TextBox
            pMin(11) = New TextBox
            pMin(12) = New TextBox

            pReverse(0) = .chkRevX
            pReverse(1) = .chkRevY
            pReverse(2) = .chkRevZ
            pReverse(3) = .chkRevJS1
            pReverse(4) = .chkRevJS2
            pReverse(5) = .chkRevJS3
            pReverse(6) = New CheckBox
            pReverse(7) = New CheckBox
            pReverse(8) = New CheckBox
            pReverse(9) = New CheckBox
            pReverse(10) = New CheckBox
            pReverse(11) = New CheckBox
            pReverse(12) = New CheckBox

            ' Only indices 0 and 1 of pValue are set here. Index 2 stays Nothing.
            pValue(0) = .numEyeVal
            pValue(1) = .numLORUnit
        End With

        With dlgOutput
            oEnable(0) = .chkEnX
            oEnable(1) = .chkEnY
            oEnable(2) = .chkEnZ
            oEnable(3) = .chkEnJS1
            oEnable(4) = .chkEnJS2
            oEnable(5) = .chkEnJS3
            oEnable(6) = .chkEnJSB1
            oEnable(7) = .chkEnJSB2
            oEnable(8) = .chkEnJSB3

            oServo(0) = .numX
            oServo(1) = .numY
            oServo(2) = .numZ
            oServo(3) = .numJS1
            oServo(4) = .numJS2
            oServo(5) = .numJS3
            oServo(6) = .numJSB1
            oServo(7) = .numJSB2
            oServo(8) = .numJSB3

            oMax(0) = .txtMaxX
            oMax(1) = .txtMaxY
            oMax(2) = .txtMaxZ
            oMax(3) = .txtMaxJS1
            oMax(4) = .txtMaxJS2
            oMax(5) = .txtMaxJS3
            oMax(6) = .txtMaxJSB1
            oMax(7) = .txtMaxJSB2
            oMax(8) = .txtMaxJSB3

            oDefault(0) = .txtDfltX
            oDefault(1) = .txtDfltY
            oDefault(2) = .txtDfltZ
            oDefault(3) = .txtDfltJS1
            oDefault(4) = .txtDfltJS2
            oDefault(5) = .txtDfltJS3
            oDefault(6) = New TextBox
            oDefault(7) = New TextBox
            oDefault(8) = New TextBox

            oMin(0) = .txtMinX
            oMin(1) = .txtMinY
            oMin(2) = .txtMinZ
            oMin(3) = .txtMinJS1
            oMin(4) = .txtMinJS2
            oMin(5) = .txtMinJS3
            oMin(6) = .txtMinJSB1
            oMin(7) = .txtMinJSB2
            oMin(8) = .txtMinJSB3

            oReverse(0) = .chkRevX
            oReverse(1) = .chkRevY
            oReverse(2) = .chkRevZ
            oReverse(3) = .chkRevJS1
            oReverse(4) = .chkRevJS2
            oReverse(5) = .chkRevJS3
            oReverse(6) = New CheckBox
            oReverse(7) = New CheckBox
            oReverse(8) = New CheckBox

            ' Only index 1 of oValue is set here. Indices 0 and 2 stay Nothing.
            oValue(1) = .numLORUnit
        End With
    End Sub
    ''' <summary>
    ''' These arrays have upper bound 12, so they hold 13 elements and match indices 0-12 in
    ''' Initialize. The o arrays below have bound 8, giving nine output channels.
    ''' </summary>
    Public pEnable(12) As CheckBox
    Public pServo(12) As NumericUpDown
    Public pMax(12) As TextBox
    Public pMin(12) As TextBox
    Public pDefault(12) As TextBox
    Public pReverse(12) As CheckBox
    Public pValue(2) As NumericUpDown

    Public oEnable(8) As CheckBox
    Public oServo(8) As NumericUpDown
    Public oMax(8) As TextBox
    Public oMin(8) As TextBox
    Public oDefault(8) As TextBox
    Public oReverse(8) As CheckBox
    Public oValue(2) As NumericUpDown
#End Region

    ''' <summary>
    ''' When bolUseJoystick is False, it uses the tracker's pitch, yaw and roll. Otherwise it uses
    ''' joystick axes 1, 0 and 2. Each value is scaled by 40, with the signs set per axis. For
    ''' example, dblAxis(0) = 0.5 gives RotateY = -20. The image from drawCube then replaces
    ''' PictureBox1's image.
    ''' </summary>
    Public Sub updateCube(ByRef sender As frmMain)
        If Not bolUseJoystick Then
            mainCube.RotateX = valueY_Pitch * 40
            mainCube.RotateY = valueX_Yaw * -40
            mainCube.RotateZ = valueZ_Roll * -40
        Else
            mainCube.RotateX = dblAxis(1) * -40
            mainCube.RotateY = dblAxis(0) * -40
            mainCube.RotateZ = dblAxis(2) * -40
        End If

        sender.PictureBox1.Image = mainCube.drawCube(drawOrigin)
    End Sub

#Region "Functions"
    ''' <summary>
    ''' This client is created when the module loads and is not bound or connected here.
    ''' </summary>
    Public udpClient As New UdpClient
    ''' <summary>
    ''' 65535 is the largest unsigned 16-bit value.
    ''' </summary>
    Public Const maxJSValue As Integer = 65535
    Public iFilterHT As Integer
    Public iFilterJS As Integer
    Public iRatio As Integer
    ''' <summary>
    ''' Members have no explicit values, so they are numbered 0, 1, 2… in order. Inserting or
    ''' reordering members changes those numbers.
    ''' </summary>
    Public Enum NP_OBJECT_COLOR_OPTION
        ALL_SAME
        TRACKED_ONLY
        SHADE_BY_RANK
        VECTOR
        VECTOR_SHADE_BY_RANK
    End Enum
    Public Enum NP_LED
        ILLUMINATION_LEDS
        GREEN_LED_STATUS
        RED_LED
        BLUE_LED
    End Enum

    Public Enum NP_OPTION
        STATUS_GREEN_ON_TRACKING
        TRACKED_OBJECT_COLOR
        UNTRACKED_OBJECTS_COLOR
        OBJECT_COLOR_OPTION
        DRAW_SCALE
        THRESHOLD
        OBJECT_MASS_WEIGHT
        OBJECT_RATIO_WEIGHT
        PROXIMITY_WEIGHT
        STATIC_COUNT_WEIGHT
        SCREEN_CENTER_WEIGHT
        LAST_OBJECT_TRACKED_WEIGHT

        OBJECT_MASS_MIN
        OBJECT_MASS_MAX
        OBJECT_MASS_IDEAL
        OBJECT_MASS_OUT_OF_RANGE

        OBJECT_RATIO_MIN
        OBJECT_RATIO_MAX
        OBJECT_RATIO_IDEAL
        OBJECT_RATIO_OUT_OF_RANGE

        PROXIMITY_MIN
        PROXIMITY_MAX
        PROXIMITY_IDEAL
        PROXIMITY_OUT_OF_RANGE

        STATIC_COUNT_MIN
        STATIC_COUNT_MAX
        STATIC_COUNT_IDEAL
        STATIC_COUNT_OUT_OF_RANGE

        SCREEN_CENTER_MIN
        SCREEN_CENTER_MAX
        SCREEN_CENTER_IDEAL
        SCREEN_CENTER_OUT_OF_RANGE

        LAST_OBJECT_MIN
        LAST_OBJECT_MAX
        LAST_OBJECT_IDEAL
        LAST_OBJECT_OUT_OF_RANGE

        STATUS_GREEN_ON_START
        ILLUMINATION_LEDS_ON_START
        CAMERA_ROTATION
        MIRROR_X
        MIRROR_Y
        SEND_EMPTY_FRAMES
        CAMERA_ID
        FRAME_RATE
        EXPOSURE
        VIDEO_TYPE
        INTENSITY
        FRAME_DECIMATION
        MINIMUM_SEGMENT_LENGTH
        MAXIMUM_SEGMENT_LENGTH
        WINDOW_EXTENTS_X
        WINDOW_EXTENTS_X_END
        WINDOW_EXTENTS_Y
        WINDOW_EXTENTS_Y_END
        RESET_FRAME_COUNT
        NUMERIC_DISPLAY_OFF
        SEND_FRAME_MASK
        TEXT_OVERLAY_OPTION
        SCORING_ENABLED
        GRAYSCALE_DECIMATION
        OBJECT_CAP
    End Enum

    ''' <summary>
    ''' The four bytes share storage with Value. On little-endian Windows, Value = Alpha&lt;&lt;24 |
    ''' Red&lt;&lt;16 | Green&lt;&lt;8 | Blue, so Blue=1 and all other bytes 0 gives Value=1.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit)> _
    Public Structure NPColor
        <Runtime.InteropServices.FieldOffset(0)> Public Blue As Byte
        <Runtime.InteropServices.FieldOffset(1)> Public Green As Byte
        <Runtime.InteropServices.FieldOffset(2)> Public Red As Byte
        <Runtime.InteropServices.FieldOffset(3)> Public Alpha As Byte
        <Runtime.InteropServices.FieldOffset(0)> Public Value As Integer
    End Structure
    ''' <summary>
    ''' Same overlay as NPColor, but red is in the lowest byte: Value = Alpha&lt;&lt;24 |
    ''' Blue&lt;&lt;16 | Green&lt;&lt;8 | Red.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit)> _
    Public Structure ARGBColor
        <Runtime.InteropServices.FieldOffset(0)> Public Red As Byte
        <Runtime.InteropServices.FieldOffset(1)> Public Green As Byte
        <Runtime.InteropServices.FieldOffset(2)> Public Blue As Byte
        <Runtime.InteropServices.FieldOffset(3)> Public Alpha As Byte
        <Runtime.InteropServices.FieldOffset(0)> Public Value As Integer
    End Structure

    ''' <summary>
    ''' Each level keeps the input's sign and applies a steeper curve. For v = -0.25, level 1 gives
    ''' -0.125, level 2 gives -0.0625 and level 3 gives -0.015625. Any other level returns v
    ''' unchanged. For |v| &lt; 1 the curves shrink values, and values nearer zero shrink more in
    ''' proportion. For |v| &gt; 1 they enlarge values.
    ''' </summary>
    Public Function FilterIt(ByVal value As Double, ByVal level As Integer) As Double
        Select Case level
            Case 1
                ' Multiplying the square root of |value| by value gives sign(value)·|value|^1.5.
                Return Math.Sqrt(Math.Abs(value)) * value
            Case 2
                Return Math.Abs(value) * value
            Case 3 'value = cube(value)
                Return value * value * value
            Case Else   'raw input
                Return value
        End Select
    End Function

    ''' <summary>
    ''' The Return inside the loop means only the first interface's description and hardware address
    ''' are given. "N/A" is returned only when the system reports no interfaces.
    ''' </summary>
    Public Function GetMACaddress() As String
        Dim nics() As System.Net.NetworkInformation.NetworkInterface
        Dim intCnt As Integer
        nics = NetworkInterface.GetAllNetworkInterfaces
        For intCnt = 0 To nics.Length - 1
            With nics(intCnt)
                Return .Description & " " & .GetPhysicalAddress.ToString
            End With
        Next
        Return "N/A"
    End Function

    ''' <summary>
    ''' UploadValues sends the fields as an HTTP form POST and waits for the reply. The reply is
    ''' decoded as ASCII and logged. Network errors raise WebException, which is not caught here.
    ''' Returning Nothing from a Boolean function gives False whatever the response.
    ''' </summary>
    Public Function SendEmail(ByVal Email As String, ByVal Subject As String, ByVal Message As String, Optional ByVal HTML As String = " ") As Boolean
        Dim WebClient As New WebClient()
        Dim Params As New NameValueCollection()
        Params.Add("MailEmail", Email)
        Params.Add("MailSubject", Subject)
        Params.Add("MailMessage", Message)
        Params.Add("MailHTML", Message)
        Dim Result As Byte() = WebClient.UploadValues("http://crashreports.example/sendcrash.php", Params)
        DebugWriteLine("Response received was :" & vbCr & System.Text.Encoding.ASCII.GetString(Result))
        Return Nothing
    End Function
#End Region

End Module
