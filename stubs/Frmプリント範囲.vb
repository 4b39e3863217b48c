' Stand-in for the company's range-entry form (Frmプリント範囲.mFrmプリント範囲) and the structure
' types of its definition arrays: lays out the range boxes, check groups and radio groups from the
' caller's definitions, checks the values when a box is left, changes the staff member on Ctrl+F1,
' and hands function keys, box and group changes back to the caller as events.
Imports System.Globalization

Namespace Frmプリント範囲

    ''' <summary>One item of the screen definition (slot 0 is the title).</summary>
    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer                      '1:表示
        Public mintKey, mintPosX, mintPosY, mintIndex, mintTabStop, mintHome, mintOrder As Integer
        Public mintNoteFlag As Integer                  '2:日付
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer                 '1:To 有り
        Public mstrInitFrom, mstrInitTo As String       '文字項目(品番)の初期値
        Public mlngInitFrom, mlngInitTo As Long         '数値項目の初期値・範囲
        Public mintNnsMaxByte, mintCopyFlag As Integer
        Public mstrMemo1, mstrMemo2 As String           'Memo1:入力案内
    End Structure

    ''' <summary>A check-box or radio group: its group box and up to six boxes.</summary>
    Public Structure udtボックス項目Data
        Public mintFlag As Integer              '1:表示
        Public mstrGbxNm As String
        Public mintLocationX, mintLocationY, mintSizeWidth, mintSizeHeight As Integer
        ' box n (1-6): shown, position in the group, caption, checked
        Public mblnchkNm1Flag As Boolean, mintchkNm1_X, mintchkNm1_Y As Integer, mstrchkNm1 As String, mblnchkNm1_Chk As Boolean
        Public mblnchkNm2Flag As Boolean, mintchkNm2_X, mintchkNm2_Y As Integer, mstrchkNm2 As String, mblnchkNm2_Chk As Boolean
        Public mblnchkNm3Flag As Boolean, mintchkNm3_X, mintchkNm3_Y As Integer, mstrchkNm3 As String, mblnchkNm3_Chk As Boolean
        Public mblnchkNm4Flag As Boolean, mintchkNm4_X, mintchkNm4_Y As Integer, mstrchkNm4 As String, mblnchkNm4_Chk As Boolean
        Public mblnchkNm5Flag As Boolean, mintchkNm5_X, mintchkNm5_Y As Integer, mstrchkNm5 As String, mblnchkNm5_Chk As Boolean
        Public mblnchkNm6Flag As Boolean, mintchkNm6_X, mintchkNm6_Y As Integer, mstrchkNm6 As String, mblnchkNm6_Chk As Boolean
    End Structure

    Public Structure udtCommandData
        Public mstrConnand As String
    End Structure

    Public Class mFrmプリント範囲
        Inherits Form

#Region " イベント "
        Public Event Frmプリント範囲_ShownGo()
        Public Event Frmプリント範囲_Out(ByVal e As Integer)       'ファンクションキー番号
        Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)     'ボックス番号 (項目 i の From 2i-1, To 2i)
        Public Event Frmプリント範囲_Lost(ByVal e As Integer)
        Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)   'ボタン番号 1-6
        Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)
#End Region

#Region " 変数定義 "
        Public WithEvents CntHP As cntHaedPanel86.cntHeadPanel86
        Public WithEvents CntFP As cntFkeyPanel86.cntFkeyPanel86
        Public txt店舗From As New NnsTextBox.NnsTextBox
        Public txt店舗To As New NnsTextBox.NnsTextBox
        Public txt日付From As New NnsTextBox.NnsTextBox

        Public mstr画面定義_File As String
        Public gudtCommandData() As udtCommandData
        Public gudtチェックボックス項目Data() As udtボックス項目Data
        Public gudtラジオボックス項目Data() As udtボックス項目Data
        Public gudt項目Data() As udt項目Data
        Public Fkey(24) As Boolean
        Public mblnChk_Cancel As Boolean
        Public mblnERR_On As Boolean
        Public glngIni担当者 As Long
        Public gobjCommDB As clsCommDB.clsCommDB
        Public mcnnMate As System.Data.OracleClient.OracleConnection

        Private mtxtFrom(23) As NnsTextBox.NnsTextBox     '配置した項目のボックス
        Private mtxtTo(23) As NnsTextBox.NnsTextBox
        Private mblnLayout As Boolean                     '配置済み
        Private mblnLoading As Boolean                    '配置中はイベントを上げない
