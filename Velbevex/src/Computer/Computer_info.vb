' Collects machine details, each as a string from its own shared function, mostly through WMI and
' once from the environment. Each WMI function walks the instances of one class. Most keep the
' value from the last instance seen, while GetHddCode2, GetMac and GetIPAddress stop at the first
' fitting one. Most functions catch errors and return a fixed hard-coded string, "unknow" or an
' empty string, so callers get a value rather than an exception. GetHddCode has no handler, so WMI
' errors there reach the caller. The functions share no state and can be called in any order.
Imports System.Management

Namespace Computer
Public Class Computer_info
	Shared Function GetCpuId() As String
		Try
			Dim cpuId As String = ""
			Dim mc As ManagementClass = New ManagementClass("Win32_Processor")
			Dim moc As ManagementObjectCollection = mc.GetInstances()
			For Each mo As ManagementObject In moc
				' With several processors each pass overwrites cpuId, so the last instance wins; a
				' null ProcessorId throws and the Catch returns the fixed value.
				cpuId = mo.Properties("ProcessorId").Value.ToString()
			Next
			moc = Nothing
			mc = Nothing
			Return cpuId
		Catch
			Return "178BFBFF00200F31"
		Finally
		End Try
	End Function
	Shared Function GetHddCode() As String
		Dim hddCode As String = ""
		Dim mc As ManagementClass = New ManagementClass("Win32_DiskDrive")
		Dim moc As ManagementObjectCollection = mc.GetInstances()
		For Each mo As ManagementObject In moc
			' Returns the drive Model, not a serial number; with several disks the last one listed
			' wins, and with none the result is an empty string.
			hddCode = DirectCast(mo.Properties("Model").Value, String)
		Next
        Return hddCode   '语句执行成功返回
	End Function

    '获取硬盘序列号的增强方法
    Shared Function GetHddCode2() As String
        Dim serialNumber As String = String.Empty
        Try
            Dim moSearcher As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_PhysicalMedia")
            Dim moCollection As ManagementObjectCollection = moSearcher.Get()
            For Each mo As ManagementBaseObject In moCollection
                ' Only the first physical medium is read; a null SerialNumber makes ToString
                ' throw, so the result is an empty string.
                serialNumber = mo("SerialNumber").ToString().Trim()
                Exit For
            Next

            Return serialNumber
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

	Shared Function GetMac() As String
		Try
			Dim mc As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration")
			Dim moc As ManagementObjectCollection = mc.Get()
			For Each mo As ManagementObject In moc
				' IPEnabled is compared in its string form, so only adapters with IP enabled
				' qualify; if none does, the same fixed value as the error path is returned.
				If mo("IPEnabled").ToString() = "True" Then
					Return mo("MacAddress").ToString()
				End If
			Next
			Return "00:50:56:C0:00:01"
		Catch
			Return "00:50:56:C0:00:01"
		End Try
	End Function

    '获取局域网IP地址
    Shared Function GetIPAddress() As String
        Dim strIp As String = String.Empty
        Try
            Dim mc As ManagementClass = New ManagementClass("Win32_NetworkAdapterConfiguration")
            Dim moc As ManagementObjectCollection = mc.GetInstances()
            For Each mo As ManagementBaseObject In moc
                If CType(mo("IPEnabled"), Boolean) Then
                    ' Only the first address of the first enabled adapter is kept; if no adapter
                    ' is enabled, strIp stays empty and there is no fallback.
                    Dim ar As Array = CType(mo.Properties("IpAddress").Value, Array)
                    strIp = ar.GetValue(0).ToString()
                    Exit For
                End If
            Next

            Return strIp
        Catch ex As Exception
            Return "127.0.0.1"
        End Try
    End Function

    '获取计算机用户名
    Shared Function GetUserName() As String
        Try
            Dim userName_ As String = ""
            Dim mc As New ManagementClass("Win32_ComputerSystem")
            Dim moc As ManagementObjectCollection = mc.GetInstances
            For Each mo As ManagementObject In moc
                ' A null UserName makes ToString throw, so the function returns unknow instead of
                ' an empty name.
                userName_ = mo("UserName").ToString
            Next
            moc = Nothing
            mc = Nothing
            Return userName_
        Catch ex As Exception
            Return "unknow"
        Finally
        End Try
    End Function
    '获取计算机系统类型
    Shared Function GetSystemType() As String
        Try
            Dim SystemType_ As String = ""
            Dim mc As New ManagementClass("Win32_ComputerSystem")
            Dim moc As ManagementObjectCollection = mc.GetInstances
            For Each mo As ManagementObject In moc
                SystemType_ = mo("SystemType").ToString
            Next
            moc = Nothing
            mc = Nothing
            Return SystemType_
        Catch ex As Exception
            Return "unknow"
        Finally
        End Try
    End Function
    '获取计算机物理内存大小
    Shared Function GetTotalPhysicalMemory() As String
        Try
            Dim TotalPhysicalMemory As String = ""
            Dim mc As New ManagementClass("Win32_ComputerSystem")
            Dim moc As ManagementObjectCollection = mc.GetInstances
            For Each mo As ManagementObject In moc
                ' The value is a byte count as text, e.g. 8589934592 for 8 GiB, not a formatted
                ' size.
                TotalPhysicalMemory = mo("TotalPhysicalMemory").ToString
            Next
            moc = Nothing
            mc = Nothing
            Return TotalPhysicalMemory
        Catch ex As Exception
            Return "unknow"
        Finally
        End Try
    End Function
    '获取计算机名称
    Shared Function GetComputerName() As String
        Try
            ' Read from the ComputerName environment variable rather than WMI; if the variable is
            ' unset the result is Nothing, not unknow.
            Return System.Environment.GetEnvironmentVariable("ComputerName")
        Catch ex As Exception
            Return "unknow"
        Finally
        End Try
    End Function

End Class '结束
End Namespace
