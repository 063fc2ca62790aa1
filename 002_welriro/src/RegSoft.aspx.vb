Imports System.Web
Imports System.Data.OleDb

''' <summary>
''' Produces a registration code from a unit name and a machine code. The code is issued only when
''' the special authorization code entered matches the expected value exactly.
''' </summary>
Public Class RegSoft
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' A new RegDll is created on every request. Its methods read WMI on the server that runs this
    ''' page.
    ''' </summary>
    Public MyReg As New Reg.RegDll 'DLL文件
    Protected WithEvents tbDwmc As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnOK As System.Web.UI.WebControls.Button
    Protected WithEvents tbMCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents tbSQM As System.Web.UI.WebControls.TextBox
    Protected WithEvents tbRegCode As System.Web.UI.WebControls.TextBox

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator2 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator3 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents btnBJ As System.Web.UI.WebControls.Button
    Protected WithEvents lblMSG As System.Web.UI.WebControls.Label

    'Web 窗体设计器所必需的
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '设计器所必需的。
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页的用户代码
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If tbSQM.Text = "<SPECIAL_AUTH_CODE>" Then
            ' The unit name and machine code are joined without a separator before hashing. "AB" +
            ' "C" and "A" + "BC" therefore yield the same registration code.
            tbRegCode.Text = MyReg.GetMD5(tbDwmc.Text & tbMCode.Text)
        Else
            ' On a mismatch, tbRegCode keeps whatever it held before. Only the message label
            ' changes.
            lblMSG.Text = "特别授权码错！"
        End If
    End Sub

    Private Sub btnBJ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBJ.Click
        ' Fills the machine code with the CPU id of the web server running this page, not of the
        ' visitor's computer.
        tbMCode.Text = MyReg.GetCpuId
    End Sub
End Class
