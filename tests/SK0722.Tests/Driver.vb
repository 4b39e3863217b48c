' In-process driver for the screen tests (App.Drive): starts SK0722 through its own Sub Main and,
' from a timer on the same thread, works the open forms step by step as a user would. The steps come
' in SK0722_STEPS, separated by ";":
'   F12, ^F5         press a function key (^ = Ctrl) on the front form
'   txt店舗From=abc  type into a box of the range form and leave it
'   pw=7220          type into the password form and press OK
'   msg              print the message box's text ("MSGBOX:…") and close it
'   report           print the front form's state (header, keys, message, switches, checked boxes)
' A step whose form is not there yet waits for it.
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
        If mstrSteps.Count = 0 Then Exit Sub
        If fncStep(mstrSteps.Peek()) Then
            mstrSteps.Dequeue()
            mintWait = 0
        End If
    End Sub

    ''' <summary>1手順を行う。対象のフォームがまだ無ければ False</summary>
    Private Function fncStep(ByVal strStep As String) As Boolean
        Dim frm As Form = fncFront()
        If strStep = "msg" Then
            frm = fncForm("MessageBox")
            If frm Is Nothing Then Return False
            Console.WriteLine("MSGBOX:" & String.Join(" ", fncTexts(frm).ToArray()))
            frm.Close()
        ElseIf strStep.StartsWith("pw=") Then
            frm = fncForm("mFrmPassWord")
            If frm Is Nothing Then Return False
            fncControls(frm).OfType(Of TextBox)().First().Text = strStep.Substring(3)
            CType(frm.AcceptButton, Button).PerformClick()
        ElseIf frm Is Nothing OrElse fncForm("mFrmPassWord") IsNot Nothing Then
            Return False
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
        Return True
    End Function

    Private Function fncControls(ByVal ctl As Control) As List(Of Control)
        Dim lst As New List(Of Control)
        For Each child As Control In ctl.Controls
            lst.Add(child)
            lst.AddRange(fncControls(child))
        Next
        Return lst
    End Function

    Private Function fncTexts(ByVal ctl As Control) As List(Of String)
        Return fncControls(ctl).Where(Function(c) TypeOf c Is Label).Select(Function(c) c.Text).ToList()
    End Function

    Private Sub subReport(ByVal frm As Form)
        Dim objFrm As Object = frm
        Console.WriteLine("TITLE:" & frm.Text)
        For Each de As DictionaryEntry In CType(objFrm.CntHP.mcntHP_NAME, Hashtable)
            Console.WriteLine("HP" & de.Key.ToString() & ":" & CStr(de.Value))
        Next
        For ii As Integer = 1 To 24
            If objFrm.CntFP.mcntFPintF_FUNC(ii) Then Console.WriteLine("KEY" & ii & ":" & objFrm.CntFP.mcntFPstrB_NAME(ii))
        Next
        Console.WriteLine("MSG:" & CStr(objFrm.CntFP.mcntFPstrMsg))
        If TypeOf frm Is Frmプリント範囲.mFrmプリント範囲 Then
            Console.WriteLine("ERR:" & objFrm.mblnERR_On & " CANCEL:" & objFrm.mblnChk_Cancel)
            For Each box As ButtonBase In fncControls(frm).OfType(Of ButtonBase)()
                If TypeOf box Is CheckBox AndAlso CType(box, CheckBox).Checked OrElse TypeOf box Is RadioButton AndAlso CType(box, RadioButton).Checked Then
                    Console.WriteLine("CHECKED:" & box.Text)
                End If
            Next
        End If
    End Sub
End Module
