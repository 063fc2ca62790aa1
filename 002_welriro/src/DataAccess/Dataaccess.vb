' Gives ASP.NET pages one shared OleDb connection, built from the OleDBStr setting plus the mapped
' path of the MDB setting. It also holds helpers that run lookups, counts and updates on that
' connection and bind query results to drop-down lists, list boxes and DataGrids. Each
' reader-based helper opens Conn, reads, and closes it again, so calls must come one at a time
' while Conn is closed. CheckReg copies the DWXX row into Session and rewrites MCode through
' ExecuteSQL. The paging helpers adjust and describe a DataGrid's current page.
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Web.UI.WebControls

Namespace DataAccess
    Public Class DataAccess
        Inherits System.Web.UI.Page
        Public OleDBStr As String = ConfigurationSettings.AppSettings("OleDBStr")
        Public MDB As String = ConfigurationSettings.AppSettings("MDB")
        ''' <summary>
        ''' The connection string is the OleDBStr text with the physical path of the MDB setting
        ''' appended directly, so OleDBStr must end where a file path is expected.
        ''' </summary>
        Public Conn As New OleDbConnection(OleDBStr & Server.MapPath(MDB))
        Public MyReg As New welriro.Reg.RegDll

        ''' <summary>
        ''' Returns the trimmed TableFile of the first DMBList row whose TableName equals NAME;
        ''' appending an empty string turns a Nothing argument into an empty parameter value.
        ''' </summary>
        Public Function GETDMBFILE(ByVal NAME As String) As String
            Dim DMBsql As String, Mycm As OleDbCommand, MyDr As OleDbDataReader
            Dim NewDMBFILE As String
            DMBsql = "Select TableFile  from DMBList WHere  TableName=?"
            Mycm = New OleDbCommand(DMBsql, Conn)
            Mycm.Parameters.Add(New OleDbParameter("@NAME", NAME & ""))
            Conn.Open()
            MyDr = Mycm.ExecuteReader
            MyDr.Read()
            NewDMBFILE = MyDr.Item("TableFile").ToString.Trim
            MyDr.Close()
            Conn.Close()
            Return NewDMBFILE
        End Function
        ''' <summary>
        ''' Selects the named columns from the whole table and binds its rows; Fill opens and closes
        ''' Conn itself when it is closed, so no explicit Open is needed here.
        ''' </summary>
        Public Sub DDLDataBind(ByVal DDLName As DropDownList, ByVal FiledName As String, ByVal TableName As String)
            '===下拉列表读取数据======
            Dim myDA As New OleDbDataAdapter("Select " & FiledName & "  from  " & TableName, Conn)
            '建立数据源
            Dim DDLds As New DataSet()
            '填充数据源；结合selectcommand
            myDA.Fill(DDLds, TableName)
            '绑定数据源
            DDLName.DataSource = DDLds.Tables(TableName).DefaultView
            DDLName.DataBind()
            DDLds.Dispose()
        End Sub
        ''' <summary>
        ''' Same steps as DDLDataBind, bound to a ListBox instead.
        ''' </summary>
        Public Sub LBDataBind(ByVal LBName As ListBox, ByVal FiledName As String, ByVal TableName As String)
            '===下拉列表读取数据======
            Dim myDA As New OleDbDataAdapter("Select " & FiledName & "  from  " & TableName, Conn)
            '建立数据源
            Dim DDLds As New DataSet()
            '填充数据源；结合selectcommand
            myDA.Fill(DDLds, TableName)
            '绑定数据源
            LBName.DataSource = DDLds.Tables(TableName).DefaultView
            LBName.DataBind()
            DDLds.Dispose()
        End Sub
        Public Sub dgDataBind(ByVal DgName As DataGrid, ByVal SQLSTR As String, ByVal TableName As String)

            Dim myds As New DataSet
            Dim myDA As New OleDbDataAdapter(SQLSTR, Conn)
            myDA.Fill(myds, TableName)
            DgName.DataSource = myds.Tables(TableName).DefaultView
            DgName.DataBind()
            myds.Dispose()
        End Sub
        ''' <summary>
        ''' Works like dgDataBind and also writes the number of rows returned by SQLSTR into
        ''' LblRecord, for example "42" for 42 rows.
        ''' </summary>
        Public Sub dgDataBindFooter(ByVal DgName As DataGrid, ByVal SQLSTR As String, ByVal TableName As String, ByVal LblRecord As Label)

            Dim myds As New DataSet
            Dim myDA As New OleDbDataAdapter(SQLSTR, Conn)
            myDA.Fill(myds, TableName)
            DgName.DataSource = myds.Tables(TableName).DefaultView
            LblRecord.Text = myds.Tables(TableName).Rows.Count.ToString
            DgName.DataBind()
            myds.Dispose()
        End Sub
        ''' <summary>
        ''' Runs a non-query on Conn and returns True on success; an exception during execution
        ''' gives False after Conn is closed, while a failure of Open, which sits before the Try,
        ''' reaches the caller.
        ''' </summary>
        Public Function ExecuteSQL(ByVal SqlSTR As String) As Boolean
            Dim Mycm As New OleDbCommand(SqlSTR, Conn)
            Mycm.Connection.Open()
            Try
                Mycm.ExecuteNonQuery()
                Mycm.Connection.Close()
                Return True
            Catch ex As Exception
                Mycm.Connection.Close()
                Return False
            End Try

        End Function
        Public Function CheckReg() As Integer
            '返回0为已注册；1为单位名称未填写；3为注册码与单位信息不匹配；4为注册码为空；5有错误！
            '+++++++始化序列+++++++++++++++++++++++++++++++++++++++++++
            Dim sql As String, Mycm As New OleDbCommand("Select  DWMC,MCode,RegCode  from DWXX", Conn)
            Dim MyDr As OleDbDataReader
            Try
                ' Only the first DWXX row is read; its values go into Session so the checks below
                ' compare the same values.
                Conn.Open()
                MyDr = Mycm.ExecuteReader
                If MyDr.HasRows Then
                    MyDr.Read()
                    Session("MCode") = MyDr.Item("MCode").ToString
                    Session("RegCode") = MyDr.Item("RegCode").ToString
                    Session("DWMC") = MyDr.Item("DWMC").ToString
                Else
                    Session("MCode") = ""
                    Session("RegCode") = ""
                    Session("DWMC") = ""
                End If
            Catch ex As Exception
                Session("MCode") = ""
                Session("RegCode") = ""
                Session("DWMC") = ""
                Return 5
            End Try
            ' Conn must be closed here because ExecuteSQL opens the same connection again.
            MyDr.Close()
            Conn.Close()
            If Session("DWMC").ToString = "" Then
                Return 1
            Else
                ' A blank MCode is filled from MyReg.GetCode and saved to every DWXX row, since
                ' the UPDATE has no WHERE clause.
                If Session("MCode").ToString = "" Then
                    Session("MCode") = MyReg.GetCode.ToString
                    sql = "UPDATE DWXX SET MCode='" & Replace(Session("MCode").ToString, "'", "''") & "'"
                    If Not ExecuteSQL(sql) Then
                        Return 5
                    End If
                End If
                If Session("RegCode").ToString = "" Then
                    Return 4
                Else
                    If Session("DWMC").ToString <> "" And Session("MCode").ToString <> "" And Session("RegCode").ToString <> "" Then
                        ' A stored MCode that differs from the current MyReg.GetCode is replaced
                        ' first, so RegCode is checked against the current code.
                        If Session("MCode").ToString <> MyReg.GetCode.ToString Then
                            Session("MCode") = MyReg.GetCode.ToString
                            sql = "UPDATE DWXX SET MCode='" & Replace(Session("MCode").ToString, "'", "''") & "'"
                            If Not ExecuteSQL(sql) Then
                                Return 5
                            End If
                        End If
                        ' RegCode must equal MyReg.GetMD5 of DWMC followed by MCode; for example
                        ' DWMC "A" and MCode "B" are checked as GetMD5("AB").
                        If MyReg.GetMD5(Session("DWMC").ToString & Session("MCode").ToString) <> Session("RegCode").ToString Then
                            Return 3
                        Else
                            Return 0
                        End If
                    End If
                End If
            End If
        End Function
        Public Sub SetPageSize(ByVal MyDataGrid As DataGrid, ByVal PageSize As Integer)
            MyDataGrid.PageSize = PageSize
        End Sub
        ''' <summary>
        ''' Fills the list with page numbers 1 to ListCount as both text and value; a ListCount of 0
        ''' or less leaves it empty.
        ''' </summary>
        Public Sub InitDDLGoPage(ByVal DDLGoPage As DropDownList, ByVal ListCount As Integer)
            Dim Myi As Integer
            DDLGoPage.Items.Clear()
            For Myi = 1 To ListCount
                DDLGoPage.Items.Add(New ListItem(Myi.ToString, Myi.ToString))
            Next
        End Sub
        ''' <summary>
        ''' Counts rows whose FeildName equals FeildValue and returns True for one or more; the
        ''' count string is converted back to Integer on assignment.
        ''' </summary>
        Public Function CheckRecdor(ByVal TableName As String, ByVal FeildName As String, ByVal FeildValue As String) As Boolean
            Dim Recsql As String, Mycm As OleDbCommand, MyDr As OleDbDataReader, nCount As Integer
            Recsql = "Select Count(*) as RecNum from " & TableName & " WHere  " & FeildName & "=?"
            Mycm = New OleDbCommand(Recsql, Conn)
            Mycm.Parameters.Add(New OleDbParameter("@FeildValue", FeildValue & ""))
            Conn.Open()
            MyDr = Mycm.ExecuteReader
            MyDr.Read()
            nCount = MyDr.Item("RecNum").ToString
            MyDr.Close()
            Conn.Close()
            Return (nCount > 0)
        End Function
        ''' <summary>
        ''' Counts every row of the table with no filter.
        ''' </summary>
        Public Function GetRecdorCount(ByVal TableName As String) As Integer
            Dim Recsql As String, Mycm As OleDbCommand, MyDr As OleDbDataReader, nCount As Integer
            Recsql = "Select Count(*) as RecNum from " & TableName
            Mycm = New OleDbCommand(Recsql, Conn)
            Conn.Open()
            MyDr = Mycm.ExecuteReader
            MyDr.Read()
            nCount = MyDr.Item("RecNum").ToString
            MyDr.Close()
            Conn.Close()
            Return nCount
        End Function
        ''' <summary>
        ''' Returns the ID of the first row whose MC equals DMMC, converted to Integer, or 0 when no
        ''' row matches.
        ''' </summary>
        Public Function GetDMID(ByVal TableName As String, ByVal DMMC As String) As Integer
            Dim DMSQl As String, Mycm As OleDbCommand, MyDr As OleDbDataReader
            DMSQl = "Select ID from " & TableName & " WHERE MC=?"
            Mycm = New OleDbCommand(DMSQl, Conn)
            Mycm.Parameters.Add(New OleDbParameter("@DMMC", DMMC & ""))
            Conn.Open()
            MyDr = Mycm.ExecuteReader
            If MyDr.HasRows Then
                MyDr.Read()
                GetDMID = MyDr.Item("ID").ToString
            Else
                GetDMID = 0
            End If
            MyDr.Close()
            Conn.Close()
        End Function
        ''' <summary>
        ''' Page numbers are shown 1-based, so CurrentPageIndex 0 shows as 1; the record total
        ''' counts the whole table, not the grid's own query.
        ''' </summary>
        Public Sub ShowStats(ByVal PGCount As Label, ByVal PGCur As Label, ByVal PGSize As Label, ByVal RecCount As Label, ByVal MyDataGrid As DataGrid, ByVal TableName As String)
            PGCount.Text = "  总页数： " & MyDataGrid.PageCount
            PGCur.Text = "，当前页： " & (MyDataGrid.CurrentPageIndex + 1)
            PGSize.Text = "，每页记录数： " & MyDataGrid.PageSize
            RecCount.Text = "，总记录数：" & GetRecdorCount(TableName)

        End Sub
        ''' <summary>
        ''' Call after deleting a row and before rebinding. When the grid is on its last page and
        ''' that page shows one item, the index moves back one page so it does not point past the
        ''' new last page. For example, PageCount 3, CurrentPageIndex 2 and one item give index 1;
        ''' with a single page the index stays 0.
        ''' </summary>
        Public Sub DataGridDelItem(ByVal MyDg As DataGrid)
            Dim CurrentPage As Integer
            CurrentPage = MyDg.CurrentPageIndex
            If ((MyDg.PageCount - CurrentPage) = 1 And MyDg.Items.Count = 1) Then
                If MyDg.PageCount > 1 Then CurrentPage = CurrentPage - 1 Else CurrentPage = 0
            End If
            MyDg.CurrentPageIndex = CurrentPage
        End Sub
    End Class
End Namespace
