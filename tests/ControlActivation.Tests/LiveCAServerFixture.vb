Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Starts the activation web service's stand-in (stubs/LiveCAServer, built with the solution) on a copy of its data
''' folder, points the dialog's web service setting at it (Mono reads no test config file) and stops it at the end.
''' Calls lists the calls it logged: method and request target (a full URL when the call came through a proxy).
''' </summary>
Public Class LiveCAServerFixture
    Implements IDisposable

    Friend Const Port As Integer = 5210
    Friend ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "liveca-tests-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Calls As New List(Of String)
    Private ReadOnly _shipped As String
    Private ReadOnly _server As Process

    Public Sub New()
        ' The tests run from tests/ControlActivation.Tests/bin/<Configuration>/net48; the stand-in is built alike.
        Dim bin As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Dim root As DirectoryInfo = bin
        Do Until File.Exists(Path.Combine(root.FullName, "Welvidex.sln"))
            root = root.Parent
        Loop
        Dim server As String = Path.Combine(root.FullName, "stubs", "LiveCAServer", "bin", bin.Parent.Name, "net10.0")
        _shipped = Path.Combine(root.FullName, "stubs", "LiveCAServer", "data")
        Reset()
        Dialog.Settings("ControlActivation_LiveCA_ControlActivation") = String.Format("http://127.0.0.1:{0}/ECOSYSTEM/ControlActivation.asmx", Port)
        _server = New Process()
        _server.StartInfo = New ProcessStartInfo("dotnet", String.Format("""{0}"" --urls http://127.0.0.1:{1} --data ""{2}""",
            Path.Combine(server, "LiveCAServer.dll"), Port, DataFolder)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        AddHandler _server.OutputDataReceived, Sub(sender, e)
                                                   SyncLock Calls
                                                       If e.Data IsNot Nothing Then Calls.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        _server.Start()
        _server.BeginOutputReadLine()
        For attempt As Integer = 1 To 300
            Try
                Using client As New TcpClient("127.0.0.1", Port)
                End Using
                Exit Sub
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("The LiveCA stand-in did not start on port " & Port)
    End Sub

    ''' <summary>Back to the shipped data: no users, no registrations.</summary>
    Friend Sub Reset()
        If Directory.Exists(DataFolder) Then Directory.Delete(DataFolder, True)
        Directory.CreateDirectory(DataFolder)
        For Each shipped As String In Directory.GetFiles(_shipped)
            File.Copy(shipped, Path.Combine(DataFolder, Path.GetFileName(shipped)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Kill()
        _server.WaitForExit()
        Directory.Delete(DataFolder, True)
    End Sub

End Class