#End Region

        Public Sub New()
            CntHP = New cntHaedPanel86.cntHeadPanel86
            CntFP = New cntFkeyPanel86.cntFkeyPanel86
            Me.ClientSize = New Size(800, 600)
            CntHP.Location = New Point(0, 0)
            CntFP.Location = New Point(0, 600 - CntFP.Height)
            Me.Controls.Add(CntHP)
            Me.Controls.Add(CntFP)
            txt店舗From.Name = "txt店舗From"
            txt店舗To.Name = "txt店舗To"
            txt日付From.Name = "txt日付From"
            Me.KeyPreview = True
            Me.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.MaximizeBox = False
            Me.StartPosition = FormStartPosition.CenterScreen
        End Sub

        ''' <summary>Fkey into the key panel's flags, and the keys redrawn.</summary>
        Public Sub subFkey_Function()
            For ii As Integer = 1 To 24
                CntFP.mcntFPintF_FUNC(ii) = Fkey(ii)
            Next
            CntFP.cntsubFP_Disp(1)
        End Sub

#Region " フォームイベント "
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            If gobjCommDB IsNot Nothing AndAlso IsNumeric(gobjCommDB.Xml初期設定.Xml担当者) Then
                glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
            End If
            If Not mblnLayout Then subLayout()
            MyBase.OnLoad(e)
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            RaiseEvent Frmプリント範囲_ShownGo()
        End Sub

        ''' <summary>
        ''' Mono: a MsgBox shown over this form takes it as Owner and is never disposed; its finalizer
        ''' then lays this form out at exit, after GDI+ is shut down (a fatal error, exit code 255).
        ''' So no layout once closed.
        ''' </summary>
        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            Me.SuspendLayout()
            MyBase.OnFormClosed(e)
        End Sub

        ''' <summary>F1-F12 are keys 1-12, Ctrl+F1-F12 keys 13-24.</summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
                e.Handled = True
                CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1 + If(e.Control, 12, 0))
            End If
        End Sub

        Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
            If e = 3 Then mblnChk_Cancel = True      'F3:中止
            RaiseEvent Frmプリント範囲_Out(e)
            If e = 13 Then sub担当者_Change()         'Ctrl+F1:担当者 (after the caller has cleared the message)
        End Sub

        ''' <summary>Asks for a staff code: one of the settings' company in TANTO becomes glngIni担当者 and header slot 8.</summary>
        Private Sub sub担当者_Change()
            Dim strCD As String = InputBox("担当者コードを入力してください。", "担当者").Trim()
            If strCD = "" Then Exit Sub              'キャンセル
            Dim objTanto As New clsTANTO.mclsTANTO With {.mcnnMate = mcnnMate, .mintKAISYA = CInt(gobjCommDB.Xml初期設定.Xml会社)}
            If Long.TryParse(strCD, objTanto.mlngCD) AndAlso objTanto.fncTANTO_Check() Then
                glngIni担当者 = objTanto.mlngCD
                CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                CntHP.mcntHP_Disp()
                CntFP.mcntFPstrMsg = ""
            Else
                CntFP.mcntFPstrMsg = "担当者 " & strCD & " は登録されていません。"
            End If
            CntFP.cntsubFP_Disp(5)
        End Sub
#End Region

