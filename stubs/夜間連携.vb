' Stand-in for the other programs the night chain starts (SK1091, SK1092 and SK1093 for the
' customer ranks and the mailing setup, MH0529, MT0556, the product-number discount, consignment
' sales, the grade change and MT0140): one shared plain form. With PblnAutoRun set it prints one
' line naming itself and the values handed to it and closes with DialogResult.Yes.

Namespace 夜間連携
    Public Class mFrm夜間連携
        Inherits Form

        Public PblnAutoRun As Boolean
        Public PintRunDate As Integer
        Public PintTenpo_S As Integer
        Public PintTenpo_E As Integer
        Public PstrTenpoBara As String
        Public PintCD_S As Integer
        Public PintCD_E As Integer

        Public Sub New(ByVal strPGMID As String)
            Me.Text = strPGMID
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If PblnAutoRun Then
                Console.WriteLine(Me.Text & " RunDate=" & PintRunDate & " Tenpo=" & PintTenpo_S & "-" & PintTenpo_E & _
                                  " TenpoBara=" & PstrTenpoBara & " CD=" & PintCD_S & "-" & PintCD_E)
                Me.DialogResult = DialogResult.Yes
            End If
        End Sub
    End Class
End Namespace

Namespace SK1091
    Public Class mFrmSK1091
        Inherits 夜間連携.mFrm夜間連携
        Public Sub New()
            MyBase.New("SK1091")
        End Sub
    End Class
End Namespace

Namespace SK1092
    Public Class mFrmSK1092
        Inherits 夜間連携.mFrm夜間連携
        Public Sub New()
            MyBase.New("SK1092")
        End Sub
    End Class
End Namespace

Namespace SK1093
    Public Class mFrmSK1093
        Inherits 夜間連携.mFrm夜間連携
        Public Sub New()
            MyBase.New("SK1093")
        End Sub
    End Class
End Namespace
