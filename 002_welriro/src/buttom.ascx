<%@ Control AutoEventWireup="false" Inherits="welriro.buttom" %>
<table id="k" runat="server" width="100%"><tr><td id="TD1" runat="server" align="center">
<table id="TABLE1" runat="server">
<tr><td align="center"><asp:Label id="lblDwmc" runat="server" /></td></tr>
<tr><td>通讯地址：<asp:Label id="lblTXDZ" runat="server" /> 电话：<asp:Label id="lblSZDH" runat="server" /> 报警电话：<asp:Label id="lblBJDH" runat="server" /></td></tr>
</table>
</td></tr></table>
