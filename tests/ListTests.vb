Imports System.Text.RegularExpressions

Public Class ListTests

    '由查詢頁送出條件並開啟清單
    Private Shared Function OpenList(ByVal objWeb As WebSession, ByVal parMod As String, ByVal ParamArray parFields() As String) As String
        ' The conditions are kept in the server session, so all three requests must share objWeb's
        ' cookies.
        objWeb.GetPage("FrmSearch.aspx?mod=" & parMod)
        Dim strHtml As String = objWeb.Post({"BtnOK", "查詢"}.Concat(parFields).ToArray())
        ' The search response only holds a script that redirects to the list. The regex takes the
        ' list URL up to the closing single quote and opens it.
        Return objWeb.GetPage(Regex.Match(strHtml, "FrmActMainList\.aspx\?[^']+").Value)
    End Function

    '清單各列的文號
    Friend Shared Function WordNums(ByVal parHtml As String) As String()
        ' Each row's number is read from the LBdgAcmWordNum_<n> label text, in row order. An empty
        ' array means the list has no rows.
        Return Regex.Matches(parHtml, "LBdgAcmWordNum_\d+"" title=""\d+"">([^<]+)<").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub ListsMatchingRecordsOfYear()
        Dim objWeb As New WebSession
        '明細欄位條件（用途別）
        Dim strHtml As String = OpenList(objWeb, "2", "DDLWorkDepName", "D02", "DDLOulName", "1:31")
        Assert.Contains("<span id=""LBRecordCnt"">1</span>", strHtml)
        Assert.Equal({"115B0004"}, WordNums(strHtml))
        ' Dates are shown in ROC form: 2026 − 1911 = 115.
        Assert.Contains("<td>115/07/17</td>", strHtml)
        '業務名稱
        Assert.Equal({"115B0003", "115B0004"}, WordNums(OpenList(objWeb, "2", "DDLWorkDepName", "D02", "DDLBizName", "B2")))
        'mod=2 不需單位：該年度全部，每頁 10 筆
        strHtml = OpenList(New WebSession, "2")
        Assert.Contains("<span id=""LBRecordCnt"">12</span>", strHtml)
        ' There are 12 records, but the first page holds only 10.
        Assert.Equal(10, WordNums(strHtml).Length)
    End Sub

    <Fact>
    Public Sub SortAscendingThenDescending()
        Dim objWeb As New WebSession
        OpenList(objWeb, "2")
        ' Posting TBQty 5 along with the header postback limits the page to five rows. The header
        ' text gains ▲ for ascending order.
        Dim strHtml As String = objWeb.Post("__EVENTTARGET", objWeb.LinkTarget("金額"), "TBQty", "5")
        Assert.Contains(">金額▲<", strHtml)
        Assert.Equal({"115A0007", "115A0004", "115B0005", "115A0003", "115A0005"}, WordNums(strHtml))
        ' The link must be found by its current text "金額▲". Clicking it again switches to
        ' descending order.
        strHtml = objWeb.Post("__EVENTTARGET", objWeb.LinkTarget("金額▲"), "TBQty", "5")
        Assert.Contains(">金額▼<", strHtml)
        Assert.Equal("115B0004", WordNums(strHtml)(0))
    End Sub

    <Fact>
    Public Sub PagerMovesToNextPage()
        Dim objWeb As New WebSession
        OpenList(objWeb, "2")
        ' With TBQty 0 the default page size of 10 still applies: 12 records leave 2 rows on page
        ' 2.
        Dim strHtml As String = objWeb.Post("__EVENTTARGET", objWeb.LinkTarget("2"), "TBQty", "0")
        Assert.Equal({"115B0004", "115B0005"}, WordNums(strHtml))
    End Sub

    <Fact>
    Public Sub SelectMarksRowAndShowsAssignPage()
        Dim objWeb As New WebSession
        OpenList(objWeb, "1", "DDLWorkDepName", "D01")
        ' Index 1 picks the "選取" link of the second row, which is acmNo 2.
        Dim strTarget As String = Regex.Matches(objWeb.strHtml, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">選取<")(1).Groups(1).Value
        Dim strHtml As String = objWeb.Post("__EVENTTARGET", strTarget)
        Assert.Contains("<td>V</td>", strHtml)
        Dim strSrc As String = Regex.Match(strHtml, "<iframe src=""([^""]+)""").Groups(1).Value
        Assert.Equal("FrmAssignDep.aspx?acmYear=115&acmNo=2&acmWordNum=115A0002", strSrc)
        Assert.Contains("UCSelect$LBSelect", objWeb.GetPage(strSrc))
    End Sub

    <Fact>
    Public Sub WDateToCDateGivesRocDate()
        ' The year is shifted by 1911 and padded to three digits, and the month and day are padded
        ' to two (2005/1/2 gives 094/01/02). "&nbsp;" comes back unchanged.
        Assert.Equal("115/12/16", DB.Base.BIZ.BaseBiz.WDateToCDate("2026/12/16"))
        Assert.Equal("094/01/02", DB.Base.BIZ.BaseBiz.WDateToCDate("2005/1/2"))
        Assert.Equal("&nbsp;", DB.Base.BIZ.BaseBiz.WDateToCDate("&nbsp;"))
    End Sub

End Class
