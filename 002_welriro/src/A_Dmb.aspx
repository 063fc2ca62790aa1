<%@ Page AutoEventWireup="false" Inherits="welriro.A_Dmb" %>
<html>
<head><title>代码表维护</title></head>
<body>
<form runat="server">
<h3>代码表维护</h3>
<asp:Panel id="PanelDMBList" runat="server">
<asp:Label id="Label1" runat="server" Text="代码表：" />
<asp:DropDownList id="DDLDMB" runat="server" AutoPostBack="true" DataTextField="TableName" /><br />
<asp:ListBox id="lbDMB" runat="server" AutoPostBack="true" DataTextField="MC" Rows="10" Width="200" />
</asp:Panel>
<asp:Panel id="PanelEdit" runat="server">
代码内容：<asp:TextBox id="tbMC" runat="server" Enabled="false" />
<asp:Button id="BtnAdd" runat="server" Text="添加" />
<asp:Button id="btnEdit" runat="server" Text="编辑" />
<asp:Button id="btnDel" runat="server" Text="删除" OnClientClick="return confirm('您真的要删除吗？');" />
<asp:Label id="lblMSG" runat="server" ForeColor="Red" />
</asp:Panel>
<a href="A_Index.aspx">返回后台管理</a>
</form>
</body>
</html>
