' Stand-in for SQL Server, so that Bascule10xUpdate can be run and tested where no SQL Server can
' be had. It serves one database held in memory (Database.vb) over TDS (TdsServer.vb) on
' 127.0.0.1, port 1433, after running the script named on its command line, for example
' Bascule108.sql beside this file: statements separated by GO lines.
Module Program
    Sub Main(ByVal Args() As String)
        Dim Db As New Database
        If Args.Length > 0 Then Db.RunScript(Args(0))
        Dim Server As New TdsServer(Db, 1433)
        Server.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:1433")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
