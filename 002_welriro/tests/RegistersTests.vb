Imports System.Text.RegularExpressions
Imports Xunit

Public Class RegistersTests
    Implements IClassFixture(Of Site)

    Private ReadOnly Site As Site

    Public Sub New(ByVal Site As Site)
        Me.Site = Site
    End Sub

    ''' <summary>
    ''' Fills a register with twelve records, one a day at 10:00 from 2026-09-01; the person takes
    ''' turns between 甲 and 乙, and every third record is of the first kind, the others of the second.
    ''' </summary>
    Private Sub Fill(ByVal Table As String, ByVal Time As String, ByVal Person As String, ByVal KindColumn As String, ByVal Kind As String)
        Site.Sql("DELETE FROM " & Table & "; WITH RECURSIVE N(I) AS (SELECT 0 UNION ALL SELECT I+1 FROM N WHERE I<11) INSERT INTO " & Table & " (" & Time & ", " & Person & ", " & KindColumn & ") " &
                 "SELECT strftime('%Y-%m-%d 10:00:00', '2026-09-01', '+' || I || ' days'), CASE I % 2 WHEN 0 THEN '甲' ELSE '乙' END, CASE I % 3 WHEN 0 THEN '" & Kind & "' ELSE '" & Kind.Replace("刑事", "治安") & "' END FROM N;")
    End Sub

    Private Function FirstDate(ByVal Html As String) As String
        ' Returns the first date cell on the page, the top grid row, shown without seconds.
        Return Regex.Match(Html, "<td>(2026-[0-9-]+ [0-9:]+)</td>").Groups(1).Value
    End Function

    <Theory>
    <InlineData("jcj_list.aspx", "JCJDJB", "BJSJ", "BJR", "JQLB", "刑事")>
    <InlineData("ajdjb.aspx", "AjDJB", "BASJ", "BAR", "AJLB", "刑事案件")>
    Public Sub ListOpensWithEveryRecordNewestFirst(ByVal Page As String, ByVal Table As String, ByVal Time As String, ByVal Person As String, ByVal KindColumn As String, ByVal Kind As String)
        Fill(Table, Time, Person, KindColumn, Kind)
        Dim Html As String = Site.Get(Page)
        ' Newest first puts the last filled row, I = 11, on top.
        Assert.Equal("2026-09-12 10:00", FirstDate(Html))
        Assert.Contains("总页数： 2", Html)
        Assert.Contains("总记录数：12", Html)
        Assert.Contains("<option value=""2"">2</option>", Html)
        Assert.Matches("<td>数量</td>\s*</tr><tr>\s*<td>&nbsp;</td><td>12</td>", Html)
    End Sub

    <Theory>
    <InlineData("jcj_list.aspx", "JCJDJB", "BJSJ", "BJR", "JQLB", "刑事", "tbBJR", "ddlJQLB")>
    <InlineData("ajdjb.aspx", "AjDJB", "BASJ", "BAR", "AJLB", "刑事案件", "tbBAR", "ddlAjlb")>
    Public Sub QueryNarrowsByDatesAndFields(ByVal Page As String, ByVal Table As String, ByVal Time As String, ByVal Person As String, ByVal KindColumn As String, ByVal Kind As String, ByVal PersonBox As String, ByVal KindList As String)
        Fill(Table, Time, Person, KindColumn, Kind)
        ' Adds three rows with only a time: one on the evening before the first day, and two on a
        ' later day at midnight and at eight.
        Site.Sql("INSERT INTO " & Table & " (" & Time & ") VALUES ('2026-08-31 23:00:00'), ('2026-10-01 00:00:00'), ('2026-10-01 08:00:00');")
        Site.Get(Page)
        ' Opening page 2 first lets the top-row check below show that a query starts again from
        ' page 1.
        Site.PostBack("DDLGoPage", "", "DDLGoPage", "2")
        Dim Html As String = Site.Post("StartDate", "2026-9-1", "EndDate", "2026-10-1", "btnOK", "查询")
        Assert.DoesNotContain("开始日期应该小于或等于结束日期", Html)
        ' The end date counts only up to its midnight. The twelve filled rows plus the 00:00 row
        ' give 13; the 08:00 row on that day and the row before the start fall outside.
        Assert.Contains("总记录数：13", Html)
        Assert.Equal("2026-10-01 00:00", FirstDate(Html))
        ' Filters add up, since the date boxes keep their values: 甲 leaves six of the twelve
        ' filled rows, and the summary row agrees.
        Html = Site.Post(PersonBox, "甲", "btnOK", "查询")
        Assert.Contains("总记录数：6", Html)
        Assert.Matches("<td>&nbsp;</td><td>6</td>", Html)
        Assert.Contains("总记录数：2", Site.Post(KindList, Kind, "btnOK", "查询"))
        Assert.Contains("开始日期应该小于或等于结束日期", Site.Post("StartDate", "2026-10-2", "btnOK", "查询"))
        ' btnAll drops every filter, giving the 12 filled rows plus the 3 extra ones.
        Assert.Contains("总记录数：15", Site.Post("btnAll", "全部"))
        Site.Post(PersonBox, "甲", "StartDate", "2026-9-1", "btnOK", "查询")
        ' A fresh GET forgets the last query, and the summary counts all 15 again.
        Assert.Matches("<td>&nbsp;</td><td>15</td>", Site.Get(Page))
    End Sub

    <Theory>
    <InlineData("jcj_list.aspx", "JCJDJB", "BJSJ", "BJR", "JQLB", "刑事")>
    <InlineData("ajdjb.aspx", "AjDJB", "BASJ", "BAR", "AJLB", "刑事案件")>
    Public Sub PagesAndGroupsByAnotherField(ByVal Page As String, ByVal Table As String, ByVal Time As String, ByVal Person As String, ByVal KindColumn As String, ByVal Kind As String)
        Fill(Table, Time, Person, KindColumn, Kind)
        Site.Get(Page)
        Dim Html As String = Site.PostBack("DDLGoPage", "", "DDLGoPage", "2")
        Assert.Contains("当前页： 2", Html)
        ' Page 2 opening on the second row, I = 1, means page 1 held the ten newest rows.
        Assert.Equal("2026-09-02 10:00", FirstDate(Html))
        ' Both pages name their grid dgJCJList, so one pattern finds the link back to page 1.
        Html = Site.PostBack(Regex.Match(Html, "__doPostBack\(&#39;(dgJCJList[^&]+)&#39;,&#39;&#39;\)"">1<").Groups(1).Value, "")
        Assert.Contains("当前页： 1", Html)
        Assert.Equal("2026-09-12 10:00", FirstDate(Html))
        Html = Site.PostBack("DropDownList1", "", "DropDownList1", KindColumn)
        ' Grouping by the kind column shows the 4 and 8 rows that Fill produced.
        Assert.Contains("<td>" & Kind & "</td><td>4</td>", Html)
        Assert.Contains("<td>" & Kind.Replace("刑事", "治安") & "</td><td>8</td>", Html)
    End Sub
End Class
