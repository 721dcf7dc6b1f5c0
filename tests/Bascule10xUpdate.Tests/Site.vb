Imports System.Data.SqlClient

''' <summary>
''' A weighbridge site for one test: the SQL Server stand-in serving the 10.8 database of
''' stubs/SqlServer/Bascule108.sql, changed by the given statements; an install folder with the old
''' program, its config and reports; and beside it NewFiles\, in the current directory, as the
''' program is started on a site.
''' </summary>
Friend Class Site
    Implements IDisposable

    Public ReadOnly Db As New Database
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
    Public ReadOnly Install As String = Path.Combine(Folder, "Bascule10x")
    Private ReadOnly Server As TdsServer
    Private ReadOnly StartDirectory As String = Environment.CurrentDirectory

    Public Const Config As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><configuration><applicationSettings>" +
        "<Bascule10x.My.MySettings><setting name=""SqlConStr"" serializeAs=""String""><value>Data Source=OLD</value></setting>" +
        "<setting name=""Port"" serializeAs=""String""><value>COM1</value></setting></Bascule10x.My.MySettings>" +
        "<Reports.Settings><setting name=""SqlConStr"" serializeAs=""String""><value>Data Source=OLD</value></setting></Reports.Settings>" +
        "</applicationSettings></configuration>"

    Public Sub New(ParamArray Statements() As String)
        Db.RunScript(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Bascule108.sql"))
        For Each Statement As String In Statements
            Db.Execute(Statement)
        Next
        ' Connections pooled, and errors kept, from an earlier test are no use with a new server.
        SqlConnection.ClearAllPools()
        Server = New TdsServer(Db, 1433)
        Server.Start()
        Directory.CreateDirectory(Path.Combine(Install, "reports"))
        Directory.CreateDirectory(Path.Combine(Folder, "NewFiles"))
        For Each Name As String In {"Bascule10x.exe", "SmsIrRestful.Dll", "Bascule.rpt", "ListBascule.rpt"}
            File.WriteAllText(Path.Combine(Folder, "NewFiles", Name), "new " + Name)
        Next
        File.WriteAllText(InstalledFile("Bascule10x.exe"), "old")
        File.WriteAllText(InstalledFile("reports/Bascule.rpt"), "old")
        File.WriteAllText(InstalledFile("reports/ListBascule.rpt"), "old")
        File.WriteAllText(InstalledFile("Bascule10x.exe.config"), Config)
        Environment.CurrentDirectory = Folder
    End Sub

    Public Function InstalledFile(ByVal Name As String) As String
        Return Path.Combine(Install, Name)
    End Function

    ''' <summary>What a file of the install folder holds, or Nothing where there is none.</summary>
    Public Function Installed(ByVal Name As String) As String
        Return If(File.Exists(InstalledFile(Name)), File.ReadAllText(InstalledFile(Name)), Nothing)
    End Function

    Public Function Cells(ByVal Table As String, ByVal Column As String) As Object()
        Return Db.Tables(Table).Rows.Select(Function(Row) Row(Column)).ToArray
    End Function

    ''' <summary>The program's server or client update with this site's install folder.</summary>
    Public Function Update(ByVal Button As Func(Of frmMain, Button), ParamArray Answers() As DialogResult) As Session
        Return Session.Run(Answers, Sub(Form)
                                        Form.txtPath.Text = Install
                                        Button(Form).PerformClick()
                                    End Sub)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
        Environment.CurrentDirectory = StartDirectory
        Directory.Delete(Folder, True)
    End Sub
End Class
