Imports MyDBTools

Namespace Global.DB.BaseSql.DAT

    Public Class BaseAct

        '該年度的傳票主檔，符合呼叫端條件者（可含明細欄位 acv…），一筆主檔一列
        'parAcmNo = -1、月份 0、Nothing 表示不篩選；其餘旗標保留
        Public Shared Function GetAllActMainDT(ByVal parAcmYear As Integer, ByVal parAcmKind As String, ByVal parAcmSeq As Integer, _
                        ByVal parAcmNo As Integer, ByVal parAcmWordNum As String, ByVal parPassFlag As String, _
                        ByVal parSMonth As Integer, ByVal parEMonth As Integer, ByVal parWorkUserNo As String, _
                        ByVal parWorkUnitNo As String, ByVal parBgtUnitNo As String, ByVal parFlag12 As Integer, _
                        ByVal parFlag13 As Integer, ByVal parFlag14 As Integer, ByVal parFlag15 As Integer, _
                        ByVal parField As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String, _
                        ByVal parFlag19 As String, ByVal parPara20 As String, ByVal parPara21 As String, _
                        ByVal parPara22 As String, ByVal parFlag23 As String) As DataTable
            ' parField defaults to all columns. parWhereTxt is inserted as raw SQL inside the
            ' subquery, so it must start with " AND" and may test ActDetail (acv…) columns. The
            ' outer query still returns each ActMain row once, however many details match.
            Dim strSQL As String = "SELECT " & If(parField, "*") & " FROM ActMain WHERE acmYear = @p0" _
                & " AND acmNo IN (SELECT acmNo FROM ActMain LEFT JOIN ActDetail ON acvYear = acmYear AND acvNo = acmNo" _
                & " WHERE acmYear = @p0" & parWhereTxt
            ' The budget-unit filter sits inside the subquery, because acvBgtDepCode is an
            ' ActDetail column.
            If parBgtUnitNo & "" <> "" Then strSQL &= " AND acvBgtDepCode = @p6"
            strSQL &= ")"
            ' All seven values are always sent in the order @p0 to @p6, even when their clause is
            ' left out. This keeps every placeholder at a fixed position.
            If parAcmNo <> -1 Then strSQL &= " AND acmNo = @p1"
            If parAcmWordNum & "" <> "" Then strSQL &= " AND acmWordNum = @p2"
            If parSMonth > 0 Then strSQL &= " AND acmMonth >= @p3"
            If parEMonth > 0 Then strSQL &= " AND acmMonth <= @p4"
            If parWorkUnitNo & "" <> "" Then strSQL &= " AND acmWorkUnitNo = @p5"
            ' An empty or Nothing parOrderTxt falls back to ordering by voucher number. Any other
            ' text is inserted as given.
            strSQL &= " ORDER BY " & If(parOrderTxt & "" <> "", parOrderTxt, "acmNo")
            Return DBSQLTool.GetDataTable(strSQL, {parAcmYear, parAcmNo, parAcmWordNum, parSMonth, parEMonth, parWorkUnitNo, parBgtUnitNo})
        End Function

    End Class

End Namespace
