' Implements an admin page for listing, adding, editing and deleting rows of the UserList table,
' switching between a paged DataGrid panel and an edit panel. Page_Load checks the session, stores
' the table name and SELECT text in Session and binds the grid on first load, and paging handlers
' rebind from those keys. Grid commands and btnAdd set Session("OpType_User") to "EDIT" or "ADD"
' (plus Session("ID_User") for edits), and btnSave and btnReSet branch on that value. All SQL
' apart from GetInfo's read goes through MyDataAccess.
Imports welriro.DataAccess
Imports System.Web.UI.WebControls

Public Class A_UserInfo_aspx
    Inherits System.Web.UI.Page
    Public OleDBStr As String = System.Configuration.ConfigurationSettings.AppSettings("OleDBStr")
    Public MDB As String = System.Configuration.ConfigurationSettings.AppSettings("MDB")
    ''' <summary>
    ''' The connection string is the OleDBStr setting with the server path of the MDB setting
    ''' appended. GetInfo is the only method that opens this connection directly.
    ''' </summary>
    Public Conn As New OleDb.OleDbConnection(OleDBStr & Server.MapPath(MDB))
    Public MyDataAccess As New DataAccess.DataAccess()

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object


#End Region


    Protected WithEvents DDLGoPage As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnAdd As System.Web.UI.WebControls.Button
    Protected WithEvents lblTitle As System.Web.UI.WebControls.Label
    Protected WithEvents PanelEdit As System.Web.UI.WebControls.Panel
    Protected WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents btnReSet As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents tbUserBH As System.Web.UI.WebControls.TextBox
    Protected WithEvents RFV1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents tbUserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents RFV2 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents tbZW As System.Web.UI.WebControls.TextBox
    Protected WithEvents RFV3 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents CV1 As System.Web.UI.WebControls.CompareValidator

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器需要该方法调用。
        '请不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#Region "定义服务器控件"
    Protected WithEvents Mydg As System.Web.UI.WebControls.DataGrid
    Protected WithEvents PanelList As System.Web.UI.WebControls.Panel
    Protected WithEvents PGCount As System.Web.UI.WebControls.Label
    Protected WithEvents PGCur As System.Web.UI.WebControls.Label
    Protected WithEvents PGSize As System.Web.UI.WebControls.Label
    Protected WithEvents RecCount As System.Web.UI.WebControls.Label
    Protected WithEvents PageSize As System.Web.UI.WebControls.Label
    Protected WithEvents DDLPageSize As System.Web.UI.WebControls.DropDownList
    Protected WithEvents GoPage As System.Web.UI.WebControls.Label
#End Region

#Region "窗体初始化"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Access needs a non-empty UserName and a QX value of "2". Response.Redirect with one
        ' argument ends the response, so nothing below runs for a rejected user.
        If Session("UserName") = "" Or Session("QX") <> "2" Then
            Response.Redirect("A_Error.aspx?ErrorMSG=要访问本页您必须用管理员帐号登录！")
        End If
        If Session("SoftReg") <> "Reg_OK" Then
            Response.Redirect("A_Error.aspx?ErrorMSG=您使用的软件没有注册，您只能进入[软件注册]页面")
        End If

        ' These keys are set on every request, so the grid and paging handlers always find a query
        ' to bind with.
        Session("Table_UserList") = "UserList"
        Session("SqlStr_UserList") = "SELECT * FROM UserList"

        ' The bind and the page dropdown fill happen only on the first load. Postbacks rely on the
        ' handlers to rebind.
        If Page.IsPostBack = False Then
            dgDataBind()
            MyDataAccess.InitDDLGoPage(DDLGoPage, Mydg.PageCount)
        End If
    End Sub

#End Region

#Region "保存一条记录"
    Function SaveUserInfo() As Boolean
        Dim strSQL As String
        ' Each single quote is doubled so the value stays inside its SQL literal. For example,
        ' O'Neil is written as O''Neil. The result is whatever ExecuteSQL reports.
        strSQL = " INSERT INTO UserList (UserBH,UserName,ZW)  VALUES ('" & tbUserBH.Text.Replace("'", "''") & "','" & tbUserName.Text.Replace("'", "''") & "','" & tbZW.Text.Replace("'", "''") & "')"
        Return MyDataAccess.ExecuteSQL(strSQL)
    End Function
#End Region

#Region "更新一条记录" '更新后返回到列表国面
    Function DgUpdate(ByVal ID As String) As Boolean
        Dim strSQL As String
        ' UserBH is not updated here, which matches tbUserBH being disabled in edit mode. ID is
        ' appended without quotes, so it must be the numeric key taken from the grid.
        strSQL = " UPDATE  UserList SET UserName='" & tbUserName.Text.Replace("'", "''") & "',ZW='" & tbZW.Text.Replace("'", "''") & "' WHERE ID=" & ID
        Return MyDataAccess.ExecuteSQL(strSQL)
    End Function

#End Region

