<%@ Page %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="Menu.ascx" %>
<%@ Register TagPrefix="uc" TagName="Buttom" Src="buttom.ascx" %>
<html>
<head><title>网上办公平台</title></head>
<body>
<form runat="server">
<uc:Menu id="Menu1" runat="server" />
<ul>
<li><a href="jcj_list.aspx">接处警登记</a></li>
<li><a href="ajdjb.aspx">案件登记</a></li>
<li><a href="ZHXXTJ.aspx">综合信息统计</a></li>
</ul>
<uc:Buttom id="Buttom1" runat="server" />
</form>
</body>
</html>
