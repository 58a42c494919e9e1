Imports System.Reflection
Imports System.Threading
Imports iSafeView

''' <summary>
''' Runs the program's main form, its default instance, on a UI thread as the program does, on a
''' card written by the SD card stand-in, and answers the message boxes it shows. All tests share one
''' UI thread: Mono's X11 driver was seen to fail on windows of UI threads that had ended.
''' </summary>
Public NotInheritable Class Ui
    Implements IDisposable

    Public Main As Frm_Main
    Public ReadOnly Card As String
    Private Shared pump As Control

    ''' <summary>
    ''' Writes a card in a folder under <paramref name="under"/> (by default /dev/shm, a drive smaller
    ''' than the program's) and starts the program on it; with noCard, without any card.
    ''' </summary>
    Public Sub New(Optional options As SdCard.CardOptions = Nothing, Optional noCard As Boolean = False, Optional under As String = "/dev/shm")
        Card = Path.Combine(under, "isafe-card-" & Guid.NewGuid().ToString("N")) & "/"
        If Not noCard Then SdCard.Card.Write(Card, If(options, New SdCard.CardOptions))
        Environment.SetEnvironmentVariable("SDCARD_ROOT", If(noCard, Nothing, Card))
        If pump Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim uiThread As New Thread(Sub()
                                           pump = New Control()
                                           pump.CreateControl()
                                           ready.Set()
                                           Application.Run()
                                       End Sub)
            uiThread.SetApartmentState(ApartmentState.STA)
            uiThread.IsBackground = True
            uiThread.Start()
            ready.WaitOne()
        End If
        pump.Invoke(Sub()
                        Main = iSafeView.My.MyProject.Forms.Frm_Main
                        Main.Show()
                    End Sub)
    End Sub

    ''' <summary>Runs f on the UI thread and returns its result.</summary>
    Public Function Run(Of T)(f As Func(Of T)) As T
        Return DirectCast(Main.Invoke(f), T)
    End Function

    Public Sub Run(a As Action)
        Main.Invoke(a)
    End Sub

    ''' <summary>A private field or property of the main form, read on the UI thread.</summary>
    Public Function Field(name As String) As Object
        Return Run(Function() Member(Main, name))
    End Function

    Public Shared Function Member(target As Object, name As String) As Object
        Dim t As Type = target.GetType()
        Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim f As FieldInfo = t.GetField(name, flags)
        If f IsNot Nothing Then Return f.GetValue(target)
        Return t.GetProperty(name, flags).GetValue(target, Nothing)
    End Function

    ''' <summary>Calls a private method of the main form on the UI thread.</summary>
    Public Function Calls(name As String, ParamArray args() As Object) As Object
        Return Run(Function() Main.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Main, args))
    End Function

    ''' <summary>Waits for the condition, checked on the UI thread.</summary>
    Public Sub WaitFor(cond As Func(Of Boolean), Optional seconds As Integer = 30, Optional what As String = "condition")
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        Do
            If Run(cond) Then Return
            If DateTime.Now > limit Then Throw New TimeoutException("waited for " & what)
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' The newest open form that fits, once it has been loaded and shown and is the active window, as
    ''' when the user acts on it, or Nothing after the wait. Mono makes a form Visible before its Load
    ''' runs, raises Shown (shown_raised) after Load, and ignores a Close while another modal form is
    ''' the active one.
    ''' </summary>
    Public Shared Function OpenForm(fits As Func(Of Form, Boolean), Optional seconds As Integer = 30) As Form
        Dim shown As FieldInfo = GetType(Form).GetField("shown_raised", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        Do
            Dim found As Form = CType(pump.Invoke(Function() Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) fits(f) AndAlso CBool(shown.GetValue(f)) AndAlso Form.ActiveForm Is f)), Form)
            If found IsNot Nothing OrElse DateTime.Now > limit Then Return found
            Thread.Sleep(100)
        Loop
    End Function

    ''' <summary>The message box shown now, or Nothing after the wait.</summary>
    Public Shared Function OpenBox(Optional seconds As Integer = 30) As Form
        Return OpenForm(Function(f) f.GetType().Name = "MessageBoxForm", seconds)
    End Function

    ''' <summary>The open form of that type (FrmID, FrmConfig, ...), or Nothing after the wait.</summary>
    Public Shared Function OpenForm(Of T As Form)(Optional seconds As Integer = 30) As T
        Return DirectCast(OpenForm(Function(f) TypeOf f Is T, seconds), T)
    End Function

    ''' <summary>Types the four digits into FrmID and presses OK.</summary>
    Public Shared Sub EnterPassword(frm As FrmID, digits As String)
        frm.Invoke(Sub()
                       Dim boxes() As TextBox = {frm.TextBox1, frm.TextBox2, frm.TextBox3, frm.TextBox4}
                       For i As Integer = 0 To 3
                           boxes(i).Text = digits(i)
                       Next
                       frm.Btn_OK.PerformClick()
                   End Sub)
    End Sub

    Public Shared Function BoxText(box As Form) As String
        Return CStr(Member(box, "msgbox_text"))
    End Function

    ''' <summary>Waits for a box whose text holds the words, answers it and returns its text.</summary>
    Public Shared Function Answer(words As String, result As DialogResult, Optional seconds As Integer = 60) As String
        Dim box As Form = OpenBox(seconds)
        Assert.True(box IsNot Nothing, "no message box with """ & words & """")
        Dim text As String = BoxText(box)
        Assert.Contains(words, text)
        box.Invoke(Sub() box.DialogResult = result)
        Dim limit As DateTime = DateTime.Now.AddSeconds(10)
        Do While Not box.IsDisposed AndAlso box.Visible AndAlso DateTime.Now < limit
            Thread.Sleep(50)
        Loop
        Return text
    End Function

    ''' <summary>Waits for the main form to close.</summary>
    Public Function Ended(Optional seconds As Integer = 30) As Boolean
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until Main.IsDisposed
            If DateTime.Now > limit Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A failed test may leave dialogs and boxes open, and the main form does not close under
        ' them: each is cancelled, the newest first, before the card goes.
        Dim limit As DateTime = DateTime.Now.AddSeconds(60)
        Do
            Dim dialog As Form = CType(pump.Invoke(Function() Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)), Form)
            If dialog Is Nothing OrElse DateTime.Now > limit Then Exit Do
            pump.BeginInvoke(Sub() If dialog.Modal Then dialog.DialogResult = DialogResult.Cancel)
            Thread.Sleep(100)
        Loop
        If Not Main.IsDisposed Then
            ' A conversion left running would go on changing the next test's recording state, which
            ' the program keeps in its module; the program itself ends with its form.
            Run(Sub() If Main.BgWorker1.IsBusy Then Main.BgWorker1.CancelAsync())
            WaitFor(Function() Not Main.BgWorker1.IsBusy, 60, "the conversion to stop")
            Run(Sub()
                    ' A closing that nothing may cancel or ask about.
                    Main.GetType().GetField("intforcedTerm", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Main, 1)
                    Main.Pnl_Menu.Left = 0
                    Main.SBLbl_Status.Text = Nothing
                    Main.Close()
                End Sub)
            Ended()
        End If
        If Directory.Exists(Card) Then Directory.Delete(Card, True)
    End Sub
End Class
