Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports System.Data
Imports System.Data.OleDb

Imports System.Math

Imports welriro.DataAccess

Imports System.Configuration

''' <summary>
''' Page that lists JCJDJB rows in a paged grid filtered by form criteria, with a grouped count
''' beside it; the current query text lives in Session, so every postback refills the data from that
''' text rather than from the previous request.
''' </summary>
Public Class Jcj_List
    Inherits System.Web.UI.Page

    Public OleDBStr As String = ConfigurationSettings.AppSettings("OleDBStr")
    Public MDB As String = ConfigurationSettings.AppSettings("MDB")

    ''' <summary>
    ''' The connection string is the OleDBStr setting followed directly by the physical path of the
    ''' MDB setting, so OleDBStr must end where the file path belongs.
    ''' </summary>
    Public Conn As OleDbConnection = New OleDbConnection(OleDBStr & Server.MapPath(MDB))
    ''' <summary>
    ''' A new DataSet is made for each request, so every handler that binds the grid must fill table
    ''' JCJDJB again first.
    ''' </summary>
    Public ds As DataSet = New DataSet()

    Public MyDataAccess As welriro.DataAccess.DataAccess = New welriro.DataAccess.DataAccess()

#Region "Web 窗体设计器生成的代码"
    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents dgJCJList As System.Web.UI.WebControls.DataGrid
    Protected WithEvents PGCount As System.Web.UI.WebControls.Label
    Protected WithEvents PGCur As System.Web.UI.WebControls.Label
    Protected WithEvents PGSize As System.Web.UI.WebControls.Label
    Protected WithEvents RecCount As System.Web.UI.WebControls.Label
    Protected WithEvents GoPage As System.Web.UI.WebControls.Label
    Protected WithEvents DDLGoPage As System.Web.UI.WebControls.DropDownList
    Protected WithEvents StartDate As AspWebControl.Calendar
    Protected WithEvents EndDate As AspWebControl.Calendar
    Protected WithEvents DDlBJXS As System.Web.UI.WebControls.DropDownList
    Protected WithEvents tbBJR As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlJQLB As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlCJJG As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlCJR As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnOK As System.Web.UI.WebControls.Button
    Protected WithEvents T1 As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblMSG As System.Web.UI.WebControls.Label
    Protected WithEvents btnAll As System.Web.UI.WebControls.Button
    Protected WithEvents TD3 As System.Web.UI.HtmlControls.HtmlTableCell

    Protected WithEvents DropDownList1 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid

    '以下占位符声明是 Web 窗体设计器所必需的。
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该调用。
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Not Page.IsPostBack Then
            ' The default query has no filter, and an empty SqlStr_JCJ_WHERE tells GetFLTJ to
            ' count over the whole table.
            Session("SqlStr_JCJ") = "Select  *  from JCJDJB ORDER BY BJSJ DESC" '设置默认的sql语句
            Session("SqlStr_JCJ_WHERE") = ""
            Call DDLBind() '下拉列表初始化


            Call dgDataBind()

            ' GetFLTJ reads DropDownList1, so that list must already have a selected item when the
            ' page first loads.
            Call GetFLTJ() '分析统计


        End If
    End Sub

    Public Sub dgDataBind() '控件绑定数据函数
        Dim MyAdapter As OleDbDataAdapter = New OleDbDataAdapter(Session("SqlStr_JCJ"), Conn)
        MyAdapter.Fill(ds, "JCJDJB")
        dgJCJList.DataSource = ds.Tables("JCJDJB").DefaultView
        MyDataAccess.DataGridDelItem(dgJCJList) '清除所有物品

        dgJCJList.DataBind()
        ' PageCount is only correct after DataBind, so ShowStats and InitDDLGoPage must run after
        ' it.
        ShowStats()
        InitDDLGoPage()
    End Sub

    Public Sub DDLBind()
        '下拉列表初始化
        MyDataAccess.DDLDataBind(DDlBJXS, "MC", "BJXSDMB")
        ' Index 0 is the "不限" entry; btnOK_Click applies a filter only when SelectedIndex is above
        ' 0, so this entry means no filter on that column.
        DDlBJXS.Items.Insert(0, "不限")

        MyDataAccess.DDLDataBind(ddlJQLB, "MC", "JQLBDMB")
        ddlJQLB.Items.Insert(0, "不限")

        MyDataAccess.DDLDataBind(ddlCJJG, "MC", "CJJGDMB")
        ddlCJJG.Items.Insert(0, "不限")

        MyDataAccess.DDLDataBind(ddlCJR, "UserName", "MJList")
        ddlCJR.Items.Insert(0, "不限")


    End Sub

    ''' <summary>
    ''' The paging handler refills the data because ds does not survive between requests, and it
    ''' moves DDLGoPage to the same index; for example NewPageIndex 2 shows page 3 and selects
    ''' dropdown item "3".
    ''' </summary>
    Public Sub dgJCJListChange(ByVal obj As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) '控件的翻页事件处理
        Dim MyAdapter As OleDbDataAdapter = New OleDbDataAdapter(Session("SqlStr_JCJ"), Conn)
        MyAdapter.Fill(ds, "JCJDJB")
        dgJCJList.DataSource = ds.Tables("JCJDJB").DefaultView
        dgJCJList.CurrentPageIndex = e.NewPageIndex
        DDLGoPage.SelectedIndex = e.NewPageIndex

        dgJCJList.DataBind()
        ShowStats()

    End Sub

    Public Sub ShowStats() '记录统计
        PGCount.Text = "  总页数： " & dgJCJList.PageCount
        ' CurrentPageIndex is zero-based, so 1 is added for display.
        PGCur.Text = "，当前页： " & (dgJCJList.CurrentPageIndex + 1)
        PGSize.Text = "，每页记录数： " & dgJCJList.PageSize
        ' The total counts every row the query returned, not only the rows on the current page.
        RecCount.Text = "，总记录数：" & ds.Tables("JCJDJB").Rows.Count

    End Sub

    Public Sub InitDDLGoPage() '初始化DDLGoPage
        Dim i As Integer
        DDLGoPage.Items.Clear()
        ' Each item uses the page number as both text and value; a PageCount of 3 gives items 1, 2
        ' and 3.
        For i = 1 To dgJCJList.PageCount
            DDLGoPage.Items.Add(New ListItem(i, i))
        Next
    End Sub

    Public Sub dgJCJListOnItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) '控件中的数据过长的时候显示省略号
        ' Header, footer and pager items have ItemIndex -1, so only data rows are shortened.
        If e.Item.ItemIndex > -1 Then


            ' Column 5 keeps 10 characters and column 4 keeps 8, then " ..." is added; a
            ' 12-character value becomes its first 10 characters plus " ...".
            If e.Item.Cells(5).Text.Length > 10 Then
                e.Item.Cells(5).Text = e.Item.Cells(5).Text.Substring(0, 10) & " ..."
            End If

            If e.Item.Cells(4).Text.Length > 8 Then
                e.Item.Cells(4).Text = e.Item.Cells(4).Text.Substring(0, 8) & " ..."
            End If

        End If
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' CDate raises an exception if either calendar value cannot be read as a date.
        If CDate(StartDate.Value) > CDate(EndDate.Value) Then
            lblMSG.Text = "开始日期应该小于或等于结束日期"
            Exit Sub
        End If


        lblMSG.Text = ""

        '如果相应的文本框不为空，则添加到where语句上
        Session("SqlStr_JCJ") = ""

        Session("SqlStr_JCJ") = "SELECT * FROM JCJDJB "
        ' The '#' signs delimit date literals, and removing '#' from the values stops them from
        ' ending a literal early; the outer parenthesis opened here is closed after the last
        ' filter.
        Session("SqlStr_JCJ_WHERE") = "  WHERE ((BJsj BETWEEN #" & Replace(StartDate.Value, "#", "") & "#  AND #" & Replace(EndDate.Value, "#", "") & "#)"


        If tbBJR.Text.Trim <> "" Then
            ' Doubling single quotes keeps the typed value inside its quoted literal.
            Session("SqlStr_JCJ_WHERE") = Session("SqlStr_JCJ_WHERE") & " AND (BJR='" & tbBJR.Text.Trim.Replace("'", "''") & "') "
        End If

        If DDlBJXS.SelectedIndex > 0 Then
            Session("SqlStr_JCJ_WHERE") = Session("SqlStr_JCJ_WHERE") & " AND (BJXS='" & DDlBJXS.SelectedItem.Text.Trim.Replace("'", "''") & "') "
        End If

        If ddlCJR.SelectedIndex > 0 Then
            Session("SqlStr_JCJ_WHERE") = Session("SqlStr_JCJ_WHERE") & " AND (CJR='" & ddlCJR.SelectedItem.Text.Trim.Replace("'", "''") & "') "
        End If

        If ddlJQLB.SelectedIndex > 0 Then
            Session("SqlStr_JCJ_WHERE") = Session("SqlStr_JCJ_WHERE") & " AND (JQLB='" & ddlJQLB.SelectedItem.Text.Trim.Replace("'", "''") & "') "
        End If


        If ddlCJJG.SelectedIndex > 0 Then
            Session("SqlStr_JCJ_WHERE") = Session("SqlStr_JCJ_WHERE") & " AND (CJJG='" & ddlCJJG.SelectedItem.Text.Trim.Replace("'", "''") & "') "
        End If

        ' The result looks like WHERE ((BJsj BETWEEN #a# AND #b#) AND (BJR='x') ), and it is kept
        ' apart from ORDER BY so GetFLTJ can reuse it.
        Session("SqlStr_JCJ_WHERE") = Session("SqlStr_JCJ_WHERE") & ")  "
        Session("SqlStr_JCJ") = Session("SqlStr_JCJ") + Session("SqlStr_JCJ_WHERE") & " ORDER BY BJSJ DESC"

        '显示查询结果
        dgJCJList.CurrentPageIndex = 0
        ' The grid returns to the first page before binding, so a smaller result set cannot leave
        ' the index past the last page.
        Call dgDataBind()

        '查询SQL语句组织
        Call GetFLTJ()

    End Sub

    Private Sub btnAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAll.Click
        ' Both Session values return to their defaults, so the list and the grouped count cover
        ' all rows again.
        Session("SqlStr_JCJ") = "Select  *  from JCJDJB ORDER BY BJSJ DESC"
        Session("SqlStr_JCJ_WHERE") = ""
        '显示查询结果
        dgJCJList.CurrentPageIndex = 0
        Call dgDataBind()

        '查询SQL语句组织
        Call GetFLTJ()

    End Sub


    Private Sub DDLGoPage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDLGoPage.SelectedIndexChanged
        Dim MyAdapter As OleDbDataAdapter = New OleDbDataAdapter(Session("SqlStr_JCJ"), Conn)
        MyAdapter.Fill(ds, "JCJDJB")
        dgJCJList.DataSource = ds.Tables("JCJDJB").DefaultView
        ' The page number text minus 1 gives the zero-based index; "4" selects index 3. The
        ' dropdown items are not rebuilt here.
        dgJCJList.CurrentPageIndex = CDbl(DDLGoPage.SelectedItem.Text) - 1
        dgJCJList.DataBind()
        ShowStats()

    End Sub

    ''' <summary>
    ''' Changing the grouping column reruns only the count; the main grid keeps its current data.
    ''' </summary>
    Private Sub DropDownList1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged

        Call GetFLTJ()
    End Sub

    Public Sub GetFLTJ()
        ' The selected value supplies the column and the item text supplies its alias, for example
        ' SELECT col AS text, COUNT(*) AS 数量 FROM JCJDJB, followed by the saved WHERE clause when
        ' there is one and GROUP BY on the same column.
        Session("SqlStr_FLTJ") = " SELECT " & DropDownList1.SelectedValue.ToString.Trim & " AS " & DropDownList1.SelectedItem.Text.ToString.Trim & ",  COUNT(*) AS 数量 FROM JCJDJB "
        If Session("SqlStr_JCJ_WHERE") <> "" Then
            Session("SqlStr_FLTJ") = Session("SqlStr_FLTJ") & "  " & Session("SqlStr_JCJ_WHERE")
        End If
        Session("SqlStr_FLTJ") = Session("SqlStr_FLTJ") & " GROUP BY " & DropDownList1.SelectedValue.ToString.Trim

        MyDataAccess.dgDataBind(DataGrid1, Session("SqlStr_FLTJ"), "JCJDJB")
    End Sub

 End Class
