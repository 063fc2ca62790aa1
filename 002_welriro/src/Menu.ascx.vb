Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Configuration
Imports welriro.DataAccess

''' <summary>
''' Shows one of two tables in this user control: the login form while Session "UserName" is empty,
''' or a welcome line once a login has stored the user's fields in Session.
''' </summary>
Public Class Menu
    Inherits System.Web.UI.UserControl
    ''' <summary>
    ''' Connection-string prefix from AppSettings. Page_Load appends the mapped physical path of MDB
    ''' to it, so the setting must end exactly where the database file path belongs.
    ''' </summary>
    Public OleDBStr As String = ConfigurationSettings.AppSettings("OleDBStr")
    Public MDB As String = ConfigurationSettings.AppSettings("MDB")
    ''' <summary>
    ''' Created without a connection string. Page_Load fills it in, and ASP.NET runs Load before
    ''' postback click handlers, so btnLogin_click always finds it set.
    ''' </summary>
    Public Conn As New OleDbConnection
    Public MyDataAccess As New DataAccess.DataAccess
    Protected WithEvents LblUserInfo As System.Web.UI.WebControls.Label
    Protected WithEvents lblLogin As System.Web.UI.WebControls.Label
    Protected WithEvents UserInfo As System.Web.UI.WebControls.Table
    Protected WithEvents UserLogin As System.Web.UI.WebControls.Table
    Protected WithEvents tbUserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents tbPassword As System.Web.UI.WebControls.TextBox

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents tblUserLogin As System.Web.UI.WebControls.Table

    'Web 窗体设计器所必需的
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '设计器所必需的。
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The connection string is rebuilt on every request, postbacks included, because the
        ' control instance is new each time and the field starts empty.
        Conn.ConnectionString = OleDBStr & Server.MapPath(MDB)
        '在此处放置初始化页的用户代码
        If IsPostBack = False Then
        End If
        ' Session.Item returns Nothing for a missing key, and VB's "=" treats Nothing as equal to
        ' "". A fresh session therefore takes this branch and shows the login table.
        If Session.Item("UserName") = "" Then
            LblUserInfo.Text = ""
            UserLogin.Visible = True
            UserInfo.Visible = False
        Else
            UserLogin.Visible = False
            UserInfo.Visible = True
            LblUserInfo.Text = Session.Item("UserName") & "(" & Session.Item("ZW") & "),欢迎你进入 " & Session.Item("DWMC") & " 网上办公平台"
        End If
    End Sub
    Sub SetUserInfo()
        Dim RegCode As Integer
        ' CheckReg yields a status code. 0 means registered; 1 through 5 each clear the user
        ' fields and redirect to A_Error.aspx with a message. Any other value matches no Case, so
        ' the labels and tables are left as they are.
        RegCode = MyDataAccess.CheckReg
        If RegCode = 0 Then
            ' SoftReg records the registration result in Session under "Reg_OK" or "Reg_NO" so
            ' other pages can read it without calling CheckReg again.
            Session.Item("SoftReg") = "Reg_OK"
        Else
            Session.Item("SoftReg") = "Reg_NO"
        End If
        '==================================登录部分=========================================
        If Session.Item("QX") = "2" Then '普通用户
            ' Response.Redirect(url) ends the response. A user with QX "2" therefore leaves before
            ' the registration switch below ever runs.
            Response.Redirect("A_Index.aspx")
        End If
        Select Case RegCode
            Case 0
                LblUserInfo.Text = Session.Item("UserName") & "(" & Session.Item("ZW") & "),欢迎你进入 " & Session.Item("DWMC") & " 网上办公平台"
                UserLogin.Visible = False
                UserInfo.Visible = True
            ' Codes 1 to 5 wipe UserBH, UserName and ZW before redirecting, so the next Page_Load
            ' sees an empty UserName and shows the login form again.
            Case 1
                '没有单位名称，请进入系统参数设置输入单位名称！
                Session.Item("UserBH") = ""
                Session.Item("UserName") = ""
                Session.Item("ZW") = ""
                Response.Redirect("A_Error.aspx?ErrorMSG=没有单位名称，请用帐号Admin(默认密码：666666)登录后台管理，进入[单位信息编辑]输入单位信息！")
            Case 2
                '产品序列号错，如果该软件还没有注册请用帐号Admin(默认密码：666666)登录后台管理，进入[软件注册]了解注册方法！
                Session.Item("UserBH") = ""
                Session.Item("UserName") = ""
                Session.Item("ZW") = ""
                Response.Redirect("A_Error.aspx?ErrorMSG=产品序列号错，如果该软件还没有注册请用帐号Admin(默认密码：666666)登录后台管理，进入[软件注册]了解注册方法！")
            Case 3
                '注册码错误，如果您以前购买了本软件并正常使用了，现在更换了服务器，请与软件作者联系,如果您已经有了注册号请用帐号Admin(默认密码：666666)登录后台管理，进入[软件注册]重新获取产品序列号
                Session.Item("UserBH") = ""
                Session.Item("UserName") = ""
                Session.Item("ZW") = ""
                Response.Redirect("A_Error.aspx?ErrorMSG=注册码错误，如果您以前购买了本软件并正常使用了，现在更换了服务器，请与软件作者联系：400-000-0000 (support@vendor.example)，如果您已经有了注册号请用帐号Admin(默认密码：666666)登录后台管理，进入[软件注册]重新获取产品序列号")
            Case 4
                '你的软件没有注册，要想使用本软件必须向作者购买使用许可，请与软件作者联系或请用帐号Admin(默认密码：666666)登录后台管理，进入[软件注册]了解注册方法！
                Session.Item("UserBH") = ""
                Session.Item("UserName") = ""
                Session.Item("ZW") = ""
                Response.Redirect("A_Error.aspx?ErrorMSG=你的软件没有注册，要想使用本软件必须向作者购买使用许可，请与软件作者联系：400-000-0000 (support@vendor.example)或请用帐号Admin(默认密码：666666)登录后台管理，进入[软件注册]了解注册方法！")
            Case 5
                '出现未知错误，请与你的系统管理员联系，或与软件作者联系
                Session.Item("UserBH") = ""
                Session.Item("UserName") = ""
                Session.Item("ZW") = ""
                Response.Redirect("A_Error.aspx?ErrorMSG=出现未知错误，请与你的系统管理员联系，或与软件作者作者联系：400-000-0000 (support@vendor.example)")
        End Select
    End Sub
    ''' <summary>
    ''' Validates the entered credentials against UserList. On a match it copies UserBH, UserName,
    ''' ZW and QX into Session and then runs SetUserInfo, which may redirect.
    ''' </summary>
    Public Sub btnLogin_click(ByVal Obj As Object, ByVal e As System.EventArgs)
        Dim UserLoginCheck As Boolean = False
        Dim LoginSQL As String
        Dim LoginCmd As OleDbCommand
        Dim LoginData As OleDbDataReader
        ' Both boxes must be non-empty. Blank input only sets the message and never touches the
        ' database.
        If tbUserName.Text = "" Or tbPassword.Text = "" Then
            lblLogin.Text = "请输入用户名和密码"
            Exit Sub
        End If
        ' OLE DB uses positional "?" placeholders, so the parameters below must be added in this
        ' order (user number, then password). Their names are not used for matching.
        LoginSQL = "Select UserBH,UserName,ZW,QX from UserList  WHERE (UserBH=? and UserPWD=?)"
        LoginCmd = New OleDbCommand(LoginSQL, Conn)
        LoginCmd.Parameters.Add(New OleDbParameter("@UserBH", Me.tbUserName.Text))
        LoginCmd.Parameters.Add(New OleDbParameter("@UserPWD", Me.tbPassword.Text))
        Conn.Open()
        LoginData = LoginCmd.ExecuteReader
        Try
            ' Only the first matching row is read. If several rows share the same UserBH and
            ' password, the others are ignored.
            UserLoginCheck = LoginData.HasRows
            If UserLoginCheck Then
                LoginData.Read()
                Session.Item("UserBH") = LoginData("UserBH")
                Session.Item("UserName") = LoginData("UserName")
                Session.Item("ZW") = LoginData("ZW")
                Session.Item("QX") = LoginData("QX")
                ' The Finally block closes the reader and connection again. Closing an already
                ' closed reader or connection does nothing, so both paths end closed.
                LoginData.Close()
                Conn.Close()
            End If
        Finally
            LoginData.Close()
            Conn.Close()
        End Try
        ' SetUserInfo runs only after the connection is closed, because it may end the response
        ' with a redirect.
        If UserLoginCheck = True Then
            SetUserInfo()
        Else
            lblLogin.Text = "错误：用户名或密码错！"
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Logs out by blanking the three user fields in Session, then sends the browser to Index.aspx.
    ''' </summary>
    Public Sub btnReLogout_click(ByVal Obj As Object, ByVal e As System.EventArgs)
        Session.Item("UserBH") = ""
        Session.Item("UserName") = ""
        Session.Item("ZW") = ""
        ' Re-running Page_Load switches the tables to the login view for this response, before the
        ' redirect ends it.
        Page_Load(Obj, e)
        Response.Redirect("Index.aspx")
    End Sub
End Class
