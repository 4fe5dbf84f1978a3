Imports Velbevex.Computer

Public Class ComputerInfoTests
    ''' <summary>
    ''' Returns the trimmed contents of a file, or "" when the file does not exist, so an absent
    ''' sysfs or procfs entry compares as empty instead of throwing.
    ''' </summary>
    Private Shared Function ReadTrimmed(file As String) As String
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file).Trim(), "")
    End Function

    <Fact>
    Public Sub EachFunctionReadsThisMachine()
        ' The expected values are read straight from Linux procfs and sysfs, so this test can only
        ' pass on Linux.
        Dim memTotal = File.ReadAllLines("/proc/meminfo").First(Function(l) l.StartsWith("MemTotal:"))
        ' MemTotal is given in kB as the second whitespace-separated field, so "MemTotal: 16384
        ' kB" becomes 16384 * 1024 = 16777216 bytes, which is compared as a string.
        Assert.Equal((CULng(memTotal.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(1)) * 1024UL).ToString(), Computer_info.GetTotalPhysicalMemory())

        ' Only adapters whose operstate reads "up" qualify; ReadTrimmed's "" for a missing file
        ' drops adapters that have no such file.
        Dim upAdapters = Directory.GetDirectories("/sys/class/net").Where(Function(d) ReadTrimmed(Path.Combine(d, "operstate")) = "up")
        ' GetMac may name any up adapter, so the result is checked for membership among their
        ' upper-cased addresses.
        Assert.Contains(Computer_info.GetMac(), upAdapters.Select(Function(d) ReadTrimmed(Path.Combine(d, "address")).ToUpperInvariant()))
        ' The candidate addresses are the IPv4 unicast addresses of up, non-loopback interfaces.
        Dim ipv4 = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().Where(Function(n) n.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up AndAlso n.NetworkInterfaceType <> Net.NetworkInformation.NetworkInterfaceType.Loopback).
            SelectMany(Function(n) n.GetIPProperties().UnicastAddresses).Where(Function(a) a.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork)
        Assert.Contains(Computer_info.GetIPAddress(), ipv4.Select(Function(a) a.Address.ToString()))

        Dim hostName = ReadTrimmed("/proc/sys/kernel/hostname")
        Assert.Equal(hostName & "\" & Environment.UserName, Computer_info.GetUserName())
        ' An architecture missing from this map makes the indexer below throw, which fails the
        ' test.
        Dim systemTypes As New Dictionary(Of String, String) From {{"x86_64", "x64-based PC"}, {"aarch64", "ARM64-based PC"}, {"i686", "X86-based PC"}}
        Using uname = Process.Start(New ProcessStartInfo("uname", "-m") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.Equal(systemTypes(uname.StandardOutput.ReadToEnd().Trim()), Computer_info.GetSystemType())
        End Using

        ' ProcessorId ends in CPUID leaf 1's EAX: stepping, model and family as /proc/cpuinfo gives them.
        Dim cpu = File.ReadLines("/proc/cpuinfo").TakeWhile(Function(l) l.Trim() <> "").Where(Function(l) l.Contains(":")).
            ToDictionary(Function(l) l.Split(":"c)(0).Trim(), Function(l) l.Split(":"c)(1).Trim())
        If cpu.ContainsKey("cpu family") Then
            ' EAX is parsed from the id starting at its ninth hex character.
            Dim eax = Convert.ToUInt32(Computer_info.GetCpuId().Substring(8), 16)
            Assert.Equal(CInt(cpu("stepping")), CInt(eax And 15UI))
            ' Model joins the base nibble (bits 4–7) with the extended model (bits 16–19) as its
            ' high nibble: EAX 000906EA gives E Or (9 << 4) = 158, and its stepping is A = 10.
            Assert.Equal(CInt(cpu("model")), CInt(((eax >> 4) And 15UI) Or (((eax >> 16) And 15UI) << 4)))
            ' Family adds the extended family byte (bits 20–27) to the base nibble (bits 8–11);
            ' for 000906EA that is 6 + 0 = 6.
            Assert.Equal(CInt(cpu("cpu family")), CInt(((eax >> 8) And 15UI) + ((eax >> 20) And 255UI)))
        Else
            ' When there is no "cpu family" line, the id is expected to equal this fixed value.
            Assert.Equal("178BFBFF00200F31", Computer_info.GetCpuId())
        End If

        ' Takes the block devices that have a device folder, sorted by name; the model is read
        ' from the last one and the serial from the first.
        Dim disks = Directory.GetDirectories("/sys/block").Where(Function(d) Directory.Exists(Path.Combine(d, "device"))).OrderBy(Function(d) d).ToArray()
        Assert.NotEmpty(disks)
        ' Nothing from GetHddCode counts as "", which matches ReadTrimmed for a missing model
        ' file.
        Assert.Equal(ReadTrimmed(Path.Combine(disks.Last(), "device", "model")), If(Computer_info.GetHddCode(), ""))
        Assert.Equal(ReadTrimmed(Path.Combine(disks.First(), "serial")), Computer_info.GetHddCode2())

        ' The variable is set to the kernel hostname before the call, and that same value is
        ' expected back.
        Environment.SetEnvironmentVariable("ComputerName", hostName)
        Assert.Equal(hostName, Computer_info.GetComputerName())
    End Sub
End Class
