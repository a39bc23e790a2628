''' <summary>
''' Returns common hardware information.
''' Need references System.Management.
''' </summary>
Public Class HardwareInfo

    ''' <summary>
    ''' Returns list of hardware info.
    ''' </summary>
    ''' <param name="lineBreak">Html line break (&lt;br/&gt;) or '\n'.</param>
    ''' <returns>String of multiple line hardware info.</returns>
    Public Shared Function List(ByVal lineBreak As String, ByVal className As ManagmentClassName) As String
        ' For each instance of the named WMI class, one line is built per listed property, as
        ' "index: property name: value" followed by lineBreak. Instances are numbered from 0 in
        ' enumeration order, so the first processor's name appears as "0: Name: ..." and then the
        ' break.
        Dim SB As New Global.System.Text.StringBuilder
        Dim mc As Global.System.Management.ManagementClass
        Dim propertiesType As Global.System.Type = Nothing
        ' Only these four classes have a property list. Any other value leaves propertiesType
        ' Nothing, so callers must pass one of them.
        Select Case className
            Case ManagmentClassName.Win32_DiskDrive
                propertiesType = GetType(Properties_DiskDrive)
            Case ManagmentClassName.Win32_MotherboardDevice
                propertiesType = GetType(Properties_Motherboard)
            Case ManagmentClassName.Win32_NetworkAdapterConfiguration
                propertiesType = GetType(Properties_NetworkAdapter)
            Case ManagmentClassName.Win32_Processor
                propertiesType = GetType(Properties_Processor)
        End Select
        ' The enum member name is passed as the WMI class name, so member names must match WMI
        ' class names exactly.
        mc = New Global.System.Management.ManagementClass([Enum].GetName(GetType(ManagmentClassName), className))
        Dim no As Integer = -1
        ' Every property of one instance is written before the next instance starts, so each
        ' instance's lines stay grouped under its index.
        For Each mo As Global.System.Management.ManagementObject In mc.GetInstances
            no += 1
            For Each propertyName As String In [Enum].GetNames(propertiesType)
                Dim ar() As String
                ' A property that the instance lacks, or whose value cannot become a single string
                ' (such as an array), throws. The empty Catch drops that line and the listing
                ' continues.
                Try
                    ar = New String() {no, mo.Properties(propertyName).Name, mo.Properties(propertyName).Value, lineBreak}
                    SB.AppendFormat("{0}: {1}: {2}{3}", ar)
                Catch
                End Try
            Next
        Next
        Return SB.ToString
    End Function

    Public Class Processors
        ''' <summary>
        ''' Returns list of processor(s).
        ''' </summary>
        ''' <param name="lineBreak">Html line break (&lt;br/&gt;) or '\n'.</param>
        ''' <returns>String of multiple line hardware info.</returns>
        Public Shared Function List(ByVal lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_Processor)
        End Function

        ''' <summary>
        ''' Returns the ProcessorId of the first instance enumerated. With no instances it returns a
        ''' fixed string of sixteen zeros.
        ''' </summary>
        Public Shared Function GetFirtCpuId() As String
            Dim mcName As String = [Enum].GetName(GetType(ManagmentClassName), ManagmentClassName.Win32_Processor)
            Dim propertyname As String = [Enum].GetName(GetType(Properties_Processor), Properties_Processor.ProcessorId)
            Dim mc As New Global.System.Management.ManagementClass(mcName)
            For Each mo As Global.System.Management.ManagementObject In mc.GetInstances
                ' Returning inside the loop ends the enumeration after the first instance.
                Return mo.Properties(propertyname).Value
            Next
            Return "0000000000000000"
        End Function

    End Class

    Public Class DiskDrive
        ''' <summary>
        ''' Returns list of diskdrive(s).
        ''' </summary>
        ''' <param name="lineBreak">Html line break (&lt;br/&gt;) or '\n'.</param>
        ''' <returns>String of multiple line hardware info.</returns>
        Public Shared Function List(ByVal lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_DiskDrive)
        End Function

        Public Shared Function Get_HDD_ID(Optional volumeLetter As Char = "c") As UInt32
            ' get first disk drive's signature
            Return GetFirstDiskDriveSignature()
        End Function

        ''' <summary>
        ''' A volume matches when its Name equals the letter plus a colon, ignoring case, so 'C'
        ''' matches "c:".
        ''' </summary>
        Private Shared Function GetVolumeSerialNumber(ByVal volumeLetter As Char) As UInt32
            ' Get the serial number for the specified volume
            Dim mc As New Global.System.Management.ManagementClass("Win32_LogicalDisk")
            Dim mo As Global.System.Management.ManagementObject
            For Each mo In mc.GetInstances 'Win32_LogicalDisk instances
                Try
                    ' Convert.ToString turns a missing Name into an empty string, which simply
                    ' fails to match. The Catch skips any instance whose properties cannot be
                    ' read.
                    If Convert.ToString(mo.Item("Name")).ToLower = String.Format("{0}:", volumeLetter.ToString.ToLower) Then
                        ' '&H' makes the UInt32 conversion read the serial number as hexadecimal
                        Return "&H" & mo.Item("VolumeSerialNumber")
                    End If
                Catch ex As Global.System.Exception
                End Try
            Next

            ' Reached when no volume matched.
            Return 0
        End Function

        ''' <summary>
        ''' Returns the Signature of the first disk drive enumerated, or 0 when there is none. A
        ''' Nothing value converts to 0 as well.
        ''' </summary>
        Private Shared Function GetFirstDiskDriveSignature() As UInt32
            Dim mcName As String = [Enum].GetName(GetType(ManagmentClassName), ManagmentClassName.Win32_DiskDrive)
            Dim propertyname As String = [Enum].GetName(GetType(Properties_DiskDrive), Properties_DiskDrive.Signature)
            Dim mc As New Global.System.Management.ManagementClass(mcName)
            For Each mo As Global.System.Management.ManagementObject In mc.GetInstances
                Return mo.Properties(propertyname).Value
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Only the property name "SerialNumber" comes from Properties_DiskDrive; the query runs
        ''' against Win32_PhysicalMedia. The result is the first instance's value, or "unknown" when
        ''' there are no instances.
        ''' </summary>
        Private Shared Function GetPhysicalMediaSerialNumber() As String
            Dim mcName As String = [Enum].GetName(GetType(ManagmentClassName), ManagmentClassName.Win32_PhysicalMedia)
            Dim propertyname As String = [Enum].GetName(GetType(Properties_DiskDrive), Properties_DiskDrive.SerialNumber)
            Dim mc As New Global.System.Management.ManagementClass(mcName)
            For Each mo As Global.System.Management.ManagementObject In mc.GetInstances
                ' CStr of a Nothing value returns Nothing, not "unknown".
                Return CStr(mo.Properties(propertyname).Value)
            Next
            Return "unknown"
        End Function
    End Class

    Public Class Motherboard
        ''' <summary>
        ''' Returns list of motherboar dinformation.
        ''' </summary>
        ''' <param name="lineBreak">Html line break (&lt;br/&gt;) or '\n'.</param>
        ''' <returns>String of multiple line hardware info.</returns>
        Public Shared Function List(ByVal lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_MotherboardDevice)
        End Function
    End Class

    Public Class NetworkAdapters
        ''' <summary>
        ''' Returns list of network adapter information.
        ''' </summary>
        ''' <param name="lineBreak">Html line break (&lt;br/&gt;) or '\n'.</param>
        ''' <returns>String of multiple line hardware info.</returns>
        Public Shared Function List(ByVal lineBreak As String)
            Return HardwareInfo.List(lineBreak, ManagmentClassName.Win32_NetworkAdapterConfiguration)
        End Function
    End Class

    ''' <summary>
    ''' Member names are sent verbatim as WMI class names. Win32_PhysicalMedia has no case in List's
    ''' Select, so it has no property list there.
    ''' </summary>
    Public Enum ManagmentClassName
        Win32_DiskDrive
        Win32_NetworkAdapterConfiguration
        Win32_MotherboardDevice
        Win32_Processor
        Win32_PhysicalMedia
    End Enum

    ''' <summary>
    ''' Each member name is a WMI property name. List reads them in declaration order, so this order
    ''' sets the output order, and a name the class does not have is dropped by List's Catch.
    ''' </summary>
    Private Enum Properties_Motherboard
        Availability
        Caption
        ConfigManagerErrorCode
        ConfigManagerUserConfig
        CreationClassName
        Description
        DeviceID
        ErrorCleared
        ErrorDescription
        InstallDate
        LastErrorCode
        Name
        PNPDeviceID
        PowerManagementCapabilities
        PowerManagementSupported
        PrimaryBusType
        RevisionNumber
        SecondaryBusType
        Status
        StatusInfo
        SystemCreationClassName
        SystemName
    End Enum

    ''' <summary>
    ''' GetFirtCpuId also reads ProcessorId from here by name, so renaming that member changes which
    ''' property it queries.
    ''' </summary>
    Private Enum Properties_Processor
        AddressWidth
        Architecture
        Availability
        Caption
        ConfigManagerErrorCode
        ConfigManagerUserConfig
        CpuStatus
        CreationClassName
        CurrentClockSpeed
        CurrentVoltage
        DataWidth
        Description
        DeviceID
        ErrorCleared
        ErrorDescription
        ExtClock
        Family
        InstallDate
        L2CacheSize
        L2CacheSpeed
        L3CacheSize
        L3CacheSpeed
        LastErrorCode
        Level
        LoadPercentage
        Manufacturer
        MaxClockSpeed
        Name
        NumberOfCores
        NumberOfLogicalProcessors
        OtherFamilyDescription
        PNPDeviceID
        PowerManagementCapabilities
        PowerManagementSupported
        ProcessorId
        ProcessorType
        Revision
        Role
        SocketDesignation
        Status
        StatusInfo
        Stepping
        SystemCreationClassName
        SystemName
        UniqueId
        UpgradeMethod
        Version
        VoltageCaps
    End Enum

    ''' <summary>
    ''' Besides the listing, Signature and SerialNumber are looked up by name for the single-value
    ''' reads, the latter against Win32_PhysicalMedia.
    ''' </summary>
    Private Enum Properties_DiskDrive
        Availability
        BytesPerSector
        Capabilities
        CapabilityDescriptions
        Caption
        CompressionMethod
        ConfigManagerErrorCode
        ConfigManagerUserConfig
        CreationClassName
        DefaultBlockSize
        Description
        DeviceID
        ErrorCleared
        ErrorDescription
        ErrorMethodology
        FirmwareRevision
        Index
        InstallDate
        InterfaceType
        LastErrorCode
        Manufacturer
        MaxBlockSize
        MaxMediaSize
        MediaLoaded
        MediaType
        MinBlockSize
        Model
        Name
        NeedsCleaning
        NumberOfMediaSupported
        Partitions
        PNPDeviceID
        PowerManagementCapabilities
        PowerManagementSupported
        SCSIBus
        SCSILogicalUnit
        SCSIPort
        SCSITargetId
        SectorsPerTrack
        SerialNumber
        Signature
        Size
        Status
        StatusInfo
        SystemCreationClassName
        SystemName
        TotalCylinders
        TotalHeads
        TotalSectors
        TotalTracks
        TracksPerCylinder
    End Enum

    ''' <summary>
    ''' Read through List like the other property enums. A value that cannot become a single string
    ''' leaves that property out of the listing.
    ''' </summary>
    Private Enum Properties_NetworkAdapter
        ArpAlwaysSourceRoute
        ArpUseEtherSNAP
        Caption
        DatabasePath
        DeadGWDetectEnabled
        DefaultIPGateway
        DefaultTOS
        DefaultTTL
        Description
        DHCPEnabled
        DHCPLeaseExpires
        DHCPLeaseObtained
        DHCPServer
        DNSDomain
        DNSDomainSuffixSearchOrder
        DNSEnabledForWINSResolution
        DNSHostName
        DNSServerSearchOrder
        DomainDNSRegistrationEnabled
        ForwardBufferMemory
        FullDNSRegistrationEnabled
        GatewayCostMetric
        IGMPLevel
        Index
        InterfaceIndex
        IPAddress
        IPConnectionMetric
        IPEnabled
        IPFilterSecurityEnabled
        IPPortSecurityEnabled
        IPSecPermitIPProtocols
        IPSecPermitTCPPorts
        IPSecPermitUDPPorts
        IPSubnet
        IPUseZeroBroadcast
        IPXAddress
        IPXEnabled
        IPXFrameType
        IPXMediaType
        IPXNetworkNumber
        IPXVirtualNetNumber
        KeepAliveInterval
        KeepAliveTime
        MACAddress
        MTU
        NumForwardPackets
        PMTUBHDetectEnabled
        PMTUDiscoveryEnabled
        ServiceName
        SettingID
        TcpipNetbiosOptions
        TcpMaxConnectRetransmissions
        TcpMaxDataRetransmissions
        TcpNumConnections
        TcpUseRFC1122UrgentPointer
        TcpWindowSize
        WINSEnableLMHostsLookup
        WINSHostLookupFile
        WINSPrimaryServer
        WINSScopeID
        WINSSecondaryServer
    End Enum

End Class
