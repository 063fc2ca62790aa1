Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' xUnit builds one Site per test class and passes it in, so these tests share one running copy,
''' its session cookie and its database; each test sets up the login and rows it needs instead of
''' relying on another test.
''' </summary>
Public Class AdminPagesTests
    Implements IClassFixture(Of Site)

    Private ReadOnly Site As Site

    Public Sub New(ByVal Site As Site)
        Me.Site = Site
    End Sub

    ''' <summary>
    ''' Logs out first when Index.aspx shows a logout button, because Post sends whatever form the
    ''' last page held. This real login leaves the session unregistered, unlike Admin.aspx.
    ''' </summary>
    Private Sub LogInAsAdmin()
        If Site.Get("Index.aspx").Contains("Menu1$btnLogout") Then Site.Post("Menu1$btnLogout", "注销")
        Site.Post("Menu1$tbUserName", "Admin", "Menu1$tbPassword", "666666", "Menu1$btnLogin", "登录")
    End Sub

    ''' <summary>
    ''' Returns the option markup inside the lbDMB list, so checks look for "&gt;name&lt;". A page
    ''' without that list gives an empty string.
    ''' </summary>
    Private Function Codes() As String
        Return Regex.Match(Site.Html, "<select name=""lbDMB""(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
    End Function

    ''' <summary>
    ''' Finds the row holding a cell exactly equal to Account, kept inside one row by the lookahead,
    ''' then that row's link captioned Caption. Both go into the pattern unescaped, so they must
    ''' hold no regex characters; a miss gives an empty string.
    ''' </summary>
    Private Function GridLink(ByVal Account As String, ByVal Caption As String) As String
        Dim Row As String = Regex.Match(Site.Html, "<tr[^>]*>(?:(?!</tr>).)*<td>" & Account & "</td>(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        Return Regex.Match(Row, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & Caption & "<").Groups(1).Value
    End Function

    ''' <summary>
    ''' Gets the postback target of the Mydg pager link whose text is that page number.
    ''' </summary>
    Private Function PagerLink(ByVal Page As String) As String
        Return Regex.Match(Site.Html, "__doPostBack\(&#39;(Mydg[^&]+)&#39;,&#39;&#39;\)"">" & Page & "<").Groups(1).Value
    End Function

    <Fact>
    Public Sub RegistrationShowsThisMachineAndRefusesWrongCode()
        LogInAsAdmin()
        Dim Code As String = New Reg.RegDll().GetCode()
        Dim Html As String = Site.Get("A_Reg.aspx")
        Assert.Contains("value=""示例派出所"" name=""tbDWMC""", Html)
        Assert.Contains("value=""" & Code & """ name=""tbMCode""", Html)
        ' Pressing Button1 after typing another code puts this machine's code back into tbMCode.
        Assert.Contains("value=""" & Code & """ name=""tbMCode""", Site.Post("tbMCode", "OTHER", "Button1", "获取序列号"))
        Assert.Contains("您输入的注册码和产品序列号不符，请检查后再试！", Site.Post("tbRegCode", "wrong", "btnREG", "注册"))
        ' sqlite3 prints NULL as an empty line and Sql trims, so this holds whether the refused
        ' code left RegCode empty or NULL.
        Assert.Equal("", Site.Sql("SELECT RegCode FROM DWXX;"))
    End Sub

    <Fact>
    Public Sub PagesRefuseUnregisteredCopyThenVisitors()
        LogInAsAdmin()
        For Each Page As String In {"A_DWXX.aspx", "A_Dmb.aspx", "A_UserInfo.aspx"}
            Assert.Contains("您使用的软件没有注册", Site.Get(Page))
        Next
        ' Post sends the current page's form, so Index.aspx, which carries Menu1's logout button,
        ' is loaded first.
        Site.Get("Index.aspx")
        Site.Post("Menu1$btnLogout", "注销")
        For Each Page As String In {"A_DWXX.aspx", "A_Dmb.aspx", "A_UserInfo.aspx"}
            Assert.Contains("您必须用管理员帐号登录！", Site.Get(Page))
        Next
    End Sub

    <Fact>
    Public Sub UnitDetailsAreShownSavedAndReset()
        ' Admin.aspx puts a registered administrator in the session, so the unit name is locked.
        Site.Get("Admin.aspx")
        Dim Html As String = Site.Get("A_DWXX.aspx")
        Assert.Contains("name=""tbDWMC"" disabled=""disabled""", Html)
        Assert.Contains("软件已经注册，不能修改单位名称了", Html)
        ' tbDWMC is disabled, so Post leaves it out, yet the stored name must survive; the
        ' apostrophe in the address tests quoting in the saved SQL.
        Site.Post("tbDZ", "O'Brien 路", "tbEMAIL", "a@b.c", "btnSave", "保存")
        Assert.Equal("示例派出所|O'Brien 路|a@b.c", Site.Sql("SELECT DWMC || '|' || DZ || '|' || EMAIL FROM DWXX;"))
        Html = Site.Post("tbDZ", "未保存", "btnReSet", "重置")
        Assert.DoesNotContain("未保存", Html)
        ' Only the part after the apostrophe is matched, so the check holds however the page
        ' encodes that character.
        Assert.Contains("Brien 路", Html)
    End Sub

    <Fact>
    Public Sub CodeTableEntriesAreAddedEditedAndDeleted()
        Site.Get("Admin.aspx")
        Site.Get("A_Dmb.aspx")
        Assert.Contains(">电话报警<", Codes)
        ' Sets DDLDMB as its AutoPostBack would, switching lbDMB to another code table.
        Site.PostBack("DDLDMB", "", "DDLDMB", "警情类别")
        Assert.Contains(">刑事<", Codes)
        Site.Post("BtnAdd", "添加")
        Assert.Contains("代码内容不能为空", Site.Post("tbMC", "", "BtnAdd", "保存"))
        Assert.Contains("代码[刑事] 已经存在", Site.Post("tbMC", "刑事", "BtnAdd", "保存"))
        Assert.Contains("成功保存", Site.Post("tbMC", "交通", "BtnAdd", "保存"))
        Assert.Contains(">交通<", Codes)
        Site.PostBack("lbDMB", "", "lbDMB", "交通")
        Site.Post("btnEdit", "编辑")
        Assert.Contains("代码[刑事] 已经存在", Site.Post("tbMC", "刑事", "btnEdit", "保存"))
        Assert.Contains("成功保存", Site.Post("tbMC", "交通事故", "btnEdit", "保存"))
        Assert.Contains(">交通事故<", Codes)
        Assert.DoesNotContain(">交通<", Codes)
        Site.PostBack("lbDMB", "", "lbDMB", "交通事故")
        Assert.Contains("删除成功", Site.Post("btnDel", "删除"))
        Assert.DoesNotContain("交通事故", Codes)
        ' A fresh entry is deleted without selecting it again; 刑事 staying listed shows the delete
        ' hit the just-saved entry.
        Site.Post("BtnAdd", "添加")
        Site.Post("tbMC", "临时", "BtnAdd", "保存")
        Assert.Contains("删除成功", Site.Post("btnDel", "删除"))
        Assert.DoesNotContain(">临时<", Codes)
        Assert.Contains(">刑事<", Codes)
        Site.PostBack("DDLDMB", "", "DDLDMB", "报警方式")
        Assert.Contains("没有可删除的内容", Site.Post("btnDel", "删除"))
    End Sub

    <Fact>
    Public Sub CodeTableButtonsSwitchBetweenAddEditAndCancel()
        Site.Get("Admin.aspx")
        Site.Get("A_Dmb.aspx")
        ' Adding turns BtnAdd into save and btnEdit into cancel and disables the table list,
        ' rendered with the aspNetDisabled class.
        Dim Html As String = Site.Post("BtnAdd", "添加")
        Assert.Contains("name=""BtnAdd"" value=""保存""", Html)
        Assert.Contains("name=""btnEdit"" value=""取消""", Html)
        Assert.Contains("id=""DDLDMB"" class=""aspNetDisabled""", Html)
        Html = Site.Post("btnEdit", "取消")
        Assert.Contains("name=""BtnAdd"" value=""添加""", Html)
        Assert.Contains("name=""btnEdit"" value=""编辑""", Site.Post("btnEdit", "编辑"))
        Site.PostBack("lbDMB", "", "lbDMB", "电话报警")
        ' With an entry selected, edit swaps the roles the other way: BtnAdd cancels and btnEdit
        ' saves.
        Html = Site.Post("btnEdit", "编辑")
        Assert.Contains("name=""BtnAdd"" value=""取消""", Html)
        Assert.Contains("name=""btnEdit"" value=""保存""", Html)
        Html = Site.Post("BtnAdd", "取消")
        Assert.Contains("name=""BtnAdd"" value=""添加""", Html)
        Assert.Contains("name=""btnEdit"" value=""编辑""", Html)
    End Sub

    <Fact>
    Public Sub AccountsAreAddedEditedAndDeletedButNotAdmin()
        ' Clears every account but Admin, since other tests here share this database.
        Site.Sql("DELETE FROM UserList WHERE UserBH<>'Admin';")
        Site.Get("Admin.aspx")
        Site.Get("A_UserInfo.aspx")
        Site.Post("btnAdd", "添加用户")
        Dim Html As String = Site.Post("tbUserBH", "zhao", "tbUserName", "赵六", "tbZW", "民警", "btnSave", "保存")
        Assert.Contains("新登记成功完成！", Html)
        Assert.Contains("<td>zhao</td>", Html)
        Site.Post("btnAdd", "添加用户")
        ' Accounts clash regardless of case: ZHAO is refused once zhao exists.
        Assert.Contains("已存在，请换其它帐号！", Site.Post("tbUserBH", "ZHAO", "tbUserName", "重名", "tbZW", "民警", "btnSave", "保存"))
        Site.Post("btnCancel", "取消")
        Assert.Contains("准备编辑 zhao(姓名：赵六，职务：民警)", Site.PostBack(GridLink("zhao", "编辑"), ""))
        Html = Site.Post("tbUserName", "赵七", "tbZW", "所长", "btnSave", "保存")
        Assert.Contains("<td>zhao</td><td>1</td><td>赵七</td><td>所长</td>", Html)
        Assert.DoesNotContain("<td>zhao</td>", Site.PostBack(GridLink("zhao", "删除"), ""))
        ' The Admin row's own delete and edit links are refused, and exactly one Admin row
        ' remains.
        Assert.Contains("你不能对此 帐号做任何修改", Site.PostBack(GridLink("Admin", "删除"), ""))
        Assert.Contains("你不能对此 帐号做任何修改", Site.PostBack(GridLink("Admin", "编辑"), ""))
        Assert.Equal("1", Site.Sql("SELECT COUNT(*) FROM UserList WHERE UserBH='Admin';"))
    End Sub

    <Fact>
    Public Sub AccountListPagesAndStepsBackAfterDeletingLastRow()
        ' Leaves Admin plus u1 to u10: the recursive CTE starts at 1 and steps while I<10, giving
        ' eleven accounts in all.
        Site.Sql("DELETE FROM UserList WHERE UserBH<>'Admin'; WITH RECURSIVE N(I) AS (SELECT 1 UNION ALL SELECT I+1 FROM N WHERE I<10) INSERT INTO UserList (UserBH, UserName, ZW) SELECT 'u' || I, '用户' || I, '民警' FROM N;")
        Site.Get("Admin.aspx")
        Dim Html As String = Site.Get("A_UserInfo.aspx")
        Assert.Contains("总页数： 2", Html)
        Assert.Contains("总记录数：11", Html)
        Assert.Contains("当前页： 2", Site.PostBack("DDLGoPage", "", "DDLGoPage", "2"))
        Assert.Contains("当前页： 1", Site.PostBack(PagerLink("1"), ""))
        ' Five per page gives ceil(11/5) = 3 pages, the last holding a single row, which the
        ' delete below shows is u10.
        Html = Site.PostBack("DDLPageSize", "", "DDLPageSize", "5")
        Assert.Contains("总页数： 3", Html)
        Assert.Contains("每页记录数： 5", Html)
        Assert.Contains("当前页： 3", Site.PostBack(PagerLink("3"), ""))
        ' Deleting that only row leaves ten rows on two pages, so the grid steps back from page 3
        ' to page 2.
        Html = Site.PostBack(GridLink("u10", "删除"), "")
        Assert.Contains("当前页： 2", Html)
        Assert.Contains("总页数： 2", Html)
    End Sub
End Class
