Imports welriro.DataAccess

''' <summary>
''' Page that lists AjDJB rows in a paged grid, filters them by date range and optional fields, and
''' shows a grouped count of the same filtered rows in a second grid.
''' </summary>
Public Class AJDJB_List
	Inherits System.Web.UI.Page
	Public OleDBStr As String = System.Configuration.ConfigurationSettings.AppSettings("OleDBStr")
	Public MDB As String = System.Configuration.ConfigurationSettings.AppSettings("MDB")
	''' <summary>
	''' The connection string is the configured prefix followed by the physical path of the
	''' configured database file, so OleDBStr must end where a file path is expected.
	''' </summary>
	Public Conn As New System.Data.OleDb.OleDbConnection(OleDBStr + Server.MapPath(MDB))
	''' <summary>
	''' The DataSet lives only for one request, so every handler that rebinds the grid first refills
	''' it from the query saved in Session.
	''' </summary>
	Public ds As New DataSet
	Public MyDataAccess As New DataAccess.DataAccess
	Protected WithEvents dgJCJList As System.Web.UI.WebControls.DataGrid
	Protected WithEvents PGCount As System.Web.UI.WebControls.Label
	Protected WithEvents PGCur As System.Web.UI.WebControls.Label
	Protected WithEvents PGSize As System.Web.UI.WebControls.Label
	Protected WithEvents RecCount As System.Web.UI.WebControls.Label
	Protected WithEvents GoPage As System.Web.UI.WebControls.Label
	Protected WithEvents DDLGoPage As System.Web.UI.WebControls.DropDownList
	Protected WithEvents StartDate As AspWebControl.Calendar
	Protected WithEvents EndDate As AspWebControl.Calendar
	Protected WithEvents ddlCJJG As System.Web.UI.WebControls.DropDownList
	Protected WithEvents btnOK As System.Web.UI.WebControls.Button
	Protected WithEvents T1 As System.Web.UI.HtmlControls.HtmlTable
	Protected WithEvents lblMSG As System.Web.UI.WebControls.Label
	Protected WithEvents btnAll As System.Web.UI.WebControls.Button
	Protected WithEvents TD3 As System.Web.UI.HtmlControls.HtmlTableCell
	Protected WithEvents DropDownList1 As System.Web.UI.WebControls.DropDownList
	Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid
	Protected WithEvents tbBAR As System.Web.UI.WebControls.TextBox
	Protected WithEvents ddlAjlb As System.Web.UI.WebControls.DropDownList
	Protected WithEvents ddlAJXM As System.Web.UI.WebControls.DropDownList
	Protected WithEvents DDlBAFS As System.Web.UI.WebControls.DropDownList
	Protected WithEvents ddlCJR As System.Web.UI.WebControls.DropDownList

#Region "Web 窗体设计器生成的代码"
	'该调用是 Web 窗体设计器所必需的。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'注意: 以下占位符声明是 Web 窗体设计器所必需的。
	'不要删除或移动它。
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: Web 窗体设计器要求此方法调用。
		'不要使用代码编辑器修改它。
		InitializeComponent()
	End Sub

