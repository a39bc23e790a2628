' Part of the WMI stand-in: reads this machine's hardware facts from /proc and /sys, on x86
' and Arm alike. Each value comes from the machine; one that can't be read is left out.

Friend Module Linux

    ''' <summary>
    ''' The feature names that Linux prints in /proc/cpuinfo for the bits 0 to 31 of CPUID leaf
    ''' 1's EDX, the first half of WMI's ProcessorId. Empty names are reserved bits.
    ''' </summary>
    Private ReadOnly EdxFlags As String() = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep",
        "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss",
        "ht", "tm", "ia64", "pbe"}

    ''' <summary>
    ''' The trimmed text of a file, or Nothing where it can't be read.
    ''' </summary>
    Private Function ReadText(path As String) As String
        Try
            Return File.ReadAllText(path).Trim()
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A whole number from text such as "2596.144", or Nothing for no text.
    ''' </summary>
    Private Function Number(text As String) As Object
        If text Is Nothing Then Return Nothing
        Return CUInt(Math.Round(Double.Parse(text, CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' One instance a physical package, from the blocks of /proc/cpuinfo (one a logical processor).
    ''' </summary>
    Function Processors() As List(Of ManagementObject)
        Dim blocks As New List(Of Dictionary(Of String, String))
        Dim block As Dictionary(Of String, String) = Nothing
        For Each line As String In File.ReadAllLines("/proc/cpuinfo")
            Dim colon As Integer = line.IndexOf(":"c)
            If colon < 0 Then
                block = Nothing
                Continue For
            End If
            If block Is Nothing Then
                block = New Dictionary(Of String, String)
                blocks.Add(block)
            End If
            block(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
        Next

        Dim result As New List(Of ManagementObject)
        Dim packages = blocks.Where(Function(b) b.ContainsKey("processor")).GroupBy(Function(b) Value(b, "physical id", "0"))
        For Each package In packages
            Dim first As Dictionary(Of String, String) = package.First()
            Dim cpu As String = "/sys/devices/system/cpu/cpu" & first("processor")
            Dim mo As New ManagementObject
            mo.Add("DeviceID", "CPU" & package.Key)
            mo.Add("Name", Value(first, "model name"))
            mo.Add("Manufacturer", If(Value(first, "vendor_id"), Value(first, "CPU implementer")))
            mo.Add("ProcessorId", ProcessorId(first, cpu))
            mo.Add("NumberOfCores", Number(Value(first, "cpu cores")))
            mo.Add("NumberOfLogicalProcessors", CUInt(package.Count()))
            mo.Add("CurrentClockSpeed", If(Number(Value(first, "cpu MHz")), KiloToMega(ReadText(cpu & "/cpufreq/scaling_cur_freq"))))
            mo.Add("MaxClockSpeed", KiloToMega(ReadText(cpu & "/cpufreq/cpuinfo_max_freq")))
            mo.Add("L2CacheSize", CacheSize(cpu, "2"))
            mo.Add("L3CacheSize", CacheSize(cpu, "3"))
            mo.Add("SystemName", Environment.MachineName)
            result.Add(mo)
        Next
        Return result
    End Function

    Private Function Value(block As Dictionary(Of String, String), key As String, Optional missing As String = Nothing) As String
        Return If(block.ContainsKey(key), block(key), missing)
    End Function

    Private Function KiloToMega(kHz As String) As Object
        If kHz Is Nothing Then Return Nothing
        Return CUInt(Long.Parse(kHz) \ 1000)
    End Function

    ''' <summary>
    ''' The size in KB of the data or unified cache of that level, as WMI gives it.
    ''' </summary>
    Private Function CacheSize(cpu As String, level As String) As Object
        If Not Directory.Exists(cpu & "/cache") Then Return Nothing
        For Each index As String In Directory.GetDirectories(cpu & "/cache", "index*")
            If ReadText(index & "/level") = level AndAlso ReadText(index & "/type") <> "Instruction" Then
                Dim size As String = ReadText(index & "/size")
                If size.EndsWith("M") Then Return CUInt(size.TrimEnd("M"c)) * 1024UI
                Return CUInt(size.TrimEnd("K"c))
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' On Arm, the Main ID Register; on x86, CPUID leaf 1's EDX and EAX in hex, EDX rebuilt from
    ''' the feature names and EAX from family, model and stepping.
    ''' </summary>
    Private Function ProcessorId(info As Dictionary(Of String, String), cpu As String) As String
        Dim midr As String = ReadText(cpu & "/regs/identification/midr_el1")
        If midr IsNot Nothing Then Return Convert.ToUInt64(midr, 16).ToString("X16")
        If Not {"cpu family", "model", "stepping", "flags"}.All(Function(k) info.ContainsKey(k)) Then Return Nothing

        Dim family As Integer = CInt(info("cpu family")), model As Integer = CInt(info("model"))
        ' A family above 15 puts the rest into the extended family; a model above 15 puts its high
        ' nibble into the extended model.
        Dim baseFamily As Integer = Math.Min(family, 15)
        Dim eax As Integer = CInt(info("stepping")) Or (model And 15) << 4 Or baseFamily << 8 Or (model >> 4) << 16 Or (family - baseFamily) << 20
        Dim flags As New HashSet(Of String)(info("flags").Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
        Dim edx As UInteger = 0
        For bit As Integer = 0 To 31
            If flags.Contains(EdxFlags(bit)) Then edx = edx Or (1UI << bit)
        Next
        Return edx.ToString("X8") & eax.ToString("X8")
    End Function

    ''' <summary>
    ''' Disks are the block devices that sit on a device; loop, zram and device-mapper devices
    ''' have none, and SCSI type 5 is an optical drive, which WMI doesn't list here.
    ''' </summary>
    Function DiskDrives() As List(Of ManagementObject)
        Dim result As New List(Of ManagementObject)
        For Each disk As String In Directory.GetDirectories("/sys/block").OrderBy(Function(d) d)
            If Not Directory.Exists(disk & "/device") OrElse ReadText(disk & "/device/type") = "5" Then Continue For
            Dim partitions As String() = Directory.GetDirectories(disk).Where(Function(p) File.Exists(p & "/partition")).OrderBy(Function(p) p).ToArray()
            Dim mo As New ManagementObject
            mo.Add("Index", CUInt(result.Count))
            mo.Add("DeviceID", "\\.\PHYSICALDRIVE" & result.Count)
            mo.Add("Model", ReadText(disk & "/device/model"))
            mo.Add("SerialNumber", If(ReadText(disk & "/device/serial"), ReadText(disk & "/serial")))
            mo.Add("FirmwareRevision", ReadText(disk & "/device/rev"))
            mo.Add("BytesPerSector", Number(ReadText(disk & "/queue/hw_sector_size")))
            ' /sys counts the size in 512-byte sectors whatever the disk's own sector size.
            mo.Add("Size", CULng(ReadText(disk & "/size")) * 512UL)
            mo.Add("Partitions", CUInt(partitions.Length))
            Dim sector As Byte() = ReadSector0("/dev/" & Path.GetFileName(disk))
            If sector IsNot Nothing Then
                mo.Properties("Signature") = New PropertyData("Signature", Signature(sector))
            ElseIf partitions.Length = 0 Then
                ' The kernel found no partition table, so there is no MBR to carry a signature.
                mo.Properties("Signature") = New PropertyData("Signature", Nothing)
            End If
            result.Add(mo)
        Next
        Return result
    End Function

    Private Function ReadSector0(device As String) As Byte()
        Try
            Dim sector(511) As Byte
            Using stream As FileStream = File.OpenRead(device)
                If stream.Read(sector, 0, 512) < 512 Then Return Nothing
            End Using
            Return sector
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The MBR's disk signature: 4 bytes at offset 440. Nothing, as in WMI, for a sector without
    ''' the MBR mark 55 AA and for a GPT disk, whose first entry has the protective type EE.
    ''' </summary>
    Private Function Signature(sector As Byte()) As Object
        If sector(510) <> &H55 OrElse sector(511) <> &HAA OrElse sector(450) = &HEE Then Return Nothing
        Return BitConverter.ToUInt32(sector, 440)
    End Function

    ''' <summary>
    ''' The firmware's DMI tables name the board; where they can't be read, no board is listed.
    ''' </summary>
    Function Motherboards() As List(Of ManagementObject)
        Const dmi As String = "/sys/class/dmi/id/"
        Dim result As New List(Of ManagementObject)
        If Not Directory.Exists(dmi) Then Return result
        Dim mo As New ManagementObject
        mo.Add("Name", ReadText(dmi & "board_name"))
        mo.Add("RevisionNumber", ReadText(dmi & "board_version"))
        mo.Add("SystemName", Environment.MachineName)
        result.Add(mo)
        Return result
    End Function

    ''' <summary>
    ''' Every network interface but the loopback (type 772), in the order of their index.
    ''' </summary>
    Function NetworkAdapters() As List(Of ManagementObject)
        Dim addresses As New Dictionary(Of String, String())
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            addresses(nic.Name) = nic.GetIPProperties().UnicastAddresses.Select(Function(a) a.Address.ToString()).ToArray()
        Next
        Dim result As New List(Of ManagementObject)
        For Each adapter As String In Directory.GetDirectories("/sys/class/net").OrderBy(Function(d) CInt(ReadText(d & "/ifindex")))
            If ReadText(adapter & "/type") = "772" Then Continue For
            Dim name As String = Path.GetFileName(adapter)
            Dim mo As New ManagementObject
            mo.Add("Index", CUInt(result.Count))
            mo.Add("InterfaceIndex", Number(ReadText(adapter & "/ifindex")))
            mo.Add("Description", name)
            mo.Add("MACAddress", ReadText(adapter & "/address")?.ToUpperInvariant())
            mo.Add("MTU", Number(ReadText(adapter & "/mtu")))
            If addresses.ContainsKey(name) Then
                mo.Add("IPAddress", addresses(name))
                mo.Add("IPEnabled", addresses(name).Length > 0)
            End If
            result.Add(mo)
        Next
        Return result
    End Function

End Module
