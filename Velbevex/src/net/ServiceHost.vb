Imports System
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Configuration
Imports System.Configuration
Imports System.ServiceProcess
Namespace net
Public Class ServiceHost
    ''' <summary>
    ''' Reads the running application's services section and returns the address of the first
    ''' endpoint with this name across all services, or "" if there is none. A missing section
    ''' leaves sect Nothing and throws.
    ''' </summary>
    Public Function GetServerEndpointAddress(EndpointName As String) As String
        Dim sect As ServicesSection = TryCast(ConfigurationManager.GetSection("system.serviceModel/services"), ServicesSection)
        For Each scElement As ServiceElement In sect.Services
            For Each seElement As ServiceEndpointElement In scElement.Endpoints
                If seElement.Name = EndpointName Then
                    Return seElement.Address.ToString()
                End If
            Next
        Next
        Return String.Empty
    End Function
    ''' <summary>
    ''' Edits the exe's config file on disk, not just the in-memory view. An address that is not an
    ''' absolute URI throws before anything is saved.
    ''' </summary>
    Public Sub SetServerEndpointAddress(EndpointName As String, address As String)
        Dim config As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim sect As ServicesSection = TryCast(config.GetSection("system.serviceModel/services"), ServicesSection)
        For Each scElement As ServiceElement In sect.Services
            For Each seElement As ServiceEndpointElement In scElement.Endpoints
                If seElement.Name = EndpointName Then
                    seElement.Address = New Uri(address)
                    ' Exit For leaves only the endpoint loop, so same-named endpoints in later
                    ' services are also changed.
                    Exit For
                End If
            Next
        Next
        ' Saves even when no endpoint matched. RefreshSection makes the next GetSection call read
        ' the saved file instead of the cached section.
        config.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("system.serviceModel")
    End Sub
    ''' <summary>
    ''' Same lookup as the server version but over client endpoints. Returns the first match, or ""
    ''' if none matches.
    ''' </summary>
    Public Function GetClientEndpointAddress(endpointName As String) As String
        Dim sect As ClientSection = TryCast(ConfigurationManager.GetSection("system.serviceModel/client"), ClientSection)
        For Each seElement As ChannelEndpointElement In sect.Endpoints
            If seElement.Name = endpointName Then
                Return seElement.Address.ToString()
            End If
        Next
        Return String.Empty
    End Function
    Public Sub SetClientEndpointAddress(endpointName As String, address As String)
        Dim config As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim sect As ClientSection = TryCast(config.GetSection("system.serviceModel/client"), ClientSection)
        For Each seElement As ChannelEndpointElement In sect.Endpoints
            If seElement.Name <> endpointName Then
                Continue For
            End If
            seElement.Address = New Uri(address)
            ' Here the single loop stops at the first matching client endpoint.
            Exit For
        Next
        config.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("system.serviceModel")
    End Sub

    ''' <summary>
    ''' Compares ServiceName, not the display name, with a case-sensitive = across the local
    ''' machine's services.
    ''' </summary>
    Public Shared Function ServiceIsExisted(ByVal svcName As String) As Boolean 'True 存在  & False 不存在服务
        For Each sc As ServiceController In ServiceController.GetServices
            If sc.ServiceName = svcName Then
                Return True
            End If
        Next
        Return False
    End Function
    '// 安装服务
    ''' <summary>
    ''' 安装服务
    ''' </summary>
    ''' <param name="ServiceFileName">ServiceFileName是一个完整路径的文件地址 如D:\node.exe这类的</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function InstallService(ByVal ServiceName As String, ByVal ServiceFileName As String) As Boolean
        Dim path() As String = New String(0) {}
        path(0) = ServiceFileName '即 node.exe 這個賦值 D:\node.exe
        Dim sc As New ServiceController(ServiceName)
        Try
            ' InstallHelper runs the installers in the file at path(0). Any failure is swallowed
            ' and reported as False.
            System.Configuration.Install.ManagedInstallerClass.InstallHelper(path)
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function
    '// 卸载服务
    Public Shared Function RemoveService(ByVal ServiceName As String, ByVal ServiceFileName As String) As Boolean
        Dim path() As String = New String(1) {}
        path(0) = ServiceFileName '即 node.exe 這個賦值 D:\node.exe
        ' The "/u" option makes the same InstallHelper call uninstall instead of install.
        path(1) = "/u"
        Dim sc As New ServiceController(ServiceName)
        Try
            System.Configuration.Install.ManagedInstallerClass.InstallHelper(path) '這個意義安裝和卸載
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

End Class
End Namespace
