' In-process driver for the screen tests (App.Drive): starts SK0722 through its own Sub Main and,
' from a timer on the same thread, works the open forms step by step as a user would. The steps come
' in SK0722_STEPS, separated by ";":
'   F12, ^F5         press a function key (^ = Ctrl) on the front form
'   txt店舗From=abc  type into a box of the range form and leave it
'   pw=7220          type into the password form and press OK
'   in=12            type into the input box and press OK
'   msg              print the message box's text ("MSGBOX:…") and close it
'   report           print the front form's state (header, keys, message, switches, checked boxes)
' A step waits while its form is not there, or while any other dialog (one of the night chain's) is open.
Imports System.Reflection

Public Module Driver
    Private mstrSteps As New Queue(Of String)
    Private mintWait As Integer

    <STAThread()> Public Sub Main()
        For Each strStep As String In Environment.GetEnvironmentVariable("SK0722_STEPS").Split(";"c)
            If strStep <> "" Then mstrSteps.Enqueue(strStep)
        Next
        Dim tmr As New Timer With {.Interval = 300}
        AddHandler tmr.Tick, AddressOf subTick
        tmr.Start()
        SK0722.ModSK0722_Main.Main()
        Console.WriteLine("EXIT")
    End Sub

    Private Function fncForm(ByVal strType As String) As Form
        For Each frm As Form In Application.OpenForms
            If frm.Visible AndAlso frm.GetType().Name.Contains(strType) Then Return frm
        Next
        Return Nothing
    End Function

    ''' <summary>前面のフォーム：設定画面があればそれ、無ければ範囲画面</summary>
    Private Function fncFront() As Form
        Dim frm As Form = fncForm("FrmSK0722_設定")
        Return If(frm, fncForm("mFrmプリント範囲"))
    End Function

    Private Sub subInvoke(ByVal ctl As Control, ByVal strMethod As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(strMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ctl, New Object() {e})
    End Sub

    Private Sub subTick(ByVal sender As Object, ByVal e As EventArgs)
        mintWait += 1
        If mintWait > 100 Then
            Console.WriteLine("TIMEOUT " & String.Join(";", mstrSteps.ToArray()))
            Environment.Exit(2)
        End If
        ' 手順は BeginInvoke で行う：手順が開いたダイアログの中でも Tick が続くように
        If mstrSteps.Count > 0 AndAlso Application.OpenForms.Count > 0 Then
            Application.OpenForms(0).BeginInvoke(New MethodInvoker(AddressOf subStep))
        End If
    End Sub

    Private Sub subStep()
        If mstrSteps.Count = 0 OrElse Not fncReady(mstrSteps.Peek()) Then Exit Sub
        mintWait = 0
        subDo(mstrSteps.Dequeue())
    End Sub

    ''' <summary>手順 msg・pw=・in= が操作するダイアログ（それ以外の手順は Nothing）</summary>
    Private Function fncDialog(ByVal strStep As String) As Form
        If strStep = "msg" Then Return fncForm("MessageBox")
        If strStep.StartsWith("pw=") Then Return fncForm("mFrmPassWord")
        If strStep.StartsWith("in=") Then Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(frm) frm.Visible AndAlso frm.GetType() Is GetType(Form))
        Return Nothing
    End Function

    ''' <summary>
    ''' 手順の対象のフォームが有り、ほかのダイアログ（夜間処理が開いた画面など）が開いていないか。
    ''' 利用者もダイアログが開いている間は範囲画面を操作できない。
    ''' </summary>
    Private Function fncReady(ByVal strStep As String) As Boolean
        Dim frmDialog As Form = fncDialog(strStep)
        For Each frm As Form In Application.OpenForms
            If frm.Visible AndAlso frm IsNot frmDialog AndAlso Not TypeOf frm Is SK0722.mFrmSK0722 _
               AndAlso Not TypeOf frm Is Frmプリント範囲.mFrmプリント範囲 AndAlso Not TypeOf frm Is SK0722.FrmSK0722_設定 Then Return False
        Next
        Return If(frmDialog, fncFront()) IsNot Nothing
    End Function

    Private Sub subDo(ByVal strStep As String)
        Dim frm As Form = If(fncDialog(strStep), fncFront())
        If strStep = "msg" Then
            Console.WriteLine("MSGBOX:" & CStr(frm.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm)))
            fncControls(frm).OfType(Of Button)().First().PerformClick()
        ElseIf strStep.StartsWith("pw=") OrElse strStep.StartsWith("in=") Then
            fncControls(frm).OfType(Of TextBox)().First().Text = strStep.Substring(3)
            CType(frm.AcceptButton, Button).PerformClick()
        ElseIf strStep = "report" Then
            subReport(frm)
        ElseIf strStep.Contains("=") Then
            Dim txt As TextBox = CType(frm.GetType().GetField(strStep.Split("="c)(0)).GetValue(frm), TextBox)
            subInvoke(txt, "OnEnter", EventArgs.Empty)
            txt.Text = strStep.Split("="c)(1)
            subInvoke(txt, "OnLeave", EventArgs.Empty)
        Else
            Dim keyData As Keys = CType([Enum].Parse(GetType(Keys), strStep.TrimStart("^"c)), Keys)
            If strStep.StartsWith("^") Then keyData = keyData Or Keys.Control
            subInvoke(frm, "OnKeyDown", New KeyEventArgs(keyData))
        End If
    End Sub

    Private Function fncControls(ByVal ctl As Control) As List(Of Control)
        Dim lst As New List(Of Control)
        For Each child As Control In ctl.Controls
            lst.Add(child)
            lst.AddRange(fncControls(child))
        Next
        Return lst
    End Function

    Private Sub subReport(ByVal frm As Form)
        ' 設定画面のパネルは Friend なので、リフレクションで取る
        Dim flg As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim hp As cntHaedPanel86.cntHeadPanel86 = CType(frm.GetType().GetProperty("CntHP", flg).GetValue(frm), cntHaedPanel86.cntHeadPanel86)
        Dim fp As cntFkeyPanel86.cntFkeyPanel86 = CType(frm.GetType().GetProperty("CntFP", flg).GetValue(frm), cntFkeyPanel86.cntFkeyPanel86)
        Console.WriteLine("TITLE:" & frm.Text)
        For Each de As DictionaryEntry In hp.mcntHP_NAME
            Console.WriteLine("HP" & Convert.ToInt32(de.Key) & ":" & CStr(de.Value))
        Next
        For ii As Integer = 1 To 24
            If fp.mcntFPintF_FUNC(ii) Then Console.WriteLine("KEY" & ii & ":" & fp.mcntFPstrB_NAME(ii))
        Next
        Console.WriteLine("MSG:" & fp.mcntFPstrMsg)
        If TypeOf frm Is Frmプリント範囲.mFrmプリント範囲 Then
            Dim objFrm As Frmプリント範囲.mFrmプリント範囲 = CType(frm, Frmプリント範囲.mFrmプリント範囲)
            Console.WriteLine("ERR:" & objFrm.mblnERR_On & " CANCEL:" & objFrm.mblnChk_Cancel)
            For Each box As ButtonBase In fncControls(frm).OfType(Of ButtonBase)()
                If TypeOf box Is CheckBox AndAlso CType(box, CheckBox).Checked OrElse TypeOf box Is RadioButton AndAlso CType(box, RadioButton).Checked Then
                    Console.WriteLine("CHECKED:" & box.Text)
                End If
            Next
        End If
    End Sub
End Module
