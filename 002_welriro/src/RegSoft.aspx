<%@ Page AutoEventWireup="false" Inherits="welriro.RegSoft" %>
<html>
<head><title>软件注册</title></head>
<body>
<form runat="server">
<table>
<tr><td>单位名称：</td><td><asp:TextBox id="tbDwmc" runat="server" /><asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="tbDwmc" ErrorMessage="*" /></td></tr>
<tr><td>产品序列号：</td><td><asp:TextBox id="tbMCode" runat="server" /><asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="tbMCode" ErrorMessage="*" />
<asp:Button id="btnBJ" runat="server" Text="本机" CausesValidation="false" /></td></tr>
<tr><td>特别授权码：</td><td><asp:TextBox id="tbSQM" runat="server" TextMode="Password" /><asp:RequiredFieldValidator id="RequiredFieldValidator3" runat="server" ControlToValidate="tbSQM" ErrorMessage="*" /></td></tr>
<tr><td>注册码：</td><td><asp:TextBox id="tbRegCode" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Button id="btnOK" runat="server" Text="生成注册码" /> <asp:Label id="lblMSG" runat="server" ForeColor="Red" /></td></tr>
</table>
</form>
</body>
</html>
