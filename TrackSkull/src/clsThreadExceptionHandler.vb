''' <summary>
''' Sends unhandled exceptions from the application domain and from UI threads to one report
''' routine. That routine puts a timestamped banner in front of the debug buffer and asks the user.
''' On Yes it sends the exception's message, trace, source and target site, the assembly version,
''' the settings file and the buffer as one body, with line breaks turned into &lt;br&gt;. If
''' building or sending fails, a failure notice appears instead.
''' </summary>
Public Class clsThreadExceptionHandler
    ' Handles the exception event.
    Public Sub UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        GenerateReport(CType(e.ExceptionObject, Exception))
    End Sub

    Public Sub ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        GenerateReport(e.Exception)
    End Sub

    Private Sub GenerateReport(ByVal e As Exception)
        Dim strError As String

        strError = Now & " -------------------START DEBUG OUPUT---------------------" & vbCrLf

        ' Reads indexes 0 through debugBufferSize inclusive, so the buffer needs debugBufferSize +
        ' 1 entries.
        For i = 0 To debugBufferSize
            strError += debugBuffer(i)
        Next

        If (MessageBox.Show("Sorry for the inconvenience. TrackSkull has encountered a Critical Error." & vbCrLf & vbCrLf & _
                            "Do you want to send an error report to RennoRen? This information will be sent anonymously, no personal information will be transmitted.", "Critical Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.Yes) Then
            Try
                Dim Sender As String, Subject As String

                Sender = "errorreports@mailhost.example"
                Subject = "TrackSkull Error Report"
                ' All of this runs inside the Try, so an unreadable settings.ini or a Nothing
                ' TargetSite ends in the failure notice instead of a second crash.
                SendEmail(Sender, Subject, _
                          "Message: " & e.Message & vbCrLf & _
                          "<br><br>Trace: " & e.StackTrace & vbCrLf & _
                          "<br><br>Source: " & e.Source & vbCrLf & _
                          "<br><br>TargetSite: " & e.TargetSite.ToString & vbCrLf & _
                          "<br><br>Version: " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & vbCrLf & vbCrLf & _
                          "<br><br>Settings: " & My.Computer.FileSystem.ReadAllText(strINIFilePath & "settings.ini").Replace(vbCrLf, "<br>") & "<br><br>" & strError.Replace(vbCrLf, "<br>"), " ")
                MessageBox.Show("The error report has been sent, you may need to re-start TrackSkull.", "Report Status")
            Catch x As Exception
                MessageBox.Show("Unable to send the error report, please make sure you are connected to the internet. You may need to re-start TrackSkull.", "Report Status")
            End Try
        Else
            MessageBox.Show("NO report has been sent. You may need to re-start TrackSkull.", "Report Status")
        End If
    End Sub
End Class
