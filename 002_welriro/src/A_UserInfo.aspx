<%@ Page AutoEventWireup="false" Inherits="welriro.A_UserInfo_aspx" %>
<html>
<head><title>用户管理</title></head>
<body>
<form runat="server">
<h3>用户管理</h3>
<asp:Button id="btnAdd" runat="server" Text="添加用户" CausesValidation="false" />
<asp:Label id="lblTitle" runat="server" ForeColor="Red" />
<asp:Panel id="PanelList" runat="server">
<asp:DataGrid id="Mydg" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" OnPageIndexChanged="dgChange" PagerStyle-Mode="NumericPages">
<Columns>
<asp:TemplateColumn HeaderText="序号" />
<asp:BoundColumn DataField="UserBH" HeaderText="帐号" />
<asp:BoundColumn DataField="QX" HeaderText="权限" />
<asp:BoundColumn DataField="UserName" HeaderText="姓名" />
<asp:BoundColumn DataField="ZW" HeaderText="职务" />
<asp:ButtonColumn CommandName="CmdEdit" Text="编辑" ButtonType="LinkButton" />
<asp:ButtonColumn CommandName="CmdDel" Text="删除" ButtonType="LinkButton" />
<asp:BoundColumn DataField="ID" HeaderText="ID" />
</Columns>
</asp:DataGrid>
<asp:Label id="PGCount" runat="server" /><asp:Label id="PGCur" runat="server" /><asp:Label id="PGSize" runat="server" /><asp:Label id="RecCount" runat="server" />
<asp:Label id="PageSize" runat="server" Text="，每页" />
<asp:DropDownList id="DDLPageSize" runat="server" AutoPostBack="true" OnSelectedIndexChanged="SetPageSize">
<asp:ListItem>10</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>20</asp:ListItem>
</asp:DropDownList>
<asp:Label id="GoPage" runat="server" Text="，转到第" />
<asp:DropDownList id="DDLGoPage" runat="server" AutoPostBack="true" />页
</asp:Panel>
<asp:Panel id="PanelEdit" runat="server" Visible="false">
<table>
<tr><td><asp:Label id="Label1" runat="server" Text="帐号：" /></td><td><asp:TextBox id="tbUserBH" runat="server" /><asp:RequiredFieldValidator id="RFV1" runat="server" ControlToValidate="tbUserBH" ErrorMessage="帐号不能为空" Text="*" /><asp:CompareValidator id="CV1" runat="server" ControlToValidate="tbUserBH" Operator="DataTypeCheck" Type="String" ErrorMessage="帐号格式不对" Text="*" /></td></tr>
<tr><td>姓名：</td><td><asp:TextBox id="tbUserName" runat="server" /><asp:RequiredFieldValidator id="RFV2" runat="server" ControlToValidate="tbUserName" ErrorMessage="姓名不能为空" Text="*" /></td></tr>
<tr><td>职务：</td><td><asp:TextBox id="tbZW" runat="server" /><asp:RequiredFieldValidator id="RFV3" runat="server" ControlToValidate="tbZW" ErrorMessage="职务不能为空" Text="*" /></td></tr>
<tr><td colspan="2"><asp:Button id="btnSave" runat="server" Text="保存" /> <asp:Button id="btnReSet" runat="server" Text="重置" CausesValidation="false" /> <asp:Button id="btnCancel" runat="server" Text="取消" CausesValidation="false" /></td></tr>
</table>
<asp:ValidationSummary id="ValidationSummary1" runat="server" />
</asp:Panel>
<a href="A_Index.aspx">返回后台管理</a>
</form>
</body>
</html>
