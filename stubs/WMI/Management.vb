' Stand-in for Windows' WMI (System.Management), which Mono leaves unimplemented: only the
' members that HardwareInfo calls. It reads the classes that HardwareInfo names from what
' Linux exposes in /proc and /sys; a property that can't be read there is not found, as in WMI.

Public Class PropertyData
    Public ReadOnly Property Name As String
    Public ReadOnly Property Value As Object

    Friend Sub New(name As String, value As Object)
        Me.Name = name
        Me.Value = value
    End Sub
End Class

Public Class ManagementObject
    ''' <summary>
    ''' Looking up a property that was not read throws, as WMI does for a property that is not found.
    ''' </summary>
    Public ReadOnly Property Properties As New Dictionary(Of String, PropertyData)(StringComparer.OrdinalIgnoreCase)

    Default Public ReadOnly Property Item(propertyName As String) As Object
        Get
            Return Properties(propertyName).Value
        End Get
    End Property

    ''' <summary>
    ''' Adds the property unless its value could not be read.
    ''' </summary>
    Friend Sub Add(name As String, value As Object)
        If value IsNot Nothing Then Properties(name) = New PropertyData(name, value)
    End Sub
End Class

Public Class ManagementClass
    Private ReadOnly className As String

    Public Sub New(path As String)
        className = path
    End Sub

    Public Function GetInstances() As List(Of ManagementObject)
        Select Case className
            Case "Win32_Processor" : Return Linux.Processors()
            Case "Win32_DiskDrive" : Return Linux.DiskDrives()
            Case "Win32_MotherboardDevice" : Return Linux.Motherboards()
            Case "Win32_NetworkAdapterConfiguration" : Return Linux.NetworkAdapters()
        End Select
        Throw New ArgumentException("Invalid class: " & className)
    End Function
End Class