#End Region

	''' <summary>
	''' Only the first request seeds the Session queries; every postback handler assumes SqlStr_AJ
	''' and SqlStr_AJ_WHERE already exist.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not Page.IsPostBack Then
			Session("SqlStr_AJ") = "Select  *  from AjDJB ORDER BY BASJ DESC"
			Session("SqlStr_AJ_WHERE") = ""
			DDLBind()
			dgDataBind()
			GetFLTJ()
		End If
	End Sub
	''' <summary>
	''' Rebuilds the page picker and the statistics after binding, because both read PageCount,
	''' which is known only once the grid has its data.
	''' </summary>
	Sub dgDataBind()
		Dim MyAdapter As New System.Data.OleDb.OleDbDataAdapter(Session("SqlStr_AJ"), Conn)
		MyAdapter.Fill(ds, "AjDJB")
		dgJCJList.DataSource = ds.Tables("AjDJB").DefaultView
		MyDataAccess.DataGridDelItem(dgJCJList)
		dgJCJList.DataBind()
		InitDDLGoPage()
		ShowStats()
	End Sub
	''' <summary>
	''' Each list gets "不限" inserted at index 0 after binding; btnOK_Click treats SelectedIndex 0 as
	''' "no filter" and adds a condition only for index &gt; 0.
	''' </summary>
	Sub DDLBind()
		MyDataAccess.DDLDataBind(DDlBAFS, "MC", "BJXSDMB")
		DDlBAFS.Items.Insert(0, "不限")
		MyDataAccess.DDLDataBind(ddlAjlb, "MC", "AJLBDMB")
		ddlAjlb.Items.Insert(0, "不限")
		MyDataAccess.DDLDataBind(ddlAJXM, "MC", "AJXMDMB")
		ddlAJXM.Items.Insert(0, "不限")
		MyDataAccess.DDLDataBind(ddlCJJG, "MC", "CJJGDMB")
		ddlCJJG.Items.Insert(0, "不限")
		MyDataAccess.DDLDataBind(ddlCJR, "UserName", "MJList")
		ddlCJR.Items.Insert(0, "不限")
	End Sub
	''' <summary>
	''' Paging handler: the grid needs its data again to render the new page, and DDLGoPage is kept
	''' in step because its item i holds page number i+1.
	''' </summary>
	Sub dgJCJListChange(ByVal obj As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
		Dim MyAdapter As New System.Data.OleDb.OleDbDataAdapter(Session("SqlStr_AJ"), Conn)
		MyAdapter.Fill(ds, "AjDJB")
		dgJCJList.DataSource = ds.Tables("AjDJB").DefaultView
		dgJCJList.CurrentPageIndex = e.NewPageIndex
		DDLGoPage.SelectedIndex = e.NewPageIndex
		dgJCJList.DataBind()
		ShowStats()
	End Sub

	''' <summary>
	''' PageCount comes from the bound row count, e.g. 25 rows with PageSize 10 gives 3 pages;
	''' RecCount shows all rows in the table, not just the current page.
	''' </summary>
	Sub ShowStats()
		PGCount.Text = "  总页数： " + dgJCJList.PageCount.ToString()
		PGCur.Text = "，当前页： " + (dgJCJList.CurrentPageIndex + 1).ToString()
		PGSize.Text = "，每页记录数： " + dgJCJList.PageSize.ToString()
		RecCount.Text = "，总记录数：" + ds.Tables("AjDJB").Rows.Count().ToString()
	End Sub
	''' <summary>
	''' Adds one item per page, numbered from 1; if the result is empty, PageCount is 0 and the list
	''' stays empty.
	''' </summary>
	Sub InitDDLGoPage()
		DDLGoPage.Items.Clear()
		Dim I As Integer
		For I = 1 To dgJCJList.PageCount()
			DDLGoPage.Items.Add(New ListItem(I.ToString(), I.ToString()))
		Next
	End Sub
	''' <summary>
	''' ItemIndex is -1 for header and footer rows, so only data rows are shortened: cell 5 keeps 10
	''' characters and cell 4 keeps 8, e.g. "abcdefghijkl" in cell 5 becomes "abcdefghij ...".
	''' </summary>
	Sub dgJCJListOnItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
		If e.Item.ItemIndex > -1 Then
			If e.Item.Cells(5).Text.Length > 10 Then
				e.Item.Cells(5).Text = e.Item.Cells(5).Text.Substring(0, 10) + " ..."
			End If
			If e.Item.Cells(4).Text.Length > 8 Then
				e.Item.Cells(4).Text = e.Item.Cells(4).Text.Substring(0, 8) + " ..."
			End If
		End If
	End Sub

	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
		If CDate(StartDate.Value) > CDate(EndDate.Value) Then
			lblMSG.Text = "开始日期应该小于或等于结束日期"
			Exit Sub
		End If
		lblMSG.Text = ""
		Session("SqlStr_AJ") = ""
		Session("SqlStr_AJ") = "SELECT * FROM AjDJB "
		' Dates are written as Access #...# literals in an invariant format, so the query does not
		' depend on the server culture.
		Session("SqlStr_AJ_WHERE") = "  WHERE ((BASJ BETWEEN #" & SqlDate(StartDate.Value) & "#  AND #" & SqlDate(EndDate.Value) & "#)"
		If tbBAR.Text.Trim() <> "" Then
			Session("SqlStr_AJ_WHERE") += " AND (BAR='" & tbBAR.Text.Trim().Replace("'", "''") & "') "
		End If
		If DDlBAFS.SelectedIndex > 0 Then
			Session("SqlStr_AJ_WHERE") += " AND (BAFS='" & SqlText(DDlBAFS.SelectedItem.Text.Trim()) & "') "
		End If
		If ddlCJR.SelectedIndex > 0 Then
			Session("SqlStr_AJ_WHERE") += " AND (CJR='" & SqlText(ddlCJR.SelectedItem.Text.Trim()) & "') "
		End If

		If ddlAjlb.SelectedIndex > 0 Then
			Session("SqlStr_AJ_WHERE") += " AND (AJLB='" & SqlText(ddlAjlb.SelectedItem.Text.Trim()) & "') "
		End If

		If ddlCJJG.SelectedIndex > 0 Then
			' The ddlCJJG choice filters the CLQK column, not a column named after the list.
			Session("SqlStr_AJ_WHERE") += " AND (CLQK='" & SqlText(ddlCJJG.SelectedItem.Text.Trim()) & "') "
		End If

		If ddlAJXM.SelectedIndex > 0 Then
			Session("SqlStr_AJ_WHERE") += " AND (AJXM='" & SqlText(ddlAJXM.SelectedItem.Text.Trim()) & "') "
		End If
		Session("SqlStr_AJ_WHERE") += ") "

		Session("SqlStr_AJ") += Session("SqlStr_AJ_WHERE") + " ORDER BY BASJ DESC"
		' The page index is reset before binding because the new result may have fewer pages than
		' the old index.
		dgJCJList.CurrentPageIndex = 0
		dgDataBind()
		GetFLTJ()
	End Sub

	''' <summary>
	''' Doubles single quotes so a value such as O'Neil stays inside its string literal.
	''' </summary>
	Private Function SqlText(ByVal s As String) As String
		Return s.Replace("'", "''")
	End Function

	Private Function SqlDate(ByVal v As Object) As String
		Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
	End Function

	''' <summary>
	''' Restores the same unfiltered query and empty WHERE that the first load sets.
	''' </summary>
	Private Sub btnAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAll.Click
		Session("SqlStr_AJ") = "Select  *  from AjDJB ORDER BY BASJ DESC"
		Session("SqlStr_AJ_WHERE") = ""
		dgJCJList.CurrentPageIndex = 0
		dgDataBind()
		GetFLTJ()
	End Sub

	Private Sub DDLGoPage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDLGoPage.SelectedIndexChanged
		Dim MyAdapter As New System.Data.OleDb.OleDbDataAdapter(Session("SqlStr_AJ"), Conn)
		MyAdapter.Fill(ds, "AjDJB")
		dgJCJList.DataSource = ds.Tables("AjDJB").DefaultView
		' The item text is the 1-based page number, so "3" becomes page index 2.
		dgJCJList.CurrentPageIndex = CType(DDLGoPage.SelectedItem.Text, Double) - 1
		dgJCJList.DataBind()
		ShowStats()
	End Sub

	Private Sub DropDownList1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged
		GetFLTJ()
	End Sub
	''' <summary>
	''' The selected value is used as the grouping column and the item text as its alias. The shape
	''' is "SELECT col AS text, COUNT(*) AS 数量 FROM AjDJB [WHERE ...] GROUP BY col", so the counts
	''' follow the same filter as the list.
	''' </summary>
	Sub GetFLTJ()
		Session("SqlStr_AJ_FLTJ") = " SELECT " + DropDownList1.SelectedValue.ToString().Trim() + " AS " + DropDownList1.SelectedItem.Text.ToString().Trim() + ",  COUNT(*) AS 数量 FROM AjDJB "
		If Session("SqlStr_AJ_WHERE") <> "" Then
			Session("SqlStr_AJ_FLTJ") += "  " + Session("SqlStr_AJ_WHERE")
		End If
		Session("SqlStr_AJ_FLTJ") += " GROUP BY " + DropDownList1.SelectedValue.ToString().Trim()
		MyDataAccess.dgDataBind(DataGrid1, Session("SqlStr_AJ_FLTJ"), "AjDJB")
	End Sub
End Class
