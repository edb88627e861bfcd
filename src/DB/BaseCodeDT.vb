Imports MyDBTools

Namespace Global.DB.LSBAct.DAT

    Public Class BaseCodeDT

        '單位計畫：該年度、該單位（空白為全部）、parDate 當日有效者
        '其餘參數保留
        Public Shared Function GetDepPlanDT(Optional ByVal parPlanCode As String = Nothing, Optional ByVal parYear As Integer = 0, _
                        Optional ByVal parDepCode As String = Nothing, Optional ByVal parPlanName As String = Nothing, _
                        Optional ByVal parDate As String = Nothing, Optional ByVal parField As String = Nothing, _
                        Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, _
                        Optional ByVal parGroupTxt As String = Nothing, Optional ByVal parKind As Integer = 0) As DataTable
            ' Only the year, unit and date narrow the result. With the default year 0, only rows
            ' whose plnYear is 0 match.
            Dim strSQL As String = "SELECT plnCode, plnName FROM DepPlan WHERE plnYear = @p0"
            If parDepCode & "" <> "" Then strSQL &= " AND depCode = @p1"
            ' A plan is valid on the date when it started on or before that date and has either no
            ' end date or ends on or after it. The one @p2 value serves both comparisons.
            If IsDate(parDate) Then strSQL &= " AND plnSDate <= @p2 AND (plnEDate IS NULL OR plnEDate >= @p2)"
            ' When parDate is not a date, Nothing is passed, so @p2 goes out as DBNull and is
            ' unused.
            Return DBSQLTool.GetDataTable(strSQL & " ORDER BY plnCode", {parYear, parDepCode, If(IsDate(parDate), CObj(CDate(parDate)), Nothing)})
        End Function

        '計畫用途別：以呼叫端的欄位清單查詢（別名 A）；0 與 Nothing 不篩選
        Public Shared Function GetDepPlanOutlayDT(ByVal parFields As String, Optional ByVal parCodeVer As Integer = 0, _
                        Optional ByVal parDepCode As String = Nothing, Optional ByVal parOulNo As String = Nothing, _
                        Optional ByVal parPlanCode As String = Nothing, Optional ByVal parDate As String = Nothing) As DataTable
            ' parFields is inserted as given and may use alias A. WHERE 1 = 1 lets each optional
            ' filter begin with AND. parPlanCode and parDate are accepted but never used.
            Dim strSQL As String = "SELECT " & parFields & " FROM DepPlanOutlay A WHERE 1 = 1"
            If parCodeVer <> 0 Then strSQL &= " AND A.codCodeVer = @p0"
            If parDepCode & "" <> "" Then strSQL &= " AND A.depCode = @p1"
            If parOulNo & "" <> "" Then strSQL &= " AND A.oulOutlayCode = @p2"
            ' ORDER BY 1 sorts by whichever column the caller listed first.
            Return DBSQLTool.GetDataTable(strSQL & " ORDER BY 1", {parCodeVer, parDepCode, parOulNo})
        End Function

    End Class

End Namespace
