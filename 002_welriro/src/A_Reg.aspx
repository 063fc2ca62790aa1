<%@ Page AutoEventWireup="false" Inherits="welriro.A_Reg" %>
<html>
<head><title>软件注册</title></head>
<body>
<form runat="server">
<h3>软件注册</h3>
<table>
<tr><td>单位名称：</td><td><asp:TextBox id="tbDWMC" runat="server" Width="300" /><asp:RequiredFieldValidator id="RFV1" runat="server" ControlToValidate="tbDWMC" ErrorMessage="*" /></td></tr>
<tr><td>产品序列号：</td><td><asp:TextBox id="tbMCode" runat="server" Width="300" /><asp:Button id="Button1" runat="server" Text="获取序列号" CausesValidation="false" /></td></tr>
<tr><td>注册码：</td><td><asp:TextBox id="tbRegCode" runat="server" Width="300" /><asp:RequiredFieldValidator id="RFV2" runat="server" ControlToValidate="tbRegCode" ErrorMessage="*" /></td></tr>
<tr><td colspan="2"><asp:Button id="btnREG" runat="server" Text="注册" /> <asp:Label id="lblMSG" runat="server" ForeColor="Red" /></td></tr>
</table>
<a href="A_Index.aspx">返回后台管理</a>
</form>
</body>
</html>
