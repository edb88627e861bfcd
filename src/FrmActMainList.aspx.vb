Option Strict Off
Option Explicit On

Imports DB.Base.BIZ
Imports DB.BaseSql.DAT
Imports DB.AssignDep.DAT
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Public Class FrmActMainList
    Inherits System.Web.UI.Page

    '定義變數
    Private strModFlag As String '程式進入辨識碼
    Private strDefDepCode As String '預設單位
    Private intDefYear As Integer
    Private intDefMonth As Integer

    ''' <summary>
    ''' Set by DataGrid1_SelectedIndexChanged to the FrmAssignDep address for the chosen row, or to
    ''' empty when that row has no word-number label.
    ''' </summary>
    Public strFrameSrc As String = ""
    Public strFrameHeight As String = "300"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        strModFlag = Request.QueryString("mod")
        strDefDepCode = Request.QueryString("DefDepCode")
        ' With Option Strict Off these session values convert implicitly to Integer; a missing
        ' value becomes 0, and that 0 is the year later passed to GetAllActMainDT.
        intDefYear = Session("Default_Year") '計畫年度
        intDefMonth = Session("Default_Month") '計算月份

        ' Only the first request binds here; on postbacks the grid is rebound by the sort and
        ' paging handlers.
        If Me.IsPostBack = False Then
            Call BindGrid1Data()
        End If

    End Sub

    Private Sub FrmActMainList_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub

    ''' <summary>
    ''' Builds an extra filter from the DataTable stored in Session under the sessID query value.
    ''' Each row with a nonblank FieldVal becomes FieldName Operator FieldVal, and rows are joined
    ''' with And. Rows (A,=,1), (B,&gt;,blank) and (C,&lt;,2) give " And A = 1" CrLf " And C &lt; 2"
    ''' CrLf. With no table or no usable rows, the result is an empty string.
    ''' </summary>
    Private Function GetAllParams() As String
        Dim strKey As String = Request.QueryString("sessID")
        Dim dt As DataTable = Session(strKey)
        Dim rtnV As String = ""

        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                For i As Integer = 0 To dt.Rows.Count - 1
                    ' Appending an empty string turns Nothing or DBNull into "", so such rows are
                    ' skipped instead of raising an error.
                    If dt.Rows(i)("FieldVal") & "" <> "" Then
                        If rtnV <> "" Then
                            rtnV &= " And "
                        End If
                        rtnV &= dt.Rows(i)("FieldName") & " " & dt.Rows(i)("Operator") & " " & dt.Rows(i)("FieldVal") & vbCrLf
                    End If
                Next
            End If
        End If

        If rtnV <> "" Then
            rtnV = " And " & rtnV
        End If

        Return rtnV

    End Function

    ''' <summary>
    ''' Only parAcmNo reaches LoadGrid1Data. The filter comes from GetAllParams and the sort from
    ''' the hidden TBOrderTxt field, and the other parameters are replaced by Nothing.
    ''' </summary>
    Private Sub BindGrid1Data(Optional ByVal parAcmNo As Integer = -1, Optional ByVal parAcmWordNum As String = Nothing, _
                        Optional ByVal parSMonth As Integer = 0, Optional ByVal parEMonth As Integer = 0, _
                        Optional ByVal parWorkUnitNo As String = Nothing, Optional ByVal parBgtUnitNo As String = Nothing, _
                        Optional ByVal parField As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, _
                        Optional ByVal parOrderTxt As String = Nothing)

        Dim dt As DataTable, strWhereTxt As String

        strWhereTxt = GetAllParams()
        Dim strOrderTxt As String = TBOrderTxt.Value
        ' Keeps the sort only if it is one name made of word characters or dots, then one space,
        ' then ASC or DESC. "acmNo DESC" passes, while "acmNo DESC, x ASC" or an empty value
        ' becomes "".
        If Not System.Text.RegularExpressions.Regex.IsMatch(strOrderTxt & "", "^[\w\.]+ (ASC|DESC)$") Then
            strOrderTxt = ""
        End If
        dt = Me.LoadGrid1Data(parAcmNo, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, strWhereTxt, Server.HtmlEncode(strOrderTxt))

        With DataGrid1
            .DataSource = dt
            ' Page size comes from TBQty. A non-numeric value or one below 1 gives 10, and
            ' anything above 50 is capped, so "abc" gives 10, "20" gives 20 and "80" gives 50.
            Dim i As Integer = Val(TBQty.Text)
            If i < 1 Then i = 10
            If i > 50 Then i = 50
            .PageSize = i
            .DataBind()
        End With

    End Sub

    Private Function LoadGrid1Data(Optional ByVal parAcmNo As Integer = -1, Optional ByVal parAcmWordNum As String = Nothing, _
                        Optional ByVal parSMonth As Integer = 0, Optional ByVal parEMonth As Integer = 0, _
                        Optional ByVal parWorkUnitNo As String = Nothing, Optional ByVal parBgtUnitNo As String = Nothing, _
                        Optional ByVal parField As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, _
                        Optional ByVal parOrderTxt As String = Nothing) As DataTable

        ' Queries with the session plan year read in Page_Load, then shows the row count with
        ' thousands separators, so 1234 appears as 1,234.
        Dim dt As DataTable = BaseAct.GetAllActMainDT(intDefYear, Nothing, 0, parAcmNo, parAcmWordNum, "-1", parSMonth, parEMonth, Nothing, parWorkUnitNo, parBgtUnitNo, -1, 0, 0, -1, parField, parWhereTxt, parOrderTxt, "0", Nothing, Nothing, Nothing, "1")
        LBRecordCnt.Text = Format(dt.Rows.Count, "#,0")
        Return dt

    End Function

    Private Sub DataGrid1_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemCreated
        If e.Item.ItemType = ListItemType.Pager Then
            ' The pager's first cell gets a fixed colspan of 9 rather than one taken from
            ' DataGrid1.Columns.Count.
            CType(e.Item.Controls(0), TableCell).Attributes.Add("colspan", 9)
        End If
    End Sub

    Protected Sub DataGrid1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemDataBound

        If e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.SelectedItem Then

            ' Only data rows reach this step. Cell 3 is HTML-encoded before WDateToCDate, so the
            ' converter receives encoded text, and its result replaces the cell.
            e.Item.Cells(3).Text = BaseBiz.WDateToCDate(Server.HtmlEncode(e.Item.Cells(3).Text))
        End If

    End Sub

    Protected Sub DataGrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.SelectedIndexChanged
        With DataGrid1
            Dim lbAcmWordNum As Label = .Items(.SelectedIndex).FindControl("LBdgAcmWordNum")
            .Items(.SelectedIndex).Cells(0).Text = "V"

            If Not lbAcmWordNum Is Nothing Then
                ' acmNo comes from the label's ToolTip through Val, so a missing or non-numeric
                ' tooltip sends 0. FrmAssignDep reads acmYear and acmNo from this address.
                strFrameSrc = "FrmAssignDep.aspx?acmYear=" & intDefYear & "&acmNo=" & Val(lbAcmWordNum.ToolTip) & "&acmWordNum=" & lbAcmWordNum.Text
            Else
                strFrameSrc = ""
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rebinds current data before PageCount is read, then resets to page 0 with no selection. Next
    ''' it clamps the requested page: with 3 pages, a request for index 4 lands on index 2. The
    ''' final DataBind shows that page.
    ''' </summary>
    Protected Sub DataGrid1_PageIndexChanged(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DataGrid1.PageIndexChanged
        With DataGrid1
            BindGrid1Data()
            .DataBind()
            Call ClearGrid1Index() '重置Index
            If .PageCount - 1 >= e.NewPageIndex Then
                .CurrentPageIndex = e.NewPageIndex
            Else
                .CurrentPageIndex = .PageCount - 1
            End If
            .DataBind()
        End With
    End Sub

    ''' <summary>
    ''' Toggles the hidden sort text. When it is empty, the result is "expr ASC". When the stored
    ''' text contains the expression as a substring, ASC flips to DESC and anything else goes back
    ''' to ASC. Any other column starts at ASC. For example, stored "acmNo ASC" followed by a click
    ''' on acmNo gives "acmNo DESC" with ▼.
    ''' </summary>
    Private Sub DataGrid1_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DataGrid1.SortCommand
        '呼叫函數作排序
        Dim iCtrl As Integer
        Dim strOrderTxt As String
        Dim strOrderType As String

        '(1)正排序
        '(2)反排序
        '(3)第一次按新欄位作排序又是反排序須先作排序的處理
        If TBOrderTxt.Value = "" Then
            '第一次排序
            strOrderTxt = e.SortExpression & " ASC"
            strOrderType = "▲"

        ElseIf TBOrderTxt.Value.IndexOf(e.SortExpression) >= 0 Then
            '反排序
            If TBOrderTxt.Value.IndexOf("ASC") > 0 Then
                '正排序轉反排序
                strOrderTxt = e.SortExpression & " DESC"
                strOrderType = "▼"
            Else
                '反排序轉正排序
                strOrderTxt = e.SortExpression & " ASC"
                strOrderType = "▲"
            End If

        Else
            '第一次排序
            strOrderTxt = e.SortExpression & " ASC"
            strOrderType = "▲"
        End If

        '在欄位的 HeaderText 顯示▲▼
        For iCtrl = 0 To DataGrid1.Columns.Count - 1
            '消除箭頭符號
            DataGrid1.Columns(iCtrl).HeaderText = Replace(DataGrid1.Columns(iCtrl).HeaderText, "▼", "")
            ' Every header loses both arrows first, so afterwards only columns whose
            ' SortExpression equals the clicked one show the new arrow.
            DataGrid1.Columns(iCtrl).HeaderText = Replace(DataGrid1.Columns(iCtrl).HeaderText, "▲", "")
            If DataGrid1.Columns(iCtrl).SortExpression = e.SortExpression Then
                DataGrid1.Columns(iCtrl).HeaderText &= strOrderType
            End If
        Next

        '將資料寫入畫面屬性
        TBOrderTxt.Value = strOrderTxt

        '處理完再呼叫主要資料庫GET SQL資料
        Call BindGrid1Data()

    End Sub

    Private Sub GetCurrentIndex()
        ' Saves the current page and selected row into ViewState under intPageNo and intRecNo.
        Me.ViewState("intPageNo") = DataGrid1.CurrentPageIndex
        Me.ViewState("intRecNo") = DataGrid1.SelectedIndex
    End Sub

    Private Sub ClearGrid1Index()
        DataGrid1.CurrentPageIndex = 0 '重置Index
        DataGrid1.SelectedIndex = -1 '重置Index
    End Sub

    ''' <summary>
    ''' Walks the cells of the row at Controls(0).Controls(1) from parBColIndex on and disables the
    ''' LinkButton in each. A cell whose first control is not a LinkButton fails the cast; that
    ''' error is swallowed, so the loop continues.
    ''' </summary>
    Private Sub DisableGrid1Caption(ByVal parStatus As Boolean, Optional ByVal parBColIndex As Integer = 1)
        With DataGrid1
            '取消標題排序的功能
            For i As Integer = parBColIndex To .Controls(0).Controls(1).Controls.Count - 1
                Try
                    CType(.Controls(0).Controls(1).Controls(i).Controls(0), LinkButton).Enabled = False
                Catch ex As Exception

                End Try
            Next
        End With
    End Sub

    ''' <summary>
    ''' Enables each row's first-cell LinkButton unless ViewState strWorkStatus is add, edit or
    ''' search. When the key was never set, the late-bound comparisons count as unequal, so the
    ''' buttons stay enabled.
    ''' </summary>
    Private Sub DisableGrid1LinkBtn()
        With DataGrid1
            For i As Integer = 0 To .Items.Count - 1
                If Me.ViewState("strWorkStatus") <> "add" AndAlso Me.ViewState("strWorkStatus") <> "edit" AndAlso Me.ViewState("strWorkStatus") <> "search" Then
                    CType(.Items(i).Cells(0).Controls(0), LinkButton).Enabled = True
                Else
                    CType(.Items(i).Cells(0).Controls(0), LinkButton).Enabled = False
                End If
            Next
        End With
    End Sub

End Class
