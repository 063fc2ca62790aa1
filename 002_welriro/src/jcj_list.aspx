<%@ Page AutoEventWireup="false" Inherits="welriro.Jcj_List" %>
<%@ Register TagPrefix="cc1" Namespace="AspWebControl" Assembly="AspWebControl" %>
<html>
<head><title>接处警登记</title></head>
<body>
<form runat="server">
<h3>接处警登记</h3>
<table id="T1" runat="server">
<tr><td>报警时间从</td><td><cc1:Calendar id="StartDate" runat="server" /></td><td>到</td><td><cc1:Calendar id="EndDate" runat="server" /></td></tr>
<tr><td>报警人</td><td><asp:TextBox id="tbBJR" runat="server" /></td><td>报警方式</td><td><asp:DropDownList id="DDlBJXS" runat="server" DataTextField="MC" /></td></tr>
<tr><td>警情类别</td><td><asp:DropDownList id="ddlJQLB" runat="server" DataTextField="MC" /></td><td>处警结果</td><td><asp:DropDownList id="ddlCJJG" runat="server" DataTextField="MC" /></td></tr>
<tr><td>处警人</td><td><asp:DropDownList id="ddlCJR" runat="server" DataTextField="UserName" /></td>
<td id="TD3" runat="server" colspan="2"><asp:Button id="btnOK" runat="server" Text="查询" /> <asp:Button id="btnAll" runat="server" Text="全部" /> <asp:Label id="lblMSG" runat="server" ForeColor="Red" /></td></tr>
</table>
<asp:DataGrid id="dgJCJList" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" PagerStyle-Mode="NumericPages" OnPageIndexChanged="dgJCJListChange" OnItemDataBound="dgJCJListOnItemDataBound">
<Columns>
<asp:BoundColumn DataField="BJSJ" HeaderText="报警时间" DataFormatString="{0:yyyy-MM-dd HH:mm}" />
<asp:BoundColumn DataField="BJR" HeaderText="报警人" />
<asp:BoundColumn DataField="BJXS" HeaderText="报警方式" />
<asp:BoundColumn DataField="JQLB" HeaderText="警情类别" />
<asp:BoundColumn DataField="CJJG" HeaderText="处警结果" />
<asp:BoundColumn DataField="BJNR" HeaderText="报警内容" />
<asp:BoundColumn DataField="CJR" HeaderText="处警人" />
</Columns>
</asp:DataGrid>
<asp:Label id="PGCount" runat="server" /><asp:Label id="PGCur" runat="server" /><asp:Label id="PGSize" runat="server" /><asp:Label id="RecCount" runat="server" />
<asp:Label id="GoPage" runat="server" Text="，转到第" /><asp:DropDownList id="DDLGoPage" runat="server" AutoPostBack="true" />页
<p>分类统计：<asp:DropDownList id="DropDownList1" runat="server" AutoPostBack="true">
<asp:ListItem Value="BJXS" Text="报警方式" />
<asp:ListItem Value="JQLB" Text="警情类别" />
<asp:ListItem Value="CJJG" Text="处警结果" />
<asp:ListItem Value="CJR" Text="处警人" />
</asp:DropDownList></p>
<asp:DataGrid id="DataGrid1" runat="server" />
<a href="Index.aspx">返回首页</a>
</form>
</body>
</html>
