Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents radCamera As System.Windows.Forms.RadioButton
    Friend WithEvents rbTimeAdjust As System.Windows.Forms.RadioButton
    Friend WithEvents rbAudioSync As System.Windows.Forms.RadioButton
    Friend WithEvents picBrowse As System.Windows.Forms.PictureBox
    Friend WithEvents picStart As System.Windows.Forms.PictureBox
    Friend WithEvents picStop As System.Windows.Forms.PictureBox
    Friend WithEvents picReplay As System.Windows.Forms.PictureBox
    Friend WithEvents picSave As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents mnuContextEYES As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RedROr1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GreenGOr2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BlueBOr3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AmberAOr4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OrangeOOr5ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CyanCOr6ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MagentaMOr7ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PurplePOr8ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TealTOr9ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BlackBOr0ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BrightnessKeyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Off0ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SlowStrobe1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FastStrobe2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Dimmest3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Dimmer4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Dim5ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Moderate6ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Bright7ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Brighter8ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Brightest9ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblBright As System.Windows.Forms.Label
    Friend WithEvents TriggersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DebugToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbRatio As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblNoDots As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
End Class
