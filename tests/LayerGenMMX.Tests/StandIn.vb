Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Runs the SQL Server stand-in on a free port with the tests' own schema.sql, and keeps what it
''' prints (the procedures it creates and drops).
''' </summary>
Public Class StandIn
    Implements IDisposable

    ''' <summary>
    ''' Port comes from binding a listener to port 0 so the system picks a free one. The listener is
    ''' then released so the child process can bind the same number.
    ''' </summary>
    Public ReadOnly Port As Integer
    ''' <summary>
    ''' Output is filled by OutputDataReceived on another thread, so both the handler and Printed
    ''' lock on the list.
    ''' </summary>
    Public ReadOnly Output As New List(Of String)
    Private ReadOnly m_Process As Process

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' The paths are quoted so a base directory containing spaces survives. The child receives
        ' the schema file and the port as arguments.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(dir, "SqlServerStandIn.exe") & """ """ & Path.Combine(dir, "schema.sql") & """ " & Port)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        m_Process = Process.Start(info)
        ' The first line the child prints is taken as the sign that it is up. A Nothing line only
        ' marks the end of the stream.
        Dim started As New Threading.ManualResetEventSlim()
        AddHandler m_Process.OutputDataReceived, Sub(s, e)
                                                     If e.Data Is Nothing Then Return
                                                     SyncLock Output
                                                         Output.Add(e.Data)
                                                     End SyncLock
                                                     started.Set()
                                                 End Sub
        m_Process.BeginOutputReadLine()
        ' If there is no output within 20 seconds, the constructor fails and reports whether the
        ' process exited, along with its error output.
        If Not started.Wait(20000) Then Throw New TimeoutException("The SQL Server stand-in did not start: " & m_Process.HasExited & " " & m_Process.StandardError.ReadToEnd())
    End Sub

    Public Function Printed() As String
        SyncLock Output
            Return String.Join(vbLf, Output)
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill is skipped for a process that has already exited.
        If Not m_Process.HasExited Then m_Process.Kill()
    End Sub

End Class
