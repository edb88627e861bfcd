Imports DB.AssignDep.DAT
Imports System.Data
Imports System.Data.SqlClient
Imports ToolsFun.WebMsgFun

Public Class FrmAssignDep
    Inherits System.Web.UI.Page

#Region "變數宣告"
    '自訂控制物件
    Private objUCSelect As AppCtrlSearch.UCSelect

    ''' <summary>
    ''' Both values come from the query string through Val, so a missing or non-numeric value
    ''' becomes 0.
    ''' </summary>
    Private intDefAcmYear As Integer '計畫年度
    Private intDefAcmNo As Integer '流水號
    Private strDefUserName As String '登入者單位
    Private strLoginUserName As String '登入者
#End Region

#Region "所有事件FUNCTION"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '使用者資料
        intDefAcmYear = Val(Request.QueryString("acmYear") & "") '計畫年度
        intDefAcmNo = Val(Request.QueryString("acmNo") & "") '流水號
        objUCSelect = UCSelect '自訂控制物件
        strDefUserName = Session("Default_UserName") '使用者單位
        strLoginUserName = Session("Login_UserName") '使用者

        If Me.IsPostBack = False Then
            Call LoadData()
        End If

    End Sub

    ''' <summary>
    ''' Replaces the plan's assignments in one transaction. It deletes all rows for this year and
    ''' number, then inserts one row per selected item with sequence 1, 2, 3 in list order, all
    ''' stamped with the same time and login name. Any failure rolls everything back and shows the
    ''' message, and LoadData runs either way.
    ''' </summary>
    Protected Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        '儲存時，先刪除該計畫的所有核銷轉歸屬單位，再新增
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim trans As SqlTransaction

        Dim flag As Boolean

        ' CheckConnection fills cmd, trans and cn, and its result decides whether Finally disposes
        ' them.
        flag = MyDBTools.DBSQLTool.CheckConnection(cmd, trans, cn)

        Try
            DB.AssignDep.DAT.ActMainAssDepData.DeleteData(intDefAcmYear, intDefAcmNo, 0, cmd, cn, trans)

            Dim dt As DataTable = objUCSelect.GetSelectDataSource()
            ' Formatting to seconds and converting back drops fractions of a second from the
            ' shared timestamp.
            Dim dtime As Date = Format(Date.Now, "yyyy/MM/dd HH:mm:ss")
            For i As Integer = 0 To dt.Rows.Count - 1
                ' The first column of each selected row is stored as the assigned code.
                DB.AssignDep.DAT.ActMainAssDepData.InsertData(intDefAcmYear, intDefAcmNo, i + 1, dt.Rows(i)(0), Nothing, 0, Nothing, dtime, strLoginUserName, cmd, cn, trans)
            Next

            trans.Commit()
        Catch ex As Exception
            trans.Rollback()
            Show(ex.Message)
        Finally

            If flag Then
                cmd.Dispose()
                trans.Dispose()
                cn.Close()
                cn.Dispose()
            End If

        End Try

        Call LoadData()

    End Sub
#End Region

#Region "副程式"

    ''' <summary>
    ''' Hands the full, unfiltered view to the control as its choices. It then filters to DataFlag
    ''' '1' and joins those acmAssDepCode values as the preselected list, so codes A1 and B2 become
    ''' "A1,B2". The filter stays on the view afterwards.
    ''' </summary>
    Private Sub LoadData()

        Dim dt As DataTable = DB.AssignDep.DAT.ActMainAssDepData.GetSelectData(intDefAcmYear, intDefAcmNo, 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Dim strShowType As String = "2"

        ' 可核銷單位
        Dim strSelectFieldVal As String = ""
        With objUCSelect
            .SetLBTitle = "可核銷單位"

            dt.DefaultView.RowFilter = ""
            .SetUnSelectDataSource(dt.DefaultView)

            dt.DefaultView.RowFilter = "DataFlag='1'"
            For iCtrl As Integer = 0 To dt.DefaultView.Count - 1
                If strSelectFieldVal <> "" Then
                    strSelectFieldVal &= ","
                End If
                strSelectFieldVal &= dt.DefaultView(iCtrl).Item("acmAssDepCode")
            Next
            .SelectFieldVal = strSelectFieldVal

            .UCReadFlag = strShowType

        End With


    End Sub

#End Region

End Class
