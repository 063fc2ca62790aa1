Imports Xunit

Public Class RegSoftTests
    Implements IClassFixture(Of Site)

    Private ReadOnly Site As Site

    Public Sub New(ByVal Site As Site)
        Me.Site = Site
    End Sub

    <Fact>
    Public Sub WrongSpecialCodeMakesNoRegistrationCode()
        Site.Get("RegSoft.aspx")
        Dim Html As String = Site.Post("tbDwmc", "某单位", "tbMCode", "ABC", "tbSQM", "wrong", "btnOK", "生成注册码")
        Assert.Contains("特别授权码错！", Html)
        ' The site renders value before name, as the value-then-name checks show, so type followed
        ' directly by name means the box is empty.
        Assert.Contains("<input type=""text"" name=""tbRegCode""", Html)
    End Sub

    <Fact>
    Public Sub ThisMachineButtonFillsProcessorId()
        Site.Get("RegSoft.aspx")
        Dim Html As String = Site.Post("btnBJ", "本机")
        Dim ProcessorId As String = New Reg.RegDll().GetCpuId()
        ' An empty id would let the next check pass trivially.
        Assert.NotEmpty(ProcessorId)
        Assert.Contains("value=""" & ProcessorId & """ name=""tbMCode""", Html)
    End Sub
End Class
