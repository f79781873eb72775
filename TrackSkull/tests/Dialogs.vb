''' <summary>
''' Answers the modal dialogs that the program opens while a test runs, and keeps their texts.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly _answer As DialogResult
    Private ReadOnly _typed As String
    Private WithEvents _timer As New Timer With {.Interval = 250}

    ''' <summary>
    ''' Each dialog is closed with answer, after typed is entered in its text boxes.
    ''' </summary>
    Public Sub New(Optional ByVal answer As DialogResult = DialogResult.OK, Optional ByVal typed As String = Nothing)
        _answer = answer
        _typed = typed
        _timer.Start()
    End Sub

    Public ReadOnly Property All() As String
        Get
            Return String.Join(" | ", Texts)
        End Get
    End Property

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList
            If open.Modal Then
                ' A message box paints its message, which Mono keeps in a private field.
                Texts.Add(open.Text & ": " & String.Join(" ", open.GetType.GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                          .Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(open))))
                If _typed IsNot Nothing Then
                    For Each box In open.Controls.OfType(Of TextBox)()
                        box.Text = _typed
                    Next
                End If
                ' A file dialog takes its file name only through its own Save or Open button.
                Dim accept = open.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Save" Or b.Text = "Open")
                If accept IsNot Nothing And _answer = DialogResult.OK Then accept.PerformClick() Else open.DialogResult = _answer
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
