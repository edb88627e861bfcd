Imports System.Data.SqlClient
Imports DB.AssignDep.DAT
Imports MyDBTools

Public Class AssignTests

    '資料庫中該筆傳票的可核銷單位
    Private Shared Function AssignedUnits(ByVal parAcmNo As Integer) As String()
        ' Returns the unit codes in acmAssSeq order, so the result reflects the order in which
        ' units were saved rather than alphabetical order. It returns an empty array when the
        ' voucher has no rows, and the year is always 115.
        Return DBSQLTool.GetDataTable("SELECT acmAssDepCode FROM ActMainAssDep WHERE acmYear = 115 AND acmNo = @p0 ORDER BY acmAssSeq", {parAcmNo}) _
            .Rows.Cast(Of DataRow).Select(Function(dr) CStr(dr(0))).ToArray()
    End Function

    '設定該筆傳票的可核銷單位
    Private Shared Sub SetUnits(ByVal parAcmNo As Integer, ByVal ParamArray parUnits() As String)
        ' The delete and the numbered inserts run in one transaction that is committed at the end.
        ' Sequences start at 1 (i + 1), and calling with no units simply clears the voucher.
        Dim cmd As SqlCommand = Nothing, trans As SqlTransaction = Nothing, cn As SqlConnection = Nothing
        ' CheckConnection must report True for empty variables. CheckConnectionRollbackLeavesNoRow
        ' shows it reports False when it is handed an existing connection.
        Assert.True(DBSQLTool.CheckConnection(cmd, trans, cn))
        ActMainAssDepData.DeleteData(115, parAcmNo, 0, cmd, cn, trans)
        For i As Integer = 0 To parUnits.Length - 1
            ActMainAssDepData.InsertData(115, parAcmNo, i + 1, parUnits(i), Nothing, 0, Nothing, Now, "T", cmd, cn, trans)
        Next
        trans.Commit()
        cn.Close()
    End Sub

    <Fact>
    Public Sub SaveReplacesAssignedUnits()
        SetUnits(5, "D02", "D03")
        Dim objWeb As New WebSession
        objWeb.GetPage("FrmAssignDep.aspx?acmYear=115&acmNo=5&acmWordNum=115A0005")
        Assert.Equal({"D02", "D03"}, objWeb.OptionValues("UCSelect$LBSelect"))
        ' A name that repeats is sent once per value, so the list box receives both D01 and D04 as
        ' selected items in one postback.
        objWeb.Post("UCSelect$LBUnSelect", "D01", "UCSelect$LBUnSelect", "D04", "UCSelect$BtnAdd", ">")
        objWeb.Post("UCSelect$LBSelect", "D02", "UCSelect$BtnRemove", "<")
        ' Units that are kept stay first, and added units follow in the order they were moved:
        ' D03, then D01, D04.
        Assert.Equal({"D03", "D01", "D04"}, objWeb.OptionValues("UCSelect$LBSelect"))
        objWeb.Post("BtnSave", "儲存")
        ' The database keeps the on-screen order as acmAssSeq.
        Assert.Equal({"D03", "D01", "D04"}, AssignedUnits(5))
        ' After saving, the page reloads the selected list sorted by code, so it no longer matches
        ' the saved order.
        Assert.Equal({"D01", "D03", "D04"}, objWeb.OptionValues("UCSelect$LBSelect"))
        '都移回未選取後儲存：全部清除
        objWeb.Post("UCSelect$LBSelect", "D01", "UCSelect$LBSelect", "D03", "UCSelect$LBSelect", "D04", "UCSelect$BtnRemove", "<")
        objWeb.Post("BtnSave", "儲存")
        Assert.Empty(AssignedUnits(5))
    End Sub

    <Fact>
    Public Sub V1SavesSelectedUnits()
        ' Clearing voucher 6 first makes the V1 page open with an empty selected list.
        SetUnits(6)
        Dim objWeb As New WebSession
        objWeb.GetPage("FrmAssignDepV1.aspx?acmYear=115&acmNo=6&acmWordNum=115A0006")
        Assert.Empty(objWeb.OptionValues("UCSelect$LBSelect"))
        objWeb.Post("UCSelect$LBUnSelect", "D02", "UCSelect$BtnAdd", ">")
        objWeb.Post("BtnSave", "儲存")
        Assert.Equal({"D02"}, AssignedUnits(6))
    End Sub

    <Fact>
    Public Sub FailedSaveRollsBackAndShowsError()
        SetUnits(7, "D01")
        ' GetDataTable is used here just to run the insert. The unit is valid from 2020, so it
        ' appears in the unselected list when the page opens.
        DBSQLTool.GetDataTable("INSERT INTO Dep VALUES ('DX1', '暫時單位', '2020-01-01', NULL)", {})
        Dim objWeb As New WebSession
        Try
            objWeb.GetPage("FrmAssignDep.aspx?acmYear=115&acmNo=7&acmWordNum=115A0007")
            objWeb.Post("UCSelect$LBUnSelect", "DX1", "UCSelect$BtnAdd", ">")
        Finally
            '單位在頁面開啟後被刪除，新增時違反外鍵
            DBSQLTool.GetDataTable("DELETE FROM Dep WHERE depCode = 'DX1'", {})
        End Try
        ' Saving now fails on the foreign key. The alert text and the unchanged D01 row show that
        ' the delete and the inserts were rolled back together.
        Dim strHtml As String = objWeb.Post("BtnSave", "儲存")
        Assert.Matches("alert\("".*foreign key", strHtml)
        Assert.Equal({"D01"}, AssignedUnits(7))
    End Sub

    <Fact>
    Public Sub GetSelectDataFlagsAssignedUnits()
        SetUnits(9, "D03")
        Dim dt As DataTable = ActMainAssDepData.GetSelectData(115, 9, 0)
        ' Every unit is returned, not only the assigned ones; DataFlag tells them apart.
        Assert.Equal({"D01", "D02", "D03", "D04", "D05"}, dt.Rows.Cast(Of DataRow).Select(Function(dr) CStr(dr("acmAssDepCode"))).ToArray())
        dt.DefaultView.RowFilter = "DataFlag='1'"
        Assert.Equal(1, dt.DefaultView.Count)
        Assert.Equal("D03", dt.DefaultView(0)("acmAssDepCode"))
    End Sub

    <Fact>
    Public Sub CheckConnectionRollbackLeavesNoRow()
        SetUnits(8)
        Dim cmd As SqlCommand = Nothing, trans As SqlTransaction = Nothing, cn As SqlConnection = Nothing
        Assert.True(DBSQLTool.CheckConnection(cmd, trans, cn))
        '已有連線時沿用
        Dim cmd2 As SqlCommand = Nothing
        ' Because cn is already open, the second call reuses it, and cmd2 joins the same
        ' transaction.
        Assert.False(DBSQLTool.CheckConnection(cmd2, trans, cn))
        ActMainAssDepData.InsertData(115, 8, 1, "D01", Nothing, 0, Nothing, Now, "T", cmd2, cn, trans)
        ' The query runs inside the open transaction, so it sees the row that is not yet
        ' committed.
        Assert.Equal(1, ActMainAssDepData.GetSelectData(115, 8, 1, Nothing, Nothing, Nothing, Nothing, cmd, cn, trans).Select("DataFlag='1'").Length)
        trans.Rollback()
        cn.Close()
        ' After Rollback, neither the insert nor the earlier state change persists, so
        ' AssignedUnits reads no rows.
        Assert.Empty(AssignedUnits(8))
    End Sub

End Class
