Imports QuataDor

''' <summary>
''' The program's side of the camera. The camera collection and the vector come from the camera
''' server by ProgId; while a camera runs, each frame turns into the head pose (dblYaw, dblPitch,
''' dblRoll) and into valueX_Yaw, valueY_Pitch and valueZ_Roll relative to the centre.
''' </summary>
Public Class clsTrackIR
    Private _cameras As NPCameraCollection
    Private _vector As INPVector2
    Private _camera As NPCamera
    Private _form As frmMain
    Private WithEvents tmrCamera As New Timer With {.Interval = 10}

    Public Sub New()
        ' Without the camera server there is nothing to list, and the rest of the program runs on.
        Try
            _cameras = CreateObject("QuataDor.NPCameraCollection")
            _vector = CreateObject("QuataDor.NPVector2")
        Catch ex As Exception
            DebugWriteLine("Camera server not available: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The names of the attached cameras, in the collection's order.
    ''' </summary>
    Public Function getCameras() As String()
        Dim names As New List(Of String)
        If _cameras IsNot Nothing Then
            _cameras.Enum()
            For Each camera As NPCamera In _cameras
                names.Add("Camera " & names.Count + 1)
            Next
        End If
        Return names.ToArray
    End Function

    ''' <summary>
    ''' Stops the running camera, then opens and starts the one at index, drawing into form.
    ''' </summary>
    Public Sub startCamera(ByVal index As Integer, ByVal form As frmMain)
        Dim n As Integer = 0
        stopCamera()
        For Each camera As NPCamera In _cameras
            If n = index Then _camera = camera
            n += 1
        Next
        If _camera Is Nothing Then Return
        _form = form
        _camera.Open()
        ' Empty frames keep coming while the clip is out of view, so lblNoDots can show it.
        _camera.SetOption(NP_OPTION.SEND_EMPTY_FRAMES, True)
        _camera.SetLED(NP_LED.ILLUMINATION_LEDS, True)
        _camera.Start()
        tmrCamera.Start()
        DebugWriteLine("Camera " & index + 1 & " started")
    End Sub

    Public Sub stopCamera()
        tmrCamera.Stop()
        If _camera IsNot Nothing Then
            _camera.SetLED(NP_LED.ILLUMINATION_LEDS, False)
            _camera.Stop()
            _camera.Close()
            _camera = Nothing
        End If
    End Sub

    Private Sub tmrCamera_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrCamera.Tick
        Dim frame As NPCameraFrame = _camera.GetFrame(0)
        If frame Is Nothing Then Return

        _vector.Update(_camera, frame)
        Dim tracking As Boolean = CBool(_vector.Tracking)
        ' A replay sets the values itself.
        If tracking And Not bolRePlay Then
            dblYaw = _vector.Yaw
            dblPitch = _vector.Pitch
            dblRoll = _vector.Roll
            valueX_Yaw = headValue(dblYaw, dblMidYaw, valueX_Yaw)
            valueY_Pitch = headValue(dblPitch, dblMidPitch, valueY_Pitch)
            valueZ_Roll = headValue(dblRoll, dblMidRoll, valueZ_Roll)
            If Not bolUseJoystick Then updateCube(_form)
        End If
        _form.lblNoDots.Visible = Not tracking

        _camera.DrawFrame(frame, _form.Panel1.Handle.ToInt32)
        frame.Free()
        frameCountTMR += 1
    End Sub

    ''' <summary>
    ''' An angle in degrees relative to its centre, scaled so that 40 degrees gives 1 (updateCube
    ''' turns the cube by 40 times the value), clamped to -1..1, halved at Motion Ratio 1:2,
    ''' filtered at the Head Tracking level and smoothed with the previous value by intSmooth.
    ''' </summary>
    Private Function headValue(ByVal angle As Double, ByVal middle As Double, ByVal previous As Double) As Double
        Dim value As Double = Math.Max(-1, Math.Min(1, (angle - middle) / 40))
        If iRatio = 1 Then value /= 2
        value = FilterIt(value, iFilterHT)
        Return (previous * intSmooth + value) / (intSmooth + 1)
    End Function
End Class