#Region "刷新DataGrid"
    '刷新DataGrid
    '用于初始化时的数据绑定
    Sub dgDataBind()
        MyDataAccess.dgDataBind(Mydg, Session("SqlStr_UserList"), Session("Table_UserList"))
        MyDataAccess.ShowStats(PGCount, PGCur, PGSize, RecCount, Mydg, Session("Table_UserList"))
    End Sub
#End Region

#Region "删除用户信息"
    Sub DeleteItem(ByVal ID As String)
        Dim strSQL As String
        ' The result of ExecuteSQL is ignored. DataGridDelItem and the rebind run whether or not
        ' the delete succeeded.
        strSQL = " DELETE FROM  UserList WHERE ID=" & ID
        MyDataAccess.ExecuteSQL(strSQL)
        MyDataAccess.DataGridDelItem(Mydg)
        dgDataBind()
    End Sub
#End Region

#Region "获取一条用户信息"
    Sub GetInfo(ByVal ID As String)
        Dim Cmd As OleDb.OleDbCommand
        Dim DR As OleDb.OleDbDataReader
        Dim strSQL As String
        ' Only the first matching row is read. If none matches, the text boxes keep their current
        ' values. The reader is closed before the shared connection.
        strSQL = "Select  *   from UserList WHere ID=" & ID
        Cmd = New OleDb.OleDbCommand(strSQL, Conn)
        Conn.Open()
        DR = Cmd.ExecuteReader()

        If DR.HasRows Then
            DR.Read()
            tbUserBH.Text = DR("UserBH").ToString()
            tbUserName.Text = DR("UserName").ToString()
            tbZW.Text = DR("ZW").ToString()
        End If

        DR.Close()
        Conn.Close()
    End Sub
#End Region

#Region "设置页面大小"
    Sub SetPageSize(ByVal Obj As Object, ByVal e As System.EventArgs)
        ' The selected item's text is parsed with CInt, so the dropdown's texts must be whole
        ' numbers. The grid is rebound to apply the new size.
        Mydg.PageSize = CInt(DDLPageSize.SelectedItem.Text)
        dgDataBind()
    End Sub
#End Region

#Region "点击添加信息按钮时的处理"
    Sub btnAdd_Click(ByVal Obj As Object, ByVal e As System.EventArgs) Handles btnAdd.Click 'the click event of btnAdd
        If Session("UserName") = "" Then Response.Redirect("A_Error.aspx?ErrorMSG=页面过期，请重新登录！")

        PanelEdit.Visible = True '显示编辑板面
        PanelList.Visible = False '隐藏列表板面
        lblTitle.Visible = True
        ' Edit mode disables this box, so it must be re-enabled for a new account number.
        tbUserBH.Enabled = True
        lblTitle.Text = "添加新记录"
        ' btnSave and btnReSet branch on this value.
        Session("OpType_User") = "ADD" '表示此页面的操作为添加新记录
        ClearData()
    End Sub
