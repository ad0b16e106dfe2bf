Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs test code on one thread with a message loop, where the program's default windows live,
''' and answers the modal dialogs that the code opens.
''' </summary>
Module Ui
    Private Invoker As Control

    ''' <summary>
    ''' Runs Work on the window thread and returns what each dialog it opened said. A message box is
    ''' closed; a file dialog is given FileName, or cancelled when that is Nothing.
    ''' </summary>
    Public Function Run(ByVal Work As Action, Optional ByVal FileName As String = Nothing) As List(Of String)
        If Invoker Is Nothing Then
            Dim Ready As New ManualResetEvent(False)
            Dim Loop1 As New Thread(Sub()
                                        Invoker = New Control()
                                        Invoker.CreateControl()
                                        Ready.Set()
                                        Application.Run()
                                    End Sub)
            Loop1.IsBackground = True
            Loop1.SetApartmentState(ApartmentState.STA)
            Loop1.Start()
            Ready.WaitOne()
        End If
        Dim Seen As New List(Of String)
        Dim Failure As Exception = Nothing
        Invoker.Invoke(Sub()
                           Dim Tick As New System.Windows.Forms.Timer With {.Interval = 50}
                           AddHandler Tick.Tick, Sub() Answer(Seen, FileName)
                           Tick.Start()
                           Try
                               Work()
                           Catch ex As Exception
                               Failure = ex
                           Finally
                               Tick.Dispose()
                           End Try
                       End Sub)
        If Failure IsNot Nothing Then ExceptionDispatchInfo.Capture(Failure).Throw()
        Return Seen
    End Function

    Private Sub Answer(ByVal Seen As List(Of String), ByVal FileName As String)
        For Each Open As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not Open.Modal OrElse Open.IsDisposed Then Continue For
            Dim Message As FieldInfo = Open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If Message IsNot Nothing Then
                Seen.Add(Message.GetValue(Open))
                Open.Close()
            Else
                Seen.Add(Open.Text)
                If FileName Is Nothing Then
                    Open.Close()
                Else
                    AllControls(Open).OfType(Of ComboBox)().First(Function(Box) Box.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                    AllControls(Open).OfType(Of Button)().First(Function(Button) Button.Text.Contains("Open")).PerformClick()
                End If
            End If
        Next
    End Sub

    Private Function AllControls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control)().SelectMany(Function(Child) {Child}.Concat(AllControls(Child)))
    End Function

    ''' <summary>
    ''' Types one key into a control, as the keyboard would.
    ''' </summary>
    Public Sub Press(ByVal Target As Control, ByVal Key As Char)
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {New KeyPressEventArgs(Key)})
    End Sub

    ''' <summary>
    ''' Types text into a box as the keyboard would: each key is pressed before its character is in
    ''' the box, and let go after.
    ''' </summary>
    Public Sub TypeInto(ByVal Target As TextBoxBase, ByVal Text As String)
        For Each Key As Char In Text
            Press(Target, Key)
            Target.SelectedText = Key
            GetType(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {New KeyEventArgs(Keys.None)})
        Next
    End Sub
End Module
