Imports System.Management
Imports System.Web




Namespace Reg
''' <summary>
''' Gathers machine-specific values through WMI and hashes text with MD5. These serve as inputs for
''' registration codes.
''' </summary>
Public Class RegDll

    Sub New()
    End Sub

    Function GetCode() As String
        Dim CPUId As String = Me.GetCpuId().ToString()
        Return CPUId
    End Function

    Function GetMD5(ByVal Code As String) As String
        Dim RegCode As String
        ' Returns the MD5 digest as a 32-character uppercase hex string. For example, any input
        ' produces exactly 32 characters from 0-9 and A-F.
        RegCode = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(Code, "MD5")
        Return RegCode
    End Function

    Function GetHostName() As String
        Return System.Net.Dns.GetHostName()
    End Function

    Function GetCpuId() As String
        Dim cpu As ManagementClass = New ManagementClass("Win32_Processor")
        Dim cpus As ManagementObjectCollection = cpu.GetInstances()
        Dim cpuId As String = ""

        ' Only the first Win32_Processor instance is used. If there are no instances, the empty
        ' string set above is returned.
        For Each [mo] As ManagementObject In cpus
            cpuId = [mo].Properties("ProcessorId").Value.ToString()
            Exit For
        Next

        Return cpuId
    End Function
    '返回硬盘驱动器序列号(即安装操作系统的盘) 
    Public Function GetMainHardDiskId() As String
        Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_PhysicalMedia")
        Dim cDisk As ManagementObject = New ManagementObject("Win32_LogicalDisk.DeviceID='C:'")
        Dim pn As PropertyData = cDisk.Properties("DeviceID")
        ' The result is concatenated from the "DeviceID" property of logical disk C: (its name,
        ' its CIM type, its value "C:" and the qualifier collection's ToString), with no
        ' separators between the parts.
        Dim strHDID As String = pn.Name.ToString().Trim() & pn.Type.ToString() & pn.Value.ToString() & pn.Qualifiers.ToString()
        Return strHDID
    End Function
End Class
End Namespace
