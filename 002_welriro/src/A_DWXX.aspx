<%@ Page AutoEventWireup="false" Inherits="welriro.A_dwxx" %>
<html>
<head><title>单位信息编辑</title></head>
<body>
<form runat="server">
<h3>单位信息编辑</h3>
<table>
<tr><td>单位名称：</td><td><asp:TextBox id="tbDWMC" runat="server" Width="300" /><asp:RequiredFieldValidator id="RFV_DWMC" runat="server" ControlToValidate="tbDWMC" ErrorMessage="单位名称不能为空" Text="*" /> <asp:Label id="lblReg" runat="server" ForeColor="Red" /></td></tr>
<tr><td>地址：</td><td><asp:TextBox id="tbDZ" runat="server" Width="300" /><asp:RequiredFieldValidator id="RFV_DZ" runat="server" ControlToValidate="tbDZ" ErrorMessage="地址不能为空" Text="*" /></td></tr>
<tr><td>所长电话：</td><td><asp:TextBox id="tbSZDH" runat="server" /><asp:RequiredFieldValidator id="Requiredfieldvalidator1" runat="server" ControlToValidate="tbSZDH" ErrorMessage="所长电话不能为空" Text="*" /></td></tr>
<tr><td>报警电话：</td><td><asp:TextBox id="tbBJDH" runat="server" /><asp:RequiredFieldValidator id="Requiredfieldvalidator2" runat="server" ControlToValidate="tbBJDH" ErrorMessage="报警电话不能为空" Text="*" /></td></tr>
<tr><td>通讯地址：</td><td><asp:TextBox id="tbTXDZ" runat="server" Width="300" /><asp:RequiredFieldValidator id="Requiredfieldvalidator3" runat="server" ControlToValidate="tbTXDZ" ErrorMessage="通讯地址不能为空" Text="*" /></td></tr>
<tr><td>EMail：</td><td><asp:TextBox id="tbEMAIL" runat="server" Width="300" /></td></tr>
<tr><td colspan="2"><asp:Button id="btnSave" runat="server" Text="保存" /> <asp:Button id="btnReSet" runat="server" Text="重置" CausesValidation="false" /></td></tr>
</table>
<asp:ValidationSummary id="ValidationSummary1" runat="server" />
<a href="A_Index.aspx">返回后台管理</a>
</form>
</body>
</html>
