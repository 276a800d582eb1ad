' Stand-in for SQL Server: starts the TDS stand-in on 127.0.0.1, port 1433 or the one named on the
' command line, over the databases in the data folder beside the program.
Imports System.IO
Imports System.Threading

Module Program
    Sub Main(ByVal args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 1433)
        Dim server As New TdsServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & server.Start(port))
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
