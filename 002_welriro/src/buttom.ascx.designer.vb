Option Strict Off
Option Explicit On

Partial Public Class buttom

    '''<summary>
    '''TABLE1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents TABLE1 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lblDwmc 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblDwmc As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSZDH 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblSZDH As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBJDH 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblBJDH As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTXDZ 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblTXDZ As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TD1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents TD1 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''k 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents k As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
