' Stand-in for the company's password form (FrmPassWord.mFrmPassWord): a small dialog asking for
' the password; mintPassWord holds the number typed (0 when not a number or cancelled).
Namespace FrmPassWord

    Public Class mFrmPassWord
        Inherits Form

        Public mintPassWord As Integer

        Private mtxtPassWord As New TextBox

        Public Sub New()
            Dim lbl As New Label, btnOK As New Button, btnCancel As New Button
            Me.Text = "パスワード"
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.ClientSize = New Size(260, 96)
            lbl.Text = "パスワード"
            lbl.Location = New Point(12, 16)
            lbl.Size = New Size(76, 20)
            mtxtPassWord.Name = "txtPassWord"
            mtxtPassWord.PasswordChar = "*"c
            mtxtPassWord.Location = New Point(92, 12)
            mtxtPassWord.Size = New Size(156, 20)
            btnOK.Name = "btnOK"
            btnOK.Text = "OK"
            btnOK.DialogResult = DialogResult.OK
            btnOK.Location = New Point(92, 56)
            btnCancel.Name = "btnCancel"
            btnCancel.Text = "キャンセル"
            btnCancel.DialogResult = DialogResult.Cancel
            btnCancel.Location = New Point(172, 56)
            Me.Controls.AddRange(New Control() {lbl, mtxtPassWord, btnOK, btnCancel})
            Me.AcceptButton = btnOK
            Me.CancelButton = btnCancel
        End Sub

        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            ' each showing starts empty
            If Me.Visible Then
                mtxtPassWord.Text = ""
                mintPassWord = 0
                mtxtPassWord.Select()
            End If
            MyBase.OnVisibleChanged(e)
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            If Me.DialogResult <> DialogResult.OK OrElse Not Integer.TryParse(mtxtPassWord.Text.Trim, mintPassWord) Then
                mintPassWord = 0
            End If
            MyBase.OnFormClosing(e)
        End Sub

    End Class

End Namespace
