Imports Velbevex.Computer

Public Class ComputerInfoTests
    <Fact>
    Public Sub EachFunctionReadsThisMachine()
        Dim memTotal = File.ReadAllLines("/proc/meminfo").First(Function(l) l.StartsWith("MemTotal:"))
        Assert.Equal((CULng(memTotal.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(1)) * 1024UL).ToString(), Computer_info.GetTotalPhysicalMemory())

        Dim upAdapters = Directory.GetDirectories("/sys/class/net").Where(Function(d) File.ReadAllText(Path.Combine(d, "operstate")).Trim() = "up")
        Assert.Contains(Computer_info.GetMac(), upAdapters.Select(Function(d) File.ReadAllText(Path.Combine(d, "address")).Trim().ToUpperInvariant()))
        Assert.Contains(Computer_info.GetIPAddress(), Net.Dns.GetHostAddresses(Net.Dns.GetHostName()).Select(Function(a) a.ToString()).Concat(
            Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().SelectMany(Function(n) n.GetIPProperties().UnicastAddresses.Select(Function(a) a.Address.ToString()))))

        Assert.Equal(Environment.MachineName & "\" & Environment.UserName, Computer_info.GetUserName())
        Assert.Equal("x64-based PC", Computer_info.GetSystemType())
        Assert.Matches("^[0-9A-F]{16}$", Computer_info.GetCpuId())
        Assert.NotEqual("178BFBFF00200F31", Computer_info.GetCpuId())
        Assert.Equal(Environment.GetEnvironmentVariable("ComputerName"), Computer_info.GetComputerName())
    End Sub
End Class
