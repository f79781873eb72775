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

    ''' <summary>
    ''' The servoController and trackIR field initializers run before this body, so both objects
    ''' exist before InitializeComponent builds the controls. The joystick field stays Nothing until
    ''' it is assigned somewhere else.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes MyBase.Dispose run even if disposing the component list throws.
        ' Without it, the form's own handle and child controls would not be released on that path.
        Try
            ' disposing is False when this runs from the finalizer. Other managed objects may
            ' already be finalized then, so the component list is only disposed on an explicit
            ' Dispose call. components can also be Nothing when no non-visual components were
            ' added to it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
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
    ''' <summary>
    ''' Both OpenFileDialog here and SaveFileDialog share their names with their types. Inside this
    ''' class the bare name refers to the field, so the type must be written fully qualified.
    ''' </summary>
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog

End Class
