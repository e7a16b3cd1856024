Imports System.Collections.Concurrent
Imports System.Reflection

''' <summary>
''' Mono's WinForms keeps to the first thread that touches it, so every test runs its form code
''' through Run on one thread. The main window is made once and never closed: closing it ends the
''' process.
''' </summary>
Public Module Ui
    Private ReadOnly _work As New BlockingCollection(Of Action)
    Private _thread As Threading.Thread
    Private _main As frmMain
    Private _answers As New Queue(Of Object)
    Private _timer As Timer
    Private _lastForm As Form
    Private _lastAnswer As Object

    ''' <summary>The texts of the message boxes answered since the last Answer call.</summary>
    Public Messages As New List(Of String)

    Public Sub Run(ByVal action As Action)
        SyncLock _work
            If _thread Is Nothing Then
                _thread = New Threading.Thread(Sub()
                                                   For Each item As Action In _work.GetConsumingEnumerable()
                                                       item()
                                                   Next
                                               End Sub)
                _thread.IsBackground = True
                _thread.SetApartmentState(Threading.ApartmentState.STA)
                _thread.Start()
            End If
        End SyncLock
        Dim failure As Exception = Nothing
        Dim done As New Threading.ManualResetEvent(False)
        _work.Add(Sub()
                      Try
                          action()
                      Catch ex As Exception
                          failure = ex
                      End Try
                      done.Set()
                  End Sub)
        done.WaitOne()
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub

    ''' <summary>
    ''' The main window, shown with no file open. Its settings file lies in a folder of its own.
    ''' </summary>
    Public Function Main() As frmMain
        If _main Is Nothing Then
            AppSettings2._configFilePath = TempFile("settings.xml")
            _main = New frmMain()
            _main.Show()
            Application.DoEvents()
        End If
        _main.ToolbarControl1.Items(3).PerformClick()
        ' What Application.Idle would run; Mono's DoEvents does not raise it.
        _main.UpdateToolbarState(_main, EventArgs.Empty)
        Application.DoEvents()
        Return _main
    End Function

    ''' <summary>
    ''' The next modal boxes get these answers, in order: a DialogResult, or for a file dialog the
    ''' path to type into it, or for an input box its text. Their texts are kept in Messages.
    ''' </summary>
    Public Sub Answer(ByVal ParamArray answers() As Object)
        If _timer Is Nothing Then
            _timer = New Timer() With {.Interval = 50}
            AddHandler _timer.Tick, AddressOf AnswerOpenDialogs
            _timer.Start()
        End If
        _answers = New Queue(Of Object)(answers)
        _lastForm = Nothing
        Messages.Clear()
    End Sub

    Private Sub AnswerOpenDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If Not form.Modal OrElse Not form.Visible Then Continue For
            Dim text As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' A dialog still open after its answer (a file dialog that was busy) is answered again.
            If form IsNot _lastForm Then
                If _answers.Count = 0 Then Continue For
                _lastForm = form
                _lastAnswer = _answers.Dequeue()
                ' A dialog shown again (Mono reuses their forms) takes the next answer.
                AddHandler form.VisibleChanged, AddressOf ForgetClosedDialog
                Messages.Add(If(text Is Nothing, form.Text, CStr(text.GetValue(form))))
            End If
            Dim answer As Object = _lastAnswer
            Dim controls As Control() = AllControls(form).ToArray()
            If TypeOf answer Is String Then
                ' A file dialog that is still being laid out is answered at a later tick; an input
                ' box takes the text in its text box.
                Dim fileName As Control = controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.Visible)
                If fileName Is Nothing Then fileName = controls.OfType(Of TextBox).FirstOrDefault()
                If fileName Is Nothing Then Continue For
                fileName.Text = CStr(answer)
                answer = DialogResult.OK
            End If
            ' A file dialog's own Open or Save button is pressed, so that it takes the typed name;
            ' pressed after this tick, so that a box it opens is answered at the next one.
            Dim button As Button = controls.OfType(Of Button).FirstOrDefault(Function(b) b.Visible AndAlso b.DialogResult = DialogResult.None AndAlso answer.Equals(DialogResult.OK) AndAlso {"Open", "Save", "OK"}.Contains(b.Text.Replace("&", "")))
            If text Is Nothing AndAlso button IsNot Nothing Then
                form.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
            Else
                form.DialogResult = DirectCast(answer, DialogResult)
            End If
        Next
    End Sub

    Private Sub ForgetClosedDialog(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is _lastForm AndAlso Not _lastForm.Visible Then _lastForm = Nothing
        RemoveHandler DirectCast(sender, Form).VisibleChanged, AddressOf ForgetClosedDialog
    End Sub

    Private Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>A file in the test's temporary folder.</summary>
    Public Function TempFile(ByVal name As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "app-tests-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, name)
    End Function

    ''' <summary>Calls one of the form's own handlers or methods by name.</summary>
    Public Function Invoke(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().InvokeMember(name, BindingFlags.InvokeMethod Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance, Nothing, target, args)
    End Function

    ''' <summary>Reads one of the form's private fields.</summary>
    Public Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function
End Module
