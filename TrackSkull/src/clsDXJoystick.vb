Imports Microsoft.DirectX.DirectInput

''' <summary>
''' The first attached game controller, read through DirectInput. New finds it and says through
''' Connected whether there was one; UpdateStatus polls it, and AxisA to AxisC (0 to 65535) and
''' Buttons then hold that reading.
''' </summary>
Public Class clsDXJoystick
    Private _device As Device
    Private _state As JoystickState

    Public Sub New()
        For Each instance As DeviceInstance In Manager.GetDevices(DeviceClass.GameControl, EnumDevicesFlags.AttachedOnly)
            _device = New Device(instance.InstanceGuid)
            _device.SetDataFormat(DeviceDataFormat.Joystick)
            _device.Acquire()
            UpdateStatus()
            Exit For
        Next
    End Sub

    Public ReadOnly Property Connected() As Boolean
        Get
            Return _device IsNot Nothing
        End Get
    End Property

    Public Sub UpdateStatus()
        _device.Poll()
        _state = _device.CurrentJoystickState
    End Sub

    Public ReadOnly Property AxisA() As Integer
        Get
            Return _state.X
        End Get
    End Property

    Public ReadOnly Property AxisB() As Integer
        Get
            Return _state.Y
        End Get
    End Property

    Public ReadOnly Property AxisC() As Integer
        Get
            Return _state.Z
        End Get
    End Property

    ''' <summary>
    ''' A button is down when the high bit of its byte is set.
    ''' </summary>
    Public ReadOnly Property Buttons(ByVal n As Integer) As Boolean
        Get
            Return (_state.GetButtons()(n) And &H80) <> 0
        End Get
    End Property

    Public Sub Release()
        If _device IsNot Nothing Then
            _device.Unacquire()
            _device.Dispose()
            _device = Nothing
        End If
    End Sub
End Class
