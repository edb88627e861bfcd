Imports System.Text.RegularExpressions

Public Class SearchTests

    <Fact>
    Public Sub LoadListsUnitsAndDataOfYear()
        Dim objWeb As New WebSession
        objWeb.GetPage("FrmSearch.aspx?mod=1")
        '只有登入單位
        Assert.Equal({"", "D01"}, objWeb.OptionValues("DDLBgtDepName"))
        Assert.Equal({"", "D01"}, objWeb.OptionValues("DDLWorkDepName"))
        '該年度資料
        Assert.Equal({"", "S1", "S2"}, objWeb.OptionValues("DDLBgtSourName"))
        Assert.Equal({"", "B1", "B2"}, objWeb.OptionValues("DDLBizName"))
        Assert.Equal({"", "P01", "P02", "P03"}, objWeb.OptionValues("DDLPlanName"))
        ' Usage options carry combined values such as "1:21", not single codes.
        Assert.Equal({"", "1:21", "1:31", "1:32"}, objWeb.OptionValues("DDLOulName"))
        'mod=2：當日有效的所有單位
        objWeb.GetPage("FrmSearch.aspx?mod=2")
        Assert.Equal({"", "D01", "D02", "D03", "D04"}, objWeb.OptionValues("DDLBgtDepName"))
    End Sub

    <Fact>
    Public Sub SearchNeedsUnitAndOpensList()
        Dim objWeb As New WebSession
        objWeb.GetPage("FrmSearch.aspx?mod=1")
        ' With no unit chosen, the search alerts and emits no redirect.
        Dim strHtml As String = objWeb.Post("BtnOK", "查詢", "DDLAcmMonth", "1")
        Assert.Contains("alert(""經費單位和承辦單位不得都不是設定", strHtml)
        Assert.DoesNotContain("FrmActMainList", strHtml)

        strHtml = objWeb.Post("BtnOK", "查詢", "DDLWorkDepName", "D01", "DDLAcmMonth", "1")
        ' The redirect carries the mod, the default unit and a 36-character sessID that identifies
        ' the conditions stored in the session.
        Dim objMatch As Match = Regex.Match(strHtml, "parent.frames\['topFrame'\].location='(FrmActMainList.aspx\?mod=1&DefDepCode=D01&sessID=[-0-9a-f]{36})'")
        Assert.True(objMatch.Success)
        ' The script also resizes the frameset so that the list frame takes the remaining space.
        Assert.Contains("parent.MyFrame.rows = ""*,50""", strHtml)
        '條件存於 Session：清單只列 D01 一月的傳票
        objWeb.GetPage(objMatch.Groups(1).Value)
        Assert.Equal({"115A0001", "115A0002"}, ListTests.WordNums(objWeb.strHtml))
        'mod 值中的引號留在指令碼字串內
        objWeb.GetPage("FrmSearch.aspx?mod=1'")
        Assert.Contains("location='FrmActMainList.aspx?mod=1\u0027&DefDepCode=D01", objWeb.Post("BtnOK", "查詢", "DDLWorkDepName", "D01"))
    End Sub

End Class
