Imports System.Web
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Configuration
Imports welriro.DataAccess

''' <summary>
''' Shows a summary page with one record count per registration table, each written into its own
''' label.
''' </summary>
Public Class ZHXXTJ
    Inherits System.Web.UI.Page
    Public OleDBStr As String = ConfigurationSettings.AppSettings("OleDBStr")
    Public MDB As String = ConfigurationSettings.AppSettings("MDB")
    ''' <summary>
    ''' The connection string is composed when the page object is constructed, from the same two
    ''' AppSettings keys that Menu uses.
    ''' </summary>
    Public Conn As New OleDbConnection(OleDBStr & Server.MapPath(MDB))
    Public ds As New DataSet
    Public myDataAccess As New DataAccess.DataAccess
#Region " Web Form 设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lblJCj As System.Web.UI.WebControls.Label
    Protected WithEvents lblAJ As System.Web.UI.WebControls.Label
    Protected WithEvents lblXXY As System.Web.UI.WebControls.Label
    Protected WithEvents lblGZDX As System.Web.UI.WebControls.Label
    Protected WithEvents lblCLRY As System.Web.UI.WebControls.Label
    Protected WithEvents lblXZC As System.Web.UI.WebControls.Label
    Protected WithEvents lblTZHY As System.Web.UI.WebControls.Label
    Protected WithEvents HyperLink1 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents HyperLink2 As System.Web.UI.WebControls.HyperLink

    'Web 窗体设计器所必需的
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '设计器所必需的。
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The counts are queried only on the first request. On postbacks, the Label.Text values
        ' come back from view state, so the numbers stay as they were at first load.
        If IsPostBack = False Then
            GetJBXX()
        End If
    End Sub
    ''' <summary>
    ''' Each label gets GetRecdorCount for one table name, seven calls in all. They are independent,
    ''' so their order does not matter, and a new table needs only another label and another call.
    ''' </summary>
    Sub GetJBXX()
        lblJCj.Text = myDataAccess.GetRecdorCount("JCJDJB").ToString
        lblAJ.Text = myDataAccess.GetRecdorCount("AJDJB").ToString
        lblXZC.Text = myDataAccess.GetRecdorCount("XZCDJB").ToString
        lblXXY.Text = myDataAccess.GetRecdorCount("XXYDJB").ToString
        lblGZDX.Text = myDataAccess.GetRecdorCount("GZDXDJB").ToString
        lblTZHY.Text = myDataAccess.GetRecdorCount("TZHYDJB").ToString
        ' The table name is passed as a literal string and must match the database table name
        ' exactly, as it does for the six calls above.
        lblCLRY.Text = myDataAccess.GetRecdorCount("CLRYXxb").ToString
    End Sub


End Class
