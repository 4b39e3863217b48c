' Stand-in for the company's common class cls共通.mCls日付管理 (business calendar) and the mode
' enumeration procControl.処理モード, with only the members SK0722 calls. A business month ends on
' the closing day (締日; a day past the month's end means the month's last day) and the business
' year begins with the month 期首.

Namespace cls共通
    Public Class mCls日付管理
        Public mint期首 As Integer
        Public mint締日 As Integer
        Public mintStartDate As Integer
        Public mintEndDate As Integer
        Public mintStart年日付 As Integer             '終了日を含む営業年度の初日

        Private mdtm終了月 As Date                    '終了日を含む営業月（1日付）

        ''' <summary>年月の締め日</summary>
        Private Function fnc締め日(ByVal dtm月 As Date) As Date
            Return New Date(dtm月.Year, dtm月.Month, Math.Min(mint締日, Date.DaysInMonth(dtm月.Year, dtm月.Month)))
        End Function

        ''' <summary>終了日を含む営業月を求める</summary>
        Public Sub Fnc日付範囲取得()
            Dim dtmEnd As Date = Date.ParseExact(CStr(mintEndDate), "yyyyMMdd", Nothing)
            mdtm終了月 = New Date(dtmEnd.Year, dtmEnd.Month, 1)
            If dtmEnd > fnc締め日(mdtm終了月) Then mdtm終了月 = mdtm終了月.AddMonths(1)
        End Sub

        ''' <summary>その営業月を含む営業年度の初日（前年度最終月の締め日の翌日）を求める</summary>
        Public Sub Fnc年月範囲取得()
            Dim dtm期首月 As New Date(mdtm終了月.Year, mint期首, 1)
            If dtm期首月 > mdtm終了月 Then dtm期首月 = dtm期首月.AddYears(-1)
            mintStart年日付 = CInt(Format(fnc締め日(dtm期首月.AddMonths(-1)).AddDays(1), "yyyyMMdd"))
        End Sub
    End Class
End Namespace

Namespace procControl
    Public Enum 処理モード
        手動処理 = 0
        自動処理 = 1
        一括処理 = 2
        定時間処理 = 3
    End Enum
End Namespace
