Namespace Global.ToolsFun

    Public Class WebDDListFun

        '以資料表前兩欄（值、文字）填入下拉清單，第一項為空白值
        'parShowCode：文字前加代碼；parKeepValue：保留重填前所選的值
        Public Shared Sub SetItems(ByVal parDDL As ListControl, ByVal parDT As DataTable, _
                        Optional ByVal parFirstText As String = "", Optional ByVal parFirstValue As String = "", _
                        Optional ByVal parShowCode As Boolean = True, Optional ByVal parKeepValue As Boolean = True)
            ' The old value must be read before Clear, which drops the items and the selection.
            Dim strOldValue As String = parDDL.SelectedValue
            parDDL.Items.Clear()
            ' A Nothing first value becomes an empty string.
            parDDL.Items.Add(New ListItem(parFirstText, If(parFirstValue, "")))
            For Each dr As DataRow In parDT.Rows
                ' With parShowCode, code "A1" and name "Dept" show as "A1 Dept". The item value
                ' stays "A1".
                parDDL.Items.Add(New ListItem(If(parShowCode, dr(0) & " ", "") & dr(1), dr(0) & ""))
            Next
            ' The old value is restored only if the refilled list still contains it. Otherwise the
            ' blank first item stays selected.
            If parKeepValue AndAlso parDDL.Items.FindByValue(strOldValue) IsNot Nothing Then
                parDDL.SelectedValue = strOldValue
            End If
        End Sub

    End Class

End Namespace
