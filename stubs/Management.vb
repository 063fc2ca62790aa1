' Stand-in for System.Management (WMI), which Mono leaves unimplemented: the members RegDll calls.
' Win32_Processor's one instance takes its ProcessorId from this machine's id (/etc/machine-id);
' an object made from a path such as Win32_LogicalDisk.DeviceID='C:' holds the key that path names.
Namespace Global.System.Management
    Public Enum CimType
        [String] = 8
    End Enum

    Public Class QualifierDataCollection
    End Class

    Public Class PropertyData
        Public Name As String
        Public Type As CimType = CimType.String
        Public Value As Object
        Public Qualifiers As New QualifierDataCollection

        Public Sub New(ByVal Name As String, ByVal Value As Object)
            Me.Name = Name
            Me.Value = Value
        End Sub
    End Class

    Public Class PropertyDataCollection
        Inherits Collections.Generic.Dictionary(Of String, PropertyData)

        Public Sub Add(ByVal Name As String, ByVal Value As Object)
            MyBase.Add(Name, New PropertyData(Name, Value))
        End Sub
    End Class

    Public Class ManagementObject
        Public Properties As New PropertyDataCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal Path As String)
            Dim Key As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Path, "\.(\w+)='([^']*)'")
            Properties.Add(Key.Groups(1).Value, Key.Groups(2).Value)
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits Collections.Generic.List(Of ManagementObject)
    End Class

    Public Class ManagementClass
        Private ClassName As String

        Public Sub New(ByVal Path As String)
            ClassName = Path
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Dim Instances As New ManagementObjectCollection
            ' Any other class name gives an empty collection here, where WMI would list that
            ' class's instances.
            If ClassName = "Win32_Processor" Then
                Dim Processor As New ManagementObject
                Processor.Properties.Add("ProcessorId", IO.File.ReadAllText("/etc/machine-id").Trim.Substring(0, 16).ToUpper)
                Instances.Add(Processor)
            End If
            Return Instances
        End Function
    End Class

    Public Class ManagementObjectSearcher
        ''' <summary>
        ''' The query is ignored and this searcher has no Get, unlike the real class.
        ''' </summary>
        Public Sub New(ByVal Query As String)
        End Sub
    End Class
End Namespace