#Region " 画面配置 "
        Private Sub subLayout()
            mblnLayout = True
            mblnLoading = True
            If gudt項目Data IsNot Nothing Then
                For ii As Integer = 1 To Math.Min(23, gudt項目Data.GetUpperBound(0))
                    sub項目_Layout(ii)
                Next
            End If
            subGroup_Layout(gudtチェックボックス項目Data, False)
            subGroup_Layout(gudtラジオボックス項目Data, True)
            mblnLoading = False
            mblnERR_On = (fncErr_Item() > 0)
        End Sub

        ''' <summary>Item ii: initial values, and when its flag is 1 its label and boxes.</summary>
        Private Sub sub項目_Layout(ByVal ii As Integer)
            Dim udt As udt項目Data = gudt項目Data(ii)
            Dim txtFrom As NnsTextBox.NnsTextBox = Nothing, txtTo As NnsTextBox.NnsTextBox = Nothing
            Select Case ii
                Case 1 : txtFrom = txt店舗From : txtTo = txt店舗To
                Case 3 : txtFrom = txt日付From
            End Select
            If udt.mintFlag = 1 Then
                If txtFrom Is Nothing Then txtFrom = New NnsTextBox.NnsTextBox
                If txtTo Is Nothing AndAlso udt.mintToTxtFlag = 1 Then txtTo = New NnsTextBox.NnsTextBox
            End If
            ' the store and date boxes get their starting values even when not shown
            If txtFrom IsNot Nothing Then txtFrom.Text = fncInit(udt, False)
            If txtTo IsNot Nothing Then txtTo.Text = fncInit(udt, True)
            If udt.mintFlag <> 1 Then Exit Sub

            Dim lbl As New Label
            lbl.Text = (udt.mstrName & "").Trim()
            lbl.TextAlign = ContentAlignment.TopRight
            lbl.Location = New Point(Math.Max(0, udt.mintPosX - 150), udt.mintPosY + 3)
            lbl.Size = New Size(146, 20)
            Me.Controls.Add(lbl)
            mtxtFrom(ii) = fncBox_Layout(txtFrom, ii * 2 - 1, udt.mintPosX, udt)
            If udt.mintToTxtFlag = 1 Then
                Dim lblTo As New Label
                lblTo.Text = "～"
                lblTo.Location = New Point(txtFrom.Right + 4, udt.mintPosY + 3)
                lblTo.Size = New Size(20, 20)
                Me.Controls.Add(lblTo)
                mtxtTo(ii) = fncBox_Layout(txtTo, ii * 2, lblTo.Right + 4, udt)
            End If
        End Sub

        Private Function fncBox_Layout(ByVal txt As NnsTextBox.NnsTextBox, ByVal intNo As Integer, _
                                       ByVal intX As Integer, ByVal udt As udt項目Data) As NnsTextBox.NnsTextBox
            Dim intLen As Integer = udt.mintNnsMaxByte + If(udt.mintNoteFlag = 2, 2, 0)   '日付は / の分
            txt.Tag = intNo
            txt.Location = New Point(intX, udt.mintPosY)
            txt.Width = 10 * Math.Max(intLen, 6) + 8
            If intLen > 0 Then txt.MaxLength = intLen
            txt.TabIndex = intNo
            txt.TabStop = (udt.mintTabStop = 1)
            AddHandler txt.Enter, AddressOf subTxt_Enter
            AddHandler txt.TextChanged, AddressOf subTxt_TextChanged
            AddHandler txt.Leave, AddressOf subTxt_Leave
            Me.Controls.Add(txt)
            Return txt
        End Function

        ''' <summary>Starting value: dates today (yyyy/MM/dd), text items their text, others the number.</summary>
        Private Function fncInit(ByVal udt As udt項目Data, ByVal blnTo As Boolean) As String
            If udt.mintNoteFlag = 2 Then Return Today.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
            If udt.mstrInitTo IsNot Nothing Then Return If(blnTo, udt.mstrInitTo, udt.mstrInitFrom)
            Return CStr(If(blnTo, udt.mlngInitTo, udt.mlngInitFrom))
        End Function

        ''' <summary>Check groups (blnRadio False) or radio groups whose flag is 1.</summary>
        Private Sub subGroup_Layout(ByVal udtGroup() As udtボックス項目Data, ByVal blnRadio As Boolean)
            If udtGroup Is Nothing Then Exit Sub
            For intG As Integer = 1 To udtGroup.GetUpperBound(0)
                If udtGroup(intG).mintFlag <> 1 Then Continue For
                Dim gbx As New GroupBox
                gbx.Text = (udtGroup(intG).mstrGbxNm & "").Trim()
                gbx.Location = New Point(udtGroup(intG).mintLocationX, udtGroup(intG).mintLocationY)
                gbx.Size = New Size(udtGroup(intG).mintSizeWidth, udtGroup(intG).mintSizeHeight)
                Me.Controls.Add(gbx)
                For intN As Integer = 1 To 6
                    If Not CBool(fncBox(udtGroup(intG), "mblnchkNm{0}Flag", intN)) Then Continue For
                    Dim btn As ButtonBase
                    If blnRadio Then
                        Dim rbn As New RadioButton
                        AddHandler rbn.CheckedChanged, AddressOf subRbn_Changed
                        btn = rbn
                    Else
                        Dim chk As New CheckBox
                        AddHandler chk.CheckedChanged, AddressOf subChk_Changed
                        btn = chk
                    End If
                    btn.Tag = intG * 10 + intN
                    btn.Text = (CStr(fncBox(udtGroup(intG), "mstrchkNm{0}", intN)) & "").Trim()
                    btn.Location = New Point(CInt(fncBox(udtGroup(intG), "mintchkNm{0}_X", intN)), _
                                             CInt(fncBox(udtGroup(intG), "mintchkNm{0}_Y", intN)))
                    btn.AutoSize = True
                    gbx.Controls.Add(btn)
                    Dim obj As Object = btn
                    obj.Checked = CBool(fncBox(udtGroup(intG), "mblnchkNm{0}_Chk", intN))
                Next
            Next
        End Sub

        ''' <summary>Field n of a group ("mstrchkNm{0}" → mstrchkNm3).</summary>
        Private Shared Function fncBox(ByVal udt As udtボックス項目Data, ByVal strField As String, ByVal intN As Integer) As Object
            Return GetType(udtボックス項目Data).GetField(String.Format(strField, intN)).GetValue(udt)
        End Function

        Private Shared Sub subBox_Chk(ByRef udt As udtボックス項目Data, ByVal intN As Integer, ByVal blnChk As Boolean)
            Select Case intN        '(plainly: VB would copy a boxed structure again before a reflection SetValue)
                Case 1 : udt.mblnchkNm1_Chk = blnChk
                Case 2 : udt.mblnchkNm2_Chk = blnChk
                Case 3 : udt.mblnchkNm3_Chk = blnChk
                Case 4 : udt.mblnchkNm4_Chk = blnChk
                Case 5 : udt.mblnchkNm5_Chk = blnChk
                Case 6 : udt.mblnchkNm6_Chk = blnChk
            End Select
        End Sub
