''' <summary>
''' Sets up a password-protected settings screen for fetching current stock. On Shown it resets the
''' header and function-key panels, titles the header, and enables F1 (close), F3 (cancel) and F12
''' (run) with their labels and colours. It copies the enabled flags into Fkey, draws the keys, then
''' asks for the password and closes the form on a mismatch. KeyDown turns physical F1–F12 presses
''' into key numbers 1–12 for CntFP, which raises cntFkey_Down. In that handler only F1 acts, by
''' closing the form; F3 and F12 reach empty branches.
''' </summary>
Public Class FrmSK0722_設定
#Region "メンバー定数"
    Private Const F終了 As Integer = 1
    Private Const F中止 As Integer = 3
    Private Const F実行 As Integer = 12
#End Region

#Region "メンバー変数"
    Private Fkey(24) As Boolean

#Region "日次集計"
#End Region

#End Region

#Region "イベント"
    Private Sub FrmSK0722_設定_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        'HPのクリア
        CntHP.mcntHP_Init()
        'FPのクリア
        CntFP.mcntFP_Init()
        'HPの設定
        CntHP.mcntHP_NAME(0) = "現在在庫取得　設定"
        'HPの反映
        CntHP.mcntHP_Disp()

        '日次集計用
        'Fk_Penの初期化
        CntFP.mcntFPintF_FUNC(0) = True
        CntFP.mcntFPintF_FUNC(F終了) = True
        CntFP.mcntFPstrL_NAME(F終了) = "F1"
        CntFP.mcntFPstrB_NAME(F終了) = "終了"
        CntFP.mcntFPcolBColor(F終了) = Color.LightCoral
        CntFP.mcntFPcolFColor(F終了) = Color.Black

        CntFP.mcntFPintF_FUNC(F中止) = True
        CntFP.mcntFPstrL_NAME(F中止) = "F3"
        CntFP.mcntFPstrB_NAME(F中止) = "中止"
        CntFP.mcntFPcolBColor(F中止) = Color.LightPink
        CntFP.mcntFPcolFColor(F中止) = Color.Red

        CntFP.mcntFPintF_FUNC(F実行) = True
        CntFP.mcntFPstrL_NAME(F実行) = "F12"
        CntFP.mcntFPstrB_NAME(F実行) = "実行"
        CntFP.mcntFPcolBColor(F実行) = Color.WhiteSmoke
        CntFP.mcntFPcolFColor(F実行) = Color.DarkGreen

        ' Slot 0 is not copied, so Fkey(0) stays False even though function 0 was enabled above.
        For ii As Integer = 1 To 24
            Me.Fkey(ii) = Me.CntFP.mcntFPintF_FUNC(ii)
        Next

        'Fキーの反映
        CntFP.cntsubFP_Disp(1)

        'パスワードのチェック
        sub処理開始()
    End Sub

    Private Sub FrmSK0722_設定_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Key codes 112–123 are Keys.F1–Keys.F12, so subtracting 111 gives 1–12; for example, F12
        ' (123) becomes 12, which is F実行.
        If CInt(e.KeyCode) >= 112 And CInt(e.KeyCode) <= 123 Then
            CntFP.cntFkey_Down_Chk(CInt(e.KeyCode) - 111)
        End If
    End Sub

    Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
        Select Case e
            Case F終了
                Me.Close()
            Case F中止
            Case F実行
        End Select
    End Sub

    Private Sub sub処理開始()
        gobjPassWord.ShowDialog()
        ' The dialog result is compared with the configured super password, so any other value,
        ' including one left by a cancelled dialog, closes the form.
        If gobjPassWord.mintPassWord <> gintIniSuperPassWord Then
            MsgBox("パスワードが違います。処理を終了します。")
            Me.Close()
        End If
    End Sub
#End Region
End Class
