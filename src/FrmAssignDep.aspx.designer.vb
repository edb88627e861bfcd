Option Strict On
Option Explicit On


Partial Public Class FrmAssignDep

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改欄位宣告位置，將宣告移至 Designer 檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''UCSelect 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改欄位宣告位置，將宣告移至 Designer 檔案。
    '''</remarks>
    Protected WithEvents UCSelect As Global.System.Web.UI.UserControl

    '''<summary>
    '''BtnSave 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改欄位宣告位置，將宣告移至 Designer 檔案。
    '''</remarks>
    Protected WithEvents BtnSave As Global.System.Web.UI.WebControls.Button
End Class
