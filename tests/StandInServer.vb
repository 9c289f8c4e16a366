Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' One UI thread, one proxy setting and one application data folder are shared by all tests.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the update server stand-in once, in this process, and points the proxy setting at it.
''' </summary>
Public Module StandInServer

    Private _Proxy As String

    Public Const UpdatesURL As String = "http://downloads.menu-tool.example/lcd_menu/updates.xml"

    Public Sub Use()
        If _Proxy Is Nothing Then
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Dim server As New Thread(Sub() UpdateServer.UpdateServer.Main({port.ToString()}))
            server.IsBackground = True
            server.Start()
            _Proxy = "http://127.0.0.1:" & port
            Thread.Sleep(300)
        End If
        Environment.SetEnvironmentVariable("http_proxy", _Proxy)
    End Sub

    ''' <summary>
    ''' Points the proxy setting at a closed port, as if no network were there.
    ''' </summary>
    Public Sub Unplug()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port)
    End Sub

End Module
