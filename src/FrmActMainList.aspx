<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FrmActMainList.aspx.vb" Inherits="UI.AssignDep.Web.FrmActMainList" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>傳票清單</title></head>
<body>
    <form id="form1" runat="server">
        每頁筆數 <asp:TextBox ID="TBQty" runat="server" Width="40px" />
        共 <asp:Label ID="LBRecordCnt" runat="server" /> 筆
        <input type="hidden" id="TBOrderTxt" runat="server" />
        <asp:DataGrid ID="DataGrid1" runat="server" AllowPaging="true" AllowSorting="true" AutoGenerateColumns="false" Width="100%">
            <PagerStyle Mode="NumericPages" />
            <SelectedItemStyle BackColor="#FFFFCC" />
            <Columns>
                <asp:ButtonColumn CommandName="Select" Text="選取" ButtonType="LinkButton" />
                <asp:TemplateColumn HeaderText="文號" SortExpression="acmWordNum">
                    <ItemTemplate><asp:Label ID="LBdgAcmWordNum" runat="server" Text='<%# Eval("acmWordNum") %>' ToolTip='<%# Eval("acmNo") %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="acmMonth" HeaderText="月份" SortExpression="acmMonth" />
                <asp:BoundColumn DataField="acmDate" HeaderText="日期" SortExpression="acmDate" DataFormatString="{0:yyyy/MM/dd}" />
                <asp:BoundColumn DataField="acmWorkUnitNo" HeaderText="承辦單位" SortExpression="acmWorkUnitNo" />
                <asp:BoundColumn DataField="acmWorkUserNo" HeaderText="承辦人" SortExpression="acmWorkUserNo" />
                <asp:BoundColumn DataField="acmMemo" HeaderText="摘要" SortExpression="acmMemo" />
                <asp:BoundColumn DataField="acmMoney" HeaderText="金額" SortExpression="acmMoney" DataFormatString="{0:#,0}" />
                <asp:BoundColumn DataField="acmPayName" HeaderText="受款人" SortExpression="acmPayName" />
            </Columns>
        </asp:DataGrid>
        <% If strFrameSrc <> "" Then %>
        <iframe src="<%= strFrameSrc %>" height="<%= strFrameHeight %>" width="100%" frameborder="0"></iframe>
        <% End If %>
    </form>
</body>
</html>
