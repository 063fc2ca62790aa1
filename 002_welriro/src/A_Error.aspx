<%@ Page AutoEventWireup="false" Inherits="welriro.A_Error" %>
<html>
<head><title>出错了</title></head>
<body>
<h3>出错了</h3>
<p><asp:Label id="lblMSG" runat="server" ForeColor="Red" /></p>
<p><a href="Index.aspx">返回首页</a></p>
</body>
</html>
