''' <summary>
''' HardwareInfo on the WMI stand-in, checked against what the machine reports itself.
''' </summary>
Public Class HardwareInfoTests

    Private Shared Function CpuInfo(key As String) As String
        Dim line As String = File.ReadAllLines("/proc/cpuinfo").FirstOrDefault(Function(l) l.StartsWith(key & vbTab) OrElse l.StartsWith(key & " "))
        ' Gives the trimmed text after the first colon, or Nothing when no line starts with the
        ' key.
        Return line?.Substring(line.IndexOf(":"c) + 1).Trim()
    End Function

    <Fact>
    Public Sub ListsGiveTheMachinesProcessorDisksAndAdapters()
        Dim processors As String = HardwareInfo.Processors.List(vbLf)
        Assert.Contains("0: DeviceID: CPU0" & vbLf, processors)
        ' Only checked where cpuinfo has a model name line.
        If CpuInfo("model name") IsNot Nothing Then Assert.Contains("0: Name: " & CpuInfo("model name") & vbLf, processors)

        ' Disk 0 is the first /sys/block entry, in name order, that has a device folder.
        Dim disk As String = Directory.GetDirectories("/sys/block").OrderBy(Function(d) d).First(Function(d) Directory.Exists(d & "/device"))
        ' /sys counts 512-byte sectors, so 1000215216 sectors would read as 512110190592 bytes;
        ' this list is joined with "<br/>".
        Assert.Contains("0: Size: " & CULng(File.ReadAllText(disk & "/size")) * 512UL & "<br/>", HardwareInfo.DiskDrive.List("<br/>"))

        Dim adapters As String = HardwareInfo.NetworkAdapters.List(vbLf)
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces().Where(Function(n) n.NetworkInterfaceType <> NetworkInterfaceType.Loopback)
            ' The MAC is written as upper-case hex pairs joined by colons, the form in which the
            ' adapter list is expected to show it.
            Dim mac As String = String.Join(":", nic.GetPhysicalAddress().GetAddressBytes().Select(Function(b) b.ToString("X2")))
            Assert.Contains("Description: " & nic.Name & vbLf, adapters)
            Assert.Contains("MACAddress: " & mac & vbLf, adapters)
        Next

        Dim board As String = "/sys/class/dmi/id/board_name"
        Dim motherboard As String = HardwareInfo.Motherboard.List(vbLf)
        ' Without DMI the motherboard list is expected to be the empty string.
        If File.Exists(board) Then Assert.Contains("0: Name: " & File.ReadAllText(board).Trim(), motherboard) Else Assert.Equal("", motherboard)
    End Sub

    <Fact>
    Public Sub FirstCpuIdIsLeafOnesEdxAndEax()
        Dim id As String = HardwareInfo.Processors.GetFirtCpuId()
        ' The 16 hex digits are EDX, the first 8, followed by EAX.
        Assert.Matches("^[0-9A-F]{16}$", id)
        ' Without a stepping line (as on Arm), the id is only checked for its form.
        If CpuInfo("stepping") Is Nothing Then Return
        Dim eax As Integer = Convert.ToInt32(id.Substring(8), 16), edx As UInteger = Convert.ToUInt32(id.Substring(0, 8), 16)
        Dim flags As String() = CpuInfo("flags").Split(" "c)
        Assert.Equal(CInt(CpuInfo("stepping")), eax And 15)
        ' The family is the base nibble plus the extended byte: family 25 gives 15 in bits 8 to 11
        ' and 10 in bits 20 to 27.
        Assert.Equal(CInt(CpuInfo("cpu family")), ((eax >> 8) And 15) + ((eax >> 20) And 255))
        ' The model is the low nibble plus 16 times the extended nibble: model 85 (0x55) gives 5
        ' and 5.
        Assert.Equal(CInt(CpuInfo("model")), ((eax >> 4) And 15) + ((eax >> 16) And 15) * 16)
        Assert.Equal(flags.Contains("fpu"), (edx And 1UI) = 1UI)
        ' EDX bit 0 is fpu and bit 26 is sse2.
        Assert.Equal(flags.Contains("sse2"), (edx And (1UI << 26)) <> 0UI)
    End Sub

    <Fact>
    Public Sub HddIdIsTheFirstDisksMbrSignature()
        Dim disk As String = Path.GetFileName(Directory.GetDirectories("/sys/block").OrderBy(Function(d) d).First(Function(d) Directory.Exists(d & "/device")))
        Dim expected As UInteger = 0
        Try
            Dim sector(511) As Byte
            Using stream As FileStream = File.OpenRead("/dev/" & disk)
                stream.Read(sector, 0, 512)
            End Using
            ' The signature counts only with the 55 AA mark and no GPT protective entry (type EE).
            ' Otherwise 0 is expected, so Get_HDD_ID must give 0 for a disk with no signature.
            If sector(510) = &H55 AndAlso sector(511) = &HAA AndAlso sector(450) <> &HEE Then expected = BitConverter.ToUInt32(sector, 440)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            ' Where the disk can't be read, only a disk without partitions has a known signature: none.
            Assert.Empty(Directory.GetDirectories("/sys/block/" & disk).Where(Function(p) File.Exists(p & "/partition")))
        End Try
        ' BitConverter reads the 4 bytes at offset 440 in the machine's byte order.
        Assert.Equal(expected, HardwareInfo.DiskDrive.Get_HDD_ID())
    End Sub

End Class
