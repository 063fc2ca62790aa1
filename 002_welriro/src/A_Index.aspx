<%@ Page %>
<html>
<head><title>后台管理</title></head>
<body>
<h3>后台管理</h3>
<ul>
<li><a href="A_DWXX.aspx">单位信息编辑</a></li>
<li><a href="A_Dmb.aspx">代码表维护</a></li>
<li><a href="A_UserInfo.aspx">用户管理</a></li>
<li><a href="A_Reg.aspx">软件注册</a></li>
<li><a href="Index.aspx">返回首页</a></li>
</ul>
</body>
</html>
