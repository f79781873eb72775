Imports System.Threading
Imports FTD2XX_NET

''' <summary>
''' Drives an ENTTEC DMX interface through FTDI's driver. An Open DMX (Init(False, ...)) has no
''' processor of its own, so while connected a thread keeps sending the universe; a DMX USB Pro
''' (Init(True, ...)) is sent the universe as a message on each sendDMX.
''' </summary>
Public Class clsDMX
    Private _ftdi As New FTDI
    Private _pro As Boolean
    Private _connected As Boolean
    Private _refresh As Thread

    ''' <summary>
    ''' Index 0 is the DMX start code, always 0; channels 1 to 512 follow.
    ''' </summary>
    Private _universe(512) As Byte

    Public ReadOnly Property Connected() As Boolean
        Get
            Return _connected
        End Get
    End Property

    ''' <summary>
    ''' Opens the first interface. With connect False it only opens it, as a probe that the caller
    ''' ends with Done; with True the universe starts going out.
    ''' </summary>
    Public Function Init(ByVal pro As Boolean, ByVal connect As Boolean) As Boolean
        _pro = pro
        If _ftdi.OpenByIndex(0) <> FTDI.FT_STATUS.FT_OK Then Return False
        _ftdi.SetBaudRate(250000)
        _ftdi.SetDataCharacteristics(FTDI.FT_DATA_BITS.FT_BITS_8, FTDI.FT_STOP_BITS.FT_STOP_BITS_2, FTDI.FT_PARITY.FT_PARITY_NONE)
        If connect Then
            Array.Clear(_universe, 0, _universe.Length)
            _connected = True
            If Not pro Then
                _refresh = New Thread(AddressOf refreshLoop)
                _refresh.IsBackground = True
                _refresh.Start()
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Stops sending and closes the interface; with blackout True every channel is sent as 0 first.
    ''' </summary>
    Public Sub Done(ByVal blackout As Boolean)
        If blackout AndAlso _connected Then
            Array.Clear(_universe, 0, _universe.Length)
            sendDMX()
        End If
        _connected = False
        If _refresh IsNot Nothing Then _refresh.Join()
        _refresh = Nothing
        SyncLock _ftdi
            _ftdi.Close()
        End SyncLock
    End Sub

    Public Sub updateDMX(ByVal channel As Integer, ByVal value As Byte)
        If channel >= 1 AndAlso channel <= 512 Then _universe(channel) = value
    End Sub

    Public Sub sendDMX()
        If Not _ftdi.IsOpen Then Return
        Dim written As UInteger
        SyncLock _ftdi
            If _pro Then
                ' Output Only Send DMX Packet: 0x7E, label 6, data length (LSB first), data, 0xE7.
                Dim msg(_universe.Length + 4) As Byte
                msg(0) = &H7E
                msg(1) = 6
                msg(2) = CByte(_universe.Length And &HFF)
                msg(3) = CByte(_universe.Length >> 8)
                Array.Copy(_universe, 0, msg, 4, _universe.Length)
                msg(msg.Length - 1) = &HE7
                _ftdi.Write(msg, msg.Length, written)
            Else
                ' A break, then the start code and the channels.
                _ftdi.SetBreak(True)
                _ftdi.SetBreak(False)
                _ftdi.Write(_universe, _universe.Length, written)
            End If
        End SyncLock
    End Sub

    Private Sub refreshLoop()
        Do While _connected
            sendDMX()
            Thread.Sleep(25)
        Loop
    End Sub
End Class
