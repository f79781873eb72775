Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program's forms the way the program does and drives their handlers.
''' </summary>
Public Module Program
    Public ReadOnly Work As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "trackskull-tests-" & Process.GetCurrentProcess.Id)).FullName

    ''' <summary>
    ''' A fresh main window (the default instance that the dialogs read), loaded and shown, with
    ''' settings.ini in a folder of its own.
    ''' </summary>
    Public Function StartMain() As frmMain
        ' A window that a failed test left open is closed as the user would close it.
        For Each open In Application.OpenForms.OfType(Of frmMain).ToList
            open.Close()
        Next
        Global.TrackSkull.My.MyProject.Forms.frmMain = Nothing
        Global.TrackSkull.My.MyProject.Forms.dlgPuppetOptions = Nothing
        Global.TrackSkull.My.MyProject.Forms.dlgOutput = Nothing
        strINIFilePath = Directory.CreateDirectory(Path.Combine(Work, Guid.NewGuid.ToString)).FullName & Path.DirectorySeparatorChar
        ' The module state of a fresh start.
        bolFirst = True
        bolSlowJoyStick = False
        bolJoystickConnected = False
        bolPuppet = False
        audioLoaded = False
        intReadingsTotal = 0
        iFilterHT = 0
        iFilterJS = 0
        iRatio = 0
        dblMidYaw = 0
        dblMidPitch = 0
        dblMidRoll = 0
        Dim form As frmMain = Global.TrackSkull.My.MyProject.Forms.frmMain
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Calls a handler or other private method of target.
    ''' </summary>
    Public Function Run(ByVal target As Object, ByVal method As String, ParamArray args() As Object) As Object
        Return target.GetType.GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ''' <summary>
    ''' A control that target keeps private.
    ''' </summary>
    Public Function Part(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType.GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target, Nothing)
    End Function

    Public Sub Click(ByVal target As Object, ByVal handler As String)
        Run(target, handler, Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Keeps the forms running until condition holds; fails after seconds.
    ''' </summary>
    Public Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 5)
        Dim clock = Stopwatch.StartNew
        Do Until condition()
            If clock.Elapsed.TotalSeconds > seconds Then Throw New TimeoutException("The condition did not hold in time.")
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    ''' <summary>
    ''' The bytes that the FTDI stand-in was last sent.
    ''' </summary>
    Public Function DmxBytes(ByVal file As String) As Integer()
        Return System.IO.File.ReadAllText(file).Split({" "c, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(b) CInt(b)).ToArray
    End Function
End Module
