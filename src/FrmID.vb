''' <summary>
''' Shows a dialog that collects a four-digit code, one digit per text box, and either checks it or
''' stores it, depending on SetUp_PW_Set.PassKey. When PassKey is not &amp;HFFFF, the digits are
''' masked and compared with SetUp_PW, and a match sets SetUp_PW.blnPwInOK. Otherwise the digits are
''' written into SetUp_PW_Set and BtnOnOff is shown. Load fills TextBoxs and attaches the shared key
''' handler, so the other handlers that index TextBoxs depend on Load having run. Results leave the
''' form only through the blnPwInOK flags and the SetUp_PW_Set fields.
''' </summary>
Public Class FrmID

    Private TextBoxs() As TextBox

#Region "ｷｰ動作 (1/3)"
    Private Sub FrmID_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Escape closes the form without setting either blnPwInOK flag.
        If AscW(e.KeyChar) = Keys.Escape Then
            Close()
        End If

    End Sub
#End Region

#Region "初期表示動作 (ロード)"
    Private Sub FrmID_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Centring uses sizes only, not Frm_Main's position; a 1024-wide main form and a 300-wide
        ' dialog give Left = 362.
        Me.Left = CInt((Frm_Main.Width - Me.Width) / 2)
        Me.Top = CInt((Frm_Main.Height - Me.Height) / 2)

        '入力ボックスを集約してキー入力をカットする

        TextBoxs = New TextBox() {TextBox1, TextBox2, TextBox3, TextBox4}

        For i As Integer = 0 To TextBoxs.Length - 1
            AddHandler TextBoxs(i).KeyPress, AddressOf TextBoxs_KeyPress
        Next

        If SetUp_PW_Set.PassKey <> &HFFFFUL Then
            BtnOnOff.Visible = False

            TextBox1.PasswordChar = "*"
            TextBox2.PasswordChar = "*"
            TextBox3.PasswordChar = "*"
            TextBox4.PasswordChar = "*"
        Else
            BtnOnOff.Visible = True
        End If


    End Sub
#End Region

#Region "初期表示動作 (クローズ)"
    Private Sub FrmID_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub
#End Region

#Region "入力ボックスキー制限(1/2)"
    Private Sub TextBoxs_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim boxNo As Integer

        ' Backspace clears the current box and steps back one box, so the code is corrected from
        ' the right.
        If AscW(e.KeyChar) = Keys.Back Then

            For boxNo = 0 To 3
                If TextBoxs(boxNo).Equals(sender) = True Then
                    TextBoxs(boxNo).Text = Nothing
                    If boxNo > 0 Then TextBoxs(boxNo - 1).Focus()
                    Exit Sub
                End If
            Next

        End If

        If e.KeyChar < "0"c Or "9"c < e.KeyChar Then

            '半角数字のみ許可
            e.Handled = True

        Else
            ' The box is cleared before the typed digit lands, so each box holds only the newest
            ' digit, and focus moves on to the next box or to Btn_OK.
            For boxNo = 0 To 3
                If TextBoxs(boxNo).Equals(sender) = True Then
                    'テキストボックスに入ったテキストを消す
                    TextBoxs(boxNo).Text = Nothing
                    If boxNo >= 3 Then
                        Btn_OK.Focus()
                    Else
                        boxNo += 1
                        TextBoxs(boxNo).Focus()
                    End If
                    Exit For
                End If
            Next

        End If
    End Sub
#End Region

#Region "キー無効制限"

#End Region

#Region "パスワードチェック"
    Private Sub Btn_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_OK.Click

        For i = 0 To 3
            ' Like "[0-9]" matches exactly one digit, so an empty box stops the check silently.
            If Not TextBoxs(i).Text Like "[0-9]" Then Exit Sub
        Next

        If SetUp_PW_Set.PassKey <> &HFFFFUL Then

            ' All four digits must match in order, and the first mismatch falls through to the
            ' failure path.
            If SetUp_PW.PWord01 = CByte(TextBoxs(0).Text) Then
                If SetUp_PW.PWord02 = CByte(TextBoxs(1).Text) Then
                    If SetUp_PW.PWord03 = CByte(TextBoxs(2).Text) Then
                        If SetUp_PW.PWord04 = CByte(TextBoxs(3).Text) Then
                            '解除OK
                            SetUp_PW.blnPwInOK = True
                            Me.Close()
                            Exit Sub
                        End If
                    End If
                End If
            End If

            'コネクションエラー等で認証が取れない場合は、パスワード解除ボタンでパスワードをOFFにできる。
            If intPWNGCnt >= 9 Then
                If MessageBox.Show("パスワード入力に失敗しました。" & ControlChars.CrLf & _
                                   "録画したデータを消去し、パスワードを解除しますか？", _
                                   "パスワード照合NG", _
                                   MessageBoxButtons.YesNo, _
                                   MessageBoxIcon.Exclamation, _
                                   MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    '解除設定
                    FrmConfig.Show()
                    FrmConfig.Hide()
                    FrmConfig.PuSubSetPassNG_Clr()
                    FrmConfig.Dispose()
                    ' -1 makes the next miss bring the counter back to 0, restarting the count.
                    intPWNGCnt = -1
                    Me.Close()
                Else
                    intPWNGCnt = 0
                End If
            Else
                intPWNGCnt += 1
            End If

            'パスワードエラー
            For i = 0 To TextBoxs.Length - 1
                TextBoxs(i).Text = Nothing
            Next
            TextBoxs(0).Focus()
        Else
            ' In this mode the box text is stored as-is, with no comparison.
            SetUp_PW_Set.PWord01 = TextBoxs(0).Text
            SetUp_PW_Set.PWord02 = TextBoxs(1).Text
            SetUp_PW_Set.PWord03 = TextBoxs(2).Text
            SetUp_PW_Set.PWord04 = TextBoxs(3).Text

            SetUp_PW_Set.PWOnOff = &H55

            SetUp_PW_Set.blnPwInOK = True

            Me.Close()
        End If

    End Sub
#End Region

#Region "入力ボックスキー制限(2/2)"
    Private Sub Btn_OK_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Btn_OK.PreviewKeyDown

        ' Backspace on the OK button returns to the last digit box, continuing the step-back
        ' behaviour of the text boxes.
        If e.KeyCode = Keys.Back Then
            TextBoxs(3).Focus()
        End If

    End Sub
#End Region

#Region "パスワード入力キャンセル"
    Private Sub Btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Cancel.Click

        '録画中の解除機能
        If SetUp_PW_Set.PassKey <> &HFFFFUL Then
            SetUp_PW.blnPwInOK = False
        Else
            SetUp_PW_Set.blnPwInOK = False
        End If

        Me.Close()
    End Sub
#End Region

#Region "パスワード解除"
    Private Sub BtnOnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOnOff.Click

        ' BtnOnOff is visible only when PassKey is &HFFFF. The first press sets PWOnOff to &HAA
        ' and reports success, while a press when it is already &HAA reports failure.
        If SetUp_PW_Set.PWOnOff <> &HAA Then
            SetUp_PW_Set.PWOnOff = &HAA
            SetUp_PW_Set.blnPwInOK = True
        Else
            SetUp_PW_Set.blnPwInOK = False
        End If

        TextBox1.Text = Nothing
        TextBox2.Text = Nothing
        TextBox3.Text = Nothing
        TextBox4.Text = Nothing

        Me.Close()

    End Sub
#End Region


End Class
