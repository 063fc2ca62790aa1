<%@ Page AutoEventWireup="false" Inherits="welriro.AJDJB_List" %>
<%@ Register TagPrefix="cc1" Namespace="AspWebControl" Assembly="AspWebControl" %>
<html>
<head><title>案件登记</title></head>
<body>
<form runat="server">
<h3>案件登记</h3>
<table id="T1" runat="server">
<tr><td>报案时间从</td><td><cc1:Calendar id="StartDate" runat="server" /></td><td>到</td><td><cc1:Calendar id="EndDate" runat="server" /></td></tr>
<tr><td>报案人</td><td><asp:TextBox id="tbBAR" runat="server" /></td><td>报案方式</td><td><asp:DropDownList id="DDlBAFS" runat="server" DataTextField="MC" /></td></tr>
<tr><td>案件类别</td><td><asp:DropDownList id="ddlAjlb" runat="server" DataTextField="MC" /></td><td>案件项目</td><td><asp:DropDownList id="ddlAJXM" runat="server" DataTextField="MC" /></td></tr>
<tr><td>处理情况</td><td><asp:DropDownList id="ddlCJJG" runat="server" DataTextField="MC" /></td><td>处警人</td><td><asp:DropDownList id="ddlCJR" runat="server" DataTextField="UserName" /></td></tr>
<tr><td id="TD3" runat="server" colspan="4"><asp:Button id="btnOK" runat="server" Text="查询" /> <asp:Button id="btnAll" runat="server" Text="全部" /> <asp:Label id="lblMSG" runat="server" ForeColor="Red" /></td></tr>
</table>
<asp:DataGrid id="dgJCJList" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" PagerStyle-Mode="NumericPages" OnPageIndexChanged="dgJCJListChange" OnItemDataBound="dgJCJListOnItemDataBound">
<Columns>
<asp:BoundColumn DataField="BASJ" HeaderText="报案时间" DataFormatString="{0:yyyy-MM-dd HH:mm}" />
<asp:BoundColumn DataField="BAR" HeaderText="报案人" />
<asp:BoundColumn DataField="BAFS" HeaderText="报案方式" />
<asp:BoundColumn DataField="AJLB" HeaderText="案件类别" />
<asp:BoundColumn DataField="AJXM" HeaderText="案件项目" />
<asp:BoundColumn DataField="AJNR" HeaderText="案件内容" />
<asp:BoundColumn DataField="CLQK" HeaderText="处理情况" />
<asp:BoundColumn DataField="CJR" HeaderText="处警人" />
</Columns>
</asp:DataGrid>
<asp:Label id="PGCount" runat="server" /><asp:Label id="PGCur" runat="server" /><asp:Label id="PGSize" runat="server" /><asp:Label id="RecCount" runat="server" />
<asp:Label id="GoPage" runat="server" Text="，转到第" /><asp:DropDownList id="DDLGoPage" runat="server" AutoPostBack="true" />页
<p>分类统计：<asp:DropDownList id="DropDownList1" runat="server" AutoPostBack="true">
<asp:ListItem Value="BAFS" Text="报案方式" />
<asp:ListItem Value="AJLB" Text="案件类别" />
<asp:ListItem Value="AJXM" Text="案件项目" />
<asp:ListItem Value="CLQK" Text="处理情况" />
</asp:DropDownList></p>
<asp:DataGrid id="DataGrid1" runat="server" />
<a href="Index.aspx">返回首页</a>
</form>
</body>
</html>
