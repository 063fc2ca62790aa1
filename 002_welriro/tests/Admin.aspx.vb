''' <summary>
''' Test-only page, copied into the tests' copy of the site: gives the session a logged-in
''' administrator on a registered copy, as Menu.ascx and CheckReg would.
''' </summary>
Public Class Admin
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Session("UserName") = "管理员"
        Session("QX") = "2"
        Session("SoftReg") = "Reg_OK"
    End Sub
End Class
