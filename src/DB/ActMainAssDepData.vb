Imports System.Data.SqlClient
Imports MyDBTools

Namespace Global.DB.AssignDep.DAT

    ''' <summary>
    ''' Each method builds parameterised SQL and passes its optional command, connection and
    ''' transaction straight to DBSQLTool.GetDataTable. Callers can therefore run several of these
    ''' calls inside one transaction they own. Without a connection, each call commits on its own.
    ''' </summary>
    Public Class ActMainAssDepData

        '所有單位；已指定給該筆傳票者 DataFlag = '1'，否則 '0'（parAssDepCode、parField、parWhereTxt、parOrderTxt 保留）
        Public Shared Function GetSelectData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAssSeq As Integer, _
                        Optional ByVal parAssDepCode As String = Nothing, Optional ByVal parField As String = Nothing, _
                        Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, _
                        Optional ByVal parCmd As SqlCommand = Nothing, Optional ByVal parCn As SqlConnection = Nothing, _
                        Optional ByVal parTrans As SqlTransaction = Nothing) As DataTable
            ' The LEFT JOIN keeps every Dep row. The voucher filters sit in the ON clause rather
            ' than WHERE, so units with no match still appear, with DataFlag '0', instead of being
            ' dropped.
            Dim strSQL As String = "SELECT D.depCode AS acmAssDepCode, D.depName AS acmAssDepName," _
                & " CASE WHEN A.acmAssDepCode IS NULL THEN '0' ELSE '1' END AS DataFlag" _
                & " FROM Dep D LEFT JOIN ActMainAssDep A ON A.acmAssDepCode = D.depCode AND A.acmYear = @p0 AND A.acmNo = @p1"
            ' With parAssSeq = 0, the sequence is not filtered and @p2 is sent but unused. A unit
            ' assigned under two sequences of the same voucher then appears in two rows.
            If parAssSeq <> 0 Then strSQL &= " AND A.acmAssSeq = @p2"
            Return DBSQLTool.GetDataTable(strSQL & " ORDER BY D.depCode", {parAcmYear, parAcmNo, parAssSeq}, parCmd, parCn, parTrans)
        End Function

        '新增一筆可核銷單位
        Public Shared Function InsertData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAssSeq As Integer, _
                        ByVal parAssDepCode As String, ByVal parAssDepName As String, ByVal parAssMoney As Decimal, _
                        ByVal parAssMemo As String, ByVal parUpdTime As Date, ByVal parUpdUser As String, _
                        Optional ByVal parCmd As SqlCommand = Nothing, Optional ByVal parCn As SqlConnection = Nothing, _
                        Optional ByVal parTrans As SqlTransaction = Nothing) As DataTable
            ' Run through GetDataTable's Fill, so the returned table is empty. Its only effect is
            ' the inserted row.
            Return DBSQLTool.GetDataTable("INSERT INTO ActMainAssDep (acmYear, acmNo, acmAssSeq, acmAssDepCode, acmAssDepName," _
                & " acmAssMoney, acmAssMemo, acmUpdTime, acmUpdUser) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)", _
                {parAcmYear, parAcmNo, parAssSeq, parAssDepCode, parAssDepName, parAssMoney, parAssMemo, parUpdTime, parUpdUser}, _
                parCmd, parCn, parTrans)
        End Function

        '刪除該筆傳票的可核銷單位；parAssSeq = 0 時全部刪除
        Public Shared Function DeleteData(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAssSeq As Integer, _
                        Optional ByVal parCmd As SqlCommand = Nothing, Optional ByVal parCn As SqlConnection = Nothing, _
                        Optional ByVal parTrans As SqlTransaction = Nothing) As DataTable
            Dim strSQL As String = "DELETE FROM ActMainAssDep WHERE acmYear = @p0 AND acmNo = @p1"
            ' When parAssSeq is 0, the clause is left out, so every sequence of that voucher is
            ' deleted while @p2 is still sent unused.
            If parAssSeq <> 0 Then strSQL &= " AND acmAssSeq = @p2"
            Return DBSQLTool.GetDataTable(strSQL, {parAcmYear, parAcmNo, parAssSeq}, parCmd, parCn, parTrans)
        End Function

    End Class

End Namespace
