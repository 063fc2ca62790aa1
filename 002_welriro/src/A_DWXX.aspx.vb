' Shows and saves the unit details kept in the DWXX table, for an administrator session on a
' registered copy. Page_Load checks the session, then on the first request fills the six text
' boxes through SetDWXX, which reads with the page's own Conn. Save builds an UPDATE, runs it
' through MyDataAccess, then calls SetDWXX again so the boxes show what was stored. Reset only
' calls SetDWXX, which drops unsaved edits.
Imports System.Data.OleDb

Public Class A_dwxx
    Inherits System.Web.UI.Page

    Public OleDBStr As String = System.Configuration.ConfigurationSettings.AppSettings("OleDBStr")
    Public MDB As String = System.Configuration.ConfigurationSettings.AppSettings("MDB")
    Public Conn As New OleDbConnection
    Public ds As New DataSet
    Public MyDataAccess As New welriro.DataAccess.DataAccess  '专用数据库处理的类



#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        InitializeComponent()
    End Sub

#End Region
    Protected WithEvents tbDWMC As System.Web.UI.WebControls.TextBox
    Protected WithEvents tbDZ As System.Web.UI.WebControls.TextBox
    Protected WithEvents tbSZDH As System.Web.UI.WebControls.TextBox
    Protected WithEvents tbBJDH As System.Web.UI.WebControls.TextBox
    Protected WithEvents tbTXDZ As System.Web.UI.WebControls.TextBox
    Protected WithEvents tbEMAIL As System.Web.UI.WebControls.TextBox
    Protected WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents RFV_DZ As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RFV_DWMC As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Requiredfieldvalidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Requiredfieldvalidator2 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Requiredfieldvalidator3 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents btnReSet As System.Web.UI.WebControls.Button
    Protected WithEvents lblReg As System.Web.UI.WebControls.Label


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' MDB is mapped to a physical path on the server and appended to the OleDBStr prefix, so
        ' Conn must be set here before SetDWXX opens it.
        Conn.ConnectionString = OleDBStr & Server.MapPath(MDB)
        '要访问本页：
        '   (1)Session["UserName"]="" 表示没有登录
        '   (2)Session["QX"] 表示帐号权限,String类型，权限编号是从0开始往上加，如，1,2,3等等比较大的值表示权限小，不能访问本页
        If Session("UserName") = "" Or Session("QX") <> "2" Then
            Response.Redirect("A_Error.aspx?ErrorMSG=要访问本页您必须用管理员帐号登录！")
        End If
        '   检查软件是否已经注册
        If Session("SoftReg") <> "Reg_OK" Then
            Response.Redirect("A_Error.aspx?ErrorMSG=您使用的软件没有注册，您只能进入[软件注册]页面")
        End If

        ' The boxes are filled only on the first request, so on a postback the typed values are
        ' still there for the button handlers to read.
        If Not Page.IsPostBack Then
            SetDWXX()
            If Session("SoftReg") = "Reg_OK" Then
                tbDWMC.Enabled = False
                lblReg.Visible = True
                lblReg.Text = "软件已经注册，不能修改单位名称了"
            Else
                tbDWMC.Enabled = True
                lblReg.Visible = False
            End If
        End If
    End Sub

    '保存
    Private Sub SaveDWXX()
        ' Each value has its single quotes doubled to stay inside its SQL literal, e.g. O'Hara
        ' becomes O''Hara. The statement has no WHERE clause, so it sets these columns on every
        ' row of DWXX.
        Dim SQL As String = " UPDATE DWXX SET DWMC='" & Replace(tbDWMC.Text, "'", "''") & "',DZ='" & Replace(tbDZ.Text, "'", "''")
        SQL = SQL & "',SZDH='" & Replace(tbSZDH.Text, "'", "''")
        SQL = SQL & "',TXDZ='" & Replace(tbTXDZ.Text, "'", "''")
        SQL = SQL & "',BJDH='" & Replace(tbBJDH.Text, "'", "''")
        SQL = SQL & "',EMAIL='" & Replace(tbEMAIL.Text, "'", "''") & "'"

        ' On success the boxes are reloaded from the table; on failure they keep what the user
        ' typed and no message is shown.
        If MyDataAccess.ExecuteSQL(SQL) Then
            SetDWXX()
        End If
    End Sub
    '将 单位信息赋值到页面上的编辑文本框中
    Private Sub SetDWXX()
        ' Only the first row returned is read, and an empty table leaves the boxes as they are.
        Dim cmd As OleDbCommand = New OleDbCommand("Select  *   from DWXX", Conn)
        Conn.Open()
        Dim myreader As OleDbDataReader = cmd.ExecuteReader()
        Try
            If myreader.HasRows Then
                myreader.Read()
                tbDWMC.Text = myreader.Item("DWMC").ToString
                tbDZ.Text = myreader.Item("DZ").ToString
                tbTXDZ.Text = myreader.Item("TXDZ").ToString
                tbSZDH.Text = myreader.Item("SZDH").ToString
                tbBJDH.Text = myreader.Item("BJDH").ToString
                tbEMAIL.Text = myreader.Item("EMail").ToString
            End If
        Finally
            ' Finally closes the reader and Conn even when a column read throws, so the next
            ' SetDWXX call can open Conn again.
            myreader.Close()
            Conn.Close()
        End Try
    End Sub

    Private Sub btnReSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReSet.Click
        SetDWXX()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SaveDWXX()
    End Sub
End Class
