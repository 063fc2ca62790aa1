Imports Xunit

''' <summary>
''' This class gets its own Site, and so its own database, apart from the other test classes; the
''' summary counts below rely on that.
''' </summary>
Public Class LoginTests
    Implements IClassFixture(Of Site)

    Private ReadOnly Site As Site

    Public Sub New(ByVal Site As Site)
        Me.Site = Site
    End Sub

    Private Function LogIn(ByVal Account As String, ByVal Password As String) As String
        ' Index.aspx is loaded first so Post has the login form to send.
        Site.Get("Index.aspx")
        Return Site.Post("Menu1$tbUserName", Account, "Menu1$tbPassword", Password, "Menu1$btnLogin", "登录")
    End Function

    <Fact>
    Public Sub EmptyOrWrongLoginIsRefused()
        Assert.Contains("请输入用户名和密码", LogIn("Admin", ""))
        Assert.Contains("错误：用户名或密码错！", LogIn("Admin", "wrong"))
    End Sub

    <Fact>
    Public Sub AdminLogsInToAdministrationAndOut()
        Site.Sql("UPDATE DWXX SET DWMC='示例派出所', MCode='', RegCode='';")
        Assert.Contains("后台管理", LogIn("Admin", "666666"))
        ' Logging in as Admin must store this machine's code in DWXX.MCode, which was cleared just
        ' above.
        Assert.Equal(New Reg.RegDll().GetCode(), Site.Sql("SELECT MCode FROM DWXX;"))
        Assert.Contains("管理员(系统管理员),欢迎你进入 示例派出所 网上办公平台", Site.Get("Index.aspx"))
        Dim Html As String = Site.Post("Menu1$btnLogout", "注销")
        Assert.Contains("Menu1_btnLogin", Html)
        Assert.DoesNotContain("欢迎你进入", Html)
    End Sub

    <Theory>
    <InlineData("示例派出所", "", "你的软件没有注册")>
    <InlineData("示例派出所", "not-the-code", "注册码错误")>
    <InlineData("", "", "没有单位名称")>
    Public Sub UserOnUnregisteredCopyGetsReason(ByVal Unit As String, ByVal RegCode As String, ByVal Reason As String)
        ' WHERE NOT EXISTS keeps a single user1 across the three cases sharing this database. Unit
        ' and RegCode are spliced into the SQL, so they must hold no quote.
        Site.Sql("UPDATE DWXX SET DWMC='" & Unit & "', RegCode='" & RegCode & "'; INSERT INTO UserList (UserBH, UserName, ZW) SELECT 'user1', '王五', '民警' WHERE NOT EXISTS (SELECT 1 FROM UserList WHERE UserBH='user1');")
        Dim Html As String = LogIn("user1", "666666")
        Assert.Contains("出错了", Html)
        Assert.Contains(Reason, Html)
    End Sub

    <Fact>
    Public Sub FooterAndSummaryShowTheDatabase()
        Site.Sql("UPDATE DWXX SET DWMC='示例派出所', BJDH='110';")
        Dim Footer As String = Site.Get("Index.aspx")
        Assert.Contains("<span id=""Buttom1_lblDwmc"">示例派出所</span>", Footer)
        Assert.Contains("<span id=""Buttom1_lblBJDH"">110</span>", Footer)
        ' DEFAULT VALUES adds rows with every column at its default. The summary then counts two
        ' XZCDJB rows and one CLRYXxb row, and shows 0 in lblJCj.
        Site.Sql("INSERT INTO XZCDJB DEFAULT VALUES; INSERT INTO XZCDJB DEFAULT VALUES; INSERT INTO CLRYXxb DEFAULT VALUES;")
        Dim Summary As String = Site.Get("ZHXXTJ.aspx")
        Assert.Contains("<span id=""lblXZC"">2</span>", Summary)
        Assert.Contains("<span id=""lblCLRY"">1</span>", Summary)
        Assert.Contains("<span id=""lblJCj"">0</span>", Summary)
    End Sub
End Class
