Option Strict On
Option Explicit On


Partial Public Class FrmActMainList

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改欄位宣告位置，將宣告移至 Designer 檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TBQty 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改欄位宣告位置，將宣告移至 Designer 檔案。
    '''</remarks>
    Protected WithEvents TBQty As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DataGrid1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改欄位宣告位置，將宣告移至 Designer 檔案。
    '''</remarks>
    Protected WithEvents DataGrid1 As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''LBRecordCnt 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改欄位宣告位置，將宣告移至 Designer 檔案。
    '''</remarks>
    Protected WithEvents LBRecordCnt As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TBOrderTxt 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改欄位宣告位置，將宣告移至 Designer 檔案。
    '''</remarks>
    Protected WithEvents TBOrderTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
