<%@ Control AutoEventWireup="false" Inherits="welriro.Menu" %>
<asp:Table id="tblUserLogin" runat="server" Width="100%">
<asp:TableRow><asp:TableCell>
<asp:Table id="UserLogin" runat="server">
<asp:TableRow><asp:TableCell>帐号：</asp:TableCell><asp:TableCell><asp:TextBox id="tbUserName" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell>密码：</asp:TableCell><asp:TableCell><asp:TextBox id="tbPassword" runat="server" TextMode="Password" /></asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell ColumnSpan="2"><asp:Button id="btnLogin" runat="server" Text="登录" OnClick="btnLogin_click" /> <asp:Label id="lblLogin" runat="server" ForeColor="Red" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table id="UserInfo" runat="server">
<asp:TableRow><asp:TableCell><asp:Label id="LblUserInfo" runat="server" /> <asp:Button id="btnLogout" runat="server" Text="注销" OnClick="btnReLogout_click" /></asp:TableCell></asp:TableRow>
</asp:Table>
</asp:TableCell></asp:TableRow>
</asp:Table>
