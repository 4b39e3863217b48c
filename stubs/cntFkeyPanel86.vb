' Stand-in for the company's function-key panel (cntFkeyPanel86.cntFkeyPanel86): a strip at the
' bottom of each screen with a message line, a progress bar and 24 key buttons (F1-F12 in the
' first row, Ctrl+F1-F12 as keys 13-24 in the second), raising cntFkey_Down for enabled keys.
Namespace cntFkeyPanel86

    Public Class cntFkeyPanel86
        Inherits UserControl

        Public Event cntFkey_Down(ByVal e As Integer)

        Public mcntFPintF_FUNC(24) As Boolean       'キー有効
        Public mcntFPstrL_NAME(24) As String        'キー名 (F1 …)
        Public mcntFPstrB_NAME(24) As String        'ボタン名 (実行 …)
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String
        Public mcntFPintPbar(1) As Integer          '0:最大値 1:現在値

        Private mbtnKey(24) As Button
        Private mlblMsg As New Label
        Private mpbrBar As New ProgressBar

        Public Sub New()
            Me.Size = New Size(796, 99)
            mlblMsg.Location = New Point(4, 4)
            mlblMsg.Size = New Size(590, 20)
            mpbrBar.Location = New Point(600, 4)
            mpbrBar.Size = New Size(190, 16)
            Me.Controls.Add(mlblMsg)
            Me.Controls.Add(mpbrBar)
            For ii As Integer = 1 To 24
                mbtnKey(ii) = New Button
                mbtnKey(ii).Name = "btnKey" & ii
                mbtnKey(ii).Tag = ii
                mbtnKey(ii).TabStop = False
                mbtnKey(ii).Location = New Point(2 + ((ii - 1) Mod 12) * 66, 26 + ((ii - 1) \ 12) * 36)
                mbtnKey(ii).Size = New Size(64, 34)
                AddHandler mbtnKey(ii).Click, AddressOf subKey_Click
                Me.Controls.Add(mbtnKey(ii))
            Next
            mcntFP_Init()
        End Sub

        Public Sub mcntFP_Init()
            Array.Clear(mcntFPintF_FUNC, 0, 25)
            Array.Clear(mcntFPstrL_NAME, 0, 25)
            Array.Clear(mcntFPstrB_NAME, 0, 25)
            Array.Clear(mcntFPcolBColor, 0, 25)
            Array.Clear(mcntFPcolFColor, 0, 25)
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
        End Sub

        ''' <summary>1: redraw the keys, 5: show the message, 6: show the progress bar.</summary>
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Select Case intMode
                Case 1
                    For ii As Integer = 1 To 24
                        mbtnKey(ii).Text = mcntFPstrL_NAME(ii) & vbCrLf & mcntFPstrB_NAME(ii)
                        mbtnKey(ii).BackColor = If(mcntFPcolBColor(ii).IsEmpty, SystemColors.Control, mcntFPcolBColor(ii))
                        mbtnKey(ii).ForeColor = If(mcntFPcolFColor(ii).IsEmpty, SystemColors.ControlText, mcntFPcolFColor(ii))
                        mbtnKey(ii).Enabled = mcntFPintF_FUNC(ii)
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                    mlblMsg.Refresh()
                Case 6
                    ' max may be -1 (no rows) and the value past it: clamp, never throw
                    Dim intMax As Integer = Math.Max(0, mcntFPintPbar(0))
                    mpbrBar.Value = 0
                    mpbrBar.Maximum = intMax
                    mpbrBar.Value = Math.Min(Math.Max(0, mcntFPintPbar(1)), intMax)
            End Select
        End Sub

        ''' <summary>Raises cntFkey_Down(n) when key n (1-24) is enabled.</summary>
        Public Sub cntFkey_Down_Chk(ByVal n As Integer)
            If n >= 1 AndAlso n <= 24 AndAlso mcntFPintF_FUNC(n) Then RaiseEvent cntFkey_Down(n)
        End Sub

        Private Sub subKey_Click(ByVal sender As Object, ByVal e As EventArgs)
            cntFkey_Down_Chk(CInt(CType(sender, Button).Tag))
        End Sub

    End Class

End Namespace
