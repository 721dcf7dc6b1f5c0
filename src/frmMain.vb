' Upgrades an existing installation in place: it reads the current version from Com.Config on the
' SQL Server named in the computer box, applies a fixed chain of schema and stored-procedure
' scripts that carry the database from 10.8 to 10.13, then copies new program files into the
' install folder and rewrites the SqlConStr setting in the program's .config file. Every schema
' statement goes through Run, which opens its own connection and reports only a Boolean, so each
' block decides its next statement from whether the previous one was accepted. The load handler
' fills the server name and install path and calls TestCon, which sets CurVersion. UpDateProgram
' calls TestCon again before its version check, so edits to the server name take effect. The two
' update buttons differ only in whether the database chain runs before the file steps.
Imports System.Data.SqlClient
Imports System.Xml
''' <summary>
''' All shared state is two fields plus the form's text boxes: txtComputer supplies the server for
''' every connection and for the rewritten config, and txtPath supplies the install folder for every
''' file step.
''' </summary>
Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Tail of every connection string. It starts with a semicolon because TestCon and Run prepend
    ''' "data source=" plus the trimmed server name; for example, a box reading SRV gives "data
    ''' source=SRV;initial catalog=Bascule;..." followed by the login settings kept here. All schema
    ''' scripts run under this login.
    ''' </summary>
    Private CONNECTIONSTRING As String = ";initial catalog=Bascule;user id=Com;packet size=4096;workstation id=CALVOLIX;password=YOUR_DB_PASSWORD"
    ''' <summary>
    ''' Version text read from Com.Config by TestCon and compared as a string by the version gate.
    ''' It stays empty until a read returns a row, and it keeps its previous value when a later read
    ''' finds the table empty. The gate rejects the empty value, so no update runs without a
    ''' successful read.
    ''' </summary>
    Private CurVersion As String = ""
    ''' <summary>
    ''' Prefills the server name with this machine's name and the install folder with a fixed
    ''' default, then probes the database so the version label and CurVersion are ready before any
    ''' button is pressed. A failed probe only shows a message; the form stays open so the name can
    ''' be corrected.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtComputer.Text = SystemInformation.ComputerName
        ' Default install folder only. The user can edit txtPath before starting, and every file
        ' step reads the box at that moment.
        Dim pat As String = "C:\Bascule10x"
        txtPath.Text = pat
        TestCon()
    End Sub
    ''' <summary>
    ''' Connects to the server in txtComputer and reads the first row of Com.Config. Returns True
    ''' whenever the query ran, even on an empty table, and False with an error message on any
    ''' exception. Both the load handler and UpDateProgram rely on it to refresh CurVersion.
    ''' </summary>
    Private Function TestCon() As Boolean
        Dim Con As New SqlConnection()
        ' The box is read at each call, so whatever it holds at that moment decides which server
        ' is contacted.
        Con.ConnectionString = "data source=" + txtComputer.Text.Trim + CONNECTIONSTRING
        Dim Cmd As New SqlCommand("Select * FROM Com.Config", Con)
        ' A command that does not finish within 40 seconds raises an exception and lands in the
        ' Catch branch, the same as a connection that cannot be opened.
        Cmd.CommandTimeout = 40
        Try
            Con.Open()
            ' CloseConnection ties the connection to the reader, so Dr.Close below also closes
            ' Con.
            Dim Dr As SqlDataReader = Cmd.ExecuteReader(CommandBehavior.CloseConnection)
            ' Only the first row is used. With no row, the label and CurVersion keep their earlier
            ' values and the function still returns True.
            If Dr.Read Then
                Label1.Text = "ویرایش فعلی برنامه " + Dr("Version") + "  مورخ " + Dr("UpdateDate")
                ' Kept as text and later compared as text, so "10.10" and "10.1" are different
                ' values and no numeric ordering applies.
                CurVersion = CType(Dr("Version"), String)
            End If
            Dr.Close()
            Return True
        Catch ex As Exception
            MsgBox("اشكال در ارتباط با بانك اطلاعاتی", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxRight, "")
            Return False
        End Try

    End Function
    Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Client-only update: skips the database chain and only refreshes program files and the config
    ''' file in the install folder.
    ''' </summary>
    Private Sub btnClient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClient.Click
        UpDateProgram(True)
    End Sub


    ''' <summary>
    ''' Full update: runs the whole database chain first, then the same file steps as the
    ''' client-only button.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        UpDateProgram(False)
    End Sub
    ''' <summary>
    ''' Drives the whole update in a fixed order: connection check, user confirmation, version gate
    ''' and presence of the installed executable. It then runs the database chain when requested,
    ''' followed by files, config and optional reports. Each failed check shows a message and
    ''' returns before anything on disk or in the database is changed.
    ''' </summary>
    Private Sub UpDateProgram(ByVal ClientOnly As Boolean)
        ' Calls TestCon again rather than trusting the load-time result. A corrected server name
        ' is tried, and CurVersion is refreshed from the server actually being updated. The two
        ' branches differ only in the wording of the message.
        If (TestCon() = False) Then
            If ClientOnly = False Then
                MsgBox("ارتباط با بانك اطلاعاتی بر قرار نشد! مجددا سعی نمائید", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxRight, "")
                Exit Sub
            Else
                MsgBox("ارتباط با بانك اطلاعاتی بر قرار نشد!نام كامپپیوتر سرور را كنترل كرده و مجددا سعی نمائید", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxRight, "")
                Exit Sub
            End If
        End If
        ' Asks the user to confirm the main program has been exited, because its files are
        ' overwritten below. A No answer ends the update with nothing changed.
        If MsgBox("از برنامه باسكول خارج شده اید ؟", MsgBoxStyle.YesNo + MsgBoxStyle.MsgBoxRight, "") = MsgBoxResult.No Then Exit Sub
        Dim Stat As Boolean = False
        ' Version gate by exact string match after trimming: 10.8 through 10.13 pass. For example,
        ' "10.7", "10.14" or an empty CurVersion fail. A database already at 10.13 still passes
        ' and gets the whole chain replayed.
        If CurVersion.Trim = "10.8" Or CurVersion.Trim = "10.9" Or CurVersion.Trim = "10.10" Or CurVersion.Trim = "10.11" Or CurVersion.Trim = "10.12" Or CurVersion.Trim = "10.13" Then
            Stat = True
        End If
        If Stat = False Then
            ' Any version outside the list stops here, before the executable check and before any
            ' change.
            MsgBox("این برنامه برای بروز رسانی ویرایش های قبل از 10.8 طراحی نشده است", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxRight, "نرم افزار باسكول")
            Exit Sub
        End If


        ' The installed executable must already be present in the install folder; otherwise the
        ' update stops before any file is copied into it.
        If System.IO.File.Exists(txtPath.Text.Trim + "\Bascule10x.exe") = False Then
            MsgBox("ویرایش 10.1 به صورت صحیح نصب نشده است! لطفا با شركت هماهنگ فرمائید", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxRight, "")
            Exit Sub
        End If
        ' Buttons stay disabled while the steps below run and are re-enabled just before the form
        ' closes.
        Button1.Enabled = False
        btnClient.Enabled = False
        btnQuit.Enabled = False
        ' Steps run in version order, and each relies on the columns and tables created by those
        ' before it or earlier in itself. For example, the 10.12 spBasculeSave writes CarTypeRef,
        ' which the 10.12 step adds first. All steps run regardless of CurVersion. A replay on an
        ' upgraded database relies on ALTER ... Add failing for existing columns, so their
        ' backfills are skipped.
        If ClientOnly = False Then
            ' On a newer database this step also recreates its older procedure texts.
            ' spBasculeSave, spBasculeInfo and spBasculeList are dropped and recreated again by
            ' later steps, so the last step that defines a procedure decides its final text.
            UpDate_108_to_109()

            ' Adds CBlankWeight to cars, ChapersRef, PerMaliat and Maliat to records, the
            ' Com.Chapers table, and the procedures that use them.
            UpDate_109_to_1010()

            ' Adds PNumHesab and PAlarm to persons and widens the TypeSaleRef labels in the list
            ' and info procedures.
            UpDate_1010_to_1011()

            ' Adds the Com.CarType lookup, CarTypeRef on cars and records, SMSTextOut, and the
            ' procedures that use them.
            UpDate_1011_to_1012()

            ' Only redefines spBasculeList and stamps the final version.
            UpDate_1012_to_1013()

        End If
        ' Trimmed once here and shared by every file step below.
        Dim Path As String = txtPath.Text.Trim
        ' The path is embedded between double quotes in the attrib command line, so a path that
        ' itself contains a quote is not passed on. attrib -R with /S clears the read-only flag on
        ' every file under the folder, because File.Copy with overwrite throws on a read-only
        ' target.
        If Path.IndexOf("""") < 0 Then
            Shell("attrib -R """ + Path + "\*.*"" /S", AppWinStyle.Hide)
        End If


        ' Replacement files are taken from NewFiles under the process working directory, not from
        ' the install folder. A missing source only shows a message, and the rest of the update
        ' continues.
        CopyFileExe(Path, "Bascule10x.exe")
        ' Copied independently of the executable, so one missing source does not prevent the other
        ' copy.
        CopyFileExe(Path, "SmsIrRestful.Dll")
        ' Runs after the copies and edits the .config that must already sit beside the installed
        ' executable, since only the executable and the DLL are copied here.
        CreateConfigFile(Path)
        ' Report replacement is asked separately and is optional. Each report is backed up before
        ' being overwritten.
        If MsgBox("فایل های گزارشات جایگزین گردد؟", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' With these arguments, the current reports\Bascule.rpt is saved as
            ' reports\Backup_Report\Bascule_1011.rpt and then replaced by NewFiles\Bascule.rpt.
            CopyFileReport(Path, "Bascule", "rpt", "1011")
            ' Same backup-then-replace for the second report, with the same suffix on its backup
            ' name.
            CopyFileReport(Path, "ListBascule", "rpt", "1011")
        End If
        btnQuit.Enabled = True
        Button1.Enabled = True
        btnClient.Enabled = True
        ' The form closes only after a completed run. Every early exit above leaves it open for
        ' another attempt.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Points the installed program's configuration at the server in txtComputer by rewriting the
    ''' value of the SqlConStr application setting. An empty server name shows a message and leaves
    ''' the file untouched.
    ''' </summary>
    Private Sub CreateConfigFile(ByVal PathStr As String)
        ' Read from the box rather than passed in, so it names the same server that TestCon has
        ' just reached.
        Dim ComputerStr As String = txtComputer.Text.Trim
        If ComputerStr.Length <= 0 Then
            MsgBox("نام كامپیوتر صحیح نمی باشد", MsgBoxStyle.Critical)
            Exit Sub
        End If
        ' The file edited is the .config belonging to the installed executable in PathStr.
        Dim FileNameStr As String = PathStr.Trim + "\Bascule10x.exe.config"

        ' Only data source and catalog are written, and the whole old value is replaced. For
        ' example, a box reading SRV yields "Data Source=SRV;Initial Catalog=Bascule", and any
        ' other keywords from the previous value are gone afterwards.
        Dim ConnetionString As String = "Data Source=" + ComputerStr.Trim + ";Initial Catalog=Bascule"
        Dim x, y, z, zz As Integer
        Dim XmlDoc As New XmlDocument
        ' With no resolver, Load does not fetch DTDs or other external resources referenced by the
        ' file.
        XmlDoc.XmlResolver = Nothing
        ' Load throws if the file is missing or is not well-formed XML, and nothing in this method
        ' catches it.
        XmlDoc.Load(FileNameStr)


        ' Walks each applicationSettings element, then each settings section under it, then each
        ' child of that section. Every applicationSettings element is visited, so the setting is
        ' rewritten in every section that holds it. The edits only change text, so the element
        ' lists and indices stay the same during the walk.
        For x = 0 To XmlDoc.GetElementsByTagName("applicationSettings").Count - 1
            For y = 0 To XmlDoc.GetElementsByTagName("applicationSettings").Item(x).ChildNodes.Count - 1
                For z = 0 To XmlDoc.GetElementsByTagName("applicationSettings").Item(x).ChildNodes.Item(y).ChildNodes.Count - 1
                    ' A setting is matched by the value of its first attribute. The name must
                    ' therefore come first, as in <setting name="SqlConStr" serializeAs="String">;
                    ' a setting carrying the name in a later attribute is not changed.
                    If XmlDoc.GetElementsByTagName("applicationSettings").Item(x).ChildNodes.Item(y).ChildNodes.Item(z).Name = "setting" Then
                        If XmlDoc.GetElementsByTagName("applicationSettings").Item(x).ChildNodes.Item(y).ChildNodes.Item(z).Attributes.Item(0).Value = "SqlConStr" Then
                            For zz = 0 To XmlDoc.GetElementsByTagName("applicationSettings").Item(x).ChildNodes.Item(y).ChildNodes.Item(z).ChildNodes.Count - 1
                                ' Every value child of the matched setting receives the new
                                ' connection string; other children are left as they are.
                                If XmlDoc.GetElementsByTagName("applicationSettings").Item(x).ChildNodes.Item(y).ChildNodes.Item(z).ChildNodes.Item(zz).Name = "value" Then
                                    XmlDoc.GetElementsByTagName("applicationSettings").Item(x).ChildNodes.Item(y).ChildNodes.Item(z).ChildNodes.Item(zz).InnerText = ConnetionString
                                End If
                            Next
                        End If
                    End If
                Next
            Next
        Next
        ' Written back over the same file. If no matching setting was found, the content is saved
        ' without changes.
        XmlDoc.Save(FileNameStr)
    End Sub
    ''' <summary>
    ''' Copies NewFiles\FName from the working directory into PathStr under the same trimmed name,
    ''' overwriting by default. A missing source only produces a message, so callers carry on either
    ''' way.
    ''' </summary>
    Private Sub CopyFileExe(ByVal PathStr As String, ByVal FName As String, Optional ByVal StatOverWrite As Boolean = True)
        Dim FullName As String = System.Environment.CurrentDirectory + "\NewFiles\" + FName.Trim
        If System.IO.File.Exists(FullName) Then
            ' With StatOverWrite False, File.Copy would throw when the target already exists; the
            ' default True replaces it.
            System.IO.File.Copy(FullName, PathStr + "\" + FName.Trim, StatOverWrite)
        Else
            MsgBox("آخرین ویرایش برنامه " + FName.Trim + "پیدا نشد", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxRight, "")
        End If
    End Sub
    ''' <summary>
    ''' Replaces PathStr\reports\FName.FType with the copy from NewFiles. It first saves the current
    ''' file to reports\Backup_Report with "_" plus Ver appended to its name, unless NeedBackup is
    ''' False.
    ''' </summary>
    Private Sub CopyFileReport(ByVal PathStr As String, ByVal FName As String, ByVal FType As String, ByVal Ver As String, Optional ByVal NeedBackup As Boolean = True)
        ' CreateDirectory also builds a missing reports folder on the way, so both levels exist
        ' after this.
        If System.IO.Directory.Exists(PathStr + "\reports\Backup_Report") = False Then
            System.IO.Directory.CreateDirectory(PathStr + "\reports\Backup_Report")
        End If

        If NeedBackup = True Then
            ' The backup is taken only when no backup of that name exists yet. Rerunning the
            ' update therefore keeps the first saved report instead of overwriting it with an
            ' already replaced one. The current report must exist at this point, because File.Copy
            ' throws when its source is missing.
            If System.IO.File.Exists(PathStr + "\reports\Backup_Report\" + FName.Trim + "_" + Ver.Trim + "." + FType.Trim) = False Then
                System.IO.File.Copy(PathStr + "\reports\" + FName.Trim + "." + FType.Trim, PathStr + "\reports\Backup_Report\" + FName.Trim + "_" + Ver.Trim + "." + FType.Trim, True)
            End If
        End If
        ' The new report is looked up only after the backup. A missing new file leaves the old
        ' report in place, next to its backup, and shows a message.
        Dim FullName As String = System.Environment.CurrentDirectory + "\NewFiles\" + FName.Trim + "." + FType.Trim
        If System.IO.File.Exists(FullName) Then
            System.IO.File.Copy(FullName, PathStr + "\reports\" + FName.Trim + "." + FType.Trim, True)
        Else
            MsgBox("فایل جدید " + FName.Trim + "." + FType.Trim + " پیدا نشد!", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxRight, "")
        End If

    End Sub
    ''' <summary>
    ''' Executes one SQL batch on its own connection and returns True only if no exception was
    ''' raised. The exception itself is dropped, so callers see nothing but success or failure.
    ''' There is no transaction across calls, so statements that already succeeded stay applied when
    ''' a later one fails.
    ''' </summary>
    Private Function Run(ByVal SqlStr As String) As Boolean

        Dim Con As New SqlConnection()
        ' Built exactly as in TestCon, so every statement goes to the server currently named in
        ' txtComputer.
        Con.ConnectionString = "data source=" + txtComputer.Text.Trim + CONNECTIONSTRING
        Dim Cmd As New SqlCommand(SqlStr, Con)
        Cmd.CommandTimeout = 40
        Try
            Con.Open()
            ' ExecuteReader is used for DDL and updates alike. Closing the reader at once also
            ' closes the connection through CloseConnection.
            Dim Dr As SqlDataReader = Cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Dr.Close()
            ' Assigning to the function name sets the return value without leaving, so the
            ' disposal lines below still run before the function returns.
            Run = True
        Catch ex As Exception
            Run = False
        End Try
        ' Disposal sits after the Try block, so it runs whether or not the statement failed.
        Cmd.Dispose()
        Cmd = Nothing
        Con.Dispose()
        Con = Nothing
        ' Forces a full collection after every statement, and each update step issues dozens of
        ' Run calls.
        GC.Collect()

    End Function
    Private Sub UpDate_104_to_106()
        Dim SqlStr As String = Nothing

    End Sub

    ''' <summary>
    ''' Brings a 10.8 database to 10.9. It adds columns and backfills them, recreates spBasculeSave,
    ''' spBasculeInfo, spBasculeList, spWareAdd and spWareUpdate, then stamps the new version in
    ''' Com.Config. Each block keys off the Boolean from Run, so follow-up statements only run after
    ''' the statement they depend on succeeded.
    ''' </summary>
    Private Sub UpDate_108_to_109()
        Dim SqlStr As String = Nothing
        ' Adding a column fails when it already exists. The fill-in update therefore runs only
        ' when the column is first created, and on a replay the existing values are kept.
        If Run("Alter Table Com.Config Add TypeSMSco int") Then
            Run("update Com.Config Set TypeSMSco=0")
        End If
        If Run("Alter Table Com.Config Add AllowPreviewPrint Bit") Then
            Run("update Com.Config Set AllowPreviewPrint=0")
        End If
        ' A NOT NULL column without a default cannot be added to a table that has rows. The column
        ' is therefore added as nullable, filled for every row, and only then altered to NOT NULL.
        ' If the fill fails on a table with rows, the final ALTER fails too and the column stays
        ' nullable.
        If Run("Alter Table Com.Bascule Add BPrintNum int") Then
            Run("Update Com.Bascule SET BPrintNum=1")
            Run("Alter Table Com.Bascule Alter Column BPrintNum int NOT NULL")
        End If
        ' The Config columns in this step are filled but left nullable. Only the additions to
        ' Com.Bascule and Com.Ware are tightened to NOT NULL.
        If Run("Alter Table Com.Config Add TedadPrint int ") Then
            Run("Update Com.Config Set TedadPrint=1")
        End If
        ' Existing records get BTimeKhoroj copied from their own BTime, so each row has a value
        ' before the column becomes NOT NULL.
        If Run("Alter Table Com.Bascule Add BTimeKhoroj char (8)") Then
            Run("Update Com.Bascule SET BTimeKhoroj=BTime ")
            Run("Alter Table Com.Bascule Alter Column BTimeKhoroj char(8) NOT NULL")
        End If
        ' Existing records get an empty string rather than NULL, which lets the column be altered
        ' to NOT NULL.
        If Run("Alter Table Com.Bascule Add CarType nvarchar(50) ") Then
            Run("Update Com.Bascule SET CarType=''")
            Run("Alter Table Com.Bascule Alter Column CarType nvarchar(50) NOT NULL")
        End If
        ' Both Ware columns are added by one statement, so if either already exists the whole
        ' ALTER fails and neither backfill runs. Existing items get WCode equal to their WId and
        ' are marked active.
        If Run("Alter Table Com.Ware Add WCode bigint,WActive bit") Then
            Run("Update Com.Ware SET WCode=WId ,WActive=1 ")
            Run("Alter Table Com.Ware Alter Column WCode bigint NOT NULL ")
            Run("Alter Table Com.Ware Alter Column WActive bit NOT NULL")
        End If

        'spBasculeSave
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeSave]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)   " + vbCrLf + _
       " drop procedure [Com].[spBasculeSave]"
        ' The drop and the create are separate Run calls because SQL Server requires CREATE
        ' PROCEDURE to be the first statement of its batch. The IF EXISTS guard lets the drop
        ' batch succeed when the procedure is absent, so the create still runs. Only a failed drop
        ' skips the create.
        If Run(SqlStr) Then
            ' Insert-or-update procedure. A @BId of zero or less inserts a new row and takes its
            ' id from @@IDENTITY; any other value updates that row; both paths end by selecting
            ' BId. On insert, SMSStat, ModifyRef and BPrintNum are written as 0, Pic as the text
            ' 'null', and @UserRef goes to CreatorRef; an update writes @UserRef to ModifyRef
            ' instead. For example, @BId=0 adds a row and returns its new id, while an id with no
            ' row updates nothing and returns an empty result.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeSave]   " + vbCrLf + _
            "(   " + vbCrLf + _
            "	@BYear int ,   " + vbCrLf + _
            "	@BNumber int ,   " + vbCrLf + _
            "	@BDate char (10)  ,   " + vbCrLf + _
            "	@BTime char (8)  ,   " + vbCrLf + _
            "	@BTimeKhoroj char (8)  ,   " + vbCrLf + _
            "	@WareRef int ,   " + vbCrLf + _
            "	@PersonSaleRef int ,   " + vbCrLf + _
            "	@PersonSaleDetailRef int ,   " + vbCrLf + _
            "	@PersonBuyRef int ,   " + vbCrLf + _
            "	@PersonBuyDetailRef int ,   " + vbCrLf + _
            "	@CarRef int ,   " + vbCrLf + _
            "	@NumberMachine nvarchar (50)  ,   " + vbCrLf + _
            "	@CarType nvarchar(50),   " + vbCrLf + _
            "	@DriverName nvarchar (50)  ,   " + vbCrLf + _
            "	@DriverTel nvarchar (50)  ,   " + vbCrLf + _
            "	@BlankWeight int ,   " + vbCrLf + _
            "	@FullWeight int ,   " + vbCrLf + _
            "	@NaKhales int ,   " + vbCrLf + _
            "	@Oft float ,   " + vbCrLf + _
            "	@Zaye float ,   " + vbCrLf + _
            "	@Kosoor float ,   " + vbCrLf + _
            "	@Khales float ,   " + vbCrLf + _
            "	@Dastmozd int  ,   " + vbCrLf + _
            "	@Fi int ,   " + vbCrLf + _
            "	@HazinehBascule int ,   " + vbCrLf + _
            "	@TotalMablag int ,   " + vbCrLf + _
            "	@InOutRef int ,   " + vbCrLf + _
            "	@TypeSaleRef int ,   " + vbCrLf + _
            "	@HavalehRef int ,   " + vbCrLf + _
            "	@TedadKiseh int ,   " + vbCrLf + _
            "	@Tozihat nvarchar (150)  ,   " + vbCrLf + _
            "	@UserRef int,   " + vbCrLf + _
            "	@BId int   " + vbCrLf + _
            ")   " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION   " + vbCrLf + _
            "AS   " + vbCrLf + _
            "	SET NOCOUNT OFF;   " + vbCrLf + _
            "if @BId <= 0    " + vbCrLf + _
            "  begin   " + vbCrLf + _
            "		INSERT INTO Com.Bascule(BYear,BNumber,BDate,BTime,WareRef,PersonSaleRef,PersonBuyRef,NumberMachine,CarRef,DriverName,DriverTel,BlankWeight,FullWeight,NaKhales,Oft,Zaye,Kosoor,Khales,Dastmozd,Fi,HazinehBascule,TotalMablag,InOutRef,TypeSaleRef,HavalehRef,TedadKiseh,Tozihat,SMSStat,Pic,PersonbuyDetailRef,PersonSaleDetailRef,CreatorRef,ModifyRef,BPrintNum,BTimeKhoroj,CarType )    " + vbCrLf + _
            "		       VALUES (@BYear,@BNumber,@BDate,@BTime,@WareRef,@PersonSaleRef,@PersonBuyRef,@NumberMachine,@CarRef,@DriverName,@DriverTel,@BlankWeight,@FullWeight,@NaKhales,@Oft,@Zaye,@Kosoor,@Khales,@Dastmozd,@Fi,@HazinehBascule,@TotalMablag,@InOutRef,@TypeSaleRef,@HavalehRef,@TedadKiseh,@Tozihat,0,'null',@PersonbuyDetailRef,@PersonSaleDetailRef,@UserRef,0,0,@BTimeKhoroj,@CarType);   " + vbCrLf + _
            "		SET @BId=@@IDENTITY    " + vbCrLf + _
            "  end   " + vbCrLf + _
            "else   " + vbCrLf + _
            "  begin   " + vbCrLf + _
            "	  UPDATE Com.Bascule SET BYear=@BYear,BNumber=@BNumber,BDate=@BDate,BTime=@BTime,BTimeKhoroj=@BTimeKhoroj ,WareRef=@WareRef,PersonSaleRef=@PersonSaleRef,PersonSaleDetailRef=@PersonSaleDetailRef,PersonBuyRef=@PersonBuyRef,PersonBuyDetailRef=@PersonBuyDetailRef,NumberMachine=@NumberMachine,CarType=@CarType ,CarRef=@CarRef,DriverName=@DriverName,DriverTel=@DriverTel,BlankWeight=@BlankWeight,FullWeight=@FullWeight,NaKhales=@NaKhales,Oft=@Oft,Zaye=@Zaye,Kosoor=@Kosoor,Khales=@Khales,Dastmozd=@Dastmozd,Fi=@Fi,HazinehBascule=@HazinehBascule,TotalMablag=@TotalMablag,InOutRef=@InOutRef,TypeSaleRef=@TypeSaleRef,HavalehRef=@HavalehRef,TedadKiseh=@TedadKiseh,Tozihat=@Tozihat,ModifyRef=@UserRef  Where BId=@BId     " + vbCrLf + _
            "  end   " + vbCrLf + _
            "	   " + vbCrLf + _
            "	SELECT BId FROM Com.Bascule WHERE (BId = @BId );   " + vbCrLf + _
            "   " + vbCrLf + _
            " "
            ' The result is not checked. If the create fails, the procedure stays dropped until
            ' the update is run again.
            Run(SqlStr)
        End If
        'spBasculeInfo

        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeInfo]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)   " + vbCrLf + _
       " drop procedure [Com].[spBasculeInfo]"
        If Run(SqlStr) Then
            ' Returns one row for @BId with coded columns turned into labels. InOutRef 0 and 1 get
            ' their own labels and any other value the third, and TypeSaleRef works the same way.
            ' All lookups are LEFT OUTER JOINs, so a record whose item, person, city or user row
            ' is gone still returns, with NULLs there and with 0 or an empty string in the
            ' isnull-wrapped detail-person columns. Result column names are the bracketed aliases.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeInfo]   " + vbCrLf + _
            "(   " + vbCrLf + _
            "	@BId int   " + vbCrLf + _
            ")   " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION   " + vbCrLf + _
            "AS   " + vbCrLf + _
            "	SET NOCOUNT OFF;   " + vbCrLf + _
            "Select BYear,BNumber as [شماره],BDate as [تاریخ],BTime as [ساعت],BTimeKhoroj as [ساعت خروج],WName as [نام کالا],WCorn,TedadKiseh as [تعداد کیسه]    " + vbCrLf + _
            "		,case when InOutRef=0 then 'ورودی' when InOutRef=1 then 'خروجی' else 'توزین' end as [نوع]   " + vbCrLf + _
            "		,case when TypeSaleRef=0 then 'نقدی' when TypeSaleRef=1 then 'مدتی' else 'امانی' end as [نحوه پرداخت]   " + vbCrLf + _
            "		,PS.PCode as [کد فروشنده],PS.PName as [نام فروشنده],PS.PFamily as [فامیل فروشنده],PS.PFather as [پدر فروشنده],PS.PFamily+' '+PS.PName as [نام کامل فروشنده],PS.PTel as [تلفن فروشنده] ,PS.PMobile as [همراه فروشنده],PS.PSMS as [پیامک فروشنده],PS.PAddress as [آدرس فروشنده],PSC.CityName as [شهرستان فروشنده]   " + vbCrLf + _
            "		,isnull(PSD.PdId,0) as [SaleDetailRef],isnull(PSD.PdName,'') as [نام فروشنده جزء],isnull(PSD.PdFamily,'') as [فامیل فروشنده جزء],isnull(PSD.PdTel,'') as [تلفن فروشنده جزء] ,isnull(PSD.PdMobile,'') as [همراه فروشنده جزء],isnull(PSD.PdSMS,'') as [پیامک فروشنده جزء],isnull(PSD.PdAddress,'') as [آدرس فروشنده جزء]   " + vbCrLf + _
            "		,PB.PCode as [کد خریدار],PB.PName as [نام خریدار],PB.PFamily as [فامیل خریدار],PB.PFamily+' '+PB.PName as [نام کامل خریدار],PB.PFather as [پدر خریدار],PB.PTel as [تلفن خریدار] ,PB.PMobile as [همراه خریدار],PB.PSMS as [پیامک خریدار],PB.PAddress as [آدرس خریدار],PBC.CityName as [شهرستان خریدار]   " + vbCrLf + _
            "		,isnull(PBD.PdId,0) as [BuyDetailRef],isnull(PBD.PdName,'') as [نام خريدار جزء],isnull(PBD.PdFamily,'') as [فامیل خريدار جزء],isnull(PBD.PdTel,'') as [تلفن خریدار جزء] ,isnull(PBD.PdMobile,'') as [همراه خریدار جزء],isnull(PBD.PdSMS,'') as [پیامک خریدار جزء],isnull(PBD.PdAddress,'') as [آدرس خریدار جزء]   " + vbCrLf + _
            "		,NumberMachine as [شماره ماشین],CarType as [نوع ماشین],DriverName as [نام راننده],DriverTel as [تلفن راننده]   " + vbCrLf + _
            "		,BlankWeight as [وزن خالی],FullWeight as [وزن پر],NaKhales as [ناخالص],Oft as [افت],Zaye as [رطوبت],Kosoor as [کسور],Khales as [وزن خالص]   " + vbCrLf + _
            "		,Dastmozd as [دستمزد],Fi as [فی],HazinehBascule as [هزینه باسکول],TotalMablag as [مبلغ] ,Tozihat as [توضيحات]     " + vbCrLf + _
            "		,isnull(KC.KbName,'') as [ثبت كننده],isnull(KM.KbName,'') as [تغییر دهنده]   " + vbCrLf + _
            "				  FROM Com.Bascule LEFT OUTER JOIN Com.Ware ON WareRef=WId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PS ON PersonSaleRef=PS.PId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.City as PSC ON PS.CityRef=PSC.CityId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PSD ON PersonSaleDetailRef=PSD.PdId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PB ON PersonBuyRef=PB.PId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.City as PBC ON PB.CityRef=PBC.CityId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PBD ON PersonBuyDetailRef=PBD.PdId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Karbar as KC ON KC.KbId=Com.Bascule.CreatorRef    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Karbar as KM ON KM.KbId=Com.Bascule.ModifyRef    " + vbCrLf + _
            "   WHERE BId=@BId    " + vbCrLf + _
            "   " + vbCrLf + _
            " "
            ' Created with the same drop-then-create pairing as spBasculeSave; a failed create
            ' leaves no spBasculeInfo behind.
            Run(SqlStr)
        End If

        'spBasculeList
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeList]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)   " + vbCrLf + _
       " drop procedure [Com].[spBasculeList]"
        If Run(SqlStr) Then
            ' Lists every record whose BDate lies between @AzDate and @TaDate, both ends included.
            ' The dates are char(10) and compared as strings, so the range is only correct when
            ' every date uses the same fixed-width, zero-padded, year-first layout. Unlike
            ' spBasculeInfo, it returns the raw reference ids and the item group name, and it
            ' leaves out cities and user names.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeList]   " + vbCrLf + _
            "(   " + vbCrLf + _
            "	@AzDate char(10),   " + vbCrLf + _
            "	@TaDate char(10)   " + vbCrLf + _
            ")   " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION   " + vbCrLf + _
            "AS   " + vbCrLf + _
            "	SET NOCOUNT OFF;   " + vbCrLf + _
            "Select BYear,BNumber as [شماره],BDate as [تاریخ],BTime as [ساعت],BTimeKhoroj as [ساعت خروج],WareRef,GroupRef as [KalaGroupRef],GName as [گروه کالا],WName as [نام کالا],WCorn,TedadKiseh as [تعداد کیسه]    " + vbCrLf + _
            "		,InOutRef,case when InOutRef=0 then 'ورودی' when InOutRef=1 then 'خروجی' else 'توزین' end as [نوع]   " + vbCrLf + _
            "		,TypeSaleRef,case when TypeSaleRef=0 then 'نقدی' when TypeSaleRef=1 then 'مدتی' else 'امانی' end as [نحوه پرداخت]   " + vbCrLf + _
            "		,PS.PId as [SaleRef],PS.PCode as [کد فروشنده],PS.PName as [نام فروشنده],PS.PFamily as [فامیل فروشنده],PS.PFather as [پدر فروشنده],PS.PFamily+' '+PS.PName as [نام کامل فروشنده],PS.PTel as [تلفن فروشنده] ,PS.PMobile as [همراه فروشنده],PS.PSMS as [پیامک فروشنده],PS.PAddress as [آدرس فروشنده]   " + vbCrLf + _
            "		,isnull(PSD.PdId,0) as [SaleDetailRef],isnull(PSD.PdName,'') as [نام فروشنده جزء],isnull(PSD.PdFamily,'') as [فامیل فروشنده جزء],isnull(PSD.PdTel,'') as [تلفن فروشنده جزء] ,isnull(PSD.PdMobile,'') as [همراه فروشنده جزء],isnull(PSD.PdSMS,'') as [پیامک فروشنده جزء],isnull(PSD.PdAddress,'') as [آدرس فروشنده جزء]   " + vbCrLf + _
            "		,PB.PId as [BuyRef],PB.PCode as [کد خریدار],PB.PName as [نام خریدار],PB.PFamily as [فامیل خریدار],PB.PFamily+' '+PB.PName as [نام کامل خریدار],PB.PFather as [پدر خریدار],PB.PTel as [تلفن خریدار] ,PB.PMobile as [همراه خریدار],PB.PSMS as [پیامک خریدار],PB.PAddress as [آدرس خریدار]   " + vbCrLf + _
            "		,isnull(PBD.PdId,0) as [BuyDetailRef],isnull(PBD.PdName,'') as [نام خريدار جزء],isnull(PBD.PdFamily,'') as [فامیل خريدار جزء],isnull(PBD.PdTel,'') as [تلفن خریدار جزء] ,isnull(PBD.PdMobile,'') as [همراه خریدار جزء],isnull(PBD.PdSMS,'') as [پیامک خریدار جزء],isnull(PBD.PdAddress,'') as [آدرس خریدار جزء]   " + vbCrLf + _
            "		,CarRef,NumberMachine as [شماره ماشین],CarType as [نوع ماشین],DriverName as [نام راننده],DriverTel as [تلفن راننده]   " + vbCrLf + _
            "		,BlankWeight as [وزن خالی],FullWeight as [وزن پر],NaKhales as [ناخالص],Oft as [افت],Zaye as [رطوبت],Kosoor as [کسور],Khales as [وزن خالص]   " + vbCrLf + _
            "		,Dastmozd as [دستمزد],Fi as [فی],HazinehBascule as [هزینه باسکول],TotalMablag as [مبلغ]  ,Tozihat as [توضیحات]		     " + vbCrLf + _
            "				  FROM Com.Bascule LEFT OUTER JOIN Com.Ware ON WareRef=WId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.KalaGroup ON Com.Ware.GroupRef = Com.KalaGroup.GId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PS ON PersonSaleRef=PS.PId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PSD ON PersonSaleDetailRef=PSD.PdId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PB ON PersonBuyRef=PB.PId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PBD ON PersonBuyDetailRef=PBD.PdId    " + vbCrLf + _
            "				   WHERE BDate>=@AzDate and BDate <= @TaDate     " + vbCrLf + _
            "   " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        ' WareAdd

        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spWareAdd]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)   " + vbCrLf + _
       " drop procedure [Com].[spWareAdd]"
        If Run(SqlStr) Then
            ' Inserts an item and returns its new WId by selecting the row whose WId equals
            ' @@IDENTITY. WCode and WActive, added above in this step, are now required
            ' parameters.
            SqlStr = "CREATE PROCEDURE [Com].[spWareAdd]   " + vbCrLf + _
            "(   " + vbCrLf + _
            "	@WCode bigint,   " + vbCrLf + _
            "	@WName nvarchar(50),   " + vbCrLf + _
            "	@GroupRef int,   " + vbCrLf + _
            "	@WCorn bit,   " + vbCrLf + _
            "	@WActive bit   " + vbCrLf + _
            ")   " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION   " + vbCrLf + _
            "AS   " + vbCrLf + _
            "	SET NOCOUNT OFF;   " + vbCrLf + _
            "INSERT INTO Com.Ware(WName,WCorn,GroupRef,WCode,WActive) VALUES (@WName,@WCorn,@GroupRef,@WCode,@WActive );   " + vbCrLf + _
            "	SELECT WId FROM Com.Ware WHERE (WId = @@IDENTITY);   " + vbCrLf + _
            "   " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        'WareUpdate
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spWareUpdate]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)   " + vbCrLf + _
       " drop procedure [Com].[spWareUpdate]"
        If Run(SqlStr) Then
            ' Overwrites every editable column of one item and returns its whole row. An unknown
            ' @WId changes nothing and returns an empty result.
            SqlStr = "CREATE PROCEDURE [Com].[spWareUpdate]   " + vbCrLf + _
            "(   " + vbCrLf + _
            "	@WCode bigint,   " + vbCrLf + _
            "	@WName nvarchar(50),   " + vbCrLf + _
            "	@GroupRef int,   " + vbCrLf + _
            "	@WCorn bit,   " + vbCrLf + _
            "	@WActive bit,   " + vbCrLf + _
            "	@WId int   " + vbCrLf + _
            ")   " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION   " + vbCrLf + _
            "AS   " + vbCrLf + _
            "	SET NOCOUNT OFF;   " + vbCrLf + _
            "UPDATE Com.Ware SET WCode=@WCode,WName = @WName,WCorn=@WCorn,GroupRef=@GroupRef,WActive=@WActive   WHERE (WId = @WId) ;   " + vbCrLf + _
            "	SELECT * FROM Com.Ware WHERE (WId = @WId);   " + vbCrLf + _
            "   " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        'UpDate  '/Com.Config
        Run("update Com.Config SET UpdateDate='1400/01/25'")
        ' Run results are not checked in this step, so the date and version stamps are written
        ' whether or not the earlier statements succeeded. The next step in the chain runs either
        ' way.
        Run("update Com.Config SET Version='10.9'")

    End Sub

    ''' <summary>
    ''' Brings the database to 10.10. It adds car blank weights, ChapersRef and PerMaliat and Maliat
    ''' on each record, and the Com.Chapers table with its add, update and remove procedures. It
    ''' also recreates the car and record procedures so that they carry these fields.
    ''' </summary>
    Private Sub UpDate_109_to_1010()
        Dim SqlStr As String = Nothing
        'Cars
        If Run("Alter Table Com.Config Add UseBlankWeightCar bit ") Then
            ' Config gets the new flag set to 0, and the column stays nullable like the other
            ' Config additions.
            Run("Update Com.Config Set UseBlankWeightCar=0")
        End If
        ' Cars get CBlankWeight 0 and the column becomes NOT NULL, using the same add, fill and
        ' tighten order as the 10.9 step.
        If Run("Alter Table Com.Cars Add CBlankWeight int") Then
            Run("Update Com.Cars SET CBlankWeight=0")
            Run("Alter Table Com.Cars Alter Column CBlankWeight int NOT NULL")
        End If
        'Bascule
        Run("Alter Table Com.bascule Alter Column TotalMablag bigint")
        'chapers
        If Run("Alter Table Com.Bascule Add ChapersRef int") Then
            ' The unguarded widening of TotalMablag to bigint just above is reapplied on every
            ' run, and it matches the bigint @TotalMablag of the new spBasculeSave. Existing
            ' records get ChapersRef 0. Com.Chapers ids start at 1 because of IDENTITY(1,1), so 0
            ' never matches a row, and the list and info procedures show an empty name for it
            ' through ISNULL.
            Run("Update Com.Bascule SET ChapersRef=0 ")
            Run("Alter Table Com.Bascule Alter Column ChapersRef int NOT NULL")
        End If

        'Add AutoBackupPath
        If Run("Alter Table Com.Config Add AutoBackupPath nvarchar(250),PerMaliat float") Then
            ' Config gets a default backup file path and PerMaliat 0. Both columns stay nullable,
            ' and both are added by one statement, so either already existing skips the fill.
            Run("update Com.Config Set AutoBackupPath='D:\BasculeAuto.bak',PerMaliat=0")
        End If
        'PerMaliat 
        If Run("Alter Table Com.Bascule Add PerMaliat float,Maliat bigint") Then
            ' Records get 0 in both new columns, but only PerMaliat is made NOT NULL; Maliat
            ' remains nullable.
            Run("Update Com.Bascule SET PerMaliat=0,Maliat=0")
            Run("Alter Table Com.Bascule Alter Column PerMaliat float NOT NULL")
        End If
        '************************
        'New Table **Chapers
        SqlStr = "CREATE Table Com.Chapers(   " + vbCrLf + _
          "	[ChId] [int] IDENTITY(1,1) NOT NULL,   " + vbCrLf + _
          "	[ChName] [nvarchar](50) NOT NULL,   " + vbCrLf + _
          "	[ChTel] [nvarchar](50) NOT NULL,   " + vbCrLf + _
          "	[ChActive] [bit] NOT NULL   " + vbCrLf + _
          ")    " + vbCrLf + _
          ""
        ' The table is created without an existence check. On a database that already has it, the
        ' CREATE fails and Run returns False; nothing depends on that result, so the step simply
        ' goes on.
        Run(SqlStr)
        '************************************
        'spCarsAdd
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spCarsAdd]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spCarsAdd] "
        If Run(SqlStr) Then
            ' Inserts a car with CPic stored as the text 'null' and returns the new CId via
            ' @@IDENTITY. @CBlankWeight has no default, so SQL Server rejects any call that omits
            ' it.
            SqlStr = "Create PROCEDURE [Com].[spCarsAdd]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@CCode bigint,    " + vbCrLf + _
            "	@CNumber nvarchar(50),    " + vbCrLf + _
            "	@CType nvarchar(50),    " + vbCrLf + _
            "	@CDriverName nvarchar(50),    " + vbCrLf + _
            "	@CDriverTel nvarchar(50),    " + vbCrLf + _
            "	@CBlankWeight int,    " + vbCrLf + _
            "	@CActive bit    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "INSERT INTO Com.Cars(CNumber,CType,CDriverName,CDriverTel,CPic,CActive,CCode,CBlankWeight ) VALUES (@CNumber,@CType,@CDriverName,@CDriverTel,'null',@CActive,@CCode,@CBlankWeight);    " + vbCrLf + _
            "	SELECT CId FROM Com.Cars WHERE (CId = @@IDENTITY);    " + vbCrLf + _
            "     " + vbCrLf + _
            " "
            Run(SqlStr)
        End If
        'spCarsUpdate
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spCarsUpdate]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spCarsUpdate]"
        If Run(SqlStr) Then
            ' Updates one car, including CBlankWeight, and returns its full row. An unknown @CId
            ' returns an empty result.
            SqlStr = "CREATE PROCEDURE [Com].[spCarsUpdate]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@CCode bigint,    " + vbCrLf + _
            "	@CNumber nvarchar(50),    " + vbCrLf + _
            "	@CType nvarchar(50),    " + vbCrLf + _
            "	@CDriverName nvarchar(50),    " + vbCrLf + _
            "	@CDriverTel nvarchar(50),    " + vbCrLf + _
            "	@CBlankWeight int,    " + vbCrLf + _
            "	@CActive bit,    " + vbCrLf + _
            "	@CId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "UPDATE Com.Cars SET CCode=@CCode,CNumber=@CNumber ,CType=@CType ,CDriverName=@CDriverName ,CDriverTel=@CDriverTel,CBlankWeight=@CBlankWeight ,CActive=@CActive   WHERE (CId = @CId) ;    " + vbCrLf + _
            "	SELECT * FROM Com.Cars WHERE (CId = @CId);    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        'spBasculeSave
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeSave]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spBasculeSave]"
        If Run(SqlStr) Then
            ' Same insert-or-update rule as the 10.9 definition, now also writing PerMaliat,
            ' Maliat and ChapersRef, with @TotalMablag widened to bigint to match the column. None
            ' of the parameters has a default, so a call that omits any of the new ones is
            ' rejected by SQL Server.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeSave]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@BYear int ,    " + vbCrLf + _
            "	@BNumber int ,    " + vbCrLf + _
            "	@BDate char (10)  ,    " + vbCrLf + _
            "	@BTime char (8)  ,    " + vbCrLf + _
            "	@BTimeKhoroj char (8)  ,    " + vbCrLf + _
            "	@WareRef int ,    " + vbCrLf + _
            "	@PersonSaleRef int ,    " + vbCrLf + _
            "	@PersonSaleDetailRef int ,    " + vbCrLf + _
            "	@PersonBuyRef int ,    " + vbCrLf + _
            "	@PersonBuyDetailRef int ,    " + vbCrLf + _
            "	@CarRef int ,    " + vbCrLf + _
            "	@NumberMachine nvarchar (50)  ,    " + vbCrLf + _
            "	@CarType nvarchar(50),    " + vbCrLf + _
            "	@DriverName nvarchar (50)  ,    " + vbCrLf + _
            "	@DriverTel nvarchar (50)  ,    " + vbCrLf + _
            "	@BlankWeight int ,    " + vbCrLf + _
            "	@FullWeight int ,    " + vbCrLf + _
            "	@NaKhales int ,    " + vbCrLf + _
            "	@Oft float ,    " + vbCrLf + _
            "	@Zaye float ,    " + vbCrLf + _
            "	@Kosoor float ,    " + vbCrLf + _
            "	@Khales float ,    " + vbCrLf + _
            "	@Dastmozd int  ,    " + vbCrLf + _
            "	@Fi int ,    " + vbCrLf + _
            "	@HazinehBascule int ,    " + vbCrLf + _
            "	@PerMaliat float,    " + vbCrLf + _
            "	@Maliat bigint,    " + vbCrLf + _
            "	@TotalMablag bigint ,    " + vbCrLf + _
            "	@InOutRef int ,    " + vbCrLf + _
            "	@TypeSaleRef int ,    " + vbCrLf + _
            "	@HavalehRef int ,    " + vbCrLf + _
            "	@TedadKiseh int ,    " + vbCrLf + _
            "	@ChapersRef int,    " + vbCrLf + _
            "	@Tozihat nvarchar (150)  ,    " + vbCrLf + _
            "	@UserRef int,    " + vbCrLf + _
            "	@BId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "if @BId <= 0     " + vbCrLf + _
            "  begin    " + vbCrLf + _
            "		INSERT INTO Com.Bascule(BYear,BNumber,BDate,BTime,WareRef,PersonSaleRef,PersonBuyRef,NumberMachine,CarRef,DriverName,DriverTel,BlankWeight,FullWeight,NaKhales,Oft,Zaye,Kosoor,Khales,Dastmozd,Fi,HazinehBascule,TotalMablag,InOutRef,TypeSaleRef,HavalehRef,TedadKiseh,Tozihat,SMSStat,Pic,PersonbuyDetailRef,PersonSaleDetailRef,CreatorRef,ModifyRef,BPrintNum,BTimeKhoroj,CarType,ChapersRef ,PerMaliat,Maliat)     " + vbCrLf + _
            "		       VALUES (@BYear,@BNumber,@BDate,@BTime,@WareRef,@PersonSaleRef,@PersonBuyRef,@NumberMachine,@CarRef,@DriverName,@DriverTel,@BlankWeight,@FullWeight,@NaKhales,@Oft,@Zaye,@Kosoor,@Khales,@Dastmozd,@Fi,@HazinehBascule,@TotalMablag,@InOutRef,@TypeSaleRef,@HavalehRef,@TedadKiseh,@Tozihat,0,'null',@PersonbuyDetailRef,@PersonSaleDetailRef,@UserRef,0,0,@BTimeKhoroj,@CarType,@ChapersRef,@PerMaliat,@Maliat);    " + vbCrLf + _
            "		SET @BId=@@IDENTITY     " + vbCrLf + _
            "  end    " + vbCrLf + _
            "else    " + vbCrLf + _
            "  begin    " + vbCrLf + _
            "	  UPDATE Com.Bascule SET BYear=@BYear,BNumber=@BNumber,BDate=@BDate,BTime=@BTime,BTimeKhoroj=@BTimeKhoroj ,WareRef=@WareRef,PersonSaleRef=@PersonSaleRef,PersonSaleDetailRef=@PersonSaleDetailRef,PersonBuyRef=@PersonBuyRef,PersonBuyDetailRef=@PersonBuyDetailRef,NumberMachine=@NumberMachine,CarType=@CarType ,CarRef=@CarRef,DriverName=@DriverName,DriverTel=@DriverTel,BlankWeight=@BlankWeight,FullWeight=@FullWeight,NaKhales=@NaKhales,Oft=@Oft,Zaye=@Zaye,Kosoor=@Kosoor,Khales=@Khales,Dastmozd=@Dastmozd,Fi=@Fi,HazinehBascule=@HazinehBascule,PerMaliat=@PerMaliat,Maliat=@Maliat,TotalMablag=@TotalMablag,InOutRef=@InOutRef,TypeSaleRef=@TypeSaleRef,HavalehRef=@HavalehRef,TedadKiseh=@TedadKiseh,ChapersRef=@ChapersRef ,Tozihat=@Tozihat,ModifyRef=@UserRef  Where BId=@BId      " + vbCrLf + _
            "  end    " + vbCrLf + _
            "	    " + vbCrLf + _
            "	SELECT BId FROM Com.Bascule WHERE (BId = @BId );    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        '*********'spChapersAdd
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spChapersAdd]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spChapersAdd]"
        If Run(SqlStr) Then
            ' Inserts into Com.Chapers and returns the new ChId via @@IDENTITY.
            SqlStr = "CREATE PROCEDURE [Com].[spChapersAdd]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@ChName nvarchar(50),    " + vbCrLf + _
            "	@ChTel nvarchar(50),    " + vbCrLf + _
            "	@ChActive bit    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "INSERT INTO Com.Chapers(ChName,ChTel,ChActive ) VALUES (@ChName,@ChTel,@ChActive);    " + vbCrLf + _
            "	SELECT ChId FROM Com.Chapers WHERE (ChId = @@IDENTITY);    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If
        '****************spChapersUpdate
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spChapersUpdate]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spChapersUpdate]"
        If Run(SqlStr) Then
            ' Updates name, phone and active flag for @ChId and returns the row.
            SqlStr = "CREATE PROCEDURE [Com].[spChapersUpdate]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@ChName nvarchar(50),    " + vbCrLf + _
            "	@ChTel nvarchar(50),    " + vbCrLf + _
            "	@ChActive bit,    " + vbCrLf + _
            "	@ChId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "UPDATE Com.Chapers SET ChName=@ChName ,ChTel=@ChTel ,ChActive=@ChActive   WHERE (ChId = @ChId) ;    " + vbCrLf + _
            "	SELECT * FROM Com.Chapers WHERE (ChId = @ChId);    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        '***************spChapersRemove
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spChapersRemove]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spChapersRemove]"
        If Run(SqlStr) Then
            ' Deletes by ChId without checking for records that still point at it. Such records
            ' keep their ChapersRef and then show an empty name through the ISNULL in the list and
            ' info procedures.
            SqlStr = "CREATE PROCEDURE [Com].[spChapersRemove]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@ChId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            " 	DELETE FROM Com.Chapers WHERE (ChId = @ChId);    " + vbCrLf + _
            "    " + vbCrLf + _
            ""
            Run(SqlStr)
        End If
        'spBasculeList
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeList]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spBasculeList]"
        If Run(SqlStr) Then
            ' Adds PerMaliat, Maliat, ChapersRef and the Chapers name to the list output. The LEFT
            ' OUTER JOIN on Chapers keeps records whose ChapersRef is 0 or points at a deleted
            ' row.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeList]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@AzDate char(10),    " + vbCrLf + _
            "	@TaDate char(10)    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "Select BYear,BNumber as [شماره],BDate as [تاریخ],BTime as [ساعت],BTimeKhoroj as [ساعت خروج],WareRef,GroupRef as [KalaGroupRef],GName as [گروه کالا],WName as [نام کالا],WCorn,TedadKiseh as [تعداد کیسه]     " + vbCrLf + _
            "		,InOutRef,case when InOutRef=0 then 'ورودی' when InOutRef=1 then 'خروجی' else 'توزین' end as [نوع]    " + vbCrLf + _
            "		,TypeSaleRef,case when TypeSaleRef=0 then 'نقدی' when TypeSaleRef=1 then 'مدتی' else 'امانی' end as [نحوه پرداخت]    " + vbCrLf + _
            "		,PS.PId as [SaleRef],PS.PCode as [کد فروشنده],PS.PName as [نام فروشنده],PS.PFamily as [فامیل فروشنده],PS.PFather as [پدر فروشنده],PS.PFamily+' '+PS.PName as [نام کامل فروشنده],PS.PTel as [تلفن فروشنده] ,PS.PMobile as [همراه فروشنده],PS.PSMS as [پیامک فروشنده],PS.PAddress as [آدرس فروشنده]    " + vbCrLf + _
            "		,isnull(PSD.PdId,0) as [SaleDetailRef],isnull(PSD.PdName,'') as [نام فروشنده جزء],isnull(PSD.PdFamily,'') as [فامیل فروشنده جزء],isnull(PSD.PdTel,'') as [تلفن فروشنده جزء] ,isnull(PSD.PdMobile,'') as [همراه فروشنده جزء],isnull(PSD.PdSMS,'') as [پیامک فروشنده جزء],isnull(PSD.PdAddress,'') as [آدرس فروشنده جزء]    " + vbCrLf + _
            "		,PB.PId as [BuyRef],PB.PCode as [کد خریدار],PB.PName as [نام خریدار],PB.PFamily as [فامیل خریدار],PB.PFamily+' '+PB.PName as [نام کامل خریدار],PB.PFather as [پدر خریدار],PB.PTel as [تلفن خریدار] ,PB.PMobile as [همراه خریدار],PB.PSMS as [پیامک خریدار],PB.PAddress as [آدرس خریدار]    " + vbCrLf + _
            "		,isnull(PBD.PdId,0) as [BuyDetailRef],isnull(PBD.PdName,'') as [نام خريدار جزء],isnull(PBD.PdFamily,'') as [فامیل خريدار جزء],isnull(PBD.PdTel,'') as [تلفن خريدار جزء] ,isnull(PBD.PdMobile,'') as [همراه خريدار جزء],isnull(PBD.PdSMS,'') as [پیامک خريدار جزء],isnull(PBD.PdAddress,'') as [آدرس خريدار جزء]    " + vbCrLf + _
            "		,CarRef,NumberMachine as [شماره ماشین],CarType as [نوع ماشين],DriverName as [نام راننده],DriverTel as [تلفن راننده]    " + vbCrLf + _
            "		,BlankWeight as [وزن خالی],FullWeight as [وزن پر],NaKhales as [ناخالص],Oft as [افت],Zaye as [رطوبت],Kosoor as [کسور],Khales as [وزن خالص]    " + vbCrLf + _
            "		,Dastmozd as [دستمزد],Fi as [فی],HazinehBascule as [هزینه باسکول],PerMaliat,Maliat as [مالیات],TotalMablag as [مبلغ]  ,ChapersRef,ISNULL(Chap.ChName,'') as 'دروگر',Tozihat as [توضيحات]		      " + vbCrLf + _
            "				  FROM Com.Bascule LEFT OUTER JOIN Com.Ware ON WareRef=WId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.KalaGroup ON Com.Ware.GroupRef = Com.KalaGroup.GId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PS ON PersonSaleRef=PS.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PSD ON PersonSaleDetailRef=PSD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PB ON PersonBuyRef=PB.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PBD ON PersonBuyDetailRef=PBD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Chapers as Chap ON ChapersRef=Chap.ChId     " + vbCrLf + _
            "				   WHERE BDate>=@AzDate and BDate <= @TaDate      " + vbCrLf + _
            "    " + vbCrLf + _
            ""
            Run(SqlStr)
        End If
        'spBasculeInfo
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeInfo]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spBasculeInfo]"
        If Run(SqlStr) Then
            ' The info procedure gains the same PerMaliat, Maliat and Chapers columns as the list.
            ' The join on Com.Chapers is the last one, so all earlier lookups are unchanged.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeInfo]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@BId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "Select BYear,BNumber as [شماره],BDate as [تاریخ],BTime as [ساعت],BTimeKhoroj as [ساعت خروج],WName as [نام کالا],WCorn,TedadKiseh as [تعداد کیسه]     " + vbCrLf + _
            "		,case when InOutRef=0 then 'ورودی' when InOutRef=1 then 'خروجی' else 'توزین' end as [نوع]    " + vbCrLf + _
            "		,case when TypeSaleRef=0 then 'نقدی' when TypeSaleRef=1 then 'مدتی' else 'امانی' end as [نحوه پرداخت]    " + vbCrLf + _
            "		,PS.PCode as [کد فروشنده],PS.PName as [نام فروشنده],PS.PFamily as [فامیل فروشنده],PS.PFather as [پدر فروشنده],PS.PFamily+' '+PS.PName as [نام کامل فروشنده],PS.PTel as [تلفن فروشنده] ,PS.PMobile as [همراه فروشنده],PS.PSMS as [پیامک فروشنده],PS.PAddress as [آدرس فروشنده],PSC.CityName as [شهرستان فروشنده]    " + vbCrLf + _
            "		,isnull(PSD.PdId,0) as [SaleDetailRef],isnull(PSD.PdName,'') as [نام فروشنده جزء],isnull(PSD.PdFamily,'') as [فامیل فروشنده جزء],isnull(PSD.PdTel,'') as [تلفن فروشنده جزء] ,isnull(PSD.PdMobile,'') as [همراه فروشنده جزء],isnull(PSD.PdSMS,'') as [پیامک فروشنده جزء],isnull(PSD.PdAddress,'') as [آدرس فروشنده جزء]    " + vbCrLf + _
            "		,PB.PCode as [کد خریدار],PB.PName as [نام خریدار],PB.PFamily as [فامیل خریدار],PB.PFamily+' '+PB.PName as [نام کامل خریدار],PB.PFather as [پدر خریدار],PB.PTel as [تلفن خریدار] ,PB.PMobile as [همراه خریدار],PB.PSMS as [پیامک خریدار],PB.PAddress as [آدرس خریدار],PBC.CityName as [شهرستان خریدار]    " + vbCrLf + _
            "		,isnull(PBD.PdId,0) as [BuyDetailRef],isnull(PBD.PdName,'') as [نام خريدار جزء],isnull(PBD.PdFamily,'') as [فامیل خريدار جزء],isnull(PBD.PdTel,'') as [تلفن خريدار جزء] ,isnull(PBD.PdMobile,'') as [همراه خريدار جزء],isnull(PBD.PdSMS,'') as [پیامک خريدار جزء],isnull(PBD.PdAddress,'') as [آدرس خريدار جزء]    " + vbCrLf + _
            "		,NumberMachine as [شماره ماشین],CarType as [نوع ماشين],DriverName as [نام راننده],DriverTel as [تلفن راننده]    " + vbCrLf + _
            "		,BlankWeight as [وزن خالی],FullWeight as [وزن پر],NaKhales as [ناخالص],Oft as [افت],Zaye as [رطوبت],Kosoor as [کسور],Khales as [وزن خالص]    " + vbCrLf + _
            "		,Dastmozd as [دستمزد],Fi as [فی],HazinehBascule as [هزینه باسکول],PerMaliat,Maliat as [مالیات],TotalMablag as [مبلغ] ,ChapersRef,ISNULL(Chap.ChName,'') as 'دروگر',Tozihat as [توضيحات]      " + vbCrLf + _
            "		,isnull(KC.KbName,'') as [ثبت كننده],isnull(KM.KbName,'') as [تغيير دهنده]    " + vbCrLf + _
            "				  FROM Com.Bascule LEFT OUTER JOIN Com.Ware ON WareRef=WId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PS ON PersonSaleRef=PS.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.City as PSC ON PS.CityRef=PSC.CityId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PSD ON PersonSaleDetailRef=PSD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PB ON PersonBuyRef=PB.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.City as PBC ON PB.CityRef=PBC.CityId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PBD ON PersonBuyDetailRef=PBD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Karbar as KC ON KC.KbId=Com.Bascule.CreatorRef     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Karbar as KM ON KM.KbId=Com.Bascule.ModifyRef     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Chapers as Chap ON ChapersRef=Chap.ChId    " + vbCrLf + _
            "   WHERE BId=@BId     " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        'UpDate  '/Com.Config
        Run("update Com.Config SET UpdateDate='1401/02/31'")
        ' Stamp for this step, written unconditionally like the 10.9 stamp.
        Run("update Com.Config SET Version='10.10'")
    End Sub

    ''' <summary>
    ''' Adds PNumHesab and PAlarm to Com.Person and recreates the person add and update procedures
    ''' around them. It also redefines the list and info procedures to return PNumHesab for seller
    ''' and buyer and to give TypeSaleRef a fourth label.
    ''' </summary>
    Private Sub UpDate_1010_to_1011()
        Dim SqlStr As String = Nothing
        'Person Add Person Number
        If Run("Alter Table Com.Person Add PNumHesab nvarchar(30),PAlarm int") Then
            ' Existing persons get an empty PNumHesab and PAlarm 0, but only PNumHesab becomes NOT
            ' NULL. Both columns come from one ALTER, so either existing skips this.
            Run("Update Com.Person SET PNumHesab='',PAlarm=0")
            Run("Alter Table Com.Person Alter Column PNumHesab Nvarchar(30) NOT NULL")
        End If

        'spPersonAdd
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spPersonAdd]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spPersonAdd] "
        If Run(SqlStr) Then
            ' Inserts a person with PPic stored as the text 'null' and returns the new PId.
            ' @PNumHesab and @PAlarm are now required parameters.
            SqlStr = "CREATE PROCEDURE [Com].[spPersonAdd]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@PCode bigint,    " + vbCrLf + _
            "	@PName nvarchar (50),    " + vbCrLf + _
            "	@PFamily nvarchar (50)  ,    " + vbCrLf + _
            "	@PFather nvarchar (50)  ,    " + vbCrLf + _
            "	@CityRef int,    " + vbCrLf + _
            "	@PTel nvarchar (50)  ,    " + vbCrLf + _
            "	@PMobile nvarchar (150)  ,    " + vbCrLf + _
            "	@PSMS nvarchar (50)  ,    " + vbCrLf + _
            "	@PAddress nvarchar (150)  ,    " + vbCrLf + _
            "	@PTozihat nvarchar (200) ,    " + vbCrLf + _
            "	@PNumHesab nvarchar(30),    " + vbCrLf + _
            "	@PAlarm int,    " + vbCrLf + _
            "	@PActive bit     " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "INSERT INTO Com.Person(PCode,PName,PFamily,PFather,CityRef,PTel,PMobile,PSMS,PAddress,PTozihat,PPic,PActive,PNumHesab,PAlarm) VALUES (@PCode,@PName,@PFamily,@PFather,@CityRef,@PTel,@PMobile,@PSMS,@PAddress,@PTozihat,'null',@PActive ,@PNumHesab,@PAlarm );    " + vbCrLf + _
            "	SELECT PId FROM Com.Person WHERE (PId = @@IDENTITY);    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If
        'spPersonUpdate
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spPersonUpdate]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spPersonUpdate]"
        If Run(SqlStr) Then
            ' Updates every editable person column for @PId and returns the row, with PId selected
            ' ahead of the * columns.
            SqlStr = "CREATE PROCEDURE [Com].[spPersonUpdate]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@PCode bigint,    " + vbCrLf + _
            "	@PName nvarchar (50),    " + vbCrLf + _
            "	@PFamily nvarchar (50)  ,    " + vbCrLf + _
            "	@PFather nvarchar (50)  ,    " + vbCrLf + _
            "	@CityRef int,    " + vbCrLf + _
            "	@PTel nvarchar (50)  ,    " + vbCrLf + _
            "	@PMobile nvarchar (150)  ,    " + vbCrLf + _
            "	@PSMS nvarchar (50)  ,    " + vbCrLf + _
            "	@PAddress nvarchar (150)  ,    " + vbCrLf + _
            "	@PTozihat nvarchar (200)  ,    " + vbCrLf + _
            "	@PNumHesab nvarchar(30),    " + vbCrLf + _
            "	@PAlarm int,    " + vbCrLf + _
            "	@PActive bit,    " + vbCrLf + _
            "	@PId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "UPDATE Com.Person SET PCode=@PCode,PName=@PName,PFamily=@PFamily,PFather=@PFather,CityRef=@CityRef,PTel=@PTel,PMobile=@PMobile,PSMS=@PSMS,PAddress=@PAddress,PTozihat=@PTozihat,PNumHesab=@PNumHesab ,PAlarm=@PAlarm ,PActive=@PActive  WHERE (PId = @PId) ;    " + vbCrLf + _
            "	SELECT PId,* FROM Com.Person WHERE (PId = @PId);    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If
        'spBasculeList
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeList]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spBasculeList]"
        If Run(SqlStr) Then
            ' TypeSaleRef now has four labels: 0, 1 and 2 each get their own, and any other value
            ' gets the fourth. In the earlier definitions, 2 and everything above shared the third
            ' label. For example, a value of 3 now shows the fourth label.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeList]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@AzDate char(10),    " + vbCrLf + _
            "	@TaDate char(10)    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "Select BYear,BNumber as [شماره],BDate as [تاریخ],BTime as [ساعت],BTimeKhoroj as [ساعت خروج],WareRef,GroupRef as [KalaGroupRef],GName as [گروه کالا],WName as [نام کالا],WCorn,TedadKiseh as [تعداد کیسه]     " + vbCrLf + _
            "		,InOutRef,case when InOutRef=0 then 'ورودی' when InOutRef=1 then 'خروجی' else 'توزین' end as [نوع]    " + vbCrLf + _
            "		,TypeSaleRef,case when TypeSaleRef=0 then 'نقدی' when TypeSaleRef=1 then 'مدتی'  when TypeSaleRef=2 then 'امانی' else 'دولتی' end as [نحوه پرداخت]    " + vbCrLf + _
            "		,PS.PId as [SaleRef],PS.PCode as [کد فروشنده],PS.PName as [نام فروشنده],PS.PFamily as [فامیل فروشنده],PS.PFather as [پدر فروشنده],PS.PFamily+' '+PS.PName as [نام کامل فروشنده],PS.PTel as [تلفن فروشنده] ,PS.PMobile as [همراه فروشنده],PS.PSMS as [پیامک فروشنده],PS.PAddress as [آدرس فروشنده],PS.pNumHesab as [شماره حساب فروشنده]    " + vbCrLf + _
            "		,isnull(PSD.PdId,0) as [SaleDetailRef],isnull(PSD.PdName,'') as [نام فروشنده جزء],isnull(PSD.PdFamily,'') as [فامیل فروشنده جزء],isnull(PSD.PdTel,'') as [تلفن فروشنده جزء] ,isnull(PSD.PdMobile,'') as [همراه فروشنده جزء],isnull(PSD.PdSMS,'') as [پیامک فروشنده جزء],isnull(PSD.PdAddress,'') as [آدرس فروشنده جزء]    " + vbCrLf + _
            "		,PB.PId as [BuyRef],PB.PCode as [کد خریدار],PB.PName as [نام خریدار],PB.PFamily as [فامیل خریدار],PB.PFamily+' '+PB.PName as [نام کامل خریدار],PB.PFather as [پدر خریدار],PB.PTel as [تلفن خریدار] ,PB.PMobile as [همراه خریدار],PB.PSMS as [پیامک خریدار],PB.PAddress as [آدرس خریدار],PB.pNumHesab as [شماره حساب خریدار]    " + vbCrLf + _
            "		,isnull(PBD.PdId,0) as [BuyDetailRef],isnull(PBD.PdName,'') as [نام خريدار جزء],isnull(PBD.PdFamily,'') as [فامیل خريدار جزء],isnull(PBD.PdTel,'') as [تلفن خريدار جزء] ,isnull(PBD.PdMobile,'') as [همراه خريدار جزء],isnull(PBD.PdSMS,'') as [پیامک خريدار جزء],isnull(PBD.PdAddress,'') as [آدرس خريدار جزء]    " + vbCrLf + _
            "		,CarRef,NumberMachine as [شماره ماشین],CarType as [نوع ماشين],DriverName as [نام راننده],DriverTel as [تلفن راننده]    " + vbCrLf + _
            "		,BlankWeight as [وزن خالی],FullWeight as [وزن پر],NaKhales as [ناخالص],Oft as [افت],Zaye as [رطوبت],Kosoor as [کسور],Khales as [وزن خالص]    " + vbCrLf + _
            "		,Dastmozd as [دستمزد],Fi as [فی],HazinehBascule as [هزینه باسکول],PerMaliat,Maliat as [مالیات],TotalMablag as [مبلغ]  ,ChapersRef,ISNULL(Chap.ChName,'') as 'دروگر',Tozihat as [توضيحات]		      " + vbCrLf + _
            "				  FROM Com.Bascule LEFT OUTER JOIN Com.Ware ON WareRef=WId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.KalaGroup ON Com.Ware.GroupRef = Com.KalaGroup.GId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PS ON PersonSaleRef=PS.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PSD ON PersonSaleDetailRef=PSD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PB ON PersonBuyRef=PB.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PBD ON PersonBuyDetailRef=PBD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Chapers as Chap ON ChapersRef=Chap.ChId     " + vbCrLf + _
            "				   WHERE BDate>=@AzDate and BDate <= @TaDate      " + vbCrLf + _
            "    " + vbCrLf + _
            ""
            Run(SqlStr)
        End If
        'spBasculeInfo
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeInfo]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        "drop procedure [Com].[spBasculeInfo]"
        If Run(SqlStr) Then
            ' Also returns the Pic column under the alias Picture, together with the same
            ' PNumHesab and TypeSaleRef changes as the list.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeInfo]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@BId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "Select BYear,BNumber as [شماره],BDate as [تاریخ],BTime as [ساعت],BTimeKhoroj as [ساعت خروج],WName as [نام کالا],WCorn,TedadKiseh as [تعداد کیسه]     " + vbCrLf + _
            "		,case when InOutRef=0 then 'ورودی' when InOutRef=1 then 'خروجی' else 'توزین' end as [نوع]    " + vbCrLf + _
            "		,case when TypeSaleRef=0 then 'نقدی' when TypeSaleRef=1 then 'مدتی'  when TypeSaleRef=2 then 'امانی' else 'دولتی' end as [نحوه پرداخت]    " + vbCrLf + _
            "		,PS.PCode as [کد فروشنده],PS.PName as [نام فروشنده],PS.PFamily as [فامیل فروشنده],PS.PFather as [پدر فروشنده],PS.PFamily+' '+PS.PName as [نام کامل فروشنده],PS.PTel as [تلفن فروشنده] ,PS.PMobile as [همراه فروشنده],PS.PSMS as [پیامک فروشنده],PS.PAddress as [آدرس فروشنده],PSC.CityName as [شهرستان فروشنده],PS.pNumHesab as [شماره حساب فروشنده]    " + vbCrLf + _
            "		,isnull(PSD.PdId,0) as [SaleDetailRef],isnull(PSD.PdName,'') as [نام فروشنده جزء],isnull(PSD.PdFamily,'') as [فامیل فروشنده جزء],isnull(PSD.PdTel,'') as [تلفن فروشنده جزء] ,isnull(PSD.PdMobile,'') as [همراه فروشنده جزء],isnull(PSD.PdSMS,'') as [پیامک فروشنده جزء],isnull(PSD.PdAddress,'') as [آدرس فروشنده جزء]    " + vbCrLf + _
            "		,PB.PCode as [کد خریدار],PB.PName as [نام خریدار],PB.PFamily as [فامیل خریدار],PB.PFamily+' '+PB.PName as [نام کامل خریدار],PB.PFather as [پدر خریدار],PB.PTel as [تلفن خریدار] ,PB.PMobile as [همراه خریدار],PB.PSMS as [پیامک خریدار],PB.PAddress as [آدرس خریدار],PBC.CityName as [شهرستان خریدار],PB.pNumHesab as [شماره حساب خریدار]    " + vbCrLf + _
            "		,isnull(PBD.PdId,0) as [BuyDetailRef],isnull(PBD.PdName,'') as [نام خريدار جزء],isnull(PBD.PdFamily,'') as [فامیل خريدار جزء],isnull(PBD.PdTel,'') as [تلفن خريدار جزء] ,isnull(PBD.PdMobile,'') as [همراه خريدار جزء],isnull(PBD.PdSMS,'') as [پیامک خريدار جزء],isnull(PBD.PdAddress,'') as [آدرس خريدار جزء]    " + vbCrLf + _
            "		,NumberMachine as [شماره ماشین],CarType as [نوع ماشين],DriverName as [نام راننده],DriverTel as [تلفن راننده]    " + vbCrLf + _
            "		,BlankWeight as [وزن خالی],FullWeight as [وزن پر],NaKhales as [ناخالص],Oft as [افت],Zaye as [رطوبت],Kosoor as [کسور],Khales as [وزن خالص]    " + vbCrLf + _
            "		,Dastmozd as [دستمزد],Fi as [فی],HazinehBascule as [هزینه باسکول],PerMaliat,Maliat as [مالیات],TotalMablag as [مبلغ] ,ChapersRef,ISNULL(Chap.ChName,'') as 'دروگر',Tozihat as [توضيحات]      " + vbCrLf + _
            "		,isnull(KC.KbName,'') as [ثبت كننده],isnull(KM.KbName,'') as [تغيير دهنده] ,Pic as [Picture]   " + vbCrLf + _
            "				  FROM Com.Bascule LEFT OUTER JOIN Com.Ware ON WareRef=WId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PS ON PersonSaleRef=PS.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.City as PSC ON PS.CityRef=PSC.CityId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PSD ON PersonSaleDetailRef=PSD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PB ON PersonBuyRef=PB.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.City as PBC ON PB.CityRef=PBC.CityId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PBD ON PersonBuyDetailRef=PBD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Karbar as KC ON KC.KbId=Com.Bascule.CreatorRef     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Karbar as KM ON KM.KbId=Com.Bascule.ModifyRef     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Chapers as Chap ON ChapersRef=Chap.ChId    " + vbCrLf + _
            "   WHERE BId=@BId     " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        'UpDate  '/Com.Config
        Run("update Com.Config SET UpdateDate='1402/09/17'")
        ' Stamp for this step, written unconditionally like the earlier ones.
        Run("update Com.Config SET Version='10.11'")
    End Sub
    ''' <summary>
    ''' Introduces Com.CarType as a lookup table with one default row and links cars and records to
    ''' it through CarTypeRef. It adds an outgoing SMS text to Com.Config and redefines the car,
    ''' record and list procedures. It also adds spBasculeListView.
    ''' </summary>
    Private Sub UpDate_1011_to_1012()
        Dim SqlStr As String = Nothing
        'CarType Table
        SqlStr = "CREATE Table Com.CarType(   " + vbCrLf + _
           "	[CtId] [int] IDENTITY(1,1) NOT NULL,   " + vbCrLf + _
           "	[CtName] [nvarchar](50) NOT NULL,   " + vbCrLf + _
           "	[CtActive] [bit] NOT NULL   " + vbCrLf + _
           ") "
        ' The default row is inserted only when the table was just created, so replays add no
        ' duplicates. With IDENTITY(1,1) on a new table, that row receives CtId 1, the value the
        ' backfills below assign.
        If Run(SqlStr) Then
            Run("insert into Com.CarType (CtName,CtActive) values ('سایر',1)")
        End If
        'Car Type 
        If Run("Alter Table Com.cars Add CarTypeRef int") Then
            ' Cars without a type are pointed at CtId 1, the default row, before the column
            ' becomes NOT NULL.
            Run("Update Com.Cars Set CarTypeRef=1 Where CarTypeRef is null ")
            Run("Alter Table Com.Cars Alter Column CarTypeRef int NOT NULL")
        End If
        ' CarType  Bascule
        If Run("Alter Table Com.Bascule Add CarTypeRef int") Then
            ' Every existing record gets CarTypeRef 1 as well. No WHERE clause is needed because
            ' the column has just been added and is NULL on every row.
            Run("Update Com.Bascule SET CarTypeRef=1 ")
            Run("Alter Table Com.Bascule Alter Column CarTypeRef int NOT NULL")
        End If
        'SMSText Config
        Run("Alter Table Com.Config Alter Column SMSUserName nvarchar(150) NOT NULL")
        ' Unlike the guarded blocks, this overwrites SMSText on every run, replacing whatever text
        ' was stored there. The ALTER of SMSUserName to nvarchar(150) NOT NULL just above also
        ' runs unguarded each time.
        Run("update Com.Config Set SMSText='مشتري گرامي مقدار%وزن خالص% کيلو %نام کالا% تخلیه گردید.'")
        ' SMSTextOut is filled with a default message and then made NOT NULL. On replays the ALTER
        ' fails, so an edited text is kept.
        If Run("Alter Table Com.Config Add SMSTextOut nvarchar(800)") Then
            Run("update Com.Config Set SMSTextOut='مشتري گرامي مقدار%وزن خالص% کيلو %نام کالا% جهت شما ارسال شد.'")
            Run("Alter Table Com.Config Alter Column SMSTextOut nvarchar(800) NOT NULL")
        End If
        '************************************
        'spCarTypeAdd
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spCarTypeAdd]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        " drop procedure [Com].[spCarTypeAdd] "
        If Run(SqlStr) Then
            ' Inserts a car type and returns its new CtId via @@IDENTITY.
            SqlStr = "CREATE PROCEDURE [Com].[spCarTypeAdd]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@CtName nvarchar(50),    " + vbCrLf + _
            "	@CtActive bit    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "INSERT INTO Com.CarType(CtName,CtActive ) VALUES (@CtName,@CtActive);    " + vbCrLf + _
            "	SELECT CtId FROM Com.CarType WHERE (CtId = @@IDENTITY);    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If
        '****************spCarTypeUpdate
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spCarTypeUpdate]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        " drop procedure [Com].[spCarTypeUpdate]"
        If Run(SqlStr) Then
            ' Updates name and active flag for @CtId and returns the row.
            SqlStr = "CREATE PROCEDURE [Com].[spCarTypeUpdate]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@CtName nvarchar(50),    " + vbCrLf + _
            "	@CtActive bit,    " + vbCrLf + _
            "	@CtId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "UPDATE Com.CarType SET CtName=@CtName ,CtActive=@CtActive   WHERE (CtId = @CtId) ;    " + vbCrLf + _
            "	SELECT * FROM Com.CarType WHERE (CtId = @CtId);    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If
        '***************spCarTypeRemove
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spCarTypeRemove]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        " drop procedure [Com].[spCarTypeRemove]"
        If Run(SqlStr) Then
            ' Deletes by CtId without checking for cars or records that use it. Those keep their
            ' CarTypeRef, and the CT join in the list and info procedures then returns NULL for
            ' the type name.
            SqlStr = "CREATE PROCEDURE [Com].[spCarTypeRemove]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@CtId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            " 	DELETE FROM Com.CarType WHERE (CtId = @CtId);    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        'spCarsAdd
        '**** Add car type
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spCarsAdd]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        " drop procedure [Com].[spCarsAdd] "
        If Run(SqlStr) Then
            ' @CarTypeRef is now required and stored next to the free-text CType. The Com.Cars
            ' column is NOT NULL, so the value passed must not be NULL.
            SqlStr = "CREATE PROCEDURE [Com].[spCarsAdd]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@CCode bigint,    " + vbCrLf + _
            "	@CNumber nvarchar(50),    " + vbCrLf + _
            "	@CarTypeRef int,    " + vbCrLf + _
            "	@CType nvarchar(50),    " + vbCrLf + _
            "	@CDriverName nvarchar(50),    " + vbCrLf + _
            "	@CDriverTel nvarchar(50),    " + vbCrLf + _
            "	@CBlankWeight int,    " + vbCrLf + _
            "	@CActive bit    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "INSERT INTO Com.Cars(CNumber,CType,CDriverName,CDriverTel,CPic,CActive,CCode,CBlankWeight,CarTypeRef ) VALUES (@CNumber,@CType,@CDriverName,@CDriverTel,'null',@CActive,@CCode,@CBlankWeight,@CarTypeRef);    " + vbCrLf + _
            "	SELECT CId FROM Com.Cars WHERE (CId = @@IDENTITY);    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If
        '*****
        'spCarsUpdate
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spCarsUpdate]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
         " drop procedure [Com].[spCarsUpdate] "
        If Run(SqlStr) Then
            ' Updates CarTypeRef together with the other car columns and returns the car's full
            ' row.
            SqlStr = "CREATE PROCEDURE [Com].[spCarsUpdate]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@CCode bigint,    " + vbCrLf + _
            "	@CNumber nvarchar(50),    " + vbCrLf + _
            "	@CarTypeRef int,    " + vbCrLf + _
            "	@CType nvarchar(50),    " + vbCrLf + _
            "	@CDriverName nvarchar(50),    " + vbCrLf + _
            "	@CDriverTel nvarchar(50),    " + vbCrLf + _
            "	@CBlankWeight int,    " + vbCrLf + _
            "	@CActive bit,    " + vbCrLf + _
            "	@CId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "UPDATE Com.Cars SET CCode=@CCode,CNumber=@CNumber ,CarTypeRef=@CarTypeRef,CType=@CType ,CDriverName=@CDriverName ,CDriverTel=@CDriverTel,CBlankWeight=@CBlankWeight ,CActive=@CActive   WHERE (CId = @CId) ;    " + vbCrLf + _
            "	SELECT * FROM Com.Cars WHERE (CId = @CId);    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        'spBasculeSave
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeSave]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        " drop procedure [Com].[spBasculeSave]"
        If Run(SqlStr) Then
            ' Adds @CarTypeRef to both the insert and the update branch. Because the column is NOT
            ' NULL, an insert with a NULL value fails. Otherwise this follows the same
            ' insert-or-update rule and defaultless parameters as the 10.10 definition.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeSave]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@BYear int ,    " + vbCrLf + _
            "	@BNumber int ,    " + vbCrLf + _
            "	@BDate char (10)  ,    " + vbCrLf + _
            "	@BTime char (8)  ,    " + vbCrLf + _
            "	@BTimeKhoroj char (8)  ,    " + vbCrLf + _
            "	@WareRef int ,    " + vbCrLf + _
            "	@PersonSaleRef int ,    " + vbCrLf + _
            "	@PersonSaleDetailRef int ,    " + vbCrLf + _
            "	@PersonBuyRef int ,    " + vbCrLf + _
            "	@PersonBuyDetailRef int ,    " + vbCrLf + _
            "	@CarRef int ,    " + vbCrLf + _
            "	@NumberMachine nvarchar (50)  ,    " + vbCrLf + _
            "	@CarTypeRef int,    " + vbCrLf + _
            "	@CarType nvarchar(50),    " + vbCrLf + _
            "	@DriverName nvarchar (50)  ,    " + vbCrLf + _
            "	@DriverTel nvarchar (50)  ,    " + vbCrLf + _
            "	@BlankWeight int ,    " + vbCrLf + _
            "	@FullWeight int ,    " + vbCrLf + _
            "	@NaKhales int ,    " + vbCrLf + _
            "	@Oft float ,    " + vbCrLf + _
            "	@Zaye float ,    " + vbCrLf + _
            "	@Kosoor float ,    " + vbCrLf + _
            "	@Khales float ,    " + vbCrLf + _
            "	@Dastmozd int  ,    " + vbCrLf + _
            "	@Fi int ,    " + vbCrLf + _
            "	@HazinehBascule int ,    " + vbCrLf + _
            "	@PerMaliat float,    " + vbCrLf + _
            "	@Maliat bigint,    " + vbCrLf + _
            "	@TotalMablag bigint ,    " + vbCrLf + _
            "	@InOutRef int ,    " + vbCrLf + _
            "	@TypeSaleRef int ,    " + vbCrLf + _
            "	@HavalehRef int ,    " + vbCrLf + _
            "	@TedadKiseh int ,    " + vbCrLf + _
            "	@ChapersRef int,    " + vbCrLf + _
            "	@Tozihat nvarchar (150)  ,    " + vbCrLf + _
            "	@UserRef int,    " + vbCrLf + _
            "	@BId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "if @BId <= 0     " + vbCrLf + _
            "  begin    " + vbCrLf + _
            "		INSERT INTO Com.Bascule(BYear,BNumber,BDate,BTime,WareRef,PersonSaleRef,PersonBuyRef,NumberMachine,CarRef,DriverName,DriverTel,BlankWeight,FullWeight,NaKhales,Oft,Zaye,Kosoor,Khales,Dastmozd,Fi,HazinehBascule,TotalMablag,InOutRef,TypeSaleRef,HavalehRef,TedadKiseh,Tozihat,SMSStat,Pic,PersonbuyDetailRef,PersonSaleDetailRef,CreatorRef,ModifyRef,BPrintNum,BTimeKhoroj,CarType,ChapersRef ,PerMaliat,Maliat,CarTypeRef)     " + vbCrLf + _
            "		       VALUES (@BYear,@BNumber,@BDate,@BTime,@WareRef,@PersonSaleRef,@PersonBuyRef,@NumberMachine,@CarRef,@DriverName,@DriverTel,@BlankWeight,@FullWeight,@NaKhales,@Oft,@Zaye,@Kosoor,@Khales,@Dastmozd,@Fi,@HazinehBascule,@TotalMablag,@InOutRef,@TypeSaleRef,@HavalehRef,@TedadKiseh,@Tozihat,0,'null',@PersonbuyDetailRef,@PersonSaleDetailRef,@UserRef,0,0,@BTimeKhoroj,@CarType,@ChapersRef,@PerMaliat,@Maliat,@CarTypeRef);    " + vbCrLf + _
            "		SET @BId=@@IDENTITY     " + vbCrLf + _
            "  end    " + vbCrLf + _
            "else    " + vbCrLf + _
            "  begin    " + vbCrLf + _
            "	  UPDATE Com.Bascule SET BYear=@BYear,BNumber=@BNumber,BDate=@BDate,BTime=@BTime,BTimeKhoroj=@BTimeKhoroj ,WareRef=@WareRef,PersonSaleRef=@PersonSaleRef,PersonSaleDetailRef=@PersonSaleDetailRef,PersonBuyRef=@PersonBuyRef,PersonBuyDetailRef=@PersonBuyDetailRef,NumberMachine=@NumberMachine,CarTypeRef=@CarTypeRef ,CarType=@CarType ,CarRef=@CarRef,DriverName=@DriverName,DriverTel=@DriverTel,BlankWeight=@BlankWeight,FullWeight=@FullWeight,NaKhales=@NaKhales,Oft=@Oft,Zaye=@Zaye,Kosoor=@Kosoor,Khales=@Khales,Dastmozd=@Dastmozd,Fi=@Fi,HazinehBascule=@HazinehBascule,PerMaliat=@PerMaliat,Maliat=@Maliat,TotalMablag=@TotalMablag,InOutRef=@InOutRef,TypeSaleRef=@TypeSaleRef,HavalehRef=@HavalehRef,TedadKiseh=@TedadKiseh,ChapersRef=@ChapersRef ,Tozihat=@Tozihat,ModifyRef=@UserRef  Where BId=@BId      " + vbCrLf + _
            "  end    " + vbCrLf + _
            "	    " + vbCrLf + _
            "	SELECT BId FROM Com.Bascule WHERE (BId = @BId );    " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If
        'spBasculeInfo
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeInfo]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
         " drop procedure [Com].[spBasculeInfo] "
        If Run(SqlStr) Then
            ' The car type label now comes from Com.CarType through CarTypeRef, and the free-text
            ' CarType moves to a separate column. A CarTypeRef without a matching CarType row
            ' gives a NULL label.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeInfo]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@BId int    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "Select BYear,BNumber as [شماره],BDate as [تاریخ],BTime as [ساعت],BTimeKhoroj as [ساعت خروج],WName as [نام کالا],WCorn,TedadKiseh as [تعداد کیسه]     " + vbCrLf + _
            "		,case when InOutRef=0 then 'ورودی' when InOutRef=1 then 'خروجی' else 'توزین' end as [نوع]    " + vbCrLf + _
            "		,case when TypeSaleRef=0 then 'نقدی' when TypeSaleRef=1 then 'مدتی'  when TypeSaleRef=2 then 'امانی' else 'دولتی' end as [نحوه پرداخت]    " + vbCrLf + _
            "		,PS.PCode as [کد فروشنده],PS.PName as [نام فروشنده],PS.PFamily as [فامیل فروشنده],PS.PFather as [پدر فروشنده],PS.PFamily+' '+PS.PName as [نام کامل فروشنده],PS.PTel as [تلفن فروشنده] ,PS.PMobile as [همراه فروشنده],PS.PSMS as [پیامک فروشنده],PS.PAddress as [آدرس فروشنده],PSC.CityName as [شهرستان فروشنده],PS.pNumHesab as [شماره حساب فروشنده]    " + vbCrLf + _
            "		,isnull(PSD.PdId,0) as [SaleDetailRef],isnull(PSD.PdName,'') as [نام فروشنده جزء],isnull(PSD.PdFamily,'') as [فامیل فروشنده جزء],isnull(PSD.PdTel,'') as [تلفن فروشنده جزء] ,isnull(PSD.PdMobile,'') as [همراه فروشنده جزء],isnull(PSD.PdSMS,'') as [پیامک فروشنده جزء],isnull(PSD.PdAddress,'') as [آدرس فروشنده جزء]    " + vbCrLf + _
            "		,PB.PCode as [کد خریدار],PB.PName as [نام خریدار],PB.PFamily as [فامیل خریدار],PB.PFamily+' '+PB.PName as [نام کامل خریدار],PB.PFather as [پدر خریدار],PB.PTel as [تلفن خریدار] ,PB.PMobile as [همراه خریدار],PB.PSMS as [پیامک خریدار],PB.PAddress as [آدرس خریدار],PBC.CityName as [شهرستان خریدار],PB.pNumHesab as [شماره حساب خریدار]    " + vbCrLf + _
            "		,isnull(PBD.PdId,0) as [BuyDetailRef],isnull(PBD.PdName,'') as [نام خريدار جزء],isnull(PBD.PdFamily,'') as [فامیل خريدار جزء],isnull(PBD.PdTel,'') as [تلفن خريدار جزء] ,isnull(PBD.PdMobile,'') as [همراه خريدار جزء],isnull(PBD.PdSMS,'') as [پیامک خريدار جزء],isnull(PBD.PdAddress,'') as [آدرس خريدار جزء]    " + vbCrLf + _
            "		,NumberMachine as [شماره ماشین],CT.CtName as [نوع ماشين],CarType as [شرح ماشين],DriverName as [نام راننده],DriverTel as [تلفن راننده]    " + vbCrLf + _
            "		,BlankWeight as [وزن خالی],FullWeight as [وزن پر],NaKhales as [ناخالص],Oft as [افت],Zaye as [رطوبت],Kosoor as [کسور],Khales as [وزن خالص]    " + vbCrLf + _
            "		,Dastmozd as [دستمزد],Fi as [فی],HazinehBascule as [هزینه باسکول],PerMaliat,Maliat as [مالیات],TotalMablag as [مبلغ] ,ChapersRef,ISNULL(Chap.ChName,'') as 'دروگر',Tozihat as [توضيحات]      " + vbCrLf + _
            "		,isnull(KC.KbName,'') as [ثبت كننده],isnull(KM.KbName,'') as [تغيير دهنده],Pic as [Picture]    " + vbCrLf + _
            "				  FROM Com.Bascule LEFT OUTER JOIN Com.Ware ON WareRef=WId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PS ON PersonSaleRef=PS.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.City as PSC ON PS.CityRef=PSC.CityId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PSD ON PersonSaleDetailRef=PSD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PB ON PersonBuyRef=PB.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.City as PBC ON PB.CityRef=PBC.CityId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PBD ON PersonBuyDetailRef=PBD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Karbar as KC ON KC.KbId=Com.Bascule.CreatorRef     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Karbar as KM ON KM.KbId=Com.Bascule.ModifyRef     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Chapers as Chap ON ChapersRef=Chap.ChId    " + vbCrLf + _
            "							LEFT OUTER JOIN Com.CarType  as CT ON CarTypeRef=CT.CtId    " + vbCrLf + _
            "   WHERE BId=@BId     " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If
        'spBasculeList
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeList]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        " drop procedure [Com].[spBasculeList]"
        If Run(SqlStr) Then
            ' Same CarType split as spBasculeInfo, and CT.CtId is returned under the CarTypeRef
            ' alias. A record whose type row was removed therefore shows NULL there instead of its
            ' stored reference.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeList]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@AzDate char(10),    " + vbCrLf + _
            "	@TaDate char(10)    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "Select BYear,BNumber as [شماره],BDate as [تاریخ],BTime as [ساعت],BTimeKhoroj as [ساعت خروج],WareRef,GroupRef as [KalaGroupRef],GName as [گروه کالا],WName as [نام کالا],WCorn,TedadKiseh as [تعداد کیسه]     " + vbCrLf + _
            "		,InOutRef,case when InOutRef=0 then 'ورودی' when InOutRef=1 then 'خروجی' else 'توزین' end as [نوع]    " + vbCrLf + _
            "		,TypeSaleRef,case when TypeSaleRef=0 then 'نقدی' when TypeSaleRef=1 then 'مدتی'  when TypeSaleRef=2 then 'امانی' else 'دولتی' end as [نحوه پرداخت]    " + vbCrLf + _
            "		,PS.PId as [SaleRef],PS.PCode as [کد فروشنده],PS.PName as [نام فروشنده],PS.PFamily as [فامیل فروشنده],PS.PFather as [پدر فروشنده],PS.PFamily+' '+PS.PName as [نام کامل فروشنده],PS.PTel as [تلفن فروشنده] ,PS.PMobile as [همراه فروشنده],PS.PSMS as [پیامک فروشنده],PS.PAddress as [آدرس فروشنده],PS.pNumHesab as [شماره حساب فروشنده]    " + vbCrLf + _
            "		,isnull(PSD.PdId,0) as [SaleDetailRef],isnull(PSD.PdName,'') as [نام فروشنده جزء],isnull(PSD.PdFamily,'') as [فامیل فروشنده جزء],isnull(PSD.PdTel,'') as [تلفن فروشنده جزء] ,isnull(PSD.PdMobile,'') as [همراه فروشنده جزء],isnull(PSD.PdSMS,'') as [پیامک فروشنده جزء],isnull(PSD.PdAddress,'') as [آدرس فروشنده جزء]    " + vbCrLf + _
            "		,PB.PId as [BuyRef],PB.PCode as [کد خریدار],PB.PName as [نام خریدار],PB.PFamily as [فامیل خریدار],PB.PFamily+' '+PB.PName as [نام کامل خریدار],PB.PFather as [پدر خریدار],PB.PTel as [تلفن خریدار] ,PB.PMobile as [همراه خریدار],PB.PSMS as [پیامک خریدار],PB.PAddress as [آدرس خریدار],PB.pNumHesab as [شماره حساب خریدار]    " + vbCrLf + _
            "		,isnull(PBD.PdId,0) as [BuyDetailRef],isnull(PBD.PdName,'') as [نام خريدار جزء],isnull(PBD.PdFamily,'') as [فامیل خريدار جزء],isnull(PBD.PdTel,'') as [تلفن خريدار جزء] ,isnull(PBD.PdMobile,'') as [همراه خريدار جزء],isnull(PBD.PdSMS,'') as [پیامک خريدار جزء],isnull(PBD.PdAddress,'') as [آدرس خريدار جزء]    " + vbCrLf + _
            "		,CarRef,NumberMachine as [شماره ماشین],CT.CtId as [CarTypeRef],CT.CtName as [نوع ماشين],CarType as [شرح ماشين],DriverName as [نام راننده],DriverTel as [تلفن راننده]    " + vbCrLf + _
            "		,BlankWeight as [وزن خالی],FullWeight as [وزن پر],NaKhales as [ناخالص],Oft as [افت],Zaye as [رطوبت],Kosoor as [کسور],Khales as [وزن خالص]    " + vbCrLf + _
            "		,Dastmozd as [دستمزد],Fi as [فی],HazinehBascule as [هزینه باسکول],PerMaliat,Maliat as [مالیات],TotalMablag as [مبلغ]  ,ChapersRef,ISNULL(Chap.ChName,'') as 'دروگر',Tozihat as [توضيحات]		      " + vbCrLf + _
            "				  FROM Com.Bascule LEFT OUTER JOIN Com.Ware ON WareRef=WId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.KalaGroup ON Com.Ware.GroupRef = Com.KalaGroup.GId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PS ON PersonSaleRef=PS.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PSD ON PersonSaleDetailRef=PSD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PB ON PersonBuyRef=PB.PId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PBD ON PersonBuyDetailRef=PBD.PdId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Chapers as Chap ON ChapersRef=Chap.ChId     " + vbCrLf + _
            "							LEFT OUTER JOIN Com.CarType  as CT ON CarTypeRef=CT.CtId    " + vbCrLf + _
            "				   WHERE BDate>=@AzDate and BDate <= @TaDate      " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        '***********************************************************'
        '*spBasculeListView
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeListView]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)      " + vbCrLf + _
         " drop procedure [Com].[spBasculeListView] "
        If Run(SqlStr) Then
            ' Returns every record joined with its full Com.Ware row, together with a direction
            ' label, creator and modifier names, and seller and buyer full names, newest BId
            ' first. Missing user rows give empty names through isnull, while a missing person
            ' gives NULL.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeListView]      " + vbCrLf + _
            "(      " + vbCrLf + _
            "	@CurYear as int      " + vbCrLf + _
            ")      " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION      " + vbCrLf + _
            "AS      " + vbCrLf + _
            "	SET NOCOUNT OFF;      " + vbCrLf + _
            "SELECT Com.Bascule.*,Com.Ware.*,case When InOutRef=0 then 'ورودی' when InOutRef=1 then 'خروجی' else 'توزین' end as TypeName      " + vbCrLf + _
            "                                ,isnull(CR.KbName,'') as [Creator],isnull(MO.KbName,'') as [Modifyer]       " + vbCrLf + _
            "                                ,PS.PFamily+' '+PS.PName as [SaleName]      " + vbCrLf + _
            "                                ,PB.PFamily+' '+PB.PName as [BuyName]      " + vbCrLf + _
            "                                 From Com.Bascule LEFT OUtER JOIN Com.Ware ON WareRef=Com.Ware.WId       " + vbCrLf + _
            "                                    LEFT OUTER JOIN Com.Karbar as CR ON CreatorRef=CR.KbId       " + vbCrLf + _
            "                                    LEFT OUTER JOIN Com.Karbar as MO ON ModifyRef=MO.KbId       " + vbCrLf + _
            "									LEFT OUTER JOIN Com.Person as PS ON PersonSaleRef=PS.PId       " + vbCrLf + _
            "									LEFT OUTER JOIN Com.Person as PB ON PersonBuyRef=PB.PId       " + vbCrLf + _
            "                                 ORDER BY BId DESC         " + vbCrLf + _
            "      " + vbCrLf + _
            " "
            ' Created with the same drop-then-create pairing as the other procedures, so it is
            ' replaced wholesale on every run.
            Run(SqlStr)

        End If
        '****************************************
        'UpDate  '/Com.Config
        Run("update Com.Config SET UpdateDate='1404/02/20'")
        ' Stamp for this step, written unconditionally like the earlier ones.
        Run("update Com.Config SET Version='10.12'")
    End Sub

    ''' <summary>
    ''' Only redefines spBasculeList, then stamps 10.13 in Com.Config.
    ''' </summary>
    Private Sub UpDate_1012_to_1013()
        Dim SqlStr As String = Nothing

        'spBasculeList
        SqlStr = "if exists (select * from dbo.sysobjects where id = object_id(N'[Com].[spBasculeList]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)    " + vbCrLf + _
        " drop procedure [Com].[spBasculeList]"
        If Run(SqlStr) Then
            ' Same columns as the 10.12 list, with BId added as the first column, so each listed
            ' row carries its record id.
            SqlStr = "CREATE PROCEDURE [Com].[spBasculeList]    " + vbCrLf + _
            "(    " + vbCrLf + _
            "	@AzDate char(10),    " + vbCrLf + _
            "	@TaDate char(10)    " + vbCrLf + _
            ")    " + vbCrLf + _
            "WITH RECOMPILE , ENCRYPTION    " + vbCrLf + _
            "AS    " + vbCrLf + _
            "	SET NOCOUNT OFF;    " + vbCrLf + _
            "Select BId,BYear,BNumber as [شماره],BDate as [تاریخ],BTime as [ساعت],BTimeKhoroj as [ساعت خروج],WareRef,GroupRef as [KalaGroupRef],GName as [گروه کالا],WName as [نام کالا],WCorn,TedadKiseh as [تعداد کیسه]       " + vbCrLf + _
            "		,InOutRef,case when InOutRef=0 then 'ورودی' when InOutRef=1 then 'خروجی' else 'توزین' end as [نوع]      " + vbCrLf + _
            "		,TypeSaleRef,case when TypeSaleRef=0 then 'نقدی' when TypeSaleRef=1 then 'مدتی'  when TypeSaleRef=2 then 'امانی' else 'دولتی' end as [نحوه پرداخت]      " + vbCrLf + _
            "		,PS.PId as [SaleRef],PS.PCode as [کد فروشنده],PS.PName as [نام فروشنده],PS.PFamily as [فامیل فروشنده],PS.PFather as [پدر فروشنده],PS.PFamily+' '+PS.PName as [نام کامل فروشنده],PS.PTel as [تلفن فروشنده] ,PS.PMobile as [همراه فروشنده],PS.PSMS as [پیامک فروشنده],PS.PAddress as [آدرس فروشنده],PS.pNumHesab as [شماره حساب فروشنده]      " + vbCrLf + _
            "		,isnull(PSD.PdId,0) as [SaleDetailRef],isnull(PSD.PdName,'') as [نام فروشنده جزء],isnull(PSD.PdFamily,'') as [فامیل فروشنده جزء],isnull(PSD.PdTel,'') as [تلفن فروشنده جزء] ,isnull(PSD.PdMobile,'') as [همراه فروشنده جزء],isnull(PSD.PdSMS,'') as [پیامک فروشنده جزء],isnull(PSD.PdAddress,'') as [آدرس فروشنده جزء]      " + vbCrLf + _
            "		,PB.PId as [BuyRef],PB.PCode as [کد خریدار],PB.PName as [نام خریدار],PB.PFamily as [فامیل خریدار],PB.PFamily+' '+PB.PName as [نام کامل خریدار],PB.PFather as [پدر خریدار],PB.PTel as [تلفن خریدار] ,PB.PMobile as [همراه خریدار],PB.PSMS as [پیامک خریدار],PB.PAddress as [آدرس خریدار],PB.pNumHesab as [شماره حساب خریدار]      " + vbCrLf + _
            "		,isnull(PBD.PdId,0) as [BuyDetailRef],isnull(PBD.PdName,'') as [نام خريدار جزء],isnull(PBD.PdFamily,'') as [فامیل خريدار جزء],isnull(PBD.PdTel,'') as [تلفن خريدار جزء] ,isnull(PBD.PdMobile,'') as [همراه خريدار جزء],isnull(PBD.PdSMS,'') as [پیامک خريدار جزء],isnull(PBD.PdAddress,'') as [آدرس خريدار جزء]      " + vbCrLf + _
            "		,CarRef,NumberMachine as [شماره ماشین],CT.CtId as [CarTypeRef],CT.CtName as [نوع ماشين],CarType as [شرح ماشين],DriverName as [نام راننده],DriverTel as [تلفن راننده]      " + vbCrLf + _
            "		,BlankWeight as [وزن خالی],FullWeight as [وزن پر],NaKhales as [ناخالص],Oft as [افت],Zaye as [رطوبت],Kosoor as [کسور],Khales as [وزن خالص]      " + vbCrLf + _
            "		,Dastmozd as [دستمزد],Fi as [فی],HazinehBascule as [هزینه باسکول],PerMaliat,Maliat as [مالیات],TotalMablag as [مبلغ]  ,ChapersRef,ISNULL(Chap.ChName,'') as 'دروگر',Tozihat as [توضيحات]		        " + vbCrLf + _
            "				  FROM Com.Bascule LEFT OUTER JOIN Com.Ware ON WareRef=WId       " + vbCrLf + _
            "							LEFT OUTER JOIN Com.KalaGroup ON Com.Ware.GroupRef = Com.KalaGroup.GId       " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PS ON PersonSaleRef=PS.PId       " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PSD ON PersonSaleDetailRef=PSD.PdId       " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Person as PB ON PersonBuyRef=PB.PId       " + vbCrLf + _
            "							LEFT OUTER JOIN Com.PersonDetail as PBD ON PersonBuyDetailRef=PBD.PdId       " + vbCrLf + _
            "							LEFT OUTER JOIN Com.Chapers as Chap ON ChapersRef=Chap.ChId       " + vbCrLf + _
            "							LEFT OUTER JOIN Com.CarType  as CT ON CarTypeRef=CT.CtId      " + vbCrLf + _
            "				   WHERE BDate>=@AzDate and BDate <= @TaDate        " + vbCrLf + _
            "    " + vbCrLf + _
            " "
            Run(SqlStr)
        End If

        'UpDate  '/Com.Config
        Run("update Com.Config SET UpdateDate='1405/01/30'")
        ' Last stamp in the chain. After a full run Com.Config reads 10.13, which the version gate
        ' in UpDateProgram still accepts, so the update can be started again on the same database.
        Run("update Com.Config SET Version='10.13'")
    End Sub
End Class