#End Region


    Private Function JsStringEncode(ByVal s As String) As String
        Dim sb As New System.Text.StringBuilder()
        Dim c As Char
        If s Is Nothing Then Return ""
        For Each c In s
            If Char.IsLetterOrDigit(c) OrElse c = " "c Then
                sb.Append(c)
            Else
                sb.Append("\u" & AscW(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

#Region "清空编辑板内容"
    '清空编辑板上的所有控件值
    Sub ClearData()
        tbUserBH.Text = ""
        tbUserName.Text = ""
        tbZW.Text = ""
    End Sub
#End Region

#Region "点击取消按钮时的处理"
    Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        PanelEdit.Visible = False '隐藏编辑板面
        lblTitle.Visible = False
        PanelList.Visible = True '显示列表板面
    End Sub
#End Region

#Region "点击保存按钮时的处理"
    Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If Session("UserName") = "" Then Response.Redirect("A_Error.aspx?ErrorMSG=页面过期，请重新登录！")

        Select Case Session("OpType_User")
            Case "ADD" '操作类型是添加新记录
                ' If CheckRecdor reports that the UserBH value already exists in UserList, an
                ' alert is shown and the edit panel stays open with the typed values.
                If MyDataAccess.CheckRecdor("UserList", "UserBH", tbUserBH.Text) = True Then
                    Response.Write("<script Language='JavaScript'>alert('用户帐号 " & JsStringEncode(tbUserBH.Text) & " 已存在，请换其它帐号！')</script>")
                    Exit Sub
                End If
                If Not SaveUserInfo() Then
                    lblTitle.Text = "新登记失败！"
                    Exit Sub
                End If
                PanelEdit.Visible = False
                PanelList.Visible = True
                lblTitle.Text = "新登记成功完成！"
            Case "EDIT" '操作类型是编辑
                ' Session("ID_User") was stored by Mydg_ItemCommand when the row's edit command
                ' was chosen.
                If Not DgUpdate(Session("ID_User")) Then
                    lblTitle.Text = "保存失败！"
                    Exit Sub
                End If
                PanelList.Visible = True
                PanelEdit.Visible = False
                lblTitle.Text = "保存成功！"
            Case Else
                ' This case covers a missing or unknown operation type, such as after the session
                ' has expired.
                Response.Redirect("A_Error.aspx?ErrorMSG=此页面过期，请重新登录！")
        End Select
        ' This runs after a successful ADD or EDIT. A failed save and the Case Else redirect stop before reaching it.
        dgDataBind()
    End Sub
#End Region

#Region "DataGrid有控件内容时的处理"
    Private Sub Mydg_ItemCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles Mydg.ItemCommand
        If e.Item.ItemIndex < 0 Then Exit Sub '如果是标题行，则不作任何操作，中止处理
        Dim ID As String
        ' Cell 7 must hold the row's ID column. It is read as text and passed into the SQL built
        ' by DeleteItem and GetInfo.
        ID = e.Item.Cells(7).Text

        If Session("UserName") = "" Then Response.Redirect("A_Error.aspx?ErrorMSG=此页面过期，请重新登录！") '如果Session中没有记录页面过期，请重新登录
        ' The comparison ignores case, and it runs before the command is dispatched, so an ADMIN
        ' row can be neither deleted nor edited.
        If e.Item.Cells(1).Text.ToUpper = "ADMIN" Then
            Response.Write("<script Language='JavaScript'>alert('你选择的是系统管理员 ADMIN 帐号，你不能对此 帐号做任何修改！')</script>")
            Exit Sub
        End If
        Select Case e.CommandSource.CommandName
            Case "CmdDel" '删除时
                DeleteItem(ID)
                PanelEdit.Visible = False
                lblTitle.Visible = False
            Case "CmdEdit" '修改时
                PanelList.Visible = False
                PanelEdit.Visible = True
                tbUserBH.Enabled = False
                lblTitle.Visible = True
                ' Cells 1, 3 and 4 of the clicked row provide the text shown in the title.
                lblTitle.Text = "准备编辑 " & e.Item.Cells(1).Text & "(姓名：" & e.Item.Cells(3).Text & "，职务：" & e.Item.Cells(4).Text & ") 的详细信息"
                '记录修改时的行ID
                Session("ID_User") = ID
                Session("OpType_User") = "EDIT"
                GetInfo(ID)
        End Select
    End Sub
#End Region

    Private Sub btnReSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReSet.Click
        Select Case Session("OpType_User")
            Case "ADD" '操作类型是添加新记录
                ClearData()
            Case "EDIT" '操作类型是编辑
                ' In edit mode the values are reloaded from the database, which discards unsaved
                ' changes. For any other operation type this handler does nothing.
                GetInfo(Session("ID_User"))
        End Select
    End Sub

#Region "自定义事件函数ItemDataBoundDataGrid"
    Private Sub Mydg_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles Mydg.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The row's original background is kept in a page-level script variable named
            ' currentcolor, and onmouseout restores it.
            e.Item.Attributes.Add("onmouseover", "currentcolor=this.style.backgroundColor;this.style.backgroundColor='#eaeaea'")
            e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor=currentcolor")
        End If
        If e.Item.ItemIndex = -1 Then

        Else
            ' ItemIndex counts from zero within the current page, so numbering restarts at 1 on
            ' every page. The first data row shows 1.
            e.Item.Cells(0).Text = (e.Item.ItemIndex + 1).ToString
        End If
    End Sub

    Private Sub Mydg_ItemCreated(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles Mydg.ItemCreated
        Dim Mybt As System.Web.UI.WebControls.LinkButton
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.EditItem Then
            ' Cell 6 must hold a LinkButton as its first control, or the cast throws. A confirm
            ' that returns false cancels the click before it posts back.
            Mybt = CType(e.Item.Cells(6).Controls(0), System.Web.UI.WebControls.LinkButton)
            Mybt.Attributes.Add("onclick", "return confirm('您真的要删除此行吗？');")
        End If
    End Sub
#End Region

    '转到选定的页面
    Private Sub DDLGoPage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDLGoPage.SelectedIndexChanged
        If Session("SQLSTR_UserList") Is Nothing Then Response.Redirect("A_Error.aspx?ErrorMSG=页面过期，请重新登录！")

        ' The dropdown text is a one-based page number. For example, choosing 3 sets
        ' CurrentPageIndex to 2.
        Mydg.CurrentPageIndex = CDbl(DDLGoPage.SelectedItem.Text) - 1
        '根据选定页面的第一个参数计算页码
        dgDataBind()
    End Sub

    '分页
    Sub dgChange(ByVal obj As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
        If Session("SQLSTR_UserList") Is Nothing Then Response.Redirect("A_Error.aspx?ErrorMSG=页面过期，请重新登录！")
        ' NewPageIndex comes from the grid's pager and is already zero-based.
        Mydg.CurrentPageIndex = e.NewPageIndex
        dgDataBind()
    End Sub
End Class
