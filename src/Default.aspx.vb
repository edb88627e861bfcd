''' <summary>
''' On load, takes the mod value through sysMenuBZ.Request, turns Nothing into an empty string, and
''' builds strBtmUrl as FrmSearch.aspx carrying that value.
''' </summary>
Public Class _Default
    Inherits System.Web.UI.Page

    '定義變數
    Public strBtmUrl As String ' 底頁面
    Public strTopUrl As String ' 上頁面
    Private strModFlag As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        strModFlag = DB.sysMenu.DAT.sysMenuBZ.Request("mod", True) & ""
        strBtmUrl = "FrmSearch.aspx?mod=" & strModFlag

    End Sub

End Class
