' SQL Server stand-in. SQL Server cannot run on this machine, so this small console program takes
' its place for SQLServerPlugin: it listens on 127.0.0.1, speaks enough TDS 7.4 for the plugin's
' calls (sp_tables, sp_columns, sp_pkeys, sp_fkeys, sp_columns_rowset, fn_listextendedproperty
' through sp_executesql, and the DROP / CREATE PROCEDURE batches), and answers them from the T-SQL
' schema script named on its command line. It is not a database: it holds no rows, runs no queries,
' accepts any SQL login without checking it and offers neither encryption nor Windows
' authentication. Anything else gets a TDS error that names what is not supported.
'
' Usage: SqlServerStandIn <schema.sql> [port]     (port 1433 when none is given)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module Program

    Public Function Main(ByVal args() As String) As Integer
        Dim port As Integer = 1433
        Dim scriptPath As String = Nothing
        For Each a As String In args
            If Not Integer.TryParse(a, port) Then scriptPath = a
        Next
        If port = 0 Then port = 1433
        If scriptPath Is Nothing OrElse Not File.Exists(scriptPath) Then
            Console.Error.WriteLine("Usage: SqlServerStandIn <schema.sql> [port]")
            Return 2
        End If
        Console.SetOut(New StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
        Dim catalog As New Catalog(Schema.Load(File.ReadAllText(scriptPath)))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port & " with " & scriptPath)
        While True
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client, catalog)
            Dim th As New Thread(AddressOf session.Run) With {.IsBackground = True}
            th.Start()
        End While
        Return 0
    End Function

End Module
