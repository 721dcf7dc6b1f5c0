''' <summary>
''' Drives the updater form against a prepared Site through two buttons, Server (Button1) and Client
''' (btnClient). Each test checks the messages shown, whether the window closed, the database's
''' schema and rows, and which files end up installed. Every Site lives in a Using block, so its
''' prepared folder and data are disposed after the test. S.Update is given a button selector and
''' the DialogResult answers for the run. Schema snapshots every column, which lets a test prove
''' that a path left the database's structure unchanged.
''' </summary>
Public Class UpdateTests
    ''' <summary>
    ''' Expected as the first message of any run that gets past the connection check, answered by
    ''' the first DialogResult given.
    ''' </summary>
    Private Const Closed As String = "از برنامه باسكول خارج شده اید ؟"
    ''' <summary>
    ''' Shown only when the run reaches the reports step; a Yes replaces the report files and a No
    ''' keeps the old ones.
    ''' </summary>
    Private Const ReplaceReports As String = "فایل های گزارشات جایگزین گردد؟"
    ''' <summary>
    ''' The buttons are selectors rather than buttons, so each Session's newly created form supplies
    ''' its own control.
    ''' </summary>
    Private Shared ReadOnly Server As Func(Of frmMain, Button) = Function(Form) Form.Button1
    Private Shared ReadOnly Client As Func(Of frmMain, Button) = Function(Form) Form.btnClient
    Private Shared ReadOnly Yes As DialogResult = DialogResult.Yes
    Private Shared ReadOnly No As DialogResult = DialogResult.No

    ''' <summary>
    ''' Builds one "Table.Column Type" string per column, for example "Com.Config.Version" followed
    ''' by a space and its type, so any added, dropped or retyped column makes the before and after
    ''' arrays differ.
    ''' </summary>
    Private Shared Function Schema(ByVal S As Site) As String()
        Return S.Db.Tables.SelectMany(Function(T) T.Value.Columns.Select(Function(c) T.Key + "." + c.Name + " " + c.Type)).ToArray
    End Function

    <Fact>
    Public Sub Start_shows_the_version_and_date_of_the_Config_row()
        Using S As New Site
            Dim Shown As String = Nothing
            Dim Program As Session = Session.Run({}, Sub(Form) Shown = Form.Label1.Text)
            ' Label1 is read from the Site's Config row, and an empty Messages list shows that the
            ' connection succeeded.
            Assert.Equal("ویرایش فعلی برنامه 10.8  مورخ 1399/06/15", Shown)
            Assert.Empty(Program.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Server_update_takes_a_108_database_to_1013_and_a_rerun_keeps_its_values()
        Using S As New Site
            ' The two Yes answers go, in order, to the Closed prompt and then to ReplaceReports.
            Dim Program As Session = S.Update(Server, Yes, Yes)
            Assert.Equal({Closed, ReplaceReports}, Program.Messages)
            Assert.True(Program.Closed)
            Assert.Equal({"10.13"}, S.Cells("Com.Config", "Version"))
            Assert.Equal({"1405/01/30"}, S.Cells("Com.Config", "UpdateDate"))
            ' Each new column that the upgrade makes NOT NULL, and what the old rows hold in it.
            For Each Filled In {({"Com.Bascule", "BPrintNum", 1}), ({"Com.Bascule", "CarType", ""}), ({"Com.Bascule", "ChapersRef", 0}),
                                ({"Com.Bascule", "PerMaliat", 0.0}), ({"Com.Bascule", "CarTypeRef", 1}), ({"Com.Ware", "WActive", True}),
                                ({"Com.Cars", "CBlankWeight", 0}), ({"Com.Cars", "CarTypeRef", 1}), ({"Com.Person", "PNumHesab", ""}),
                                ({"Com.Config", "SMSTextOut", "مشتري گرامي مقدار%وزن خالص% کيلو %نام کالا% جهت شما ارسال شد."})}
                ' Assert.All covers every existing row, so each old row must hold the default, and
                ' the next line checks that the column now rejects nulls.
                Assert.All(S.Cells(CStr(Filled(0)), CStr(Filled(1))), Sub(Cell) Assert.Equal(Filled(2), Cell))
                Assert.False(S.Db.Tables(CStr(Filled(0))).Find(CStr(Filled(1))).Nullable, CStr(Filled(1)))
            Next
            ' Old rows get their BTimeKhoroj copied from BTime.
            Assert.Equal(S.Cells("Com.Bascule", "BTime"), S.Cells("Com.Bascule", "BTimeKhoroj"))
            ' The old Ware rows are renumbered 1 and 2, typed as Long.
            Assert.Equal({1L, 2L}, S.Cells("Com.Ware", "WCode"))
            ' Row 0 of Config must hold each of these new settings' defaults, matched by position
            ' against the column names.
            Assert.Equal({CObj(0), 1, False, 0.0, "D:\BasculeAuto.bak"}, {"TypeSMSco", "TedadPrint", "UseBlankWeightCar", "PerMaliat", "AutoBackupPath"}.Select(Function(c) S.Cells("Com.Config", c)(0)))
            Assert.Empty(S.Db.Tables("Com.Chapers").Rows)
            Assert.Equal({CObj(1), "سایر", True}, {"CtId", "CtName", "CtActive"}.Select(Function(c) S.Cells("Com.CarType", c)(0)))
            ' Sorting case-insensitively and comparing the whole list means exactly these sixteen
            ' procedures must exist, with nothing extra.
            Assert.Equal({"spBasculeInfo", "spBasculeList", "spBasculeListView", "spBasculeSave", "spCarsAdd", "spCarsUpdate", "spCarTypeAdd", "spCarTypeRemove", "spCarTypeUpdate",
                          "spChapersAdd", "spChapersRemove", "spChapersUpdate", "spPersonAdd", "spPersonUpdate", "spWareAdd", "spWareUpdate"}.Select(Function(p) "Com." + p),
                         S.Db.Procedures.Keys.OrderBy(Function(p) p, StringComparer.OrdinalIgnoreCase))
            Assert.Contains("Select BId,BYear", S.Db.Procedures("Com.spBasculeList"))
            ' The program and the reports are replaced, and the old reports are kept under
            ' Backup_Report with a _1011 suffix.
            Assert.Equal("new Bascule10x.exe", S.Installed("Bascule10x.exe"))
            Assert.Equal("new Bascule.rpt", S.Installed("reports/Bascule.rpt"))
            Assert.Equal("old", S.Installed("reports/Backup_Report/Bascule_1011.rpt"))
            Assert.Equal("old", S.Installed("reports/Backup_Report/ListBascule_1011.rpt"))

            ' Changing BPrintNum before a rerun proves that the update does not reset existing
            ' values; {3, 3} means the fixture has two Bascule rows.
            S.Db.Execute("Update Com.Bascule SET BPrintNum=3")
            Assert.Equal({Closed, ReplaceReports}, S.Update(Server, Yes, Yes).Messages)
            Assert.Equal({"10.13"}, S.Cells("Com.Config", "Version"))
            Assert.Equal({3, 3}, S.Cells("Com.Bascule", "BPrintNum"))
            ' The backup from the first run must not be overwritten by the already-new report.
            Assert.Equal("old", S.Installed("reports/Backup_Report/Bascule_1011.rpt"))
        End Using
    End Sub

    <Fact>
    Public Sub Server_update_refuses_a_database_before_108_and_leaves_it_unchanged()
        ' The Site constructor's SQL runs against the prepared database, here lowering the version
        ' below the 10.8 minimum.
        Using S As New Site("update Com.Config SET Version='10.7'")
            Dim Before() As String = Schema(S)
            ' Only one answer is needed, because the refusal comes right after the Closed prompt.
            Dim Program As Session = S.Update(Server, Yes)
            Assert.Equal({Closed, "این برنامه برای بروز رسانی ویرایش های قبل از 10.8 طراحی نشده است"}, Program.Messages)
            Assert.Equal(Before, Schema(S))
            Assert.Equal({"10.7"}, S.Cells("Com.Config", "Version"))
            Assert.Equal("old", S.Installed("Bascule10x.exe"))
        End Using
    End Sub

    <Fact>
    Public Sub Client_update_replaces_the_files_and_config_and_leaves_the_database()
        Using S As New Site("update Com.Config SET Version='10.12'")
            Dim Before() As String = Schema(S)
            ' Marking the installed exe ReadOnly shows that the client copy still overwrites it.
            File.SetAttributes(S.InstalledFile("Bascule10x.exe"), FileAttributes.ReadOnly)
            ' No declines ReplaceReports, so the old reports stay and no Backup_Report folder is
            ' created.
            Dim Program As Session = S.Update(Client, Yes, No)
            Assert.Equal({Closed, ReplaceReports}, Program.Messages)
            Assert.True(Program.Closed)
            Assert.Equal(Before, Schema(S))
            Assert.Equal({"10.12"}, S.Cells("Com.Config", "Version"))
            Assert.Equal("new Bascule10x.exe", S.Installed("Bascule10x.exe"))
            Assert.Equal("new SmsIrRestful.Dll", S.Installed("SmsIrRestful.Dll"))
            Dim Config As New Xml.XmlDocument
            Config.Load(S.InstalledFile("Bascule10x.exe.config"))
            ' Both connection strings are rewritten to this machine's Bascule catalog, with COM1
            ' between them.
            Assert.Equal({"Data Source=" + Environment.MachineName + ";Initial Catalog=Bascule", "COM1", "Data Source=" + Environment.MachineName + ";Initial Catalog=Bascule"},
                         Config.SelectNodes("//setting/value").Cast(Of Xml.XmlNode).Select(Function(v) v.InnerText))
            Assert.Equal("old", S.Installed("reports/Bascule.rpt"))
            Assert.False(Directory.Exists(S.InstalledFile("reports/Backup_Report")))
        End Using
    End Sub

    <Fact>
    Public Sub An_install_folder_without_the_program_gives_its_message_and_nothing_is_copied()
        Using S As New Site
            ' Without the installed exe, the folder counts as not installed and the client path
            ' stops before copying anything.
            File.Delete(S.InstalledFile("Bascule10x.exe"))
            Dim Program As Session = S.Update(Client, Yes)
            Assert.Equal({Closed, "ویرایش 10.1 به صورت صحیح نصب نشده است! لطفا با شركت هماهنگ فرمائید"}, Program.Messages)
            Assert.Null(S.Installed("SmsIrRestful.Dll"))
            ' Site.Config is the fixture's original config, so the config was left untouched.
            Assert.Equal(Site.Config, S.Installed("Bascule10x.exe.config"))
        End Using
    End Sub

    <Fact>
    Public Sub A_new_file_missing_gives_its_message_and_the_next_is_still_copied()
        Using S As New Site
            ' Removing the source copy from NewFiles makes that file alone fail; its message names
            ' the file, and copying goes on with the next one.
            File.Delete(Path.Combine(S.Folder, "NewFiles", "Bascule10x.exe"))
            Dim Program As Session = S.Update(Client, Yes, No)
            Assert.Equal({Closed, "آخرین ویرایش برنامه Bascule10x.exeپیدا نشد", ReplaceReports}, Program.Messages)
            Assert.Equal("old", S.Installed("Bascule10x.exe"))
            Assert.Equal("new SmsIrRestful.Dll", S.Installed("SmsIrRestful.Dll"))
        End Using
    End Sub

    <Fact>
    Public Sub A_wrong_or_empty_computer_name_gives_its_message()
        Using S As New Site
            ' Named types the given computer name and the install path into the form, presses the
            ' chosen button with the answers Yes, No, and returns the messages.
            Dim Named = Function(Computer As String, Button As Func(Of frmMain, Button)) Session.Run({Yes, No}, Sub(Form)
                                                                                                                   Form.txtComputer.Text = Computer
                                                                                                                   Form.txtPath.Text = S.Install
                                                                                                                   Button(Form).PerformClick()
                                                                                                               End Sub).Messages
            ' A name that reaches no server fails before the Closed prompt, and the server and
            ' client paths each add their own follow-up message.
            Assert.Equal({StartTests.ConnectionError, "ارتباط با بانك اطلاعاتی بر قرار نشد! مجددا سعی نمائید"}, Named("nosuchserver", Server))
            Assert.Equal({StartTests.ConnectionError, "ارتباط با بانك اطلاعاتی بر قرار نشد!نام كامپپیوتر سرور را كنترل كرده و مجددا سعی نمائید"}, Named("nosuchserver", Client))
            ' An empty name reaches the server on this computer, but gives no config.
            Assert.Equal({Closed, "نام كامپیوتر صحیح نمی باشد", ReplaceReports}, Named("", Client))
            ' The empty-name run wrote no new config.
            Assert.Equal(Site.Config, S.Installed("Bascule10x.exe.config"))
        End Using
    End Sub
End Class
