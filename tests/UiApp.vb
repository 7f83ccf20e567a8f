Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts telvaTo once through its own entry point (the application framework shows ATForm) and
''' lets the tests act on its UI thread and answer the dialogs it opens.
''' </summary>
Public Module UiApp
    Private _main As telvaTo.ATForm

    Public ReadOnly Property Main As telvaTo.ATForm
        Get
            If _main Is Nothing Then
                ' Mono's text box painting now and then throws IndexOutOfRangeException from Draw on the
                ' UI thread after a quick series of text changes; without a handler the application
                ' framework would end the program.
                AddHandler Application.ThreadException, Sub(s, e) Console.WriteLine("UI thread exception: " & e.Exception.ToString())
                Dim t As New Thread(Sub()
                                        Try
                                            GetType(telvaTo.ATForm).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
                                        Catch ex As ThreadAbortException
                                        Catch ex As Exception
                                            Console.WriteLine("telvaTo ended: " & ex.ToString())
                                        End Try
                                    End Sub)
                t.SetApartmentState(ApartmentState.STA)
                t.IsBackground = True
                t.Start()
                _main = DirectCast(WaitForForm(Function(f) TypeOf f Is telvaTo.ATForm AndAlso f.Visible), telvaTo.ATForm)
                Thread.Sleep(500)
            End If
            Return _main
        End Get
    End Property

    ''' <summary>Runs f on the main window's UI thread and returns its result.</summary>
    Public Function Ui(Of T)(f As Func(Of T)) As T
        Return DirectCast(Main.Invoke(f), T)
    End Function

    Public Sub UiDo(a As Action)
        Main.Invoke(a)
    End Sub

    Public Sub WaitUntil(cond As Func(Of Boolean), Optional timeoutMs As Integer = 15000)
        Dim limit As DateTime = DateTime.Now.AddMilliseconds(timeoutMs)
        While Not cond()
            If DateTime.Now > limit Then Throw New TimeoutException()
            Thread.Sleep(50)
        End While
    End Sub

    Public Function WaitForForm(match As Func(Of Form, Boolean), Optional timeoutMs As Integer = 15000) As Form
        Dim found As Form = Nothing
        WaitUntil(Function()
                      Try
                          found = Application.OpenForms.Cast(Of Form)().FirstOrDefault(match)
                      Catch ex As InvalidOperationException
                      End Try
                      Return found IsNot Nothing
                  End Function, timeoutMs)
        Return found
    End Function

    Public Function WaitForDialog(title As String, Optional timeoutMs As Integer = 15000) As Form
        Return WaitForForm(Function(f) f.Text = title AndAlso f.Visible, timeoutMs)
    End Function

    ''' <summary>Closes the dialog titled title with the given result, on the dialog's own thread.</summary>
    Public Sub Answer(title As String, result As DialogResult)
        Dim d As Form = WaitForDialog(title)
        d.Invoke(Sub() d.DialogResult = result)
        WaitUntil(Function() Not d.Visible)
    End Sub

    ''' <summary>All the text of a dialog's controls, joined. Mono's TextBox.Text now and then throws
    ''' NullReferenceException just after the dialog shows, so the read is tried again.</summary>
    Public Function DialogText(d As Form) As String
        Dim text As String = Nothing
        WaitUntil(Function()
                      Try
                          text = CStr(d.Invoke(Function() String.Join("|", AllControls(d).Select(Function(c) c.Text))))
                      Catch ex As NullReferenceException
                      End Try
                      Return text IsNot Nothing
                  End Function)
        Return text
    End Function

    Public Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>Types path into the file dialog titled title and confirms it.</summary>
    Public Sub AnswerFileDialog(title As String, path As String)
        Dim d As Form = WaitForDialog(title)
        d.Invoke(Sub()
                     Dim box As Control = AllControls(d).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                     box.Text = path
                     DirectCast(d.AcceptButton, Button).PerformClick()
                 End Sub)
        WaitUntil(Function() Not d.Visible)
    End Sub

    ''' <summary>Replaces the script in the editor (as typing would), then waits for the title to follow.</summary>
    Public Sub SetScript(text As String)
        UiDo(Sub() Main.RichTextBoxScript.Text = text.Replace(vbCrLf, vbLf))
    End Sub

    Public Function MsgText() As String
        Return Ui(Function() Main.TextBoxMsg.Text)
    End Function

    ''' <summary>Clears the message box and clicks the menu item that starts a run.</summary>
    Public Sub StartRun(item As Func(Of ToolStripMenuItem))
        UiDo(Sub()
                 Main.TextBoxMsg.Text = ""
                 item().PerformClick()
             End Sub)
    End Sub

    ''' <summary>Waits until the run is over; returns the message box's text.</summary>
    Public Function WaitRunEnd() As String
        WaitUntil(Function() Ui(Function() Main.ToolStripMenuItemRun.Enabled AndAlso Main.TextBoxMsg.Text <> ""), 120000)
        Return MsgText()
    End Function

    ''' <summary>Runs the script, answering the dialog titled answerTitle if one is given.</summary>
    Public Function RunScript(text As String, Optional answerTitle As String = Nothing, Optional answer As DialogResult = DialogResult.None) As String
        SetScript(text)
        StartRun(Function() Main.ToolStripMenuItemRun)
        If answerTitle IsNot Nothing Then UiApp.Answer(answerTitle, answer)
        Return WaitRunEnd()
    End Function

    Public Function TempDir() As String
        Dim d As String = IO.Path.Combine(IO.Path.GetTempPath(), "telvaTo.Tests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(d)
        Return d
    End Function
End Module