#End Region

#Region " ボックスイベント "
        Private Sub subTxt_Enter(ByVal sender As Object, ByVal e As EventArgs)
            subMsg_Disp(CInt(sender.Tag))
            RaiseEvent Frmプリント範囲_TxtIn(CInt(sender.Tag))
        End Sub

        Private Sub subTxt_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            mblnERR_On = (fncErr_Item() > 0)
            If Not mblnLoading Then RaiseEvent Frmプリント範囲_Txtchg(CInt(sender.Tag))
        End Sub

        Private Sub subTxt_Leave(ByVal sender As Object, ByVal e As EventArgs)
            subMsg_Disp(CInt(sender.Tag))
            RaiseEvent Frmプリント範囲_Lost(CInt(sender.Tag))
        End Sub

        Private Sub subChk_Changed(ByVal sender As Object, ByVal e As EventArgs)
            Dim intG As Integer = CInt(sender.Tag) \ 10, intN As Integer = CInt(sender.Tag) Mod 10
            subBox_Chk(gudtチェックボックス項目Data(intG), intN, sender.Checked)
            If mblnLoading Then Exit Sub
            If intG = 1 Then RaiseEvent Frmプリント範囲_Chk1Chg(intN)
            If intG = 2 Then RaiseEvent Frmプリント範囲_Chk2chg(intN)
        End Sub

        Private Sub subRbn_Changed(ByVal sender As Object, ByVal e As EventArgs)
            Dim intG As Integer = CInt(sender.Tag) \ 10, intN As Integer = CInt(sender.Tag) Mod 10
            subBox_Chk(gudtラジオボックス項目Data(intG), intN, sender.Checked)
            If mblnLoading OrElse Not sender.Checked Then Exit Sub
            Select Case intG
                Case 1 : RaiseEvent Frmプリント範囲_Rbn1Chg(intN)
                Case 2 : RaiseEvent Frmプリント範囲_Rbn2Chg(intN)
                Case 3 : RaiseEvent Frmプリント範囲_Rbn3Chg(intN)
            End Select
        End Sub
