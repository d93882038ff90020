' Starting and waiting for the test servers (SQL Server stand-in, xsp4): shared by the test projects.
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Shared process helpers. RunToEnd runs a command to completion, while StartUntil leaves a server
''' running once it reports ready.
''' </summary>
Friend Module TestProcesses

    ''' <summary>
    ''' Port 0 lets the OS pick a free port. The listener is stopped at once, so the port is free
    ''' but not held.
    ''' </summary>
    Friend Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Friend Function NewBash(ByVal dir As String, ByVal command As String) As Process
        ' The command goes to bash -c inside double quotes, with its own double quotes escaped.
        Dim psi As New ProcessStartInfo("bash", "-c """ & command.Replace("""", "\""") & """") With {
            .WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Return Process.Start(psi)
    End Function

    Friend Sub RunToEnd(ByVal dir As String, ByVal command As String)
        Using p As Process = NewBash(dir, command)
            ' stderr is read asynchronously while stdout is read to the end, so neither pipe can
            ' fill and stall the child.
            Dim errText = p.StandardError.ReadToEndAsync()
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(command & " failed: " & errText.Result)
        End Using
    End Sub

    Friend Function StartUntil(ByVal dir As String, ByVal command As String, ByVal readyText As String) As Process
        Dim p As Process = NewBash(dir, command)
        Dim ready As New System.Threading.ManualResetEventSlim()
        ' The ready text counts on stdout or stderr. The process is returned still running, and
        ' after three minutes without it the process is killed and an exception is thrown.
        AddHandler p.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing AndAlso e.Data.Contains(readyText) Then ready.Set()
        AddHandler p.ErrorDataReceived, Sub(s, e) If e.Data IsNot Nothing AndAlso e.Data.Contains(readyText) Then ready.Set()
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        If Not ready.Wait(TimeSpan.FromMinutes(3)) Then
            p.Kill()
            Throw New Exception(command & " did not start")
        End If
        Return p
    End Function
End Module
