Imports AppCtrlSearch.UCSelect
Public Class FrmAssignDepV1
    Inherits System.Web.UI.Page

    Dim objUCSelect As AppCtrlSearch.UCSelect

    Dim intDefAcmYear As Integer
    Dim intDefAcmNo As Integer
    Dim strDefUserName As String
    Dim strLoginUserName As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Val turns a missing or non-numeric query value into 0, and appending "" avoids passing
        ' Nothing; for example "acmYear=112" gives 112.
        intDefAcmYear = Val(Request.QueryString("acmYear") & "")
        intDefAcmNo = Val(Request.QueryString("acmNo") & "")

        objUCSelect = UCSelect
        strDefUserName = Session("Default_UserName")
        strLoginUserName = Session("Login_UserName")

        If Not IsPostBack Then
            Dim tb As DataTable
            Dim strReadFlag As String
            Dim strSelectFieldVal As String
            Dim intCount As Integer

            ' Rows whose DataFlag is '1' are the codes already assigned to this record; the third
            ' argument 0 matches the one DeleteData uses when saving.
            tb = DB.AssignDep.DAT.ActMainAssDepData.GetSelectData(intDefAcmYear, intDefAcmNo, 0)
            strReadFlag = "2"
            strSelectFieldVal = ""
            With objUCSelect
                .SetLBTitle = "可核銷單位"
                ' The candidate list is bound before the DataFlag filter is applied, so it shows
                ' every row rather than only the assigned ones.
                tb.DefaultView.RowFilter = ""
                .SetUnSelectDataSource(tb.DefaultView)
                tb.DefaultView.RowFilter = "DataFlag='1'"
                ' Builds a comma-joined list of assigned codes, so rows "A01" and "B02" give
                ' "A01,B02", which preselects them in the control.
                For intCount = 0 To tb.DefaultView.Count - 1
                    If strSelectFieldVal <> "" Then strSelectFieldVal = strSelectFieldVal & ","
                    strSelectFieldVal = strSelectFieldVal & tb.DefaultView(intCount)("acmAssDepCode")
                Next
                .SelectFieldVal = strSelectFieldVal
                .UCReadFlag = strReadFlag
            End With

        End If

    End Sub

    Protected Sub BtnSave_Click(sender As Object, e As System.EventArgs) Handles BtnSave.Click
        Dim bolDBReturnFlag As Boolean

        Dim connection As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand
        Dim transaction As SqlClient.SqlTransaction

        ' The returned flag says whether the connection was opened here, and the Finally block
        ' disposes it only in that case.
        bolDBReturnFlag = MyDBTools.DBSQLTool.CheckConnection(command, transaction, connection)
        Try

            ' Saving replaces the assignment: old rows are deleted, then each selected row is
            ' inserted with sequence numbers starting at 1, all in one transaction.
            DB.AssignDep.DAT.ActMainAssDepData.DeleteData(intDefAcmYear, intDefAcmNo, 0, command, connection, transaction)
            Dim objTable As DataTable = objUCSelect.GetSelectDataSource
            ' Every inserted row shares this one timestamp, and the formatting cuts it to whole
            ' seconds.
            Dim dtmTime As Date = Format(System.DateTime.Now, "yyyy/MM/dd HH:mm:ss")
            For intCount As Integer = 0 To objTable.Rows.Count - 1
                DB.AssignDep.DAT.ActMainAssDepData.InsertData(intDefAcmYear, intDefAcmNo, intCount + 1,
                        objTable.Rows(intCount)(0), Nothing, Nothing, Nothing,
                        dtmTime, strLoginUserName, command, connection, transaction)
            Next

            transaction.Commit()
        Catch ex As Exception
            ' Rolling back also undoes the delete, so the earlier assignment stays in place.
            transaction.Rollback()
            ToolsFun.WebMsgFun.Show(ex.Message)
        Finally

            If bolDBReturnFlag Then '開啟之Connection則關閉
                command.Dispose()
                transaction.Dispose()
                connection.Close()
                connection.Dispose()
            End If
        End Try

    End Sub
End Class
