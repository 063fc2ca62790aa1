' Maintains the entries of several code tables, each holding names in an MC column with an ID key.
' The drop-down picks which table is edited; its table name, from GETDMBFILE, is kept in
' Session("TableFile") and used by every query here, while Session("DM_ID") holds the ID of the
' entry being edited or deleted. BtnAdd and btnEdit act as small state machines driven by their
' own caption text: pressing one switches both captions and locks the list, so the other button
' becomes Cancel, and Save or Cancel restores the idle captions. Each successful write rebinds the
' list box from the current table.
Imports System.Data.OleDb

Public Class A_Dmb
    Inherits System.Web.UI.Page

    Public OleDBStr As String = System.Configuration.ConfigurationSettings.AppSettings("OleDBStr")
    Public MDB As String = System.Configuration.ConfigurationSettings.AppSettings("MDB")
    Public Conn As New OleDbConnection
    Public ds As New DataSet
    Public MyDataAccess As New welriro.DataAccess.DataAccess  '专用数据库处理的类

#Region " Web Form 设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        InitializeComponent()
    End Sub

#End Region
    Protected WithEvents DDLDMB As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents lbDMB As System.Web.UI.WebControls.ListBox
    Protected WithEvents PanelDMBList As System.Web.UI.WebControls.Panel
    Protected WithEvents PanelEdit As System.Web.UI.WebControls.Panel
    Protected WithEvents tbMC As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMSG As System.Web.UI.WebControls.Label
    Protected WithEvents BtnAdd As System.Web.UI.WebControls.Button
    Protected WithEvents btnEdit As System.Web.UI.WebControls.Button
    Protected WithEvents btnDel As System.Web.UI.WebControls.Button

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Conn.ConnectionString = OleDBStr & Server.MapPath(MDB)
        '要访问本页：
        '   (1)Session["UserName"]="" 表示没有登录
        '   (2)Session["QX"] 表示帐号权限,String类型，权限编号是从0开始往上加，如，1,2,3等等比较大的值表示权限小，不能访问本页
        If Session("UserName") = "" Or Session("QX") <> "2" Then
            Response.Redirect("A_Error.aspx?ErrorMSG=访问本页您必须用管理员帐号登录！")
        End If
        '   检查软件是否已经注册
        If Session("SoftReg") <> "Reg_OK" Then
            Response.Redirect("A_Error.aspx?ErrorMSG=您使用的软件没有注册，您现在只能进入[软件注册]页面")
        End If
        ' The first drop-down item becomes the current table, so the list starts bound to it;
        ' Items(0) requires the drop-down to hold at least one item.
        If Not Page.IsPostBack Then
            MyDataAccess.DDLDataBind(Me.DDLDMB, "TableName", "DMBList")
            Session("TableFile") = MyDataAccess.GETDMBFILE(DDLDMB.Items(0).Text)
            MyDataAccess.LBDataBind(lbDMB, "MC", Session("TableFile"))
        End If
    End Sub

    Private Sub lbDMB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbDMB.SelectedIndexChanged
        If lbDMB.SelectedIndex > -1 Then
            tbMC.Text = lbDMB.SelectedItem.Text
            ' The ID is looked up by the entry's text. Add and edit reject a name that already
            ' exists, which keeps the text usable as a lookup key.
            Session("DM_ID") = MyDataAccess.GetDMID(Session("TableFile"), lbDMB.SelectedItem.Text)
        End If
    End Sub

    Private Sub DDLDMB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDLDMB.SelectedIndexChanged
        ' Changing the table resets the session key that all later queries use.
        Session("TableFile") = MyDataAccess.GETDMBFILE(DDLDMB.SelectedItem.Text)
        MyDataAccess.LBDataBind(lbDMB, "MC", Session("TableFile"))
        ' Clearing the name box keeps Delete from looking up a name typed for the previous table.
        tbMC.Text = ""
    End Sub

    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAdd.Click
        '添加
        Dim X As String
        X = BtnAdd.Text
        ' The caption tells which step this click is: 添加 enters add mode, 保存 commits it, and 取消 is
        ' the caption it carries while edit mode is active.
        Select Case X
            Case "添加"
                BtnAdd.Text = "保存"
                btnEdit.Text = "取消"
                ' The drop-down, list and Delete are locked while adding, so the current table
                ' cannot change before Save.
                DDLDMB.Enabled = False
                lbDMB.Enabled = False
                tbMC.Enabled = True
                btnDel.Enabled = False
            Case "保存"
                ' Empty and duplicate names stop here with the form still in add mode, so the user
                ' can correct the text.
                If tbMC.Text = "" Then
                    lblMSG.Text = "代码内容不能为空"
                    Return
                End If
                If MyDataAccess.CheckRecdor(Session("TableFile"), "MC", tbMC.Text) Then
                    lblMSG.Text = "代码[" & tbMC.Text & "] 已经存在"
                    Return
                End If
                If SaveDM(tbMC.Text) Then
                    BtnAdd.Text = "添加"
                    btnEdit.Text = "编辑"
                    btnDel.Enabled = True
                    DDLDMB.Enabled = True
                    lbDMB.Enabled = True
                    tbMC.Enabled = False

                    lblMSG.Text = "成功保存"
                    MyDataAccess.LBDataBind(lbDMB, "MC", Session("TableFile"))
                Else
                    lblMSG.Text = "保存添加失败"
                End If
            ' Reached when edit mode is active and this button reads 取消; it restores the idle
            ' captions without writing.
            Case "取消"
                BtnAdd.Text = "添加"
                btnEdit.Text = "编辑"
                lblMSG.Text = ""
                btnDel.Enabled = True
                DDLDMB.Enabled = True
                lbDMB.Enabled = True
                tbMC.Enabled = False
        End Select
    End Sub

    Function SaveDM(ByVal MC As String) As Boolean
        Dim sql As String
        ' The value has its quotes doubled; e.g. an MC of A'B for a table t gives INSERT INTO t
        ' (MC)VALUES('A''B').
        sql = "INSERT INTO " & Session("TableFile") & " (MC)VALUES('" & Replace(MC, "'", "''") & "')"
        Return MyDataAccess.ExecuteSQL(sql)
    End Function
    Function UpdateDM(ByVal MC As String) As Boolean
        Dim SQL As String
        ' The row is chosen by Session("DM_ID"), set when an entry is picked or Edit is pressed;
        ' e.g. DM_ID 7 and MC A'B give UPDATE t SET MC='A''B' WHERE ID=7 for a table t.
        SQL = "UPDATE  " & Session("TableFile") & " SET MC='" & Replace(MC, "'", "''") & "' WHERE ID=" & Session("DM_ID")
        Return MyDataAccess.ExecuteSQL(SQL)
    End Function

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        If tbMC.Text = "" Then
            lblMSG.Text = "没有可删除的内容"
            Return
        End If
        Dim sql As String
        ' The row removed is the one named in the name box, and an empty name box is the only guard.
        Session("DM_ID") = MyDataAccess.GetDMID(Session("TableFile"), tbMC.Text)
        ' DM_ID is overwritten here; an edit save is only reachable after Edit, which sets it
        ' again.
        sql = "DELETE FROM  " & Session("TableFile") & " WHERE ID=" & Session("DM_ID")
        ' On success the list is rebound, but the name box keeps the deleted name.
        If MyDataAccess.ExecuteSQL(sql) Then
            MyDataAccess.LBDataBind(lbDMB, "MC", Session("TableFile"))
            lblMSG.Text = "删除成功"
        Else
            lblMSG.Text = "删除失败"
        End If
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        Dim X As String
        X = btnEdit.Text
        Select Case X
            Case "编辑"
                '编辑
                If lbDMB.SelectedIndex > -1 Then
                    tbMC.Text = lbDMB.SelectedItem.Text
                    Session("DM_ID") = MyDataAccess.GetDMID(Session("TableFile"), lbDMB.SelectedItem.Text)
                Else
                    Return
                End If
                ' Edit mode mirrors add mode with the captions swapped: this button now saves and
                ' BtnAdd cancels.
                BtnAdd.Text = "取消"
                btnEdit.Text = "保存"
                btnDel.Enabled = False
                DDLDMB.Enabled = False
                lbDMB.Enabled = False
                tbMC.Enabled = True
            Case "保存"
                If tbMC.Text = "" Then
                    lblMSG.Text = "代码内容不能为空"
                    Return
                End If
                ' A name that another entry already has is refused, as in Add.
                If MyDataAccess.CheckRecdor(Session("TableFile"), "MC", tbMC.Text) And MyDataAccess.GetDMID(Session("TableFile"), tbMC.Text) <> Session("DM_ID") Then
                    lblMSG.Text = "代码[" & tbMC.Text & "] 已经存在"
                    Return
                End If
                '保存数据库选择项信息
                If UpdateDM(tbMC.Text) Then
                    BtnAdd.Text = "添加"
                    btnEdit.Text = "编辑"
                    btnDel.Enabled = True
                    DDLDMB.Enabled = True
                    lbDMB.Enabled = True
                    tbMC.Enabled = False

                    lblMSG.Text = "成功保存"
                    MyDataAccess.LBDataBind(lbDMB, "MC", Session("TableFile"))
                Else
                    lblMSG.Text = "保存编辑失败"
                End If
            ' Reached when add mode is active; unlike the cancel in BtnAdd_Click, lblMSG is left
            ' as it was.
            Case "取消"
                BtnAdd.Text = "添加"
                btnEdit.Text = "编辑"
                btnDel.Enabled = True
                DDLDMB.Enabled = True
                lbDMB.Enabled = True
                tbMC.Enabled = False
        End Select
    End Sub
End Class
