''' <summary>
''' Shows the ErrorMSG query-string value in the label, HTML-encoded so it displays as plain text.
''' </summary>
Public Class A_Error
    Inherits System.Web.UI.Page
    Protected WithEvents lblMSG As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblMSG.Text = Server.HtmlEncode(Request.QueryString("ErrorMSG"))
    End Sub
End Class
