' Footer user control that, on each load, reads the first DWXX row from the database configured by
' OleDBStr and MDB and shows its DWMC, TXDZ, SZDH and BJDH values in four labels.
Imports System.Data.OleDb
Imports System.Configuration

Public Class buttom
    Inherits System.Web.UI.UserControl

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    'NOTE: 下面的占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: 该方法调用是 Web 窗体设计器所必需的
        '不要使用代码编辑器修改它。
        InitializeComponent()


    End Sub

#End Region
    Sub Page_Load(ByVal Obj As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call GetDWXX()
    End Sub
    Sub GetDWXX()
        Dim OleDBStr As String = ConfigurationSettings.AppSettings("OleDBStr")
        Dim MDB As String = ConfigurationSettings.AppSettings("MDB")
        Dim Conn As New OleDb.OleDbConnection(OleDBStr & Server.MapPath(MDB))


        Dim SQLstr As String = "Select * FROM DWXX "
        Dim Mycm As New OleDbCommand(SQLstr, Conn)
        Conn.Open()
        Dim MyDr As OleDbDataReader = Mycm.ExecuteReader
        Try
            ' With no rows the labels keep their markup values; the Finally block closes the
            ' reader and connection on every path, including when reading throws.
            If MyDr.HasRows Then
                MyDr.Read()
                lblDwmc.Text = MyDr.Item("DWMC").ToString
                lblTXDZ.Text = MyDr.Item("TXDZ").ToString
                lblSZDH.Text = MyDr.Item("SZDH").ToString
                lblBJDH.Text = MyDr.Item("BJDH").ToString
                MyDr.Close()
                Conn.Close()
            End If

        Finally
            MyDr.Close()
            Conn.Close()
        End Try
    End Sub
End Class
