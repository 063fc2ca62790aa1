<%@ Page AutoEventWireup="false" Inherits="welriro.ZHXXTJ" %>
<html>
<head><title>综合信息统计</title></head>
<body>
<form runat="server">
<table border="1">
<tr><td>接处警登记</td><td><asp:Label id="lblJCj" runat="server" /></td></tr>
<tr><td>案件登记</td><td><asp:Label id="lblAJ" runat="server" /></td></tr>
<tr><td>巡逻盘查登记</td><td><asp:Label id="lblXZC" runat="server" /></td></tr>
<tr><td>信息员登记</td><td><asp:Label id="lblXXY" runat="server" /></td></tr>
<tr><td>工作对象登记</td><td><asp:Label id="lblGZDX" runat="server" /></td></tr>
<tr><td>特种行业登记</td><td><asp:Label id="lblTZHY" runat="server" /></td></tr>
<tr><td>出来人员信息</td><td><asp:Label id="lblCLRY" runat="server" /></td></tr>
</table>
<asp:HyperLink id="HyperLink1" runat="server" NavigateUrl="Index.aspx" Text="返回首页" />
<asp:HyperLink id="HyperLink2" runat="server" NavigateUrl="ZHXXTJ.aspx" Text="刷新" />
</form>
</body>
</html>
