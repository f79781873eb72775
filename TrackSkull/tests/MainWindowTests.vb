''' <summary>
''' The main window's own jobs: start, close, settings import and export, About, debug mode,
''' Test Communication and the filter picture.
''' </summary>
Public Class MainWindowTests
    <Fact>
    Public Sub StartWritesSettingsListsPortsAndDrawsTheCube()
        Dim form = StartMain()
        ' Starting writes settings.ini into the fresh folder StartMain chose, with 3600 as channel
        ' 0's maximum.
        Assert.True(File.Exists(strINIFilePath & "settings.ini"))
        Assert.Equal("3600", ReadKey("settings.ini", "Puppet", "pMax0"))
        ' A fresh clsServoControl gives the machine's ports, and the window's list starts with the
        ' same ports in the same order.
        Dim ports = New clsServoControl().getPorts
        Dim listed As ComboBox = Part(form, "cmbCOMPort")
        Assert.Equal(ports, listed.Items.Cast(Of String).Take(ports.Length))
        Dim cube As Bitmap = form.PictureBox1.Image
        ' The cube counts as drawn when at least one pixel of the picture is black.
        Assert.Contains(Color.Black.ToArgb, From x In Enumerable.Range(0, cube.Width), y In Enumerable.Range(0, cube.Height) Select cube.GetPixel(x, y).ToArgb)
        form.Close()
    End Sub

    <Fact>
    Public Sub ChoicesMadeBeforeCloseAreBackAtTheNextStart()
        Dim form = StartMain()
        Dim folder = strINIFilePath
        form.cmbCard.Text = "SSC32"
        Part(form, "cmbBaudRate").Text = "19200"
        form.cmbFilterHT.Text = "Filter 2"
        form.radCamera.Checked = True
        pMax(4).Text = "3500"
        form.Close()

        ' Clearing the default instance and resetting bolFirst starts the window again as at
        ' launch, so it reads the settings that the close saved into the same folder.
        Global.TrackSkull.My.MyProject.Forms.frmMain = Nothing
        bolFirst = True
        form = Global.TrackSkull.My.MyProject.Forms.frmMain
        form.Show()
        Assert.Equal("SSC32", form.cmbCard.Text)
        Assert.Equal("19200", Part(form, "cmbBaudRate").Text)
        Assert.Equal(2, iFilterHT)
        ' The camera was chosen, so the joystick is not in use.
        Assert.False(bolUseJoystick)
        Assert.Equal("3500", pMax(4).Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub ExportWritesSettingsAndImportOfAnEditedCopyLoadsIt()
        Dim form = StartMain()
        Dim copy = Path.Combine(Work, "exported.tss")
        form.cmbCard.Text = "Pololu"
        ' The file name is set in advance, and Dialogs presses the dialog's Save button so the
        ' handler writes to that path.
        form.SaveFileDialog.FileName = copy
        Using New Dialogs()
            Click(form, "ExportToolStripMenuItem_Click")
        End Using
        Assert.Contains("Card=Pololu", File.ReadAllText(copy))

        ' Changing the copy before importing shows that Import loads the file and not the window's
        ' current state.
        File.WriteAllText(copy, File.ReadAllText(copy).Replace("Card=Pololu", "Card=LOR"))
        form.OpenFileDialog.FileName = copy
        Using New Dialogs()
            Click(form, "ImportToolStripMenuItem_Click")
        End Using
        Assert.Equal("LOR", form.cmbCard.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub AboutTestCommunicationAndFilterLevelsOpenTheirWindows()
        Dim form = StartMain()
        Using shown As New Dialogs()
            Click(form, "AboutToolStripMenuItem_Click")
            Click(form, "TestCommunicationToolStripMenuItem_Click")
            Click(form, "btnFilter_Click")
            Assert.Contains("Version " & Global.TrackSkull.My.MyProject.Application.Info.Version.ToString, shown.All)
            Assert.Contains("Test Communication", shown.All)
            Assert.Contains("Filter Levels", shown.All)
        End Using
        form.Close()
    End Sub

    <Fact>
    Public Sub DebugModeWritesTheDebugFile()
        Dim form = StartMain()
        ' Debug mode writes to a fixed file at the root of drive C.
        Dim debugFile = "C:\TrackSkullDebug.txt"
        File.Delete(debugFile)
        Click(form, "DebugToolStripMenuItem_Click")
        Environment.SetEnvironmentVariable("DIRECTINPUT_FILE", Path.Combine(Work, "no joystick"))
        Using New Dialogs()
            Click(form, "btnJSConnect_Click")
        End Using
        debugToFile = False
        Assert.Contains("No joystick found", File.ReadAllText(debugFile))
        Assert.EndsWith("{DEBUG MODE}", form.Text)
        form.Close()
    End Sub
End Class
