Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the service stand-in on a free 127.0.0.1 port for the tests and stops it after them.
''' The database and user come from 001_LorsaTroServer/lorsatro_demo.sql.
''' </summary>
Public Class ServiceFixture
    Implements IDisposable

    Private ReadOnly service As Process
    Public ReadOnly ConnectionString As String

    Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/LorsaTroService/bin/Debug/LorsaTroService.exe")
        service = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" {port}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        service.StandardOutput.ReadLine() ' "Listening on ..." once it takes requests
        ConnectionString = $"Proxy=http://127.0.0.1:{port}/;Server=127.0.0.1;DatabaseName=lorsatro_demo;Username=lorsatro;Password=lorsatro"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        service.Kill()
        service.WaitForExit()
    End Sub

End Class