#End Region

#Region " 入力チェック "
        ''' <summary>Checks every box, and shows the prompt of the first wrong item (else of box intNo's item).</summary>
        Private Sub subMsg_Disp(ByVal intNo As Integer)
            Dim intItem As Integer = fncErr_Item()
            mblnERR_On = (intItem > 0)
            If intItem = 0 Then intItem = (intNo + 1) \ 2
            CntFP.mcntFPstrMsg = (gudt項目Data(intItem).mstrMemo1 & "").Trim()
            CntFP.cntsubFP_Disp(5)
        End Sub

        ''' <summary>The first shown item whose value is wrong; 0 when all are right.</summary>
        Private Function fncErr_Item() As Integer
            For ii As Integer = 1 To 23
                If mtxtFrom(ii) IsNot Nothing AndAlso Not fncItem_Chk(ii) Then Return ii
            Next
            Return 0
        End Function

        Private Function fncItem_Chk(ByVal ii As Integer) As Boolean
            Dim lngFrom, lngTo As Long
            If gudt項目Data(ii).mstrInitTo IsNot Nothing Then       '文字項目: From ≤ To のみ
                Return mtxtTo(ii) Is Nothing OrElse String.CompareOrdinal(mtxtFrom(ii).Text, mtxtTo(ii).Text) <= 0
            End If
            If Not fncValue(ii, mtxtFrom(ii).Text, lngFrom) Then Return False
            Return mtxtTo(ii) Is Nothing OrElse (fncValue(ii, mtxtTo(ii).Text, lngTo) AndAlso lngFrom <= lngTo)
        End Function

        ''' <summary>A box's value as a number (dates as yyyyMMdd); False when not a real date or a number out of range.</summary>
        Private Function fncValue(ByVal ii As Integer, ByVal strText As String, ByRef lngValue As Long) As Boolean
            Dim dtm As Date
            If gudt項目Data(ii).mintNoteFlag = 2 Then
                If Not Date.TryParseExact(strText, "yyyy/MM/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, dtm) Then Return False
                lngValue = CLng(dtm.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
                Return True
            End If
            Return Long.TryParse(strText, NumberStyles.None, CultureInfo.InvariantCulture, lngValue) _
                AndAlso lngValue >= gudt項目Data(ii).mlngInitFrom AndAlso lngValue <= gudt項目Data(ii).mlngInitTo
        End Function
#End Region

    End Class

End Namespace
