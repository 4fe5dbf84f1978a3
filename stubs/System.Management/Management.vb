' Stand-in for the framework's System.Management (WMI), which Mono does not implement: the WMI
' classes and properties that Velbevex's Computer_info reads, each read from this machine (/proc,
' /sys, System.Net.NetworkInformation, the environment). A value the machine does not have is
' Nothing, as WMI gives it.
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Namespace System.Management

Public Class ManagementClass
    Private ReadOnly _path As String

    Public Sub New(ByVal path As String)
        _path = path
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Return Machine.Instances(_path)
    End Function
End Class

Public Class ManagementObjectSearcher
    Private ReadOnly _queryString As String

    Public Sub New(ByVal queryString As String)
        _queryString = queryString
    End Sub

    ''' <summary>
    ''' Takes the class of a "SELECT * FROM class" query.
    ''' </summary>
    Public Function [Get]() As ManagementObjectCollection
        ' Only the last word of the query is taken as the class name, so a WHERE clause is not
        ' applied, unlike WMI. For example, "SELECT * FROM Win32_DiskDrive WHERE Index=0" looks up
        ' the class "Index=0" and throws.
        Return Machine.Instances(_queryString.Trim().Split(" "c).Last())
    End Function
End Class

''' <summary>
''' This collection has no Count and does not implement IDisposable, unlike the framework class.
''' Callers can only enumerate it.
''' </summary>
Public Class ManagementObjectCollection
    Implements IEnumerable

    Private ReadOnly _items As List(Of ManagementObject)

    Friend Sub New(ByVal items As List(Of ManagementObject))
        _items = items
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator()
    End Function
End Class

Public Class ManagementBaseObject
    Private ReadOnly _properties As PropertyDataCollection

    Friend Sub New(ByVal values As Dictionary(Of String, Object))
        _properties = New PropertyDataCollection(values)
    End Sub

    Public ReadOnly Property Properties As PropertyDataCollection
        Get
            Return _properties
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
        Get
            Return _properties(propertyName).Value
        End Get
    End Property
End Class

Public Class ManagementObject
    Inherits ManagementBaseObject

    Friend Sub New(ByVal values As Dictionary(Of String, Object))
        MyBase.New(values)
    End Sub
End Class

Public Class PropertyDataCollection
    Private ReadOnly _values As Dictionary(Of String, Object)

    Friend Sub New(ByVal values As Dictionary(Of String, Object))
        _values = New Dictionary(Of String, Object)(values, StringComparer.OrdinalIgnoreCase)
    End Sub

    Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyData
        Get
            ' Each object carries only the properties that Machine.Instances sets for its class,
            ' so reading any other property of that WMI class throws here. WMI would return that
            ' property's value or Nothing.
            If Not _values.ContainsKey(propertyName) Then Throw New ManagementException("Not found")
            Return New PropertyData(_values(propertyName))
        End Get
    End Property
End Class

Public Class PropertyData
    Private ReadOnly _value As Object

    Friend Sub New(ByVal value As Object)
        _value = value
    End Sub

    Public ReadOnly Property Value As Object
        Get
            Return _value
        End Get
    End Property
End Class

Public Class ManagementException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Friend Module Machine
    ''' <summary>
    ''' CPUID leaf 1 EDX bits, by their /proc/cpuinfo flag names.
    ''' </summary>
    Private ReadOnly EdxFlags As String() = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep", "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe"}

    Function Instances(ByVal className As String) As ManagementObjectCollection
        Dim items As New List(Of ManagementObject)
        Select Case className.ToLowerInvariant()
            Case "win32_processor"
                items.Add(Item("ProcessorId", ProcessorId()))
            Case "win32_diskdrive"
                For Each disk In Disks()
                    items.Add(Item("Model", ReadTrimmed(Path.Combine(disk, "device", "model"))))
                Next
            Case "win32_physicalmedia"
                For Each disk In Disks()
                    items.Add(Item("SerialNumber", If(ReadTrimmed(Path.Combine(disk, "serial")), ReadTrimmed(Path.Combine(disk, "device", "serial")))))
                Next
            Case "win32_networkadapterconfiguration"
                For Each adapter In NetworkInterface.GetAllNetworkInterfaces().Where(Function(n) n.NetworkInterfaceType <> NetworkInterfaceType.Loopback)
                    Dim addresses = adapter.GetIPProperties().UnicastAddresses.Select(Function(a) a.Address).OrderBy(Function(a) a.AddressFamily <> AddressFamily.InterNetwork).Select(Function(a) a.ToString()).ToArray()
                    Dim enabled = adapter.OperationalStatus = OperationalStatus.Up AndAlso addresses.Length > 0
                    Dim mac = String.Join(":", adapter.GetPhysicalAddress().GetAddressBytes().Select(Function(b) b.ToString("X2")))
                    Dim values = New Dictionary(Of String, Object) From {{"IPEnabled", enabled}, {"MacAddress", If(mac = "", Nothing, mac)}, {"IpAddress", If(enabled, addresses, Nothing)}}
                    items.Add(New ManagementObject(values))
                Next
            Case "win32_computersystem"
                Dim values = New Dictionary(Of String, Object) From {
                    {"UserName", Environment.MachineName & "\" & Environment.UserName},
                    {"SystemType", SystemType()},
                    {"TotalPhysicalMemory", MemTotalBytes()}}
                items.Add(New ManagementObject(values))
            Case Else
                ' Only the five classes listed above are known. Any other WMI class throws here,
                ' whereas WMI would return its instances.
                Throw New ManagementException("Invalid class")
        End Select
        Return New ManagementObjectCollection(items)
    End Function

    Private Function Item(ByVal name As String, ByVal value As Object) As ManagementObject
        Return New ManagementObject(New Dictionary(Of String, Object) From {{name, value}})
    End Function

    Private Function ReadTrimmed(ByVal file As String) As String
        If Not IO.File.Exists(file) Then Return Nothing
        Dim text = IO.File.ReadAllText(file).Trim()
        Return If(text = "", Nothing, text)
    End Function

    ''' <summary>
    ''' Block devices backed by hardware; loop, RAM and zram devices have no device link.
    ''' </summary>
    Private Function Disks() As IEnumerable(Of String)
        Return Directory.GetDirectories("/sys/block").Where(Function(d) Directory.Exists(Path.Combine(d, "device"))).OrderBy(Function(d) d)
    End Function

    ''' <summary>
    ''' WMI's ProcessorId is CPUID leaf 1 as EDX then EAX in hex. EDX is rebuilt from the first
    ''' processor's flags, EAX from its family, model and stepping.
    ''' </summary>
    Private Function ProcessorId() As String
        Dim fields As New Dictionary(Of String, String)
        For Each line In IO.File.ReadAllLines("/proc/cpuinfo")
            If line.Trim() = "" Then Exit For
            Dim parts = line.Split(New Char() {":"c}, 2)
            If parts.Length = 2 Then fields(parts(0).Trim()) = parts(1).Trim()
        Next
        If Not fields.ContainsKey("cpu family") OrElse Not fields.ContainsKey("flags") Then Return Nothing
        Dim family = CInt(fields("cpu family")), model = CInt(fields("model")), stepping = CInt(fields("stepping"))
        Dim flags = fields("flags").Split(" "c)
        Dim edx As UInteger = 0
        For bit = 0 To EdxFlags.Length - 1
            If EdxFlags(bit) <> "" AndAlso flags.Contains(EdxFlags(bit)) Then edx = edx Or (1UI << bit)
        Next
        Dim baseFamily = System.Math.Min(family, 15), extendedFamily = family - baseFamily
        Dim eax = CUInt(stepping Or ((model And 15) << 4) Or (baseFamily << 8) Or ((model >> 4) << 16) Or (extendedFamily << 20))
        Return edx.ToString("X8") & eax.ToString("X8")
    End Function

    Private Function SystemType() As String
        Select Case Runtime.InteropServices.RuntimeInformation.OSArchitecture
            Case Runtime.InteropServices.Architecture.X64
                Return "x64-based PC"
            Case Runtime.InteropServices.Architecture.X86
                Return "X86-based PC"
            Case Runtime.InteropServices.Architecture.Arm64
                Return "ARM64-based PC"
            Case Else
                Return Nothing
        End Select
    End Function

    Private Function MemTotalBytes() As ULong
        Dim line = IO.File.ReadAllLines("/proc/meminfo").First(Function(l) l.StartsWith("MemTotal:"))
        Return CULng(line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(1)) * 1024UL
    End Function
End Module

End Namespace
