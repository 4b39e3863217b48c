' Stand-in for the company's header panel (cntHaedPanel86.cntHeadPanel86): a strip at the top of
' each screen showing the title, name, version, store / terminal / staff and the printer, taken
' from a table of numbered slots.
Namespace cntHaedPanel86

    ''' <summary>Slot numbers of the header table (only the one the callers use).</summary>
    Public Enum HP2_NAME
        C_HP_NAME_担当者 = 8
    End Enum

    Public Class cntHeadPanel86
        Inherits UserControl

        ''' <summary>Slot number → text. Enum keys (HP2_NAME) find the same slot as their number.</summary>
        Public mcntHP_NAME As New Hashtable(New clsSlotKey)

        Private mlblHP(11) As Label

        Public Sub New()
            ' slot, x, y, width: 0 title, 1 name, 2 version, 3-8 captions and values, 11 printer
            Dim intPos(,) As Integer = {{0, 200, 8, 400}, {1, 6, 6, 190}, {2, 6, 28, 190}, _
                {3, 610, 6, 70}, {4, 680, 6, 110}, {5, 610, 28, 70}, {6, 680, 28, 110}, _
                {7, 610, 50, 70}, {8, 680, 50, 110}, {11, 6, 54, 400}}
            Me.Size = New Size(800, 80)
            Me.BackColor = Color.LightSteelBlue
            For ii As Integer = 0 To intPos.GetUpperBound(0)
                Dim lbl As New Label
                lbl.Name = "lblHP" & intPos(ii, 0)
                lbl.Location = New Point(intPos(ii, 1), intPos(ii, 2))
                lbl.Size = New Size(intPos(ii, 3), 20)
                mlblHP(intPos(ii, 0)) = lbl
                Me.Controls.Add(lbl)
            Next
            mlblHP(0).Size = New Size(400, 40)
            mlblHP(0).Font = New Font(Me.Font.FontFamily, 16, FontStyle.Bold)
            mlblHP(0).TextAlign = ContentAlignment.MiddleCenter
        End Sub

        Public Sub mcntHP_Init()
            mcntHP_NAME.Clear()
        End Sub

        Public Sub mcntHP_Disp()
            For ii As Integer = 0 To 11
                If mlblHP(ii) IsNot Nothing Then mlblHP(ii).Text = CStr(mcntHP_NAME(ii))
            Next
            Me.Refresh()
        End Sub

        ''' <summary>Compares slot keys by number, so HP2_NAME.C_HP_NAME_担当者 and 8 are one slot.</summary>
        Private Class clsSlotKey
            Implements IEqualityComparer

            Private Shared Function fncKey(ByVal obj As Object) As Object
                If TypeOf obj Is [Enum] Then Return Convert.ToInt32(obj)
                Return obj
            End Function

            Public Function fncEquals(ByVal x As Object, ByVal y As Object) As Boolean Implements IEqualityComparer.Equals
                Return Object.Equals(fncKey(x), fncKey(y))
            End Function

            Public Function fncHash(ByVal obj As Object) As Integer Implements IEqualityComparer.GetHashCode
                Return fncKey(obj).GetHashCode()
            End Function
        End Class

    End Class

End Namespace
