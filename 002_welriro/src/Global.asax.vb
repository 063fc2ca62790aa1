Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Application class whose lifecycle handlers below all have empty bodies, so application start and
''' end, session start and end, each request, authentication and errors run with no custom behaviour
''' here.
''' </summary>
Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " Web 窗体设计器生成的代码 "

    ''' <summary>
    ''' The constructor runs the designer setup, which only creates the components container.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
    ''' <summary>
    ''' This container is created in InitializeComponent, and nothing in this class adds anything to
    ''' it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' 在应用程序启动时引发

    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' 在会话开始时引发

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 在每个请求开始时引发

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 在试图使用应用程序时进行安全性的尝试时引发

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' 在出现错误时引发

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' 在会话结束时引发

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' 在应用程序结束时引发

    End Sub

End Class
