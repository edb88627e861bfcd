Imports MyDBTools

Namespace Global.DB.BasicData.DAT

    Public Class BasicDataDT

        '單位：parDate 當日有效者；給 parDepCode 時只取該單位（parDepKind、parDepName 保留）
        Public Shared Function GetDepDT(Optional ByVal parDepKind As String = Nothing, Optional ByVal parDepCode As String = Nothing, _
                        Optional ByVal parDepName As String = Nothing, Optional ByVal parDate As String = Nothing) As DataTable
            Dim strSQL As String = "SELECT depCode, depName FROM Dep WHERE 1 = 1"
            ' "WHERE 1 = 1" lets each optional filter start with AND. An empty parDepCode returns
            ' every unit.
            If parDepCode & "" <> "" Then strSQL &= " AND depCode = @p0"
            If IsDate(parDate) Then strSQL &= " AND depSDate <= @p1 AND (depEDate IS NULL OR depEDate >= @p1)"
            ' Values are fixed at @p0 for the unit code and @p1 for the date. A non-date parDate
            ' becomes DBNull and is left unused.
            Return DBSQLTool.GetDataTable(strSQL & " ORDER BY depCode", {parDepCode, If(IsDate(parDate), CObj(CDate(parDate)), Nothing)})
        End Function

        '科目
        Public Shared Function GetAccKindDT() As DataTable
            ' An empty array adds no parameters.
            Return DBSQLTool.GetDataTable("SELECT akdCode, akdName FROM AccKind ORDER BY akdCode", {})
        End Function

        '經費來源：該年度
        Public Shared Function GetBgtSourceDT(Optional ByVal parCode As String = Nothing, Optional ByVal parYear As Integer = 0) As DataTable
            Return GetYearCodeDT("SELECT bgsCode, bgsName FROM BgtSource WHERE bgsYear = @p0", "bgsCode", parCode, parYear)
        End Function

        '業務名稱：該年度
        Public Shared Function GetBizNameDT(Optional ByVal parCode As String = Nothing, Optional ByVal parYear As Integer = 0) As DataTable
            Return GetYearCodeDT("SELECT bizCode, bizName FROM BizName WHERE bizYear = @p0", "bizCode", parCode, parYear)
        End Function

        Private Shared Function GetYearCodeDT(ByVal parSQL As String, ByVal parCodeField As String, ByVal parCode As String, ByVal parYear As Integer) As DataTable
            If parCode & "" <> "" Then parSQL &= " AND " & parCodeField & " = @p1"
            Return DBSQLTool.GetDataTable(parSQL & " ORDER BY " & parCodeField, {parYear, parCode})
        End Function

    End Class

End Namespace
