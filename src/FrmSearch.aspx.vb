Imports System.Data.OleDb.OleDbConnection
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ToolsFun
Imports DB.LSBAct
Imports DB.BasicData.DAT
Imports System.Data
Imports DB.AssignDep
Public Class FrmSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' All controls are declared here with the same IDs that GetSearchWhereTxtDT passes to
    ''' GetCtrlVal as strings, so renaming a control means changing its markup ID, this field and
    ''' the matching string together.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents DDLAccKindName As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLBgtSourName As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLAcmMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLBgtDepName As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLWorkDepName As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLAcmEtcPayment As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents TBAcmWordNum As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TBStaffName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DDLAcvPerPayFlag As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLAcmProdLevelKind As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLAcmProdVisaKind As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLAcmProdKind As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents TBAcmMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TBAcmMoney As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TBAcvMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TBAcvMoney As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TBAcmPayName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DDLAcmPassFlag As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLPlanName As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLBizName As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLOulName As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents BtnOK As Global.System.Web.UI.WebControls.Button

    ''' <summary>
    ''' These fields are filled in Page_Load on every request, including postbacks. BtnOK_Click
    ''' depends on them, and ASP.NET raises Load before the button's click event.
    ''' </summary>
    Private strModFlag, strDefDepCode As String
    Private intDefYear As Integer

    ''' <summary>
    ''' The query-string mode and the session unit and year decide which units the list shows and
    ''' the cut-off date passed to the lookups. The lists are filled only on the first request so
    ''' that postbacks keep what the user picked.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        strModFlag = Request.QueryString("mod") '查詢呼叫的模式-來源
        strDefDepCode = Session("default_UnitNo") '單位
        intDefYear = Session("Default_Year") '年度
        Dim strToday As String
        ' The session year is a Minguo year and adding 1911 gives the Gregorian year. For the
        ' current year the cut-off is today. For any other year it is 31 December of that year.
        ' Month and day are joined as plain integers without padding, in the form yyyy/M/d.
        If intDefYear + 1911 = Date.Today.Year Then
            strToday = intDefYear + 1911 & "/" & Date.Today.Month & "/" & Date.Today.Day
        Else
            strToday = intDefYear + 1911 & "/12/31"
        End If
        ' The order of fills matters. The plan and outlay lookups read
        ' DDLBgtDepName.SelectedValue, so that list must be filled first.
        If Not IsPostBack Then
            '經費單位
            Dim dt As DataTable = DB.BasicData.DAT.BasicDataDT.GetDepDT(, _
                IIf(If(strModFlag, "") <> "2", strDefDepCode, Nothing), _
                , strToday)
            ' The same unit table feeds both the budget-unit list and the work-unit list, so the
            ' two offer identical choices.
            WebDDListFun.SetItems(DDLBgtDepName, dt)
            '承辦單位
            WebDDListFun.SetItems(DDLWorkDepName, dt)
            '科目
            WebDDListFun.SetItems(DDLAccKindName, BasicDataDT.GetAccKindDT)
            '來源
            WebDDListFun.SetItems(DDLBgtSourName, _
                BasicDataDT.GetBgtSourceDT(, intDefYear))
            WebDDListFun.SetItems(DDLBizName, BasicDataDT.GetBizNameDT("", intDefYear))
            '計畫
            WebDDListFun.SetItems(DDLPlanName, DB.LSBAct.DAT.BaseCodeDT.GetDepPlanDT( _
                    , intDefYear, DDLBgtDepName.SelectedValue, , strToday, , _
                    , , _
                    , 2))
            '科目
            Dim strCodeVer As String, strOulNo As String
            ' The outlay list's values have the form version:outlayCode. A value with exactly one
            ' colon is split into its two parts. Otherwise strCodeVer and strOulNo stay Nothing,
            ' and CInt then turns the Nothing version into 0.
            Dim vals() As String = DDLOulName.SelectedValue.Split(CChar(":"))
            If UBound(vals) = 1 Then
                strCodeVer = CStr(Val(vals(0)))
                strOulNo = vals(1)
            End If
            ' The query builds each item's value as "version:outlayCode" and its text as the code
            ' followed by the name. GetSearchWhereTxtDT later strips the version part from that
            ' value.
            WebDDListFun.SetItems(DDLOulName, DB.LSBAct.DAT.BaseCodeDT.GetDepPlanOutlayDT( _
                                " DISTINCT  " _
                             & " LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, " _
                             & " A.oulOutlayCode+ '   '+ A.oulOutlayName as Name " _
                            , CInt(strCodeVer), DDLBgtDepName.SelectedValue, strOulNo, _
                             , strToday), "......", Nothing, False, False)
        End If
    End Sub


    ''' <summary>
    ''' Outside mode "2", at least one of the two unit lists must hold a value, or the click stops
    ''' before any criteria are built. The criteria table travels through the session, and only its
    ''' key goes into the URL.
    ''' </summary>
    Protected Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Dim strSearchTxt As String = "mod=" & strModFlag & "&DefDepCode=" & strDefDepCode
        ' A Nothing mode compares as "" in VB string comparison, so it also takes this check.
        If strModFlag <> "2" Then
            If DDLBgtDepName.SelectedValue = "" AndAlso DDLWorkDepName.SelectedValue = "" Then
                WebMsgFun.Show("經費單位和承辦單位不得都不是設定，請選則任一為條件值。")
                Exit Sub
            End If
        End If
        Dim dtWhereTxt As DataTable = GetSearchWhereTxtDT()
        ' A fresh GUID is used as the session key on each click. Repeated searches therefore add
        ' separate session entries and never overwrite each other, and the list page reads the
        ' table back through the sessID parameter.
        Dim strSessId As String = Guid.NewGuid.ToString : Session(strSessId) = dtWhereTxt
        OpenRptInFrame("FrmActMainList.aspx?" & strSearchTxt & "&sessID=" & strSessId, "topFrame", Me)
        ' This script runs after the frame-navigation script. It sets the parent frameset rows to
        ' "*,50", so the first frame takes the remaining height and the second keeps 50 pixels.
        Response.Write("<script>parent.MyFrame.rows = ""*,50"";</script>")
    End Sub

    ''' <summary>
    ''' Returns one row per filled-in control, with a column name, a ready-made SQL literal and an
    ''' operator. Empty or missing values add no row. Text values are wrapped in single quotes with
    ''' embedded quotes doubled. For example, O'Neil in the memo box becomes '%O''Neil%'. Numeric
    ''' values come from Val and are stored unquoted in the string column.
    ''' </summary>
    Private Function GetSearchWhereTxtDT() As DataTable
        Dim dt As DataTable = CreateDT()
        Dim dr As DataRow
        Dim strCtrlTxt As String = GetCtrlVal("DDLAccKindName")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acvAccKind"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLBgtSourName")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acvBgtSourceCode"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        '月份
        strCtrlTxt = GetCtrlVal("DDLAcmMonth")
        ' Val("") and Val("0") both give 0, so a blank or zero month adds no row. Only months
        ' above 0 filter.
        If Val(If(strCtrlTxt, "")) > 0 Then
            dr = dt.NewRow
            dr("FieldName") = "acmMonth"
            dr("FieldVal") = Val(If(strCtrlTxt, ""))
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLBgtDepName")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acvBgtDepCode"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLWorkDepName")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmWorkUnitNo"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLAcmEtcPayment")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmEtcPayment"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("TBAcmWordNum")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmWordNum"
            ' The trailing % makes this a prefix match. Input ABC matches values that start with
            ' ABC. The staff, memo and payee boxes instead wrap the text in % on both sides to
            ' match anywhere.
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "%'"
            dr("Operator") = "Like"
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("TBStaffName")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmWorkUserNo"
            dr("FieldVal") = "'%" & strCtrlTxt.Replace("'", "''") & "%'"
            dr("Operator") = "Like"
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLAcvPerPayFlag")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            ' The Like operator is used here with no % added, so the pattern matches only the
            ' exact flag value, unless the value itself contains wildcard characters.
            dr("FieldName") = "acvPrePayFlag"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "Like"
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLAcmProdLevelKind")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmProdLevelKind"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLAcmProdVisaKind")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmProdVisaKind"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLAcmProdKind")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmProdKind"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("TBAcmMemo")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmMemo"
            dr("FieldVal") = "'%" & strCtrlTxt.Replace("'", "''") & "%'"
            dr("Operator") = "Like"
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("TBAcvMemo")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acvMemo"
            dr("FieldVal") = "'%" & strCtrlTxt.Replace("'", "''") & "%'"
            dr("Operator") = "Like"
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("TBAcmMoney")
        ' The check is on the raw text, not the parsed number. Input such as "abc" still adds a
        ' row, with value 0.
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmMoney"
            ' Commas are removed before Val, so "1,234.5" becomes 1234.5. Val stops at the first
            ' non-numeric character, so "12x" becomes 12.
            dr("FieldVal") = Val(strCtrlTxt.ToString.Replace(",", ""))
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("TBAcmPayName")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmPayName"
            dr("FieldVal") = "'%" & strCtrlTxt.Replace("'", "''") & "%'"
            dr("Operator") = "Like"
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("TBAcvMoney")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acvMoney"
            dr("FieldVal") = Val(strCtrlTxt.ToString.Replace(",", ""))
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLPlanName")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acvPlanCode"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "%'"
            dr("Operator") = "Like"
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLAcmPassFlag")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acmPassFlag"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLBizName")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acvBizCode"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "'"
            dr("Operator") = "="
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLOulName")
        ' Keeps the text after the first colon. For example, "3:5101" has its colon at position 2,
        ' so Mid starts at 3 and gives "5101". With no colon InStr returns 0 and the whole string
        ' is kept. Appending "" keeps a Nothing value from reaching InStr.
        strCtrlTxt = Mid(strCtrlTxt & "", InStr(strCtrlTxt & "", ":") + 1) '值為 版本:用途別代碼，只取用途別代碼
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acvOutlayCode"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "%'"
            dr("Operator") = "Like"
            dt.Rows.Add(dr)
        End If
        '抵付的計畫代碼
        strCtrlTxt = GetCtrlVal("DDLPlanNamePN")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acvPlanCodePN"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "%'"
            dr("Operator") = "Like"
            dt.Rows.Add(dr)
        End If
        strCtrlTxt = GetCtrlVal("DDLOulNamePN")
        If If(strCtrlTxt, "") <> "" Then
            dr = dt.NewRow
            dr("FieldName") = "acvOutlayCodePN"
            dr("FieldVal") = "'" & strCtrlTxt.Replace("'", "''") & "%'"
            dr("Operator") = "Like"
            dt.Rows.Add(dr)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Writes an inline script that points the named frame in the parent window at parPath.
    ''' JavaScriptStringEncode escapes quotes and backslashes in the path so it cannot end the
    ''' JavaScript string early. The function declares no return type and returns nothing.
    ''' </summary>
    Function OpenRptInFrame(ByVal parPath As String, ByVal parFrameName As String, ByVal parPage As Page)
        Dim strScript As String = "<SCRIPT>OpenPageInFrame(); function OpenPageInFrame(){" & _
                    "parent.frames['" & parFrameName & "'].location='" & HttpUtility.JavaScriptStringEncode(parPath) & "'; }</SCRIPT>"
        Response.Write(strScript)
    End Function
    ''' <summary>
    ''' Looks the ID up once per control type, in the order TextBox, Label, DropDownList, ListBox.
    ''' Each assignment casts the found Control to that type. A type mismatch throws, the exception
    ''' is swallowed and the next type is tried. The function returns Nothing if the ID is not found
    ''' or no type matches. For a DropDownList, the first two casts fail before SelectedValue is
    ''' read.
    ''' </summary>
    Public Function GetCtrlVal(ByVal parCtrlName As String) As String
        Try
            Dim TBXCtrl As TextBox = FindControl(parCtrlName)
            If Not TBXCtrl Is Nothing Then
                Return TBXCtrl.Text
            End If
        Catch ex As Exception
        End Try

        '如果傳進來的控制項ID 是Lable 
        Try
            Dim LBLCtrl As Label = FindControl(parCtrlName)
            If Not LBLCtrl Is Nothing Then
                Return LBLCtrl.Text
            End If
        Catch ex As Exception
        End Try
        '如果傳進來的控制項ID 是 DDLCtrl
        Try
            Dim DDLCtrl As DropDownList = FindControl(parCtrlName)
            If Not DDLCtrl Is Nothing Then
                Return DDLCtrl.SelectedValue
            End If
        Catch ex As Exception
        End Try
        '如果傳進來的控制項ID 是ListBox
        Try
            Dim LSTCtrl As ListBox = FindControl(parCtrlName)
            If Not LSTCtrl Is Nothing Then
                ' For a ListBox, the Text property of ListControl returns the selected value. The
                ' result is the same kind of value the DropDownList branch returns.
                Return LSTCtrl.Text
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds an empty table with one typed column per search field rather than the
    ''' name/value/operator layout. Text columns default to "" and acmMonth defaults to 0. The two
    ''' money columns are Decimal with no default, so a new row holds DBNull there.
    ''' </summary>
    Private Function CreateDTV1() As DataTable 'not used
        Dim dt As New DataTable
        Dim dc As DataColumn = New DataColumn
        With dc
            .ColumnName = "acvAccKind"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acvBgtSourCode"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmMonth"
            .DefaultValue = 0
            .DataType = System.Type.GetType("System.Int32")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acvBgtDepCode"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmWorkUnitNo"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmEtcPayment"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmWordNum"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmWorkUserNo"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acvPrePayFlag"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmProdLevelKind"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmProdVisaKind"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmProdKind"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmMemo"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acvMemo"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmMoney"
            .DataType = System.Type.GetType("System.Decimal")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmPayName"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acvMoney"
            .DataType = System.Type.GetType("System.Decimal")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acvPlanCode"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acmPassFlag"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acvBizCode"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "acvOutlayCode"
            .DefaultValue = ""
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        Return dt
    End Function
    ''' <summary>
    ''' Every criteria row uses this three-column layout, and the list page receives it through the
    ''' session. All three columns are strings, so numeric criteria are stored as their text form.
    ''' Operator defaults to "=", but GetSearchWhereTxtDT sets it on every row anyway.
    ''' </summary>
    Private Function CreateDT() As DataTable
        Dim dt As New DataTable
        Dim dc As DataColumn = New DataColumn
        With dc
            .ColumnName = "FieldName"
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "FieldVal"
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)
        dc = New DataColumn
        With dc
            .ColumnName = "Operator"
            .DefaultValue = "="
            .DataType = System.Type.GetType("System.String")
        End With
        dt.Columns.Add(dc)

        Return dt
    End Function
End Class
