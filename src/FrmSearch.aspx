<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FrmSearch.aspx.vb" Inherits="UI.AssignDep.Web.FrmSearch" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>查詢條件</title></head>
<body>
    <form id="form1" runat="server">
        <table>
            <tr><td>經費單位</td><td><asp:DropDownList ID="DDLBgtDepName" runat="server" /></td><td>承辦單位</td><td><asp:DropDownList ID="DDLWorkDepName" runat="server" /></td></tr>
            <tr><td>科目</td><td><asp:DropDownList ID="DDLAccKindName" runat="server" /></td><td>經費來源</td><td><asp:DropDownList ID="DDLBgtSourName" runat="server" /></td></tr>
            <tr><td>月份</td><td><asp:DropDownList ID="DDLAcmMonth" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem><asp:ListItem Value="6">6</asp:ListItem><asp:ListItem Value="7">7</asp:ListItem><asp:ListItem Value="8">8</asp:ListItem><asp:ListItem Value="9">9</asp:ListItem><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="11">11</asp:ListItem><asp:ListItem Value="12">12</asp:ListItem></asp:DropDownList></td><td>文號</td><td><asp:TextBox ID="TBAcmWordNum" runat="server" /></td></tr>
            <tr><td>計畫</td><td><asp:DropDownList ID="DDLPlanName" runat="server" /></td><td>用途別</td><td><asp:DropDownList ID="DDLOulName" runat="server" /></td></tr>
            <tr><td>業務</td><td><asp:DropDownList ID="DDLBizName" runat="server" /></td><td>承辦人</td><td><asp:TextBox ID="TBStaffName" runat="server" /></td></tr>
            <tr><td>其他支付</td><td><asp:DropDownList ID="DDLAcmEtcPayment" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem Value="Y">是</asp:ListItem><asp:ListItem Value="N">否</asp:ListItem></asp:DropDownList></td><td>預付</td><td><asp:DropDownList ID="DDLAcvPerPayFlag" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem Value="Y">是</asp:ListItem><asp:ListItem Value="N">否</asp:ListItem></asp:DropDownList></td></tr>
            <tr><td>採購級別</td><td><asp:DropDownList ID="DDLAcmProdLevelKind" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem Value="1">一</asp:ListItem><asp:ListItem Value="2">二</asp:ListItem></asp:DropDownList></td><td>簽證種類</td><td><asp:DropDownList ID="DDLAcmProdVisaKind" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem Value="1">一</asp:ListItem><asp:ListItem Value="2">二</asp:ListItem></asp:DropDownList></td></tr>
            <tr><td>採購種類</td><td><asp:DropDownList ID="DDLAcmProdKind" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem Value="1">一</asp:ListItem><asp:ListItem Value="2">二</asp:ListItem></asp:DropDownList></td><td>審核</td><td><asp:DropDownList ID="DDLAcmPassFlag" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem Value="Y">是</asp:ListItem><asp:ListItem Value="N">否</asp:ListItem></asp:DropDownList></td></tr>
            <tr><td>摘要</td><td><asp:TextBox ID="TBAcmMemo" runat="server" /></td><td>金額</td><td><asp:TextBox ID="TBAcmMoney" runat="server" /></td></tr>
            <tr><td>明細摘要</td><td><asp:TextBox ID="TBAcvMemo" runat="server" /></td><td>明細金額</td><td><asp:TextBox ID="TBAcvMoney" runat="server" /></td></tr>
            <tr><td>受款人</td><td><asp:TextBox ID="TBAcmPayName" runat="server" /></td><td></td><td><asp:Button ID="BtnOK" runat="server" Text="查詢" /></td></tr>
        </table>
    </form>
</body>
</html>
