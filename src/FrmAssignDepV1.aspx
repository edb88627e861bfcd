<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FrmAssignDepV1.aspx.vb" Inherits="UI.AssignDep.Web.FrmAssignDepV1" %>
<%@ Register TagPrefix="uc" TagName="UCSelect" Src="AppCtrlSearch/UCSelect.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>可核銷單位</title></head>
<body>
    <form id="form1" runat="server">
        <uc:UCSelect ID="UCSelect" runat="server" />
        <asp:Button ID="BtnSave" runat="server" Text="儲存" />
    </form>
</body>
</html>
