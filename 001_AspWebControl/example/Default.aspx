<%@ Page Language="C#" %>
<%@ Register TagPrefix="cc1" Namespace="AspWebControl" Assembly="AspWebControl" %>
<script runat="server">
	void Show(object sender, EventArgs e)
	{
		lblPosted.Text = Server.HtmlEncode("Date: " + DateCalendar.Value + " | All: " + AllCalendar.Value + " | Time: " + TimeCalendar.Value + " | ReadOnly: " + ReadOnlyCalendar.Value);
	}
</script>
<html>
<head><title>AspWebControl.Calendar example</title></head>
<body>
<form runat="server">
<p>Date: <cc1:Calendar id="DateCalendar" runat="server" /></p>
<p>All: <cc1:Calendar id="AllCalendar" runat="server" CalendarMode="All" Value="2026-09-01 08:30" /></p>
<p>Time: <cc1:Calendar id="TimeCalendar" runat="server" CalendarMode="Time" Value="2026-09-01 14:25" /></p>
<p>ReadOnly: <cc1:Calendar id="ReadOnlyCalendar" runat="server" ReadOnly="true" Value="2026-10-01" /></p>
<asp:Button id="btnShow" runat="server" Text="Post" OnClick="Show" />
<p><asp:Label id="lblPosted" runat="server" /></p>
</form>
</body>
</html>
