''' <summary>
''' Activates the software for an administrator. Page_Load turns away anyone without a session user
''' name or whose QX is not "2", locks the form once the session holds "Reg_OK", and on first load
''' fills the unit name from the session and the machine code from MyReg.GetCode. btnREG_Click
''' hashes the unit name plus machine code with GetMD5 and accepts the entered code only if it
''' matches exactly, then saves both codes and marks the session registered.
''' </summary>
Public Class A_Reg
    Inherits System.Web.UI.Page
    Public MyReg As New welriro.Reg.RegDll
    Public MyDataAccess As New DataAccess.DataAccess

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents tbDWMC As System.Web.UI.WebControls.TextBox
    Protected WithEvents tbMCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents tbRegCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMSG As System.Web.UI.WebControls.Label
    Protected WithEvents btnREG As System.Web.UI.WebControls.Button
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents RFV1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RFV2 As System.Web.UI.WebControls.RequiredFieldValidator

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        '注意: 以下代码是 Web 窗体设计器所必需的
        '  不要使用代码编辑器修改它。
        '
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A missing user name also compares equal to "", so it too sends the visitor to
        ' Index.aspx.
        If Session("UserName") = "" Then
            Response.Redirect("Index.aspx")
        End If
        If Session("QX") <> "2" Then
            Response.Redirect("A_Error.aspx" & "?ErrorMSG=" & "你没有访问后台管理的权限！")
        End If

        If Me.Session("SoftReg") = "Reg_OK" Then
            tbDWMC.Enabled = False
            tbMCode.Enabled = False
            tbRegCode.Enabled = False
            btnREG.Enabled = False
            lblMSG.Text = "软件已经注册"
        Else
            lblMSG.Text = ""
        End If


        If Not IsPostBack Then
            Me.tbDWMC.Text = Session("dwmc")
            Me.tbMCode.Text = MyReg.GetCode.ToString
        End If


    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.tbMCode.Text = MyReg.GetCode.ToString
    End Sub

    Private Sub btnREG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnREG.Click
        Dim RegCode As String
        Dim sql As Object
        ' The expected code is built from the text boxes as they are now, so editing either box
        ' changes it.
        RegCode = MyReg.GetMD5(Me.tbDWMC.Text & Me.tbMCode.Text).ToString.Trim


        If Me.tbRegCode.Text = RegCode Then

            ' The saved machine code is read again from GetCode rather than taken from the text
            ' box.
            Session("MCode") = MyReg.GetCode.ToString
            ' There is no WHERE clause, so every DWXX row gets the same codes.
            sql = "UPDATE DWXX SET MCode='" & Session("MCode").ToString.Replace("'", "''") & "',RegCode='" & RegCode.Replace("'", "''") & "'"

            If MyDataAccess.ExecuteSQL(sql) Then
                lblMSG.Text = "注册成功，感谢您的使用，要使注册生效请注销后重新登录！"
                ' Only this session is marked registered.
                Session("SoftReg") = "Reg_OK"
            Else
                lblMSG.Text = "保存注册信息失败，请检查后再试！"
            End If
        Else
            lblMSG.Text = "您输入的注册码和产品序列号不符，请检查后再试！"
        End If
    End Sub
End Class
