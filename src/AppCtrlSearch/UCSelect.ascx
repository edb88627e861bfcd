<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="UCSelect.ascx.vb" Inherits="AppCtrlSearch.UCSelect" %>
<asp:Label ID="LBTitle" runat="server" Font-Bold="true" />
<table>
    <tr>
        <td>未選取<br /><asp:ListBox ID="LBUnSelect" runat="server" SelectionMode="Multiple" Rows="12" Width="200px" /></td>
        <td>
            <asp:Button ID="BtnAdd" runat="server" Text="&gt;" /><br />
            <asp:Button ID="BtnRemove" runat="server" Text="&lt;" />
        </td>
        <td>已選取<br /><asp:ListBox ID="LBSelect" runat="server" SelectionMode="Multiple" Rows="12" Width="200px" /></td>
    </tr>
</table>
