' Drives the program's administration screens end to end as xUnit facts. Each database test first
' calls SignedInCompany.Ensure, then opens real WinForms and DevExpress screens, presses their
' buttons and reads back what they stored, often with its own SqlCommand. Dialogs and message
' boxes the screens raise are handled by WinForms timers that tick while a modal loop or DoEvents
' pumps messages. Boxes notes each new window's caption and texts and closes it, while per-test
' timers fill in, tick or answer particular windows. Private members are reached by reflection or
' through Member. Process-wide values such as the licence answer, the module's User and
' SystemTypeName, and the skin are set for a test and put back in a Finally, and rows a test
' inserts with its own SqlCommand are deleted there too.
Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' Administration tasks as a signed-in admin runs them, on a company made from the template on the SQL Server stand-in.
Public Class AdminTests
    ''' <summary>Runs act, closing and noting (caption: text) each window it opens, but the screens of the given types.</summary>
    Private Shared Function Boxes(act As Action, ParamArray screens As Type()) As List(Of String)
        ' Windows already open before act runs are never closed by the timer; only windows that
        ' act brings up are noted.
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        ' When act is a delegate to a form's method, such as AddressOf setting.Show, its Target is
        ' that form; adding it to the list keeps a screen that act itself shows from being taken
        ' for a box and closed.
        Dim target = TryCast(act.Target, Form)
        If target IsNot Nothing Then before.Add(target)
        Dim opened As New List(Of String)
        ' A WinForms Timer raises Tick only on this thread while messages are pumped: inside the
        ' modal loop of a ShowDialog or MessageBox that act opens, or in DoEvents. So each box act
        ' raises is closed from within its own loop and act then resumes. The 100 ms interval
        ' bounds how long a box stays up.
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' Windows whose type is in screens are left open for the
                                        ' caller to use. ToList takes a copy first because closing
                                        ' a form changes Application.OpenForms while the loop
                                        ' runs.
                                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) Not before.Contains(o) AndAlso Not screens.Contains(o.GetType())).ToList()
                                            ' A message window's text can sit in a private String
                                            ' field as well as in its labels, so both are joined
                                            ' with semicolons; Texts adds every nested control's
                                            ' text, depth-first.
                                            Dim text = String.Join(";", f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))).Concat(Texts(f)))
                                            ' Each entry reads "caption: texts", which is why
                                            ' callers test entries with Contains, or with
                                            ' StartsWith when they mean the caption.
                                            opened.Add(f.Text & ": " & CStr(text))
                                            f.Close()
                                        Next
                                    End Sub
            closer.Start()
            ' act runs only after the timer has started, so boxes shown before act returns are
            ' handled; the single DoEvents afterwards pumps once more so a tick that is already
            ' due can still fire.
            act()
            Application.DoEvents()
        End Using
        ' The timer is disposed at End Using, so a box that opens after Boxes has returned is no
        ' longer closed by it.
        Return opened
    End Function

    ''' <summary>
    ''' Yields each child's Text before the texts of that child's own children, depth-first, but
    ''' never the Text of c itself; callers add a form's caption separately.
    ''' </summary>
    Friend Shared Function Texts(c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x.Text}.Concat(Texts(x)))
    End Function

    ''' <summary>
    ''' Searches every nested container and insists on exactly one match, so a missing name and a
    ''' duplicated name both throw. The message notes when the form is disposed, which tells a
    ''' screen that closed itself apart from one that lacks the control.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Dim found = form.Controls.Find(name, True)
        If found.Length <> 1 Then Throw New InvalidOperationException(form.Name & " has no " & name & (If(form.IsDisposed, " (closed)", "")))
        ' CType throws InvalidCastException when the single match is not a T.
        Return CType(found(0), T)
    End Function

    ''' <summary>
    ''' Find(Of Button) casts to the WinForms Button, so the DevExpress SimpleButtons in this file
    ''' are pressed through Member or Find(Of SimpleButton) instead.
    ''' </summary>
    Private Shared Sub Click(form As Form, name As String)
        Find(Of Button)(form, name).PerformClick()
    End Sub

    <Fact>
    Public Sub SettingsSavedInTheSettingsScreenAreReadBackAndSetTheStatementsStart()
        ' Called first in every database test, so the shared company is in place before any screen
        ' is made.
        SignedInCompany.Ensure()
        Dim setting As New FrmSetting()
        ' Show is not modal, so Boxes returns once the form has loaded. Any box its load raised is
        ' noted in shown and closed, while the form itself survives because it is the delegate's
        ' Target.
        Dim shown = Boxes(AddressOf setting.Show)
        ' A screen that closes itself while loading ends up disposed; the noted boxes then go into
        ' the failure message to show why.
        Assert.False(setting.IsDisposed, String.Join(" | ", shown))
        Dim year = Find(Of DevExpress.XtraEditors.DateEdit)(setting, "YearStartDate")
        Dim start = year.EditValue
        ' An empty year start is the first save tried, and it must be refused with the screen's
        ' message about the year.
        year.EditValue = Nothing
        Assert.Contains(Boxes(Sub() Click(setting, "btn_save")), Function(b) b.Contains("العام المالي"))
        ' A year starting a month later, and the gift option turned over.
        Dim later = CDate(start).AddMonths(1)
        ' AddMonths keeps the day where it can and clamps otherwise: a start of 1 January gives 1
        ' February, while 31 January gives the last day of February.
        year.EditValue = later
        Dim gift = Find(Of DevExpress.XtraEditors.ToggleSwitch)(setting, "AllowGift")
        ' The toggle is set to the opposite of what was loaded, so the check after reopening
        ' proves a save took place whichever way the company started.
        Dim wanted = Not gift.IsOn
        gift.IsOn = wanted
        Dim saved = Boxes(Sub() Click(setting, "btn_save"))
        setting.Close()
        ' A fresh FrmSetting reads the stored values again, so the checks below see what the save
        ' wrote rather than the edited controls of the closed instance.
        setting = New FrmSetting()
        Boxes(AddressOf setting.Show)
        ' The boxes from the save are the failure message, since a refused save leaves its message
        ' among them.
        Assert.True(wanted = Find(Of DevExpress.XtraEditors.ToggleSwitch)(setting, "AllowGift").IsOn, String.Join(" | ", saved))
        Assert.Equal(later, CDate(Find(Of DevExpress.XtraEditors.DateEdit)(setting, "YearStartDate").EditValue))
        ' The account statement opened from the ribbon (behind the licence) starts at the year start saved.
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        ' A Func answering True for any tag is put in this shared field only for the span of the
        ' Try. The Finally sets it back to Nothing, so a failed assertion cannot leave it set for
        ' later tests.
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) True))
        Try
            Using main As New FrmMain()
                ' The delegate's Target here is the BarItem, not a form, so FrmTreeHaraka is the
                ' only window Boxes leaves open; every other box the click raises is noted.
                shown = Boxes(AddressOf CType(Member(main, "BarTreeHaraka"), DevExpress.XtraBars.BarItem).PerformClick, GetType(FrmTreeHaraka))
                ' SingleOrDefault gives Nothing when the click opened no statement, which turns
                ' into an assertion failure carrying the noted boxes; it throws if two statements
                ' are open.
                Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().SingleOrDefault()
                Assert.True(statement IsNot Nothing, String.Join(" | ", shown))
                ' The statement's FromDate must equal the year start saved above, for example 1
                ' February when the company's year began on 1 January.
                Assert.Equal(later, CDate(Find(Of DevExpress.XtraEditors.DateEdit)(statement, "FromDate").EditValue))
                statement.Close()
            End Using
        Finally
            answer.SetValue(Nothing, Nothing)
        End Try
        ' The settings go back as they were.
        Find(Of DevExpress.XtraEditors.DateEdit)(setting, "YearStartDate").EditValue = start
        Find(Of DevExpress.XtraEditors.ToggleSwitch)(setting, "AllowGift").IsOn = Not wanted
        ' The original year start and the gift option are saved back through the reopened
        ' instance, so later tests meet the company's own settings.
        Boxes(Sub() Click(setting, "btn_save"))
        setting.Close()
    End Sub

    <Fact>
    Public Sub FreeQueryChangesAndShowsTheCompanysRows()
        SignedInCompany.Ensure()
        ' The ribbon's query item opens the screen for the maintenance session only (user 0): the session is that one meanwhile.
        Dim user = GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetProperty("User"), was = user.GetValue(Nothing)
        ' The shared User property is switched to the text "0" only for the Try; the value read
        ' before is restored in the Finally even when an assertion fails.
        user.SetValue(Nothing, "0")
        Try
            Using main As New FrmMain()
                Dim query = SalesTests.Open(Of FrmQuery)(main, "BarQuery")
                ' With QueryText still empty, pressing OK must raise a box whose caption starts
                ' with "Query"; since entries read "caption: texts", StartsWith tests the caption
                ' alone.
                Assert.Contains(Boxes(Sub() Click(query, "btn_ok")), Function(b) b.StartsWith("Query"))
                ' The UPDATE writes the same marker into AdminNote of every TblProgSetting row,
                ' which the SELECT further down reads back through the same screen.
                Find(Of Control)(query, "QueryText").Text = "UPDATE TblProgSetting SET AdminNote = N'from the query screen'"
                ' The boxes from running the UPDATE are kept in ran and end up in the final
                ' failure message.
                Dim ran = Boxes(Sub() Click(query, "btn_ok"))
                ' A statement naming no such column: the screen's message, and no rows shown.
                Find(Of Control)(query, "QueryText").Text = "SELECT NoSuchColumn FROM TblProgSetting"
                Assert.Contains(Boxes(Sub() Click(query, "btn_ok")), Function(b) b.Contains("تعذر تأكيد نتيجة العملية"))
                ' GridView1 is reached as a non-public instance property of the form, hence the
                ' reflection; a RowCount of 0 shows the failed statement displayed no result rows.
                Dim view = CType(query.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(query), DevExpress.XtraGrid.Views.Grid.GridView)
                Assert.Equal(0, view.RowCount)
                Find(Of Control)(query, "QueryText").Text = "SELECT AdminNote FROM TblProgSetting"
                ' AddRange keeps the boxes of both runs in one list, so a failure shows whether
                ' the UPDATE or the SELECT went wrong.
                ran.AddRange(Boxes(Sub() Click(query, "btn_ok")))
                Assert.True(view.RowCount > 0, String.Join(" | ", ran))
                ' Row 0 is enough, because the UPDATE put the same text in every row, so any row
                ' read back carries it.
                Assert.Equal("from the query screen", CStr(view.GetRowCellValue(0, "AdminNote")))
                query.Close()
            End Using
        Finally
            user.SetValue(Nothing, was)
        End Try
    End Sub
    ''' <summary>Signs a user in through FrmLogin as the startup coordinator opens it.</summary>
    Private Shared Function SignIn(user As String, password As String) As List(Of String)
        ' On the company's settings as the company screen keeps them (an earlier test may have reloaded them).
        SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())
        ' The login form is disposed at End Using, after its DialogResult has been read into the
        ' list.
        Using login As New FrmLogin() With {.UseAtomicStartup = True, .ReturnToCompanySelectionOnCancel = True}
            Noting(login, AddressOf login.Show)
            ' Single throws unless exactly one control of that name exists anywhere on the login
            ' form; the same holds for the password box below.
            login.Controls.Find("UserNo", True).Single().Text = user
            login.Controls.Find("UserPass", True).Single().Text = password
            Dim shown = Noting(login, Sub() Click(login, "BtnEnter"))
            ' The DialogResult text is appended last, so callers check Last() = "OK" for a
            ' successful sign-in and use the rest as the failure message.
            shown.Add(login.DialogResult.ToString())
            Return shown
        End Using
    End Function

    <Fact>
    Public Sub UserOfAGroupWithFewerPermissionsSignsInWithoutTheSecurityScreen()
        SignedInCompany.Ensure()
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        ' The licence answer is set around the whole test, including both sign-ins and the main
        ' window built later, and cleared in the outer Finally.
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) True))
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        Try
            Dim security As New FrmSecurity()
            Boxes(AddressOf security.Show)
            Find(Of Control)(security, "GroupName").Text = "Limited"
            ' The settings page (its module), its settings group and screen only, as a tick in their cells sets them (Access and Allowed).
            For Each row As DataRow In CType(GetType(FrmSecurity).GetField("PermissionTreeData", flags).GetValue(security), DataTable).Rows
                ' Both columns are set as a tick in the cells would set them; rows whose AccessKey
                ' is not one of the three keep what the new group started with.
                If {"module.settings.access", "settings.section.settings.access", "settings.system.access"}.Contains(row("AccessKey").ToString()) Then row("Access") = True : row("Allowed") = True
            Next
            Dim saved = Boxes(Sub() Click(security, "BtnSave"))
            ' Val reads the leading number of GroupNo's text and gives 0 for empty text, so the
            ' check fails when the save did not number the group; the private
            ' SaveSecurityGroupPriorCode value is appended to the message.
            Assert.True(Val(Find(Of Control)(security, "GroupNo").Text) > 0, String.Join(" | ", saved) & CStr(GetType(FrmSecurity).GetField("SaveSecurityGroupPriorCode", flags).GetValue(security)))
            ' FrmUser is exempt from closing, so the card stays open to be filled; Single below
            ' throws unless exactly one card is open.
            Boxes(Sub() Click(security, "btn_add_user"), GetType(FrmUser))
            Dim card = Application.OpenForms.OfType(Of FrmUser)().Single()
            Find(Of Control)(card, "UserName").Text = "Clerk"
            Find(Of Control)(card, "UserPassword").Text = "11"
            saved = Boxes(Sub() Click(card, "BtnSave"))
            ' The number is read before the card closes, since its controls go with it.
            Dim clerk = Find(Of Control)(card, "UserNo").Text
            card.Close()
            security.Close()
            ' A value above 1 means the card gave the clerk a number other than 1; empty text
            ' would read as 0.
            Assert.True(Val(clerk) > 1, String.Join(" | ", saved))
            ' A separate SqlConnection on the session's connection string reads what the save
            ' stored, not what the screen shows.
            Using connection As New SqlClient.SqlConnection(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString)
                connection.Open()
                ' STRING_AGG joins the group's allowed keys into one comma-separated value,
                ' reached through the user's GroupNo. The LIKE keeps keys containing "settings.",
                ' which includes module.settings.access. With no matching row the scalar is DBNull
                ' and CStr throws, failing the test.
                Dim granted As New SqlClient.SqlCommand("SELECT STRING_AGG(PermissionKey,N',') FROM dbo.TblSecurityPermission p JOIN dbo.TblUser u ON u.GroupNo=p.GroupNo WHERE u.UserNo=@user AND p.IsAllowed=1 AND p.PermissionKey LIKE N'%settings.%'", connection)
                granted.Parameters.AddWithValue("@user", CLng(clerk))
                ' STRING_AGG's order is not fixed, so the keys are sorted before the sequence
                ' comparison: module.settings.access first, then settings.section.settings.access
                ' before settings.system.access, because "e" sorts before "y".
                Assert.Equal({"module.settings.access", "settings.section.settings.access", "settings.system.access"}, CStr(granted.ExecuteScalar()).Split(","c).OrderBy(Function(k) k))
            End Using
            ' SignIn replaces the session's user with the clerk, which is why the inner Finally
            ' signs the admin back in.
            Dim signedIn = SignIn(clerk, "11")
            Try
                Assert.True(signedIn.Last() = "OK", String.Join(" | ", signedIn))
                Assert.Equal(clerk, CStr(SignedInCompany.Session("User")))
                Using main As New FrmMain()
                    Noting(main, AddressOf main.Show)
                    ' The window is shown and then its private
                    ' PrepareCriticalUserServicesBeforeDisplay is invoked by reflection, before
                    ' the shell is applied for the clerk's permissions.
                    GetType(FrmMain).GetMethod("PrepareCriticalUserServicesBeforeDisplay", flags).Invoke(main, Nothing)
                    Dim shell = main.ApplyAuthenticatedShellForLoginAsync(VelratoMainShellModeResolver.Resolve())
                    ' The task is waited on by pumping messages rather than by blocking, so
                    ' continuations that need this UI thread can still run.
                    While Not shell.IsCompleted : Application.DoEvents() : End While
                    ' GetResult rethrows any exception the task ended with, so a failed shell
                    ' setup fails the test with its own error.
                    shell.GetAwaiter().GetResult()
                    ' Reads a ribbon item as a non-public property of FrmMain and gives its
                    ' Visibility.
                    Dim item = Function(name As String) CType(GetType(FrmMain).GetProperty(name, flags).GetValue(main), DevExpress.XtraBars.BarItem).Visibility
                    ' The clerk's group was granted only the three settings keys, so the security
                    ' item must be hidden for good (Never) while the settings item shows (Always).
                    Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Never, item("BarSecurity"))
                    Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Always, item("BarSetting"))
                End Using
            Finally
                ' The admin is signed back in even when an assertion above failed, so the
                ' remaining tests run in the admin's session.
                signedIn = SignIn(SignedInCompany.AdminUser, SignedInCompany.AdminPassword)
                Assert.True(signedIn.Last() = "OK", String.Join(" | ", signedIn))
            End Try
        Finally
            answer.SetValue(Nothing, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub BackupTakenInTheBackupScreenRestoresAsAnotherCompany()
        Dim database = SignedInCompany.Ensure()
        ' database, the shared company's name, is also used further down to build the copy's name
        ' and its connection string.
        SignedInCompany.ConnectionSettings(database)
        ' A fresh folder named with a GUID keeps each run's backup apart, so the single-file check
        ' below cannot meet an older .bak.
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "backup-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        ' company.bak is only the path typed into the folder prompt; the service picks the file's
        ' real name, which is why the check below lists *.bak instead of opening this path.
        Dim file = IO.Path.Combine(folder, "company.bak")
        ' The backup screen opened from the ribbon on the signed-in company: its backup button, then the copy restored as another company.
        Dim main As New FrmMain()
        ' main is disposed explicitly after the backup screen is closed, not by a Using block.
        Dim backup = SalesTests.Open(Of FrmBackup)(main, "BarBackups")
        ' The server's folder is asked for (the stand-in names no machine): the path is typed and OK pressed; other boxes are noted and closed.
        Dim shown As New List(Of String)
        ' Unlike Boxes, this timer answers prompts rather than closing them all: a modal window
        ' with a TextBox gets the file path typed in and OK set, while modal windows without one
        ' are noted and closed.
        Using filler As New Timer With {.Interval = 100}
            AddHandler filler.Tick, Sub()
                                        ' Only modal forms are handled, so the non-modal backup
                                        ' screen and main window stay open.
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            ' Descendants walks every nested control, so a TextBox
                                            ' inside a panel is found; the first one in that order
                                            ' receives the path.
                                            Dim edit = Descendants(box).OfType(Of TextBox)().FirstOrDefault()
                                            shown.Add(box.Text & ": " & String.Join(";", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(box))).Concat(Texts(box))))
                                            If edit IsNot Nothing Then
                                                edit.Text = file
                                                ' Setting DialogResult on a modal form ends its
                                                ' ShowDialog loop, so the backup carries on with the
                                                ' typed path.
                                                box.DialogResult = DialogResult.OK
                                            Else
                                                box.Close()
                                            End If
                                        Next
                                    End Sub
            filler.Start()
            ' The button is pressed with the filler running; its prompts are answered inside their
            ' own modal loops, and one DoEvents follows so a tick that is due can still fire.
            Find(Of Button)(backup, "btn_Backup").PerformClick()
            Application.DoEvents()
        End Using
        ' The screen's backup service writes the copy under a name of its own in the folder given, which its message names.
        Dim written = IO.Directory.GetFiles(folder, "*.bak")
        ' Exactly one .bak must be in the fresh folder; the noted boxes and the session's ERR
        ' value explain a failure. written(0) is the file the restore below uses.
        Assert.True(written.Length = 1, String.Join(" | ", shown) & CStr(SignedInCompany.Session("ERR")))
        ' The backup's message must name the file as written, that is, some noted box must contain
        ' the .bak name the service chose.
        Assert.Contains(shown, Function(b) b.Contains(IO.Path.GetFileName(written(0))))
        ' The screen's restore replaces the open company itself (it offers no other name): here only opened, and choosing
        ' a copy without the password is refused with its message.
        Dim refused As String = Nothing
        ' This timer looks only for a visible FrmPortableRestore and stops itself on the first one
        ' found, so the choose button is pressed only once.
        Using restorer As New Timer With {.Interval = 100}
            AddHandler restorer.Tick, Sub()
                                          For Each f In Application.OpenForms.OfType(Of FrmPortableRestore)().Where(Function(x) x.Visible).ToList()
                                              restorer.Stop()
                                              ' With no password typed, choosing a copy leaves a
                                              ' refusal in the status control, which is read
                                              ' before the window is closed.
                                              CType(Member(f, "choose"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                                              refused = CType(Member(f, "status"), Control).Text
                                              f.Close()
                                          Next
                                      End Sub
            restorer.Start()
            ' FrmPortableRestore is exempt in Boxes, so the restorer timer handles it instead of
            ' the closer; both timers tick inside the same modal loop.
            shown = Boxes(Sub() Click(backup, "btn_Restore"), GetType(FrmPortableRestore))
        End Using
        ' refused stays Nothing if the restore window never appeared, and the comparison then
        ' fails with the noted boxes in its message.
        Assert.True(refused = "اكتب كلمة المرور أولًا.", refused & " " & String.Join(" | ", shown))
        backup.Close()
        main.Dispose()
        Dim port = Environment.GetEnvironmentVariable("SQLSERVER_PORT")
        Dim company = "Data Source=127.0.0.1" & If(port Is Nothing, "", "," & port) & ";User ID=sa;Password=Telva.Local1;Initial Catalog=" & database
        ' The copy is named after the company with "B" appended, so a database named X is restored
        ' as XB beside it.
        Dim copy = database & "B"
        VelratoPortableRestoreService.Restore(company, written(0), copy, "Restored", False, "A_TelvaBex")
        ' SqlConnectionStringBuilder keeps the server and login and swaps only InitialCatalog, so
        ' the check reads the copy, not the company.
        Using connection As New SqlClient.SqlConnection(New SqlClient.SqlConnectionStringBuilder(company) With {.InitialCatalog = copy}.ConnectionString)
            connection.Open()
            ' User 1's name in the copy must be the name the assertion expects, showing the copy
            ' holds the company's own rows.
            Assert.Equal("المدير", CStr(New SqlClient.SqlCommand("SELECT UserName FROM dbo.TblUser WHERE UserNo=1", connection).ExecuteScalar()))
        End Using
        Using connection As New SqlClient.SqlConnection(company)
            connection.Open()
            ' USE master moves this connection off the company database before the copy is
            ' dropped, so the run leaves no extra database on the server.
            Call New SqlClient.SqlCommand("USE master; DROP DATABASE [" & copy & "]", connection).ExecuteNonQuery()
        End Using
        ' Passing True deletes the folder together with the backup file inside it.
        IO.Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub ReportSortPutsNineBeforeTenForFractionalAndMixedNumbers()
        ' The report's sort compares numbers by value, whatever their type: 9 before 10.
        Dim order = CType(GetType(FrmLogin).Assembly.GetType("TelvaBex.VelratoReportValueComparer", True).GetField("Instance").GetValue(Nothing), IComparer(Of Object))
        ' Comparing as text would put "10" before "9.5" because "1" sorts before "9". Here the
        ' comparer must give a negative result both for Double 9.5 against 10.0 and for Decimal 9
        ' against Integer 10, so mixed numeric types are compared by value.
        Assert.True(order.Compare(9.5R, 10.0R) < 0 AndAlso order.Compare(9D, 10) < 0)
    End Sub

    <Fact>
    Public Sub AssistantRequestGoesToTheCloudServiceTheSettingNames()
        SignedInCompany.Ensure()
        Dim program = GetType(FrmLogin).Assembly
        Dim cloud = program.GetType("TelvaBex.SilaCloudRuntime", True)
        ' Initialize sets up the shared cloud runtime before its private _binding field is read.
        cloud.GetMethod("Initialize").Invoke(Nothing, Nothing)
        Dim binding = CType(cloud.GetField("_binding", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), VelratoCloudBinding)
        ' The binding is a shared object, so its ServiceUrl is changed in place and the value kept
        ' here is put back in the Finally.
        Dim was = binding.ServiceUrl
        ' No company key: the assistant's route is the cloud service of the company's binding; here this machine, where nothing answers.
        binding.ServiceUrl = "https://127.0.0.1:9/"
        Try
            ' A minimal request body: a model name, a token cap of 10 and one user message.
            Dim body = Newtonsoft.Json.Linq.JObject.Parse("{""model"":""m"",""max_tokens"":10,""messages"":[{""role"":""user"",""content"":""x""}]}")
            ' SendAsync is shared and non-public, so it is invoked by reflection with the body,
            ' Nothing, CancellationToken.None and Nothing; the returned object is treated as a
            ' Task.
            Dim sent = CType(program.GetType("TelvaBex.SilaAiClaudeClient", True).GetMethod("SendAsync", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {body, Nothing, Threading.CancellationToken.None, Nothing}), Threading.Tasks.Task)
            ' Wait returns False after 60 seconds, which fails the test instead of letting it hang
            ' when the connection attempt never ends.
            Assert.True(sent.Wait(60000))
            ' Result is read through reflection because the task's generic result type is not
            ' referenced here.
            Dim result = sent.GetType().GetProperty("Result").GetValue(sent)
            Dim value = Function(name As String) CStr(result.GetType().GetProperty(name).GetValue(result))
            ' The request must have taken the gateway route and ended with the network error code,
            ' since nothing answers at the address set above; Route, ErrorCode and Text make up
            ' the failure message.
            Assert.True(value("Route") = "gateway" AndAlso value("ErrorCode") = "network", value("Route") & " " & value("ErrorCode") & " " & value("Text"))
        Finally
            binding.ServiceUrl = was
        End Try
    End Sub

    ''' <summary>The report studio opened from the ribbon (for the Sila product, on a company with Sila Web's schema) with a balanced
    ''' entry of two lines posted (taken out again at the end); act gets the studio once its catalog is loaded.</summary>
    Private Shared Sub InTheStudio(act As Action(Of FrmSilaStudio))
        ' The studio is the Sila product's: the product as the company screen sets it for such a company, only inside the test.
        Dim product = GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("SystemTypeName"), was = product.GetValue(Nothing)
        ' SystemTypeName is a shared field, so it holds the session's VelratoName only until the
        ' Finally puts the earlier value back.
        product.SetValue(Nothing, SignedInCompany.Session("VelratoName"))
        ' Sila Web on: its schema, with the studio's library, as turning it on installs it.
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        Call New SilaWebRepository(company, 0).Install()
        ' One batch adds the entry and returns its id. @s is the first undeleted sheet of
        ' DocumentType 11, and @d is that sheet's highest DocumentID plus one (4 becomes 5; no
        ' rows gives 1). The header's identity becomes @q, and two TblQaid lines follow: ma 10 on
        ' the first named account and da 10 on the second, so both sides total 10. If an account
        ' name is missing, its INSERT ... SELECT adds no line.
        Dim entry As New SqlClient.SqlCommand("DECLARE @q bigint, @s bigint = (SELECT TOP (1) SheetID FROM dbo.TblSheet WHERE DocumentType = 11 AND Del <> 1 ORDER BY SheetID), @d bigint; " &
            "SET @d = ISNULL((SELECT MAX(DocumentID) FROM dbo.TblQaidNo WHERE DocumentType = @s), 0) + 1; " &
            "INSERT dbo.TblQaidNo (DocumentType, DocumentID, DocumentDate, SaveUser, Del, DocumentWait) VALUES (@s, @d, @day, 1, 0, 0); SET @q = SCOPE_IDENTITY(); " &
            "INSERT dbo.TblQaid (QaidID, DocumentType, DocumentID, TreeID, ma, da, Note, Del, DocumentWait) SELECT TOP (1) @q, @s, @d, TreeID, 10, 0, @note, 0, 0 FROM dbo.TblTree WHERE TreeName = N'الخزينة الرئيسية'; " &
            "INSERT dbo.TblQaid (QaidID, DocumentType, DocumentID, TreeID, ma, da, Note, Del, DocumentWait) SELECT TOP (1) @q, @s, @d, TreeID, 0, 10, @note, 0, 0 FROM dbo.TblTree WHERE TreeName = N'مكافآت نقدية'; SELECT @q", New SqlClient.SqlConnection(company))
        ' The entry is dated today, so reports that run up to today include it.
        entry.Parameters.AddWithValue("@day", Date.Today)
        entry.Parameters.AddWithValue("@note", "Studio preview line")
        entry.Connection.Open()
        ' The command's connection is opened here and stays open until the Finally reuses the same
        ' command for the delete.
        Dim qaid = entry.ExecuteScalar()
        Dim main As New FrmMain()
        Try
            ' FrmSilaStudio is exempt from closing so the studio can be found below; other boxes
            ' the click raises are noted in shown.
            Dim shown = Boxes(AddressOf CType(Member(main, "BarReportStudio"), DevExpress.XtraBars.BarItem).PerformClick, GetType(FrmSilaStudio))
            Dim studio = Application.OpenForms.OfType(Of FrmSilaStudio)().SingleOrDefault()
            Assert.True(studio IsNot Nothing, String.Join(" | ", shown))
            Dim until = Now.AddSeconds(180)
            ' The studio loads its catalog while messages are pumped here in 20 ms steps; the loop
            ' ends once busy is cleared, or after 180 seconds.
            While CBool(Member(studio, "busy")) AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
            Dim failure = CType(Member(studio, "loadFailure"), Exception)
            ' A load error is held in the studio's loadFailure; its full text goes into the
            ' failure message.
            Assert.True(failure Is Nothing, String.Join(" | ", shown) & If(failure Is Nothing, "", failure.ToString()))
            act(studio)
        Finally
            ' Every studio window is closed, also when act failed, before main is disposed.
            For Each f In Application.OpenForms.OfType(Of FrmSilaStudio)().ToList() : f.Close() : Next
            main.Dispose()
            product.SetValue(Nothing, was)
            ' The same command and open connection delete the lines and then the header by the
            ' identity held in qaid; @day and @note stay on the command, but the DELETE does not
            ' use them.
            entry.CommandText = "DELETE dbo.TblQaid WHERE QaidID = @q; DELETE dbo.TblQaidNo WHERE QaidID = @q"
            entry.Parameters.AddWithValue("@q", qaid)
            entry.ExecuteNonQuery()
            entry.Connection.Dispose()
        End Try
    End Sub

    ''' <summary>Chooses the ready report of the title in «تقارير جاهزة» (none: Nothing) and presses «تشغيل»; the result table shown.</summary>
    Private Shared Function RunReady(studio As FrmSilaStudio, title As String) As DataTable
        ' The ready-reports page is selected first, so the grid and the run button below act on
        ' it.
        CType(Member(studio, "Tabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(studio, "ReadyPage"), DevExpress.XtraTab.XtraTabPage)
        Dim view = CType(Member(studio, "ReadyView"), DevExpress.XtraGrid.Views.Grid.GridView)
        Dim ready = CType(Member(studio, "readyRows"), DataTable)
        ' readyRows.Select finds the title's row and IndexOf gives its data-source index, which
        ' GetRowHandle turns into the grid's handle; the two differ when the grid is sorted. First
        ' throws when no report has that title. A Nothing title focuses InvalidRowHandle, so no
        ' report is chosen.
        view.FocusedRowHandle = If(title Is Nothing, DevExpress.XtraGrid.GridControl.InvalidRowHandle, view.GetRowHandle(ready.Rows.IndexOf(ready.Select("title = '" & title & "'").First())))
        CType(Member(studio, "RunButton"), Button).PerformClick()
        Dim until = Now.AddSeconds(180)
        ' With a title, messages are pumped until the run has ended (busy cleared and currentRun
        ' set), a failure is recorded, or 180 seconds pass. With no title the loop is skipped and
        ' the caller reads the status at once.
        While title IsNot Nothing AndAlso (CBool(Member(studio, "busy")) OrElse Member(studio, "currentRun") Is Nothing) AndAlso Member(studio, "lastFailure") Is Nothing AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
        Dim result = CType(Member(studio, "resultTable"), DataTable)
        ' A run that produced no table fails with the studio's lastFailure and status text; with
        ' no title, resultTable is returned as it stands.
        Assert.True(title Is Nothing OrElse result IsNot Nothing, CStr(Member(studio, "lastFailure")) & " " & CType(Member(studio, "StatusLabel"), Control).Text)
        Return result
    End Function

    <Fact>
    Public Sub ReportRunInTheStudioPreviewsTheCompanysRows()
        SignedInCompany.Ensure()
        InTheStudio(Sub(studio)
                        ' The catalog (with the library's sharing list, asked for the admin) lists the ready reports on the company.
                        Dim ready = CType(Member(studio, "readyRows"), DataTable)
                        ' The title is looked for across every catalog row the studio loaded in
                        ' InTheStudio.
                        Assert.Contains("ميزان المراجعة", ready.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("title"))))
                        ' Run with no report chosen: the studio's own message.
                        RunReady(studio, Nothing)
                        ' With InvalidRowHandle focused, the status label must hold the studio's
                        ' prompt to choose a report.
                        Assert.Equal("حدد تقريرًا من القائمة أولًا.", CType(Member(studio, "StatusLabel"), Control).Text)
                        ' The journal lines source run: a posted entry's lines, written into the company, come back.
                        Assert.Equal(2, RunReady(studio, "سطور القيود").Select("note = 'Studio preview line'").Length)
                    End Sub)
    End Sub

    <Fact>
    Public Sub StudioReportSavedSharedAndRestoredToAnEarlierRevision()
        SignedInCompany.Ensure()
        InTheStudio(Sub(studio)
                        ' The trial balance is run first; the saves, share and restore below act
                        ' on the studio's current report after that run.
                        RunReady(studio, "ميزان المراجعة")
                        Dim status = Function() CType(Member(studio, "StatusLabel"), Control).Text
                        Dim press = Sub(button As String)
                                        CType(Member(studio, button), Button).PerformClick()
                                        Dim until = Now.AddSeconds(60)
                                        ' press pumps at least once (Do ... Loop While), so a
                                        ' button whose work has not yet set busy still gets a
                                        ' pass; it then waits while busy is set, for at most 60
                                        ' seconds.
                                        Do : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop While CBool(Member(studio, "busy")) AndAlso Now < until
                                    End Sub
                        Dim period = CType(Member(studio, "PeriodBox"), DevExpress.XtraEditors.ComboBoxEdit)
                        ' A custom period that ends before it starts: the studio's own message, nothing saved.
                        period.SelectedIndex = 3
                        CType(Member(studio, "FromDate"), DevExpress.XtraEditors.DateEdit).EditValue = Date.Today
                        ' ToDate a week before FromDate makes the range end before it starts, for
                        ' example from the 10th back to the 3rd.
                        CType(Member(studio, "ToDate"), DevExpress.XtraEditors.DateEdit).EditValue = Date.Today.AddDays(-7)
                        press("SaveButton")
                        ' The refused save must not add a revision, which the count of 2 below
                        ' confirms after two more saves.
                        Assert.Equal("تاريخ البداية بعد تاريخ النهاية.", status())
                        ' Saved from the start of the year (revision 1), then over all dates (revision 2).
                        period.SelectedIndex = 2
                        press("SaveButton")
                        period.SelectedIndex = 4
                        press("SaveButton")
                        ' revision counts only the saves that passed: the refused one is skipped,
                        ' so the year-to-date save is revision 1 and the all-dates save is
                        ' revision 2.
                        Assert.True(CLng(Member(studio, "revision")) = 2, status() & " " & CStr(Member(studio, "lastFailure")))
                        ' On «تقاريري»: shared with the first group ticked in the sharing sheet; opened again, the sheet shows it ticked.
                        CType(Member(studio, "Tabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(studio, "LibraryPage"), DevExpress.XtraTab.XtraTabPage)
                        press("LibraryRefreshButton")
                        Dim ticked As New List(Of String)
                        ' The sharing sheet is driven inside its own modal loop. On the first
                        ' opening the ticked entries are recorded, the first entry starting with
                        ' the group prefix is ticked and Apply pressed; on a later opening the
                        ' ticks are recorded and the sheet closed.
                        Using sheet As New Timer With {.Interval = 100}
                            AddHandler sheet.Tick, Sub()
                                                       For Each choice In Application.OpenForms.OfType(Of FrmReportStudioChoice)().ToList()
                                                           Dim list = CType(Member(choice, "ShareChoices"), DevExpress.XtraEditors.CheckedListBoxControl)
                                                           ' The checked entries' texts are joined by comma, so
                                                           ' a sheet with nothing ticked records an empty
                                                           ' string.
                                                           ticked.Add(String.Join(",", list.CheckedIndices.Cast(Of Integer)().Select(Function(i) list.GetItemText(i))))
                                                           If ticked.Count = 1 Then
                                                               ' Enumerable.Range over ItemCount finds the index of
                                                               ' the first entry whose text starts with the group
                                                               ' prefix.
                                                               list.SetItemChecked(Enumerable.Range(0, list.ItemCount).First(Function(i) list.GetItemText(i).StartsWith("مجموعة")), True)
                                                               CType(Member(choice, "ApplyButton"), Button).PerformClick()
                                                           Else
                                                               choice.Close()
                                                           End If
                                                       Next
                                                   End Sub
                            sheet.Start()
                            ' The first ShareButton press applies the tick and must report the
                            ' sharing as saved; the second only reopens the sheet, so its record
                            ' shows whether the tick was stored.
                            press("ShareButton")
                            Assert.Equal("حُفظت مشاركة التقرير.", status())
                            press("ShareButton")
                        End Using
                        ' Expected: ticked(0) empty, because nothing was shared before, and
                        ' ticked(1) starting with the group prefix, the tick read back.
                        Assert.True(ticked.Count = 2 AndAlso ticked(0) = "" AndAlso ticked(1).StartsWith("مجموعة"), String.Join(" | ", ticked) & " " & status())
                        ' Revision 1 restored: a new revision 3 with revision 1's period.
                        CType(Member(studio, "RevisionsBox"), DevExpress.XtraEditors.ComboBoxEdit).SelectedItem = "1"
                        ' Restoring revision 1 writes a new revision 3 rather than moving back to
                        ' 1, and carries revision 1's year-to-date preset into currentDefinition.
                        press("RestoreButton")
                        Assert.True(CLng(Member(studio, "revision")) = 3, status() & " " & CStr(Member(studio, "lastFailure")))
                        ' The preset is read along the JSON path source.period.preset of the
                        ' studio's current definition.
                        Assert.Equal("year_to_date", CStr(CType(Member(studio, "currentDefinition"), Newtonsoft.Json.Linq.JObject)("source")("period")("preset")))
                        ' Marked a favourite in the library: with «المفضلة فقط» ticked, the library still lists it.
                        Dim saved = CLng(Member(studio, "reportId")), rows = Function() CType(Member(studio, "libraryRows"), DataTable)
                        ' The library page is selected and refreshed again so its list holds the
                        ' row for reportId.
                        CType(Member(studio, "Tabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(studio, "LibraryPage"), DevExpress.XtraTab.XtraTabPage)
                        press("LibraryRefreshButton")
                        Dim library = CType(Member(studio, "LibraryView"), DevExpress.XtraGrid.Views.Grid.GridView)
                        ' Single throws unless exactly one library row has the saved report_id;
                        ' its index is turned into a grid handle as in RunReady.
                        library.FocusedRowHandle = library.GetRowHandle(rows().Rows.IndexOf(rows().Select("report_id = " & saved).Single()))
                        press("FavouriteButton")
                        Assert.True(status() = "حُفظ اختيار المفضلة.", status() & " " & CStr(Member(studio, "lastFailure")))
                        ' Ticking favourites-only filters the library; rows() reads libraryRows
                        ' afresh, and exactly one row must carry this report_id with favourite
                        ' true.
                        CType(Member(studio, "LibraryFavouritesOnly"), DevExpress.XtraEditors.CheckEdit).Checked = True
                        Assert.Single(rows().Select("report_id = " & saved & " AND favourite = true"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub PrintTemplateSavedFromTheStudiosDesignerIsReadBackWhenTheTemplatesOpenAgain()
        SignedInCompany.Ensure()
        InTheStudio(Sub(studio)
                        ' «قوالب الدفاتر» as the studio opens it (modal): the first book's template opened in the designer, which
                        ' saves it on closing; the window opened again lists it at revision 1, over the designer's default (0).
                        Dim seen As New List(Of String), opens = 0, designed = False
                        ' The driver ticks every 200 ms inside whichever modal loop is open, the
                        ' templates window's or the designer's, and acts on what it finds open.
                        Using driver As New Timer With {.Interval = 200}
                            AddHandler driver.Tick, Sub()
                                                        Dim designer = Application.OpenForms.OfType(Of FrmReportsDesigner)().FirstOrDefault()
                                                        ' The first time the designer is found it is closed
                                                        ' through BeginInvoke: the close is queued to run
                                                        ' after this tick returns, inside the designer's own
                                                        ' loop, where its save on closing takes place.
                                                        If designer IsNot Nothing AndAlso Not designed Then designed = True : designer.BeginInvoke(New MethodInvoker(AddressOf designer.Close)) : Return
                                                        ' Still open after its close: the save failed; its message is noted and the designer let go.
                                                        If designer IsNot Nothing Then seen.AddRange(Application.OpenForms.Cast(Of Form)().Select(Function(f) f.Text & ": " & String.Join(";", Texts(f)))) : designer.Dispose() : Return
                                                        Dim form = Application.OpenForms.OfType(Of FrmSilaStudioTemplates)().FirstOrDefault()
                                                        ' Nothing is recorded while the templates window is
                                                        ' missing or still loading.
                                                        If form Is Nothing OrElse CBool(Member(form, "busy")) Then Return
                                                        Dim items = CType(Member(form, "templateItems"), List(Of Newtonsoft.Json.Linq.JObject))
                                                        Dim revisions = CType(Member(form, "RevisionBox"), DevExpress.XtraEditors.ComboBoxEdit).Properties.Items
                                                        ' Each record reads "status count: revision [box
                                                        ' items]" for the first template, for example "...
                                                        ' 1: 1 [1,0]" for one template at revision 1 with
                                                        ' revisions 1 and 0 listed.
                                                        seen.Add(CType(Member(form, "StatusLabel"), Control).Text & " " & items.Count & ": " & If(items.Count = 0, "", CStr(items(0)("revision")) & " [" & String.Join(",", revisions.Cast(Of Object)()) & "]"))
                                                        ' The designer is started on the first opening only,
                                                        ' once, and only when a template is listed; in every
                                                        ' other case the window is ended.
                                                        If opens = 1 AndAlso Not designed AndAlso items.Count > 0 Then
                                                            ' The design click is queued with BeginInvoke so
                                                            ' this tick returns before the designer's modal loop
                                                            ' starts; a direct click would keep the tick handler
                                                            ' inside that loop.
                                                            form.BeginInvoke(New MethodInvoker(AddressOf CType(Member(form, "DesignButton"), DevExpress.XtraEditors.SimpleButton).PerformClick))
                                                        Else
                                                            ' Its answer is set first: after the designer (a dialog over it) closes, the window stays disabled
                                                            ' here, and Close alone does not end it.
                                                            form.DialogResult = DialogResult.Cancel
                                                            form.Close()
                                                        End If
                                                    End Sub
                            driver.Start()
                            ' The loop variable is the same opens the tick reads, so the driver
                            ' can tell the first opening from the second; each PerformClick
                            ' returns once that opening's window has closed.
                            For opens = 1 To 2
                                CType(Member(studio, "TemplatesButton"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                            Next
                        End Using
                        ' The last record comes from the second opening and must end with ": 1
                        ' [1,0]": revision 1, stored by the designer's close, with the default 0
                        ' still listed after it.
                        Assert.True(designed AndAlso seen.Last().EndsWith(": 1 [1,0]"), String.Join(" | ", seen) & " " & CType(Member(studio, "StatusLabel"), Control).Text)
                    End Sub)
    End Sub

    <Fact>
    Public Sub FieldChosenInTheDesignersGuideIsInsertedIntoTheReceiptsDesign()
        SignedInCompany.Ensure()
        Using main As New FrmMain()
            Dim shown As List(Of String) = Nothing
            ' FromRibbon sets shown to the boxes noted while the receipt screen opened.
            Dim esal = FromRibbon(Of FrmEsal)(main, "BarEsalQabd", shown)
            ' The design button asks for the account's password: a wrong one first (the screen's message), then the admin's.
            Dim design = Find(Of DevExpress.XtraEditors.SimpleButton)(esal, "BtnReportDesigner")
            ' The text passed as typed is the wrong password, and the returned text must contain
            ' the screen's wrong-password message.
            Assert.Contains("كلمة المرور غير صحيحة", SalesTests.Boxes(AddressOf design.PerformClick, typed:="wrong"))
            ' The second call passes a condition that holds once a FrmReportsDesigner is open,
            ' with the admin's password as the typed text.
            Dim said = SalesTests.Boxes(AddressOf design.PerformClick, Function() Application.OpenForms.OfType(Of FrmReportsDesigner)().Any(), typed:=SignedInCompany.AdminPassword)
            Dim designer = Application.OpenForms.OfType(Of FrmReportsDesigner)().SingleOrDefault()
            Assert.True(designer IsNot Nothing, said)
            ' The designer's guide lists the receipt's print columns; a column found by its name is inserted, bound with
            ' nothing chosen in the design first (the guide's message).
            Dim guide = CType(Member(designer, "FieldGuide"), UcReportFieldGuide)
            Dim status = CType(Member(guide, "StatusLabel"), Control)
            ' VisibleEntryCount above 0 means the guide listed print columns for the receipt; its
            ' status text explains an empty list.
            Assert.True(guide.VisibleEntryCount > 0, status.Text)
            ' Typing in SearchBox narrows the guide to EsalNote, after which SelectedEntry must be
            ' set.
            CType(Member(guide, "SearchBox"), DevExpress.XtraEditors.TextEdit).Text = "EsalNote"
            Dim field = guide.SelectedEntry
            Assert.True(field IsNot Nothing, status.Text)
            CType(Member(guide, "BtnBind"), DevExpress.XtraEditors.SimpleButton).PerformClick()
            ' Binding needs a text element chosen in the design; with none chosen, the guide's
            ' status must start with its prompt.
            Assert.StartsWith("حدّد عنصر نص", status.Text)
            CType(Member(guide, "BtnInsert"), DevExpress.XtraEditors.SimpleButton).PerformClick()
            ' The insert is reported with the field's caption inside «», for example the caption
            ' of the EsalNote entry.
            Assert.StartsWith("أُدرج «" & field.Caption & "»", status.Text)
            ' The report in the designer holds a new label bound to the field.
            Dim labels = CType(Member(designer, "Rpt"), DevExpress.XtraReports.UI.XtraReport).AllControls(Of DevExpress.XtraReports.UI.XRLabel)()
            Assert.Contains(labels, Function(l) l.ExpressionBindings.Cast(Of DevExpress.XtraReports.UI.ExpressionBinding)().Any(Function(b) b.Expression = field.Expression))
            ' The guide's own screen opens on the receipt.
            CType(Member(designer, "BarFieldGuideScreen"), DevExpress.XtraBars.BarItem).PerformClick()
            Dim screen = Application.OpenForms.OfType(Of FrmReportFieldGuide)().Single()
            ' Single throws unless exactly one guide screen opened, and its GuideControl must be
            ' on RptEsal.
            Assert.Equal("RptEsal", screen.GuideControl.ReportId)
            screen.Close()
            ' Saved, the design is stored whole as the bytes that the prints read back, the new label with it.
            said = SalesTests.Boxes(AddressOf CType(Member(designer, "BarSaveReport"), DevExpress.XtraBars.BarItem).PerformClick)
            ' The stored layout is read from TblReports by report name; TryCast gives Nothing when
            ' the value is not a Byte array.
            Dim stored = TryCast(SalesTests.Scalar("SELECT TOP 1 ReportLayout FROM dbo.TblReports WHERE ReportName=@p0", "RptEsal"), Byte())
            Dim added = labels.First(Function(l) l.ExpressionBindings.Cast(Of DevExpress.XtraReports.UI.ExpressionBinding)().Any(Function(b) b.Expression = field.Expression))
            ' The bytes are decoded as UTF-8 and must contain the added label's Name attribute,
            ' showing the new label is inside the stored layout.
            Assert.True(stored IsNot Nothing AndAlso Text.Encoding.UTF8.GetString(stored).Contains("Name=""" & added.Name & """"), said)
            ' Closed through the design's delete (its question answered Yes): nothing is kept, other tests print the receipt as it was.
            said = SalesTests.Boxes(AddressOf CType(Member(designer, "BarDeleteReport"), DevExpress.XtraBars.BarItem).PerformClick)
            ' After the delete, the designer must be disposed or hidden; the boxes noted during
            ' the delete are the failure message.
            Assert.True(designer.IsDisposed OrElse Not designer.Visible, said)
            ' Boxes closes the receipt screen and any box its closing raises.
            Boxes(AddressOf esal.Close)
        End Using
    End Sub

    <Fact>
    Public Sub TrialBalanceRunInTheStudioShowsThePostedEntry()
        SignedInCompany.Ensure()
        InTheStudio(Sub(studio)
                        Dim result = RunReady(studio, "ميزان المراجعة")
                        ' The main cash box's closing balance is what the company posted there up to today (other tests of the run
                        ' post to it too, some dated in earlier months: those stand in its opening balance, not this month's movement).
                        Dim data = CType(SignedInCompany.Session("OBJ"), SilaDataAccess)
                        ' The main cash account's TreeID is looked up by its name, the same
                        ' account that InTheStudio's entry gives ma 10.
                        Dim cash = CInt(data.GetValue("SELECT TreeID FROM TblTree WHERE TreeName = N'الخزينة الرئيسية'", "TreeID"))
                        ' posted sums ma - da over the account's lines that are not deleted, not
                        ' pending (DocumentWait <> 1, with NULL counted as 0) and dated no later
                        ' than today; for example 10 from the studio entry plus 25 from other
                        ' tests gives 35.
                        Dim posted = CDec(data.GetValue("SELECT SUM(q.ma - q.da) AS b FROM TblQaid q JOIN TblQaidNo n ON q.QaidID = n.QaidID WHERE ISNULL(q.Del, 0) = 0 AND ISNULL(q.DocumentWait, 0) <> 1 AND CONVERT(date, n.DocumentDate) <= CONVERT(date, GETDATE()) AND q.TreeID = " & cash, "b"))
                        ' Single throws unless the result has exactly one row for the cash
                        ' account.
                        Dim row = result.Select("TreeID = " & cash).Single()
                        ' The ma column must total at least 10, the studio entry's own line,
                        ' whatever else has been posted.
                        Assert.True(CDec(result.Compute("SUM(ma)", "")) >= 10, String.Join(", ", result.Rows.Cast(Of DataRow)().Select(Function(r) r("TreeName") & " " & r("ma") & "/" & r("da"))))
                        ' The row's ma2 minus da2 must equal posted; both sides include earlier
                        ' months, so the whole balance is compared, not this month's movement.
                        Assert.Equal(posted, CDec(row("ma2")) - CDec(row("da2")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub AccountBalancesRunInTheStudioShowTheAccountsBalance()
        SignedInCompany.Ensure()
        InTheStudio(Sub(studio)
                        ' Over every account: refused, since accounts with no ledger rows have no proven balance (the studio's message).
                        CType(Member(studio, "Tabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(studio, "ReadyPage"), DevExpress.XtraTab.XtraTabPage)
                        ' The report is chosen by hand rather than through RunReady, because the
                        ' first run here is expected to fail and RunReady asserts a result table.
                        Dim view = CType(Member(studio, "ReadyView"), DevExpress.XtraGrid.Views.Grid.GridView)
                        Dim ready = CType(Member(studio, "readyRows"), DataTable)
                        view.FocusedRowHandle = view.GetRowHandle(ready.Rows.IndexOf(ready.Select("title = 'أرصدة الحسابات — المصدر الأصيل'").First()))
                        ' run pumps at least once and then while busy is set, for at most 90
                        ' seconds; unlike RunReady it does not wait for currentRun.
                        Dim run = Sub()
                                      CType(Member(studio, "RunButton"), Button).PerformClick()
                                      Dim until = Now.AddSeconds(90)
                                      Do : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop While CBool(Member(studio, "busy")) AndAlso Now < until
                                  End Sub
                        run()
                        ' Without a tree_id parameter the run must end with a failure that starts
                        ' with the text the assertion names.
                        Assert.StartsWith("الرصيد غير متاح", CStr(Member(studio, "lastFailure")))
                        ' Narrowed to the main cash box in its parameters: its balance, the entry's 10 debit with what other tests posted there.
                        Dim data = CType(SignedInCompany.Session("OBJ"), SilaDataAccess)
                        Dim cash = data.GetValue("SELECT TreeID FROM TblTree WHERE TreeName = N'الخزينة الرئيسية'", "TreeID")
                        ' posted is the cash account's ma - da over rows with Del = 0 and
                        ' DocumentWait = 0; rows with NULL in either column are left out, and
                        ' unlike the trial balance test there is no date bound.
                        Dim posted = CDec(data.GetValue("SELECT SUM(ma - da) AS b FROM TblQaid WHERE Del = 0 AND DocumentWait = 0 AND TreeID = " & CStr(cash), "b"))
                        ' The studio's parameter table holds one row per parameter, found by key;
                        ' the tree_id row's value is set to the cash TreeID before the second run.
                        CType(Member(studio, "parameterRows"), DataTable).Select("key = 'tree_id'").Single()("value") = cash
                        run()
                        Dim result = CType(Member(studio, "resultTable"), DataTable)
                        Assert.True(result IsNot Nothing AndAlso result.Rows.Count = 1, CStr(Member(studio, "lastFailure")))
                        ' The balance column is the first whose name ends in Melsavel, case
                        ' ignored; First throws if no column does.
                        Assert.Equal(posted, CDec(result.Rows(0)(result.Columns.Cast(Of DataColumn)().First(Function(c) c.ColumnName.EndsWith("Melsavel", StringComparison.OrdinalIgnoreCase)).ColumnName)))
                    End Sub)
    End Sub

    ''' <summary>A workspace main window (the Sila product's shell) with its module catalog, only inside act.</summary>
    Private Shared Sub InTheWorkspace(act As Action(Of FrmMain))
        Dim product = GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("SystemTypeName"), was = product.GetValue(Nothing)
        ' The same product switch as in InTheStudio, undone in the Finally after the window has
        ' been disposed.
        product.SetValue(Nothing, SignedInCompany.Session("VelratoName"))
        Try
            Using main As New FrmMain() With {.UseSilaWorkspace = True}
                ' The delegate's Target is main, so Boxes keeps main open while closing any box
                ' the catalog refresh raises.
                Boxes(AddressOf main.RefreshWorkspaceCatalog)
                act(main)
            End Using
        Finally
            product.SetValue(Nothing, was)
        End Try
    End Sub

    ''' <summary>The captions of the shortcuts the workspace home lists under «اختصاراتي», once the main window has (re)loaded them.</summary>
    Private Shared Function MyShortcuts(main As FrmMain, Optional reload As Boolean = False) As List(Of String)
        ' RefreshWorkspaceShortcuts is invoked only when a reload is asked for; without it, the
        ' list the window already holds is read.
        If reload Then GetType(FrmMain).GetMethod("RefreshWorkspaceShortcuts", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main, Nothing)
        Dim until = Now.AddSeconds(20)
        ' Messages are pumped in 50 ms steps at least once. With reload, the loop goes on until
        ' the home's _personalShortcuts has an entry or 20 seconds pass; without reload it stops
        ' after the first pass.
        Do : Application.DoEvents() : Threading.Thread.Sleep(50) : Loop While Now < until AndAlso (reload AndAlso CType(Member(Member(main, "workspaceHome"), "_personalShortcuts"), List(Of SilaWorkspaceShortcutDefinition)).Count = 0)
        Return CType(Member(Member(main, "workspaceHome"), "_personalShortcuts"), List(Of SilaWorkspaceShortcutDefinition)).Select(Function(s) s.Caption).ToList()
    End Function

    <Fact>
    Public Sub WorkspaceShortcutPinnedFromTheRibbonIsListed()
        SignedInCompany.Ensure()
        InTheWorkspace(Sub(main)
                           ' The company info command run from the settings module of the home page (behind the licence); its screen
                           ' stays open, as the star pins the screen open in the workspace.
                           Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
                           ' GetAuthorizedWorkspaceModulesSnapshot returns the modules the admin
                           ' may use; the command is searched for through their groups.
                           Dim modules = CType(GetType(FrmMain).GetMethod("GetAuthorizedWorkspaceModulesSnapshot", flags).Invoke(main, Nothing), List(Of VelratoWorkspaceModuleDefinition))
                           ' First throws if no authorized command has BarInfo as its source item.
                           Dim command = modules.SelectMany(Function(m) m.Groups).SelectMany(Function(g) g.Commands).First(Function(c) c.SourceItem IsNot Nothing AndAlso c.SourceItem.Name = "BarInfo")
                           Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
                           answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) True))
                           Try
                               ' The command is run as the home page runs it; FrmInfo is exempt so
                               ' the company info screen stays open for the star to pin.
                               Boxes(Sub() GetType(FrmMain).GetMethod("ExecuteWorkspaceHomeCommandDirect", flags).Invoke(main, {command}), GetType(FrmInfo))
                           Finally
                               answer.SetValue(Nothing, Nothing)
                           End Try
                           ' «إضافة إلى اختصاراتي»: pinned, the star turns to remove and the home lists it.
                           Dim star = CType(Member(main, "BarWorkspaceShortcut"), DevExpress.XtraBars.BarItem)
                           ' Before pinning, the star offers to add, which shows the screen is not
                           ' yet a shortcut.
                           Assert.Equal("إضافة إلى اختصاراتي", star.Caption)
                           Dim shown = Boxes(Sub()
                                                 star.PerformClick()
                                                 Dim until = Now.AddSeconds(90)
                                                 ' The star's caption switches to the remove text
                                                 ' once the pin is stored; the wait ends then, or
                                                 ' after 90 seconds.
                                                 While star.Caption <> "إزالة من اختصاراتي" AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
                                             End Sub)
                           ' Without reload, the first window's own list must already show the
                           ' command's caption.
                           Assert.True(MyShortcuts(main).Contains(command.Caption), String.Join(" | ", shown) & " " & star.Caption)
                           ' The next main window (the next sign-in) lists it too.
                           InTheWorkspace(Sub(other) Assert.Contains(command.Caption, MyShortcuts(other, True)))
                           ' Unpinned again.
                           Boxes(Sub()
                                     ' Clicking the star again unpins; the wait for the add
                                     ' caption lasts up to 20 seconds.
                                     star.PerformClick()
                                     Dim until = Now.AddSeconds(20)
                                     While star.Caption <> "إضافة إلى اختصاراتي" AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
                                 End Sub)
                           ' Without reload this reads the first window's list, which must no
                           ' longer contain the caption.
                           Assert.DoesNotContain(command.Caption, MyShortcuts(main))
                           ' Each FrmInfo still open is closed through Boxes, which also notes and
                           ' closes any box the close raises.
                           For Each info In Application.OpenForms.OfType(Of FrmInfo)().ToList() : Boxes(AddressOf info.Close) : Next
                       End Sub)
    End Sub

    ''' <summary>Clicks FrmMain's ribbon item (behind the licence, answered only inside the call) and returns the screen of the type it opens.</summary>
    Private Shared Function FromRibbon(Of T As Form)(main As FrmMain, item As String, ByRef shown As List(Of String)) As T
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        ' The licence answer is set only around the click, so the screen's later work runs under
        ' the usual check.
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) True))
        Try
            ' GetType(T) is exempt so the screen the click opens survives; shown receives the
            ' boxes noted meanwhile.
            shown = Boxes(AddressOf CType(Member(main, item), DevExpress.XtraBars.BarItem).PerformClick, GetType(T))
        Finally
            answer.SetValue(Nothing, Nothing)
        End Try
        ' SingleOrDefault gives Nothing when no T opened and throws when two did.
        Dim screen = Application.OpenForms.OfType(Of T)().SingleOrDefault()
        Assert.True(screen IsNot Nothing, item & ": " & String.Join(" | ", shown))
        Return screen
    End Function

    <Fact>
    Public Sub CompanyInfoSavedInItsScreenHeadsThePrints()
        SignedInCompany.Ensure()
        Using main As New FrmMain()
            Dim shown As List(Of String) = Nothing
            Dim info = FromRibbon(Of FrmInfo)(main, "BarInfo", shown)
            ' The four fields' original texts are kept in the same order as the name array, so the
            ' loop below can put each back by index.
            Dim was = {"Titel", "SubTitel", "Adress", "Note"}.Select(Function(n) Find(Of Control)(info, n).Text).ToArray()
            Find(Of Control)(info, "Titel").Text = "Nadia Trading Co."
            Find(Of Control)(info, "SubTitel").Text = "Wholesale"
            Find(Of Control)(info, "Adress").Text = "12 Harbour Road"
            Find(Of Control)(info, "Note").Text = "Prints carry this header"
            Dim saved = Boxes(Sub() Click(info, "btn_save"))
            ' The save must raise the screen's data-saved message.
            Assert.True(saved.Any(Function(b) b.Contains("تم حفظ البيانات")), String.Join(" | ", saved))
            info.Close()
            ' Opened again from the ribbon, and as the invoice print reads its letterhead.
            info = FromRibbon(Of FrmInfo)(main, "BarInfo", shown)
            Assert.Equal("12 Harbour Road", Find(Of Control)(info, "Adress").Text)
            ' The header is built from ReadInfo(0) through FromTable with Nothing as its second
            ' argument; its Title and SubTitle must match the saved title and subtitle.
            Dim header = VelratoReportFrameCompany.FromTable(VelratoBranchInfoProvider.ReadInfo(0), Nothing)
            Assert.Equal("Nadia Trading Co.", header.Title)
            Assert.Equal("Wholesale", header.SubTitle)
            ' Put back as it was.
            For i = 0 To 3 : Find(Of Control)(info, {"Titel", "SubTitel", "Adress", "Note"}(i)).Text = was(i) : Next
            ' The original texts, typed back by index, are saved so that later tests print under
            ' the company's usual header.
            Boxes(Sub() Click(info, "btn_save"))
            info.Close()
        End Using
    End Sub

    <Fact>
    Public Sub NewBookSavedInTheBooksScreenIsListed()
        SignedInCompany.Ensure()
        Using main As New FrmMain()
            Dim shown As List(Of String) = Nothing
            Dim books = FromRibbon(Of FrmSheet)(main, "BarSheet", shown)
            ' No book type: the screen's own message.
            Assert.Contains(Boxes(Sub() Click(books, "BtnSave")), Function(b) b.Contains("كافة البيانات المطلوبة"))
            ' The type as its picker sets it (sales invoices), and the name of a book that exists: refused.
            Dim data = CType(SignedInCompany.Session("OBJ"), SilaDataAccess)
            Find(Of Control)(books, "DocumentType").Text = "1"
            ' DocumentType 1 is typed together with its name read from TblDocumentType, as the
            ' picker fills both fields.
            Find(Of Control)(books, "DocumentTypeName").Text = data.GetValue("SELECT DocumentTypeName FROM TblDocumentType WHERE DocumentType=1", "DocumentTypeName")
            ' The first undeleted sheet's name surely exists, so this save must be refused as a
            ' duplicate.
            Find(Of Control)(books, "SheetName").Text = data.GetValue("SELECT TOP(1) SheetName FROM TblSheet WHERE Del<>1 ORDER BY SheetID", "SheetName")
            Assert.Contains(Boxes(Sub() Click(books, "BtnSave")), Function(b) b.Contains("موجود مسبقـاً"))
            Find(Of Control)(books, "SheetName").Text = "Branch sales book"
            ' A name of its own lets the save pass; its boxes are kept for the failure message.
            Dim saved = Boxes(Sub() Click(books, "BtnSave"))
            books.Close()
            books = FromRibbon(Of FrmSheet)(main, "BarSheet", shown)
            Dim list = Find(Of DevExpress.XtraGrid.GridControl)(books, "GridControl1").DataSource
            ' The grid's DataSource may be a DataView or a DataTable: the If takes the view's
            ' Table when it is a view and the table itself otherwise, and then reads every
            ' SheetName.
            Dim names = If(TryCast(list, DataView)?.Table, TryCast(list, DataTable)).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("SheetName"))).ToList()
            Assert.True(names.Contains("Branch sales book"), String.Join(" | ", saved) & " / " & String.Join(", ", names))
            books.Close()
            ' The book is taken off again, so the other tests meet the company's books only.
            TakenOff(data.SQLconn.ConnectionString, "Branch sales book")
        End Using
    End Sub

    ''' <summary>A book a test saved, marked deleted (Del=1), so the other tests meet the company's own books only (the program's cached lists too).</summary>
    Friend Shared Sub TakenOff(connectionString As String, book As String)
        ' Every sheet of that name is marked Del=1 rather than removed; the queries in this file
        ' skip sheets with Del = 1.
        Using off As New SqlClient.SqlCommand("UPDATE dbo.TblSheet SET Del=1 WHERE SheetName=@name", New SqlClient.SqlConnection(connectionString))
            off.Parameters.AddWithValue("@name", book)
            off.Connection.Open()
            off.ExecuteNonQuery()
            ' The connection is disposed here, inside the Using; the command is disposed at End
            ' Using.
            off.Connection.Dispose()
        End Using
        ' As the books screen does after it changes a book: the invoices' cached book lists are read again.
        VelratoReadOnlyDataLoader.ClearSessionCache()
    End Sub

    <Fact>
    Public Sub UserActivityLogListsTheAdminsSignIn()
        SignedInCompany.Ensure()
        Using main As New FrmMain()
            Dim shown As List(Of String) = Nothing
            Dim history = FromRibbon(Of FrmUserHistory)(main, "BarUserHistory", shown)
            ' The admin and the sign-in movement picked in the screen's filters, today's dates as it opens.
            Dim pick = Sub(box As String, text As String)
                           Dim combo = Find(Of DevExpress.XtraEditors.ComboBoxEdit)(history, box)
                           combo.SelectedIndex = Enumerable.Range(0, combo.Properties.Items.Count).First(Function(i) combo.Properties.Items(i).ToString() = text)
                       End Sub
            pick("UserName", "المدير")
            pick("HarakaType", "تسجيل الدخول")
            Click(history, "BtnSearch")
            ' The grid's MainView is cast to a GridView to read its data rows.
            Dim grid = CType(Find(Of DevExpress.XtraGrid.GridControl)(history, "GridControl1").MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            Dim until = Now.AddSeconds(30)
            ' The search may fill the grid after the click returns, so rows are awaited for at
            ' most 30 seconds.
            While grid.DataRowCount = 0 AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
            Assert.True(grid.DataRowCount > 0, String.Join(" | ", shown))
            ' Every returned row must carry the admin's name and the sign-in type, which shows
            ' both filters applied.
            For r = 0 To grid.DataRowCount - 1
                Assert.Equal("المدير", CStr(grid.GetRowCellValue(r, "UserName")))
                Assert.Equal("تسجيل الدخول", CStr(grid.GetRowCellValue(r, "HarakaType")))
            Next
            ' Row 0 must be dated today, inside the date range the screen opens with.
            Assert.Equal(Date.Today, CDate(grid.GetRowCellValue(0, "EventDate")).Date)
            history.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SchedulerShowsASalesInvoicesDeliveryAsAnAppointment()
        SignedInCompany.Ensure()
        ' A pending sales invoice of the sales book with its delivery time, as the invoice screen stores one.
        Dim delivery = Date.Today.AddHours(10)
        ' The delivery is ten o'clock today; the appointment's Start must equal this exact time.
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        ' @f is the next FatoraID (highest plus one, or 1 on an empty table). The row goes on the
        ' first undeleted sheet of DocumentType 1 with the lowest TreeID, the note, the delivery
        ' time in DocumentDateTaslem, Del 0 and DocumentWait 1.
        Dim invoice As New SqlClient.SqlCommand("DECLARE @f bigint = ISNULL((SELECT MAX(FatoraID) FROM dbo.TblFatora), 0) + 1; " &
            "INSERT dbo.TblFatora (FatoraID, DocumentType, TreeID, FatoraNote, DocumentDateTaslem, Del, DocumentWait) " &
            "SELECT TOP (1) @f, SheetID, (SELECT TOP (1) TreeID FROM dbo.TblTree ORDER BY TreeID), @note, @at, 0, 1 FROM dbo.TblSheet WHERE DocumentType = 1 AND Del <> 1 ORDER BY SheetID; SELECT @f", New SqlClient.SqlConnection(company))
        invoice.Parameters.AddWithValue("@note", "Deliver to the harbour")
        invoice.Parameters.AddWithValue("@at", delivery)
        invoice.Connection.Open()
        ' The connection stays open for the delete in the Finally.
        Dim fatora = invoice.ExecuteScalar()
        Try
            Using main As New FrmMain()
                Dim shown As List(Of String) = Nothing
                Dim calendar = FromRibbon(Of FrmScheduler)(main, "BarScheduler", shown)
                ' The appointment is matched by a subject ending in " | " and the note, which
                ' leaves out the company's other deliveries.
                Dim found = CType(Member(calendar, "SchedulerControl1"), DevExpress.XtraScheduler.SchedulerControl).Storage.Appointments.Items.Where(Function(a) a.Subject.EndsWith(" | Deliver to the harbour")).ToList()
                Assert.True(found.Count = 1, String.Join(" | ", shown))
                Assert.Equal(delivery, found(0).Start)
                ' The appointment's FatoraID custom field ties it to the inserted invoice.
                Assert.Equal(CLng(fatora), CLng(found(0).CustomFields("FatoraID")))
                calendar.Close()
            End Using
        Finally
            ' The same command deletes the invoice by @f; the earlier parameters stay on it
            ' unused.
            invoice.CommandText = "DELETE dbo.TblFatora WHERE FatoraID = @f"
            invoice.Parameters.AddWithValue("@f", fatora)
            invoice.ExecuteNonQuery()
            invoice.Connection.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub SkinAndPaletteChosenAreKeptWithTheUserForTheNextSignIn()
        SignedInCompany.Ensure()
        Dim look = DevExpress.LookAndFeel.UserLookAndFeel.Default
        ' UserLookAndFeel.Default is process-wide, so the current skin and palette are kept to be
        ' restored.
        Dim was = {look.SkinName, look.ActiveSvgPaletteName}
        ' keep invokes the shared SaveUserTheme for the admin's number, storing the look now in
        ' effect with that user.
        Dim keep = Sub() GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetMethod("SaveUserTheme").Invoke(Nothing, {CInt(SignedInCompany.AdminUser)})
        Try
            ' Chosen from the skin and palette menus, then kept by the main window's closing step.
            look.SetSkinStyle("Office 2019 Colorful", "Amber")
            keep()
            ' Signing in again loads the user's row afresh, so the stored skin is read back the
            ' way a sign-in reads it.
            Dim signedIn = SignIn(SignedInCompany.AdminUser, SignedInCompany.AdminPassword)
            Assert.True(signedIn.Last() = "OK", String.Join(" | ", signedIn))
            Dim user = CType(SignedInCompany.Session("UserDr"), DataRow)
            ' The user's row in the session must carry both chosen names.
            Assert.Equal({"Office 2019 Colorful", "Amber"}, {CStr(user("SkinName")), CStr(user("PaletteName"))})
        Finally
            ' The earlier look is applied and stored again whether or not the checks passed.
            look.SetSkinStyle(was(0), was(1))
            keep()
        End Try
    End Sub

    <Fact>
    Public Sub UserCardSavedInItsGroupTakesASecondRole()
        SignedInCompany.Ensure()
        Dim security As New FrmSecurity()
        Boxes(AddressOf security.Show)
        Find(Of Control)(security, "GroupName").Text = "Storekeepers"
        ' Saving with a name creates a new group, whose number is read below.
        Boxes(Sub() Click(security, "BtnSave"))
        ' Val parses GroupNo's text and CLng makes it the number the roles list is compared with.
        Dim group = CLng(Val(Find(Of Control)(security, "GroupNo").Text))
        Assert.True(group > 0)
        ' FrmUser is exempt so the card stays open for the steps that follow.
        Boxes(Sub() Click(security, "btn_add_user"), GetType(FrmUser))
        Dim card = Application.OpenForms.OfType(Of FrmUser)().Single()
        ' No name: the card's own message.
        Assert.Contains(Boxes(Sub() Click(card, "BtnSave")), Function(b) b.Contains("كـافـة البـيانـات"))
        Find(Of Control)(card, "UserName").Text = "Storekeeper"
        Find(Of Control)(card, "UserPassword").Text = "22"
        Dim saved = Boxes(Sub() Click(card, "BtnSave"))
        ' The card numbers the user when it saves; a value above 1 means a number other than 1.
        Assert.True(Val(Find(Of Control)(card, "UserNo").Text) > 1, String.Join(" | ", saved))
        ' The roles window: the admin's group ticked beside the user's own and saved; opened again, both are ticked.
        Dim seen As New List(Of String)
        ' The roles window is modal; on each opening this timer records the checked role values,
        ' and on the first opening it also ticks role 1 and saves before closing.
        Using roles As New Timer With {.Interval = 100}
            AddHandler roles.Tick, Sub()
                                       For Each f In Application.OpenForms.OfType(Of FrmUserSecurityRoles)().ToList()
                                           Dim list = CType(Member(f, "RolesList"), DevExpress.XtraEditors.CheckedListBoxControl)
                                           Dim items = Enumerable.Range(0, list.ItemCount).Select(Function(i) CType(list.GetItem(i), DevExpress.XtraEditors.Controls.CheckedListBoxItem)).ToList()
                                           ' Checked values are sorted and joined, so a user in
                                           ' group 7 records "7" first and "1,7" after role 1 is
                                           ' added.
                                           seen.Add(String.Join(",", items.Where(Function(i) i.CheckState = CheckState.Checked).Select(Function(i) CLng(i.Value)).OrderBy(Function(v) v)))
                                           If seen.Count = 1 Then
                                               ' First throws when no role has the value 1.
                                               items.First(Function(i) CLng(i.Value) = 1).CheckState = CheckState.Checked
                                               ' The save runs in a nested Boxes that exempts the
                                               ' roles window, so only boxes the save raises are
                                               ' noted and closed.
                                               Boxes(Sub() CType(Member(f, "BtnSaveAssignments"), Button).PerformClick(), GetType(FrmUserSecurityRoles))
                                           End If
                                           f.Close()
                                       Next
                                   End Sub
            roles.Start()
            ' Two openings: the first changes and saves the roles, the second only reads them
            ' back.
            Click(card, "BtnPermissionV2Roles")
            Click(card, "BtnPermissionV2Roles")
        End Using
        ' «جديد» starts a blank user: no number, name, password or group of the last one.
        Click(card, "BtnNew")
        ' Joining four empty texts with "|" gives "|||", so any value left from the last user
        ' breaks the equality.
        Assert.Equal("|||", String.Join("|", {"UserNo", "UserName", "UserPassword", "GroupName"}.Select(Function(n) Find(Of Control)(card, n).Text)))
        card.Close()
        security.Close()
        ' seen must hold exactly the two readings: the user's own group alone, then role 1 beside
        ' it.
        Assert.Equal({CStr(group), "1," & group}, seen)
    End Sub

    ''' <summary>A journal number saved by the admin with its reminder due in ten minutes (taken out again at the end), then one
    ''' round of the main window's reminder timer, which raises it and shows what is due; act gets the main window and the journal.</summary>
    Private Shared Sub AfterAReminderRound(act As Action(Of FrmMain, Long))
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        ' The header goes on the first undeleted sheet of DocumentType 11 with DocumentID 0, dated
        ' today and with ReminderDate ten minutes ahead; SCOPE_IDENTITY returns its QaidID.
        Dim journal As New SqlClient.SqlCommand("DECLARE @s bigint = (SELECT TOP (1) SheetID FROM dbo.TblSheet WHERE DocumentType = 11 AND Del <> 1 ORDER BY SheetID); " &
            "INSERT dbo.TblQaidNo (DocumentType, DocumentID, DocumentDate, SaveUser, Del, DocumentWait, ReminderDate) VALUES (@s, 0, @day, 1, 0, 0, @at); SELECT SCOPE_IDENTITY()", New SqlClient.SqlConnection(company))
        journal.Parameters.AddWithValue("@day", Date.Today)
        journal.Parameters.AddWithValue("@at", Now.AddMinutes(10))
        journal.Connection.Open()
        ' CLng converts the decimal that SCOPE_IDENTITY returns; the connection stays open for the
        ' cleanup.
        Dim qaid = CLng(journal.ExecuteScalar())
        Dim main As New FrmMain()
        Try
            Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
            ' The timer as the main window arms it for the session signed in.
            GetType(FrmMain).GetField("_reminderSessionKey", flags).SetValue(main, VelratoSessionContext.Current.CacheKey)
            ' The round syncs the documents' reminders at most every five minutes in a process: as the first round of a sign-in.
            CType(GetType(FrmMain).GetField("ReminderSyncLastUtc", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), Dictionary(Of String, Date)).Clear()
            ' A new Timer is put in _reminderTimer only when the field is still Nothing; a timer
            ' already there is left in place.
            If Member(main, "_reminderTimer") Is Nothing Then GetType(FrmMain).GetField("_reminderTimer", flags).SetValue(main, New Timer())
            Boxes(Sub()
                      ' ReminderTimerTick is called directly with no sender; messages are then
                      ' pumped while _reminderRunning is set, for at most 30 seconds, with the
                      ' toast exempt so it is still open when act runs.
                      GetType(FrmMain).GetMethod("ReminderTimerTick", flags).Invoke(main, {Nothing, EventArgs.Empty})
                      Dim until = Now.AddSeconds(30)
                      While CBool(Member(main, "_reminderRunning")) AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
                  End Sub, GetType(FrmSilaReminderToast))
            act(main, qaid)
        Finally
            ' The windows a round or act may open, namely the journal screen, the toast and the
            ' alerts centre, are closed before main is disposed.
            For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) TypeOf x Is FrmQaidMaly OrElse TypeOf x Is FrmSilaReminderToast OrElse TypeOf x Is FrmSystemAlertsCenter).ToList() : f.Close() : Next
            main.Dispose()
            ' The reminder rows raised for this journal, matched by SourceKind DocumentJournal and
            ' SourceID, are deleted together with the header.
            journal.CommandText = "DELETE dbo.TblReminder WHERE SourceKind = N'DocumentJournal' AND SourceID = @q; DELETE dbo.TblQaidNo WHERE QaidID = @q"
            journal.Parameters.AddWithValue("@q", qaid)
            journal.ExecuteNonQuery()
            journal.Connection.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ReminderToastOpensTheDueJournal()
        SignedInCompany.Ensure()
        AfterAReminderRound(Sub(main, qaid)
                                Dim toast = Application.OpenForms.OfType(Of FrmSilaReminderToast)().SingleOrDefault()
                                ' The round must have left one visible toast; SingleOrDefault
                                ' throws if two are open.
                                Assert.True(toast IsNot Nothing AndAlso toast.Visible)
                                Assert.Equal("تذكير مستند", CType(Member(toast, "lblMessage"), Control).Text)
                                ' «فتح» (behind the licence): the journal's screen on the journal.
                                Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
                                answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) True))
                                Dim shown As List(Of String)
                                Try
                                    ' FrmQaidMaly and the toast are both exempt: the journal
                                    ' screen is checked below, and the toast is closed by the
                                    ' helper's Finally.
                                    shown = Boxes(AddressOf CType(Member(toast, "btnOpen"), DevExpress.XtraEditors.SimpleButton).PerformClick, GetType(FrmQaidMaly), GetType(FrmSilaReminderToast))
                                Finally
                                    answer.SetValue(Nothing, Nothing)
                                End Try
                                Dim opened = Application.OpenForms.OfType(Of FrmQaidMaly)().SingleOrDefault()
                                Assert.True(opened IsNot Nothing, String.Join(" | ", shown))
                                ' The journal screen's QaidID must be the inserted header's
                                ' number.
                                Assert.Equal(CStr(qaid), Find(Of Control)(opened, "QaidID").Text)
                            End Sub)
    End Sub

    <Fact>
    Public Sub AlertsCentreListsTheRaisedReminder()
        SignedInCompany.Ensure()
        AfterAReminderRound(Sub(main, qaid)
                                ' The notifications button of the main window (clicked as on the window, which is not shown here): the centre
                                ' lists the reminder on its reminders page.
                                Dim button = Member(main, "BtnNotification")
                                ' The button is held only as an Object, so Control's protected
                                ' OnClick is invoked through reflection; that raises Click for any
                                ' control type.
                                Dim shown = Boxes(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(button, {EventArgs.Empty}), GetType(FrmSystemAlertsCenter), GetType(FrmSilaReminderToast))
                                Dim centre = Application.OpenForms.OfType(Of FrmSystemAlertsCenter)().SingleOrDefault()
                                Assert.True(centre IsNot Nothing, String.Join(" | ", shown))
                                Dim view = CType(Member(centre, "GridViewReminders"), DevExpress.XtraGrid.Views.Grid.GridView)
                                Dim until = Now.AddSeconds(60)
                                ' The centre may fill its reminders grid after it opens, so rows
                                ' are awaited for up to 60 seconds.
                                While view.DataRowCount = 0 AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
                                Dim rows = Enumerable.Range(0, view.DataRowCount).Select(Function(r) view.GetDataRow(r)).ToList()
                                ' Some row must match the reminder by source kind, by source id
                                ' equal to the journal's QaidID, and by title.
                                Assert.Contains(rows, Function(r) CStr(r("PersonalSourceKind")) = "DocumentJournal" AndAlso CLng(r("PersonalSourceID")) = qaid AndAlso CStr(r("Title")) = "تذكير مستند")
                            End Sub)
    End Sub

    <Fact>
    Public Sub WarningsButtonShowsAPendingJournalInTheAlertsCentre()
        SignedInCompany.Ensure()
        ' A journal saved as pending (waiting) by the admin, taken out again at the end.
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        ' A pending header (DocumentWait 1) with DocumentNo PJ-77, on the first undeleted sheet of
        ' DocumentType 11 and dated today; its QaidID is returned.
        Dim journal As New SqlClient.SqlCommand("DECLARE @s bigint = (SELECT TOP (1) SheetID FROM dbo.TblSheet WHERE DocumentType = 11 AND Del <> 1 ORDER BY SheetID); " &
            "INSERT dbo.TblQaidNo (DocumentType, DocumentID, DocumentNo, DocumentDate, SaveUser, Del, DocumentWait) VALUES (@s, 0, N'PJ-77', @day, 1, 0, 1); SELECT SCOPE_IDENTITY()", New SqlClient.SqlConnection(company))
        journal.Parameters.AddWithValue("@day", Date.Today)
        journal.Connection.Open()
        Dim qaid = CLng(journal.ExecuteScalar())
        Dim main As New FrmMain()
        ' Behind the licence (the journal's module), only inside the test.
        SalesTests.Licence(Function(tag) True)
        Try
            ' The badge's refresh, as the main window runs it, gives the warnings button its count (the window is not shown here).
            Dim button = CType(Member(main, "BtnWarning"), DevExpress.XtraEditors.SimpleButton)
            ' The method is invoked without awaiting the task it returns; the loop below pumps
            ' messages until the tooltip shows a bracketed count, or 60 seconds pass.
            GetType(FrmMain).GetMethod("RefreshSystemAlertsBadgeAsync", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main, Nothing)
            Dim until = Now.AddSeconds(60)
            While Not button.ToolTip.Contains("(") AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
            ' The tooltip must start with the alerts title followed by the opening bracket of its
            ' count.
            Assert.StartsWith("تنبيهات النظام (", button.ToolTip)
            ' OnClick is raised through reflection because the window is not shown, as in the
            ' reminders test.
            Dim shown = Boxes(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(button, {EventArgs.Empty}), GetType(FrmSystemAlertsCenter))
            Dim centre = Application.OpenForms.OfType(Of FrmSystemAlertsCenter)().SingleOrDefault()
            Assert.True(centre IsNot Nothing, String.Join(" | ", shown))
            Dim view = CType(Member(centre, "GridViewDataQuality"), DevExpress.XtraGrid.Views.Grid.GridView)
            until = Now.AddSeconds(60)
            While view.DataRowCount = 0 AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(20) : End While
            Dim rows = Enumerable.Range(0, view.DataRowCount).Select(Function(r) view.GetDataRow(r)).ToList()
            ' Some data-quality row must point at the journal's QaidID and name its number PJ-77
            ' in its text.
            Assert.Contains(rows, Function(r) CLng(r("DocumentID")) = qaid AndAlso CStr(r("AlertText")).Contains("معلق رقم PJ-77"))
        Finally
            SalesTests.Licence(Nothing)
            For Each f In Application.OpenForms.OfType(Of FrmSystemAlertsCenter)().ToList() : f.Close() : Next
            main.Dispose()
            journal.CommandText = "DELETE dbo.TblQaidNo WHERE QaidID = @q"
            journal.Parameters.AddWithValue("@q", qaid)
            journal.ExecuteNonQuery()
            journal.Connection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike Texts, yields the controls themselves, each child before its own children, and never
    ''' c itself.
    ''' </summary>
    Private Shared Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function
    ''' <summary>
    ''' PrepareSafeSelectQuery takes the query, the allowed table names and 10; a query that reaches
    ''' any table outside the list must throw.
    ''' </summary>
    <Fact>
    Public Sub AssistantQueryNamingAnotherTableAfterACommaIsRefused()
        ' Only TblTree is allowed; TblCurrency, the second table of the FROM list, refuses the query.
        Assert.ThrowsAny(Of Exception)(Function() VelratoSqlPipeline.PrepareSafeSelectQuery("SELECT t.TreeName, c.CurrName FROM TblTree t, TblCurrency c", {"TblTree"}, 10))
    End Sub

    <Fact>
    Public Sub AssistantQueryNamingAnAllowedTableOfAnotherDatabaseIsRefused()
        ' Only TblTree is allowed: dbo.TblTree passes, another company's OtherCompany.dbo.TblTree refuses the query.
        Assert.Contains("FROM dbo.TblTree", VelratoSqlPipeline.PrepareSafeSelectQuery("SELECT TreeName FROM dbo.TblTree", {"TblTree"}, 10))
        ' A three-part name pointing into another database is refused even though its table name
        ' is on the list, while the dbo schema alone passes and stays in the output.
        Assert.ThrowsAny(Of Exception)(Function() VelratoSqlPipeline.PrepareSafeSelectQuery("SELECT TreeName FROM OtherCompany.dbo.TblTree", {"TblTree"}, 10))
    End Sub

    <Fact>
    Public Sub ReportScheduledThroughTheAssistantIsDeliveredToTheUsersConversationByTheJob()
        SignedInCompany.Ensure()
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        ' Sila Web is the Sila product's (set as the company screen sets it, only inside the test); its schema (the scheduled
        ' run opens a short web session there), as turning it on installs it.
        Dim product = GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("SystemTypeName"), was = product.GetValue(Nothing)
        ' The product switch is undone in the Finally, together with the schedule's removal.
        product.SetValue(Nothing, SignedInCompany.Session("VelratoName"))
        ' id stays "0" and call_ stays Nothing until the tool is set up, so the Finally can tell
        ' whether there is anything to remove.
        Dim id = "0", call_ As Func(Of String, SilaAgentToolResult) = Nothing
        Try
            Call New SilaWebRepository(company, 0).Install()
            ' The admin's web chat and session, as the assistant's gateway opens them; its tools as the tool layer lists them.
            Dim chat = VelratoAiChannelPolicy.ChatIdForWebUser(1)
            ' OpenTrustedWebSession is a non-public shared method, invoked for web user 1's chat
            ' with user 1, the captured licence work and Nothing; its result is the session the
            ' tools run under.
            Dim session = CType(GetType(SilaTelegramAuthService).GetMethod("OpenTrustedWebSession", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {chat, 1, SilaActivationRuntime.CaptureLicenseWork(), Nothing}), SilaTelegramAuthSession)
            Dim ctx As New SilaAgentToolContext With {.ChatId = chat, .Session = session}
            Dim tools = SilaAiTools.ForContext(ctx)
            ' SingleOrDefault throws if two tools share the name and gives Nothing if none has it.
            Dim schedule = tools.SingleOrDefault(Function(x) x.Name = "schedule_report")
            Assert.True(schedule IsNot Nothing, String.Join(" ", tools.Select(Function(x) x.Name)))
            ' call_ parses the JSON arguments, runs the tool's handler and blocks on its Result.
            call_ = Function(args As String) schedule.Handler.Invoke(ctx, Newtonsoft.Json.Linq.JObject.Parse(args)).Result
            ' A time the tool can't read: its own message.
            Assert.Contains("الوقت يُكتب HH:mm", call_("{""action"":""add"",""title"":""x"",""tool"":""catalog_report"",""args"":{},""time"":""25:70""}").TextForModel)
            ' Daily at the coming minute; the definition as the assistant passes it (no such report: the run's own answer).
            If Now.Second >= 55 Then Threading.Thread.Sleep(6000)
            ' at is a minute ahead, written as HH:mm. The sleep just before moves past a minute's
            ' last seconds, so adding the schedule ends before the clock reaches the chosen
            ' minute: at 10:00:57 the sleep lasts until 10:01:03 and the schedule is set for
            ' 10:02.
            Dim at = Now.AddMinutes(1)
            ' InvariantCulture keeps the time in 24-hour digits whatever the machine's culture.
            Dim added = call_("{""action"":""add"",""title"":""Scheduled job test"",""tool"":""catalog_report"",""every"":""day"",""time"":""" & at.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture) & """,""args"":{""action"":""run"",""report_key"":""none""}}")
            Assert.True(added.Succeeded, added.TextForModel)
            ' The schedule's number is the digits captured after the marker in the pattern; with
            ' no match, id becomes empty.
            id = System.Text.RegularExpressions.Regex.Match(added.TextForModel, "رقم (\d+)").Groups(1).Value
            Assert.Contains("«Scheduled job test»", call_("{""action"":""list""}").TextForModel)
            ' due is at truncated to its minute plus two seconds, for example 10:01:40 gives
            ' 10:01:02, just after the scheduled minute begins.
            Dim due = New Date(at.Year, at.Month, at.Day, at.Hour, at.Minute, 0).AddSeconds(2)
            ' The job below is run only once the scheduled minute has begun.
            While Now < due : Threading.Thread.Sleep(500) : End While
            ' The job as the service's job worker hands it on.
            Dim outcome = SilaServiceJobExecutors.Execute(New VelratoServiceJob With {.Kind = "ai.schedules"}, company)
            Assert.True(outcome.Success, outcome.ResultText)
            ' Delivered into the user's web conversation, read back as the assistant reads its history; the list shows the run.
            Dim history = SilaAgentConversationStore.LoadForPrompt(chat, session).Messages.Select(Function(m) m.Text).ToList()
            ' The conversation is loaded for the same chat and session, and the last message
            ' naming the schedule's title is the delivery.
            Dim delivered = history.LastOrDefault(Function(m) m.Contains("«Scheduled job test»"))
            Assert.True(delivered IsNot Nothing, String.Join(" | ", history))
            ' The run itself opens the user's web context, which Sila Web, not turned on for the user here, refuses: the
            ' message tells the user the run was skipped and why, with how to stop it.
            Assert.Contains("لم يُشغَّل هذه المرة: لم يعد المستخدم مسموحًا له بسيلا AI على الويب.", delivered)
            ' Listing again must show the last-run line the job recorded.
            Assert.Contains("آخر تشغيل", call_("{""action"":""list""}").TextForModel)
        Finally
            ' The schedule is removed by id whenever the tool was set up, even after a failed
            ' assertion.
            If call_ IsNot Nothing Then call_("{""action"":""remove"",""schedule_id"":" & id & "}")
            product.SetValue(Nothing, was)
        End Try
    End Sub

    <Fact>
    Public Sub PermissionExplorerShowsWhatAUserOfALimitedGroupMayOpen()
        SignedInCompany.Ensure()
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim security As New FrmSecurity()
        Boxes(AddressOf security.Show)
        ' A group with the settings screen only (its module, its settings group and screen), and a user in it.
        Find(Of Control)(security, "GroupName").Text = "Auditors"
        ' The same three keys as in the sign-in test, ticked in both Access and Allowed for the
        ' new group.
        For Each row As DataRow In CType(GetType(FrmSecurity).GetField("PermissionTreeData", flags).GetValue(security), DataTable).Rows
            If {"module.settings.access", "settings.section.settings.access", "settings.system.access"}.Contains(row("AccessKey").ToString()) Then row("Access") = True : row("Allowed") = True
        Next
        Boxes(Sub() Click(security, "BtnSave"))
        Boxes(Sub() Click(security, "btn_add_user"), GetType(FrmUser))
        Dim card = Application.OpenForms.OfType(Of FrmUser)().Single()
        Find(Of Control)(card, "UserName").Text = "Auditor"
        Find(Of Control)(card, "UserPassword").Text = "33"
        Dim saved = Boxes(Sub() Click(card, "BtnSave"))
        ' Val reads the number and CLng makes it the user id the explorer's lookup is given.
        Dim auditor = CLng(Val(Find(Of Control)(card, "UserNo").Text))
        card.Close()
        Assert.True(auditor > 1, String.Join(" | ", saved))
        ' The explorer (its button on the security screen) for that user: the settings screen allowed, the security screen
        ' not, none allowed among the denied only; its equivalence check counts the groups it checked.
        Dim seen As New List(Of String), notes As New List(Of String)
        ' The explorer is modal; this timer stops on the first tick that finds it, then drives it
        ' to the end and closes it, all inside the window's own loop.
        Using explorer As New Timer With {.Interval = 100}
            AddHandler explorer.Tick, Sub()
                                          For Each f In Application.OpenForms.OfType(Of FrmPermissionExplorer)().ToList()
                                              explorer.Stop()
                                              ' EditValue is set through reflection on the
                                              ' lookup's runtime type, since it is held here only
                                              ' as a Control.
                                              CType(Member(f, "UserLookup"), Control).GetType().GetProperty("EditValue").SetValue(Member(f, "UserLookup"), auditor)
                                              ' FilteredExplanations is invoked afresh on each
                                              ' use, so it reflects the DeniedOnly filter as it
                                              ' stands at that moment.
                                              Dim shown = Function() CType(f.GetType().GetMethod("FilteredExplanations", flags).Invoke(f, Nothing), List(Of VelratoPermissionExplanation))
                                              seen.Add(CType(Member(f, "LblSummary"), Control).Text)
                                              ' Only the settings system and security screens are
                                              ' recorded, each as "key True" or "key False".
                                              seen.AddRange(shown().Where(Function(x) x.PermissionKey = "settings.system.access" OrElse x.PermissionKey = "settings.security.access").Select(Function(x) x.PermissionKey & " " & x.Allowed))
                                              CType(Member(f, "DeniedOnly"), DevExpress.XtraEditors.CheckEdit).Checked = True
                                              ' With DeniedOnly ticked, no explanation may be
                                              ' allowed, so the recorded value is "False", which
                                              ' is checked last below.
                                              seen.Add(CStr(shown().Any(Function(x) x.Allowed)))
                                              ' The equivalence check may raise boxes; the
                                              ' explorer is exempt so Boxes closes only those.
                                              notes.AddRange(Boxes(Sub() CType(Member(f, "BtnCheckEquivalence"), Button).PerformClick(), GetType(FrmPermissionExplorer)))
                                              notes.Add(CType(Member(f, "LblEquivalenceSummary"), Control).Text)
                                              f.Close()
                                          Next
                                      End Sub
            explorer.Start()
            ' The explorer is exempt from the outer Boxes as well, leaving it to the timer.
            Boxes(Sub() Click(security, "BtnPermissionExplorer"), GetType(FrmPermissionExplorer))
        End Using
        security.Close()
        Assert.True(seen.Count > 2, String.Join(" | ", seen))
        ' seen(0) is the summary label, which must start with the allowed-count text; more than
        ' two entries means the key rows were recorded too.
        Assert.StartsWith("مسموحة ", seen(0))
        Assert.Contains("settings.system.access True", seen)
        Assert.Contains("settings.security.access False", seen)
        ' seen.Last() is "False" when the denied-only filter showed nothing allowed.
        Assert.Contains("False", seen.Last())
        Assert.Contains(notes, Function(n) n.StartsWith("فُحصت "))
    End Sub

    <Fact>
    Public Sub PermissionTemplateChosenForAGroupIsPreviewedAppliedAndSavedWithIt()
        SignedInCompany.Ensure()
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) True))
        Dim security As New FrmSecurity()
        Try
            Boxes(AddressOf security.Show)
            Dim templates = Find(Of DevExpress.XtraEditors.ComboBoxEdit)(security, "PermissionTemplateCombo")
            ' IndexOf gives -1 when the combo has no such template, failing the check with the
            ' full list of templates.
            Dim clerk = templates.Properties.Items.IndexOf("موظف المشتريات")
            Assert.True(clerk >= 0, String.Join(",", templates.Properties.Items.Cast(Of Object)()))
            ' The purchases clerk's template: its preview names it and is applied («تطبيق»).
            Dim previews As New List(Of String)
            ' Every visible preview is recorded as "header | status" and applied; the timer is
            ' never stopped, so both selections below are handled.
            Using preview As New Timer With {.Interval = 100}
                AddHandler preview.Tick, Sub()
                                             For Each f In Application.OpenForms.OfType(Of FrmPermissionTemplatePreview)().Where(Function(x) x.Visible).ToList()
                                                 previews.Add(CType(Member(f, "HeaderLabel"), Control).Text & " | " & CType(Member(f, "StatusLabel"), Control).Text)
                                                 CType(Member(f, "BtnApply"), Button).PerformClick()
                                             Next
                                         End Sub
                preview.Start()
                ' No group name yet: the security screen's message after the preview.
                Dim refused = Boxes(Sub() templates.SelectedIndex = clerk, GetType(FrmPermissionTemplatePreview))
                Assert.Contains(refused, Function(b) b.Contains("الرجاء اختيار مجموعة أو كتابة اسم مجموعة جديدة أولاً"))
                Find(Of Control)(security, "GroupName").Text = "Purchasing desk"
                ' Resetting to -1 makes the next assignment a change, so choosing the same
                ' template again opens its preview a second time.
                templates.SelectedIndex = -1
                Dim applied = Boxes(Sub() templates.SelectedIndex = clerk, GetType(FrmPermissionTemplatePreview))
                ' Two previews are expected: the refused one and the applied one.
                Assert.True(previews.Count = 2, String.Join(" | ", applied.Concat(previews)))
            End Using
            Assert.StartsWith("معاينة القالب: موظف المشتريات", previews.Last())
            Dim saved = Boxes(Sub() Click(security, "BtnSave"))
            Dim group = CLng(Val(Find(Of Control)(security, "GroupNo").Text))
            Assert.True(group > 0, String.Join(" | ", saved))
            ' The group's stored permissions are the template's: the supplier card, no sales invoice.
            Using connection As New SqlClient.SqlConnection(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString)
                connection.Open()
                Dim granted As New SqlClient.SqlCommand("SELECT STRING_AGG(PermissionKey,N',') FROM dbo.TblSecurityPermission WHERE GroupNo=@group AND IsAllowed=1", connection)
                granted.Parameters.AddWithValue("@group", group)
                ' Convert.ToString turns a DBNull aggregate into an empty string, so a group with
                ' no allowed keys splits into one empty key instead of throwing.
                Dim keys = Convert.ToString(granted.ExecuteScalar()).Split(","c)
                ' The template's keys must include supplier access and leave out the sales
                ' invoice.
                Assert.True(keys.Contains("purchases.supplier.access") AndAlso Not keys.Contains("sales.invoice.access"), String.Join(",", keys))
            End Using
        Finally
            security.Close()
            answer.SetValue(Nothing, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub PerformanceRecordStartedInTheSettingsScreenIsStoppedAndExportedToSupport()
        SignedInCompany.Ensure()
        ' The maintenance page is the maintenance session's (user 0): the session is that one meanwhile.
        Dim user = GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetProperty("User"), was = user.GetValue(Nothing)
        ' The same User switch as in the query test, undone in the Finally.
        user.SetValue(Nothing, "0")
        Dim setting As New FrmSetting()
        Try
            Boxes(AddressOf setting.Show)
            For Each page In {"XtraTabPageSystemSetting", "XtraTabPageMaintenance"}
                Dim tab = Find(Of DevExpress.XtraTab.XtraTabPage)(setting, page)
                ' Each page is selected in its own parent tab control, system settings first, so
                ' the maintenance page ends up showing.
                CType(tab.Parent, DevExpress.XtraTab.XtraTabControl).SelectedTabPage = tab
            Next
            Dim status = Find(Of Control)(setting, "LabelPerfStatus")
            ' Visible is true only when the control and all its parents are shown, which is why
            ' the tabs were selected first.
            Assert.True(Find(Of Control)(setting, "BtnPerfRecord").Visible, "the record button is not on the maintenance page")
            ' Nothing recorded on this machine yet: the export says so.
            If SilaWorkspacePerformanceTrace.CurrentLogBytes() = 0 Then
                ' This check applies only on a machine with no recording yet; elsewhere an export
                ' would find the earlier log.
                Assert.Contains(Boxes(Sub() Click(setting, "BtnPerfExport")), Function(b) b.Contains("لا يوجد سجل أداء على هذا الجهاز بعد"))
            End If
            Boxes(Sub() Click(setting, "BtnPerfRecord"))
            ' Once recording is on, the status starts with the recording-until text; after stop it
            ' reads the not-recording text.
            Assert.StartsWith("يسجّل حتى ", status.Text)
            Boxes(Sub() Click(setting, "BtnPerfStop"))
            Assert.Equal("لا يسجّل", status.Text)
            ' The recording is exported: the support request opens with it (or, where it cannot, the screen's own message).
            Dim exported = Boxes(Sub() Click(setting, "BtnPerfExport"))
            ' Either outcome passes: the support request opened with the log, or the screen's
            ' message that it could not be opened.
            Assert.True(exported.Any(Function(b) b.Contains("سجل أداء وأخطاء مسجلة") OrElse b.Contains("تعذر فتح طلب الدعم")), String.Join(" | ", exported))
        Finally
            ' StopRecording is called again in the Finally so a failed test does not leave
            ' recording on for the process.
            VelratoWorkspacePerformanceOptions.StopRecording()
            setting.Close()
            user.SetValue(Nothing, was)
        End Try
    End Sub
    <Fact>
    Public Sub MainDeviceServicesSaveTheJobsSettingsAndQueueACompanyWideJob()
        SignedInCompany.Ensure()
        ' Changing the services is the maintenance session's (user 0): the session is that one meanwhile.
        Dim user = GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetProperty("User"), was = user.GetValue(Nothing)
        ' The same User switch as in the query test, undone in the Finally.
        user.SetValue(Nothing, "0")
        Dim setting As New FrmSetting(), company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        ' services and before start as Nothing, so the Finally can tell how far the test got.
        Dim services As FrmMainDeviceServices = Nothing, before As Object() = Nothing
        Try
            Boxes(AddressOf setting.Show)
            ' The settings' main-device button stays behind the private-features activation check, which refuses here.
            Assert.Empty(Boxes(Sub() Click(setting, "BtnMainDevice")))
            ' The screen as the button opens it behind the check; its first reading fills the jobs.
            services = New FrmMainDeviceServices()
            ' The screen is shown directly and is exempt from closing; Boxes still closes the
            ' boxes its first reading raises.
            Boxes(AddressOf services.Show, GetType(FrmMainDeviceServices))
            Dim status = CType(Member(services, "StatusLabel"), Control), view = CType(Member(services, "JobsView"), DevExpress.XtraGrid.Views.Grid.GridView)
            Dim settle = Sub()
                             Dim until = Now.AddSeconds(30)
                             ' settle pumps at least once, then while the screen is busy or its
                             ' jobs grid is still empty, for at most 30 seconds.
                             Do : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop While (CBool(Member(services, "_busy")) OrElse view.RowCount = 0) AndAlso Now < until
                         End Sub
            settle()
            ' The main device's value must be filled in once the screen has read the company.
            Assert.NotEqual("", CType(Member(services, "MainDeviceValue"), Control).Text)
            ' at is the index of the reminders.sync row, found by each row's Kind, and serves as
            ' the row handle below; First throws if no job has that kind.
            Dim at = Enumerable.Range(0, view.RowCount).First(Function(r) CStr(Member(view.GetRow(r), "Kind")) = "reminders.sync")
            CType(Member(services, "Pages"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(services, "JobsTab"), DevExpress.XtraTab.XtraTabPage)
            ' The switch, the slimming option and the row's Enabled and IntervalText are kept so
            ' the Finally can restore them through the repository.
            before = {CType(Member(services, "ServiceJobsCheck"), DevExpress.XtraEditors.CheckEdit).Checked, CType(Member(services, "DeskSlimmingCheck"), DevExpress.XtraEditors.CheckEdit).Checked, view.GetRowCellValue(at, "Enabled"), view.GetRowCellValue(at, "IntervalText")}
            ' The switch turned on and the reminders' interval typed as 0: the screen's message, nothing saved.
            CType(Member(services, "ServiceJobsCheck"), DevExpress.XtraEditors.CheckEdit).Checked = True
            view.SetRowCellValue(at, "Enabled", True)
            ' 0 is outside the accepted 1 to 1440 minutes, so the next save must be refused.
            view.SetRowCellValue(at, "IntervalText", "0")
            Dim save = Sub()
                           CType(Member(services, "SaveJobsButton"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                           Dim until = Now.AddSeconds(30)
                           ' save clicks, waits while the status shows the saving text, and then
                           ' settles the reload, each wait lasting up to 30 seconds.
                           Do : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop While status.Text = "يُحفظ إعداد المعالجة…" AndAlso Now < until
                           settle()
                       End Sub
            Assert.Contains(Boxes(save), Function(b) b.Contains("يجب أن يكون عدد دقائق بين 1 و1440"))
            view.SetRowCellValue(at, "IntervalText", "45")
            ' 45 is within range, so this save passes and the screen reads the company again.
            Dim saved = Boxes(save)
            ' Read back as saved (the screen reads the company again after its save), and run now: the reminders' job waits
            ' in the main device's queue.
            Assert.True(CType(Member(services, "ServiceJobsCheck"), DevExpress.XtraEditors.CheckEdit).Checked, status.Text & " " & String.Join(" | ", saved))
            Assert.Equal("45", CStr(view.GetRowCellValue(at, "IntervalText")))
            ' The focused row is the job the run-now button queues.
            view.FocusedRowHandle = at
            CType(Member(services, "RunJobNowButton"), DevExpress.XtraEditors.SimpleButton).PerformClick()
            Dim until2 = Now.AddSeconds(30)
            ' Pending is awaited until it leaves 0, for at most 30 seconds; exactly one pending
            ' job is then expected.
            Do : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop While CInt(view.GetRowCellValue(at, "Pending")) = 0 AndAlso Now < until2
            Assert.True(CInt(view.GetRowCellValue(at, "Pending")) = 1, status.Text)
        Finally
            ' The switch and the interval put back, the queued job taken off.
            If before IsNot Nothing Then
                ' The values read before are written straight back through the repository; the
                ' last argument is 0 in both calls.
                VelratoServiceJobRepository.SaveSwitches(company, CBool(before(0)), CBool(before(1)), 0)
                ' An empty interval text goes back as no interval, a Nothing Integer?, and any
                ' other text as its number, so "30" becomes 30.
                VelratoServiceJobRepository.SaveKind(company, "reminders.sync", CBool(before(2)), If(CStr(before(3)) = "", New Integer?(), CInt(before(3))), 0)
                ' Every pending reminders.sync job is deleted, the one the run-now button queued
                ' among them.
                Using off As New SqlClient.SqlCommand("DELETE dbo.TblVelratoServiceJob WHERE Kind = @kind AND State = 'pending'", New SqlClient.SqlConnection(company))
                    off.Parameters.AddWithValue("@kind", "reminders.sync")
                    off.Connection.Open()
                    off.ExecuteNonQuery()
                    off.Connection.Dispose()
                End Using
            End If
            ' services is Nothing if the test failed before making it, and ?. then skips the
            ' close.
            services?.Close()
            setting.Close()
            user.SetValue(Nothing, was)
        End Try
    End Sub

    <Fact>
    Public Sub LegacyOrderInvoiceIsLinkedToItsSalesOrderFromTheSettingsScreen()
        SignedInCompany.Ensure()
        ' A sales order and an invoice made from it as older versions saved them (the invoice names the order; no link kept).
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        ' @o is the next FatoraID: the order takes @o with DocumentType 17 and the invoice @o + 1
        ' with DocumentType 1, so a highest id of 41 gives order 42 and invoice 43. The UPDATE
        ' makes the invoice name the order through FatoraGarmetraDocumentType and
        ' FatoraGarmetraPayShraID. Each document gets one line of the same item, Kmia 5 on the
        ' order and 3 on the invoice.
        Dim seed As New SqlClient.SqlCommand("DECLARE @o bigint = ISNULL((SELECT MAX(FatoraID) FROM dbo.TblFatora), 0) + 1; " &
            "INSERT dbo.TblFatora (FatoraID, DocumentType, DocumentNo, DocumentDate, Del, DocumentWait) VALUES (@o, 17, @o, CONVERT(date, GETDATE()), 0, 0), (@o + 1, 1, @o + 1, CONVERT(date, GETDATE()), 0, 0); " &
            "UPDATE dbo.TblFatora SET FatoraGarmetraDocumentType = 17, FatoraGarmetraPayShraID = @o WHERE FatoraID = @o + 1; " &
            "INSERT dbo.TblFatoraHaraka (DocumentType, FatoraID, ItemID, ItemName, Kmia) VALUES (17, @o, 1, @name, 5), (1, @o + 1, 1, @name, 3); SELECT @o", New SqlClient.SqlConnection(company))
        seed.Parameters.AddWithValue("@name", "Legacy bolt")
        seed.Connection.Open()
        ' order is the order's FatoraID; the invoice is order + 1 throughout.
        Dim order = CLng(seed.ExecuteScalar())
        Dim setting As New FrmSetting()
        Try
            Boxes(AddressOf setting.Show)
            ' On the page that holds the button.
            Dim page = Find(Of Control)(setting, "OrderLegacyLinkButton").Parent
            ' Walking up from the button, every enclosing tab page is made the selected page of
            ' its tab control, so the button sits on a showing page however deeply it is nested.
            Do Until page Is Nothing
                If TypeOf page Is DevExpress.XtraTab.XtraTabPage Then CType(page.Parent, DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(page, DevExpress.XtraTab.XtraTabPage)
                page = page.Parent
            Loop
            ' Opened from the settings' button twice: the preview lists the invoice's line and is applied (its question answered
            ' Yes), then lists nothing more.
            Dim seen As New List(Of String), applied = False, appliedAt = Date.MinValue
            ' drive handles each window SalesTests.Boxes passes it and returns whether it dealt
            ' with that window.
            Dim drive = Function(f As Form) As Boolean
                            Dim links = TryCast(f, FrmOrderLegacyLink)
                            If links Is Nothing Then
                                ' The apply's question is answered Yes.
                                If Not f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))).Concat(Texts(f)).Any(Function(t) t IsNot Nothing AndAlso t.Contains("الآن؟")) Then Return False
                                ' A window other than the link screen counts as the apply's
                                ' question only when a private string field or a control text
                                ' contains the question's ending; other windows are returned as
                                ' not handled, and the question itself is answered Yes here.
                                f.DialogResult = DialogResult.Yes
                                Return True
                            End If
                            Dim status = CType(Member(links, "StatusLabel"), Control).Text
                            ' An apply that has not closed the window in ten seconds failed: its window is closed (its message is noted).
                            If applied AndAlso Now > appliedAt.AddSeconds(10) Then links.Close()
                            ' While an apply is pending or the status still shows loading, the
                            ' window is left as it is and reported handled.
                            If applied OrElse status.StartsWith("جاري") Then Return True
                            seen.Add(status)
                            ' A status starting with the preview phrase means lines are waiting to
                            ' be linked: the apply is queued with BeginInvoke so it runs after
                            ' this check returns, inside the window's own loop.
                            If status.StartsWith("سطور ستُربط") Then
                                applied = True
                                appliedAt = Now
                                links.BeginInvoke(New MethodInvoker(AddressOf CType(Member(links, "BtnApply"), Button).PerformClick))
                            Else
                                ' Any other status is final, so the window is closed.
                                links.Close()
                            End If
                            Return True
                        End Function
            ' open clicks the settings button through SalesTests.Boxes, with drive picking the
            ' windows and the condition that no link window remains open.
            Dim open = Function() SalesTests.Boxes(AddressOf Find(Of Button)(setting, "OrderLegacyLinkButton").PerformClick, Function() Not Application.OpenForms.OfType(Of FrmOrderLegacyLink)().Any(), pick:=drive)
            Dim said = open()
            ' applied is reset so the second opening is read as a fresh preview.
            applied = False
            said &= open()
            ' The first preview must list one line, and the second opening must find nothing left
            ' to link.
            Assert.True(seen.Count = 2 AndAlso seen(0).StartsWith("سطور ستُربط: 1") AndAlso seen(1) = "لا توجد مستندات قديمة بانتظار الربط.", String.Join(" | ", seen) & " / " & said)
            ' The apply's message must report one line linked.
            Assert.Contains("رُبط 1 سطرًا", said)
            seed.CommandText = "SELECT COUNT(*) FROM dbo.TblDocumentLink WHERE SourceFatoraID = @o AND TargetFatoraID = @o + 1"
            seed.Parameters.AddWithValue("@o", order)
            ' The still-open seed command counts TblDocumentLink rows from the order to the
            ' invoice; exactly one must exist.
            Assert.Equal(1, CInt(seed.ExecuteScalar()))
        Finally
            setting.Close()
            ' The invoice's links, both documents' lines and both documents are deleted by @f,
            ' which holds the order's number.
            seed.CommandText = "DELETE dbo.TblDocumentLink WHERE TargetFatoraID = @f + 1; DELETE dbo.TblFatoraHaraka WHERE FatoraID IN (@f, @f + 1); DELETE dbo.TblFatora WHERE FatoraID IN (@f, @f + 1)"
            seed.Parameters.AddWithValue("@f", order)
            seed.ExecuteNonQuery()
            seed.Connection.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub BooksChosenForAGroupsFunctionAreSavedWithTheGroup()
        SignedInCompany.Ensure()
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        ' The books of the first function that has books, opened with its books button; the first book ticked alone.
        Dim entryOf = Function(security As FrmSecurity) CType(Member(security, "PermissionFunctions"), DevExpress.XtraGrid.GridControl).DataSource
        ' entryOf, defined above, gives the data source of the permission functions grid, the list
        ' of function entries these steps pick from.
        Dim openBooks = Function(security As FrmSecurity, caption As String, tick As Boolean) As List(Of String)
                            Dim entries = CType(entryOf(security), IList).Cast(Of Object)().ToList()
                            ' With no caption, the first entry whose BookSummary starts with the
                            ' books prefix is taken; later calls pass refused(0), that entry's
                            ' caption, so the same function is opened each time.
                            Dim entry = entries.First(Function(x) If(caption Is Nothing, CStr(Member(x, "BookSummary")).StartsWith("الدفاتر ("), CStr(Member(x, "Caption")) = caption))
                            Dim view = CType(Member(security, "PermissionFunctionsView"), DevExpress.XtraGrid.Views.Grid.GridView)
                            ' The entry's index in the list is turned into the grid's row handle
                            ' to focus it.
                            view.FocusedRowHandle = view.GetRowHandle(entries.IndexOf(entry))
                            ' The returned list starts with the entry's caption and book summary;
                            ' the ticked book names follow if the window opened, and then any
                            ' boxes.
                            Dim seen As New List(Of String) From {CStr(Member(entry, "Caption")), CStr(Member(entry, "BookSummary"))}
                            Using books As New Timer With {.Interval = 100}
                                AddHandler books.Tick, Sub()
                                                           For Each f In Application.OpenForms.OfType(Of FrmPermissionBooks)().ToList()
                                                               books.Stop()
                                                               If tick Then
                                                                   CType(Member(f, "BtnClear"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                                                                   ' Clear unticks every book, and then only the first
                                                                   ' row of Selection is set as assigned.
                                                                   f.Selection.Rows(0)("Assigned") = True
                                                               End If
                                                               ' Assigned sheet names are joined by comma, so a
                                                               ' single name means exactly one book is ticked.
                                                               seen.Add(String.Join(",", f.Selection.Rows.Cast(Of DataRow)().Where(Function(r) CBool(r("Assigned"))).Select(Function(r) CStr(r("SheetName")))))
                                                               If tick Then CType(Member(f, "BtnApply"), DevExpress.XtraEditors.SimpleButton).PerformClick() Else f.Close()
                                                           Next
                                                       End Sub
                                books.Start()
                                ' The editor's button handler is invoked directly with Nothing for
                                ' sender and arguments; FrmPermissionBooks is exempt so the timer
                                ' handles it.
                                seen.AddRange(Boxes(Sub() GetType(FrmSecurity).GetMethod("PermissionBooksEditor_ButtonClick", flags).Invoke(security, {Nothing, Nothing}), GetType(FrmPermissionBooks)))
                            End Using
                            Return seen
                        End Function
        Using main As New FrmMain()
            Dim security = SalesTests.Open(Of FrmSecurity)(main, "BarSecurity")
            ' No group name yet: the screen's message, and no books window.
            Dim refused = openBooks(security, Nothing, False)
            ' Three entries: caption, summary and the refusal box; no books window opened, so no
            ' names were recorded.
            Assert.True(refused.Count = 3 AndAlso refused(2).Contains("الرجاء اختيار مجموعة أو كتابة اسم مجموعة جديدة أولاً"), String.Join(" | ", refused))
            Find(Of Control)(security, "GroupName").Text = "Book keepers"
            Dim chosen = openBooks(security, refused(0), True)
            ' The third entry is the single ticked name: not empty and without a comma.
            Assert.True(chosen.Count = 3 AndAlso chosen(2) <> "" AndAlso Not chosen(2).Contains(","), String.Join(" | ", chosen))
            Dim saved = Boxes(Sub() Click(security, "BtnSave"))
            Dim group = CLng(Val(Find(Of Control)(security, "GroupNo").Text))
            security.Close()
            Assert.True(group > 0, String.Join(" | ", saved))
            ' The group loaded again (as its search returns it): the function shows one book, the one ticked.
            security = SalesTests.Open(Of FrmSecurity)(main, "BarSecurity")
            ' LoadSecurityGroup takes the group number as a Decimal, hence CDec.
            Boxes(Sub() GetType(FrmSecurity).GetMethod("LoadSecurityGroup", flags).Invoke(security, {CDec(group)}))
            Dim again = openBooks(security, refused(0), False)
            security.Close()
            ' After the reload the summary must start with a count of 1 before the slash, and the
            ' books window must show the same single name.
            Assert.True(again(1).StartsWith("الدفاتر (1 / ") AndAlso again(2) = chosen(2), String.Join(" | ", again))
        End Using
    End Sub

    <Fact>
    Public Sub DepartmentGrantedWithItsButtonLeavesOtherDepartmentsFunctionsDenied()
        SignedInCompany.Ensure()
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim security As New FrmSecurity()
        Boxes(AddressOf security.Show)
        Find(Of Control)(security, "GroupName").Text = "Department grant"
        ' The first department granted whole with its button: its functions allowed, another department's not all.
        Dim departments = Find(Of DevExpress.XtraEditors.ListBoxControl)(security, "PermissionDepartments")
        ' The first department is selected and its Key read, so the checks below can split entries
        ' by that module key.
        departments.SelectedIndex = 0
        Dim key = CStr(Member(departments.SelectedItem, "Key"))
        ' The delegate's Target is the SimpleButton, so no form is exempt; boxes the grant raises
        ' go into told.
        Dim told = Boxes(AddressOf Find(Of DevExpress.XtraEditors.SimpleButton)(security, "PermissionGrantFunction").PerformClick)
        Dim rows = CType(GetType(FrmSecurity).GetField("PermissionTreeData", flags).GetValue(security), DataTable)
        ' Application entries are left out, so only function entries are compared.
        Dim entries = CType(GetType(FrmSecurity).GetField("PermissionWorkbenchEntries", flags).GetValue(security), IList).Cast(Of Object)().Where(Function(x) Not CBool(Member(x, "IsApplication"))).ToList()
        ' allowed holds when every permission ID of the entry has all its PermissionTreeData rows
        ' set to Allowed = True; an ID with no row passes, since All over nothing is True.
        Dim allowed = Function(x As Object) CType(Member(x, "PermissionIDs"), List(Of Integer)).All(Function(id) rows.Select("ID=" & id).All(Function(r) Equals(r("Allowed"), True)))
        ' Closed unsaved (its question on the changes closed unanswered).
        Boxes(AddressOf security.Close)
        ' The form is disposed after closing; the entries and rows read above stay in memory for
        ' the checks.
        security.Dispose()
        ' Every entry of the granted department must be allowed, and at least one entry of another
        ' department must not be.
        Assert.True(entries.Where(Function(x) CStr(Member(x, "ModuleKey")) = key).All(allowed), key & " " & String.Join(" | ", told))
        Assert.Contains(entries.Where(Function(x) CStr(Member(x, "ModuleKey")) <> key), Function(x) Not allowed(x))
    End Sub

    <Fact>
    Public Sub OrderWorkflowSetUpInItsWizardIsSwitchedOnWithItsBooks()
        ' On a company of its own (switching the workflow on changes the books the shared company's tests use).
        Dim database = "JobWizard" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' A fresh database named JobWizard plus eight hex characters of a GUID is made through the
        ' company wizard; the Finally drops it.
        HospitalCompany.MadeInWizard("Order wizard job test", database)
        Try
            HospitalCompany.SignIn(database)
            Dim setting As New FrmSetting()
            Boxes(AddressOf setting.Show)
            ' The settings' wizard button; in the wizard, «تنفيذ التهيئة» with no scope chosen is refused with its message;
            ' with purchases and sales chosen, the plan runs (its question answered Yes) and the wizard closes.
            Dim finished = False, failure As Exception = Nothing
            ' The same walk up the parents as in the legacy link test, so the wizard button sits
            ' on a showing tab page.
            Dim button = CType(Member(setting, "OrderWorkflowSetupButton"), DevExpress.XtraEditors.SimpleButton), page As Control = button
            While page IsNot Nothing
                If TypeOf page Is DevExpress.XtraTab.XtraTabPage Then CType(page.Parent, DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(page, DevExpress.XtraTab.XtraTabPage)
                page = page.Parent
            End While
            ' The timer stops at the first visible wizard and queues the whole drive with
            ' BeginInvoke, so it runs inside the wizard's modal loop after the tick has returned.
            Using driver As New Timer With {.Interval = 100}
                AddHandler driver.Tick, Sub()
                                            For Each w In Application.OpenForms.OfType(Of FrmOrderWorkflowSetupWizard)().Where(Function(x) x.Visible).ToList()
                                                driver.Stop()
                                                w.BeginInvoke(New MethodInvoker(Sub()
                                                                                    Try
                                                                                        Dim scope = CType(Member(w, "ScopeRadio"), DevExpress.XtraEditors.RadioGroup)
                                                                                        Dim steps = CType(Member(w, "Steps"), DevExpress.XtraTab.XtraTabControl)
                                                                                        ' Next is pressed until the last step is selected,
                                                                                        ' where the execute button acts.
                                                                                        While steps.SelectedTabPageIndex < steps.TabPages.Count - 1 : CType(Member(w, "BtnNext"), DevExpress.XtraEditors.SimpleButton).PerformClick() : End While
                                                                                        scope.SelectedIndex = -1
                                                                                        ' With no scope chosen, Execute must be refused with
                                                                                        ' the scope message.
                                                                                        CType(Member(w, "BtnExecute"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                                                                                        scope.SelectedIndex = 0
                                                                                        CType(Member(w, "BtnExecute"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                                                                                        ' A wizard that did not end with OK has failed: its
                                                                                        ' status line becomes the failure and the window is
                                                                                        ' closed.
                                                                                        If w.DialogResult <> DialogResult.OK Then failure = New InvalidOperationException(CType(Member(w, "StatusLine"), Control).Text) : w.Close()
                                                                                    Catch ex As Exception
                                                                                        failure = ex
                                                                                        w.Close()
                                                                                    End Try
                                                                                    ' finished is set on every path, so the
                                                                                    ' SalesTests.Boxes condition below can stop.
                                                                                    finished = True
                                                                                End Sub))
                                            Next
                                        End Sub
                driver.Start()
                Dim yes = Function(f As Form) As Boolean
                              ' The wizard's own question is answered Yes.
                              If Not f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Any(Function(x) x.FieldType Is GetType(String) AndAlso CStr(x.GetValue(f)) = "تنفيذ التهيئة الآن؟") Then Return False
                              ' Answering Yes lets the plan run.
                              f.DialogResult = DialogResult.Yes
                              Return True
                          End Function
                ' The pick counts the wizard itself as handled, leaving it to the timer, and
                ' answers its question through yes.
                Dim said = SalesTests.Boxes(AddressOf button.PerformClick, Function() finished, pick:=Function(f) TypeOf f Is FrmOrderWorkflowSetupWizard OrElse yes(f))
                ' said must contain both the refusal and the started message, and the drive must
                ' not have recorded a failure.
                Assert.True(failure Is Nothing AndAlso said.Contains("اختر نطاق الدورة.") AndAlso said.Contains("تم تشغيل دورة الأوامر."), said & " " & CStr(failure?.ToString()))
                Assert.False(Application.OpenForms.OfType(Of FrmOrderWorkflowSetupWizard)().Any(), said)
            End Using
            setting.Close()
            ' The settings screen opened again shows the workflow on; the company's books are in the workflow.
            setting = New FrmSetting()
            Boxes(AddressOf setting.Show)
            ' A new settings instance reads the workflow toggle from the company.
            Assert.True(CType(Member(setting, "OrderWorkflowToggle"), DevExpress.XtraEditors.ToggleSwitch).IsOn)
            setting.Close()
            ' Session OBJ now belongs to the wizard's company, so the count is of that company's
            ' books.
            Assert.True(CInt(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).GetValue("SELECT COUNT(*) AS n FROM TblSheet WHERE OrderWorkflow = 1 AND ISNULL(Del,0) <> 1", "n")) > 0)
        Finally
            ' The shared company is signed in again before the wizard's database is dropped, so
            ' the session no longer points at the dropped one.
            HospitalCompany.SignIn(SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())("Database"))
            HospitalCompany.Dropped(database)
        End Try
    End Sub
    <Fact>
    Public Sub AssistantItemFilterTakesARangeInCapitalsAndSkipsATextOperatorOnANumber()
        ' The assistant's filters as the model writes them: a range with BETWEEN in capitals, and "contains" on the item number.
        Dim where As New List(Of String)
        ' AppendNumericFilter is shared and non-public; each call may add one clause to where.
        Dim append = GetType(SilaSqlFilterBuilder).GetMethod("AppendNumericFilter", BindingFlags.Static Or BindingFlags.NonPublic)
        append.Invoke(Nothing, {where, "i.ItemID", New VelratoPlanFilter With {.Field = "item_id", .Operator = "BETWEEN", .Value = "1", .ValueTo = "9"}})
        append.Invoke(Nothing, {where, "i.ItemID", New VelratoPlanFilter With {.Field = "item_id", .Operator = "contains", .Value = "5"}})
        ' Only the BETWEEN clause is added: the operator in capitals is accepted, while "contains"
        ' is skipped on a numeric field, leaving a single entry.
        Assert.Equal({"i.ItemID BETWEEN 1 AND 9"}, where)
    End Sub

    <Fact>
    Public Sub AssistantProfitReportFilteredOnATradeNumberWithAnUnderscoreComparesTheNumberAsWritten()
        Dim where As New List(Of String)
        ' "_" is a LIKE wildcard, so "=" must give an exact comparison with the value as written,
        ' in an N'' literal, not a LIKE pattern.
        Dim append = GetType(SilaSqlSelectBuilder).GetMethod("AppendLikeOrEqualsCondition", BindingFlags.Static Or BindingFlags.NonPublic)
        append.Invoke(Nothing, {where, "c.ItemAlraqmAltejary", New VelratoPlanFilter With {.Field = "item_trade_no", .Operator = "=", .Value = "AB_12"}})
        Assert.Equal({"c.ItemAlraqmAltejary = N'AB_12'"}, where)
    End Sub

    <Fact>
    Public Sub AssistantStatementFilteredOnACurrencyNameWithAnUnderscoreComparesTheNameAsWritten()
        Dim build = GetType(SilaSqlSelectBuilder).GetMethod("BuildStatementTextFilterCondition", BindingFlags.Static Or BindingFlags.NonPublic)
        ' The same holds for a currency name: "=" gives an exact N'' comparison in which "_" is
        ' just a character.
        Assert.Equal("v.CurrName = N'USD_2'", CStr(build.Invoke(Nothing, {"v.CurrName", New VelratoPlanFilter With {.Field = "currency_name", .Operator = "=", .Value = "USD_2"}})))
    End Sub

    <Fact>
    Public Sub AssistantInvoiceListCountsTheDaysSinceAPassedDueDateAsOverdue()
        ' An invoice fell due five days ago; the column's day count without its heading.
        Dim build = GetType(SilaSqlSelectBuilder).GetMethod("BuildInvoiceMovementColumnExpressionPatched", BindingFlags.Static Or BindingFlags.NonPublic)
        ' The column's SQL ends in " AS [heading]"; splitting there keeps the expression, which is
        ' evaluated over a one-row derived table whose EstehqaqDate is five days ago, on the
        ' server connection from ConnectionSettings. A due date five days past must count 5.
        Using query As New SqlClient.SqlCommand("SELECT " & CStr(build.Invoke(Nothing, {"days_overdue", False, False})).Split({" AS ["}, StringSplitOptions.None)(0) & " FROM (SELECT DATEADD(DAY, -5, GETDATE()) AS EstehqaqDate) a", New SqlClient.SqlConnection(CStr(SignedInCompany.ConnectionSettings()("serverCn"))))
            query.Connection.Open()
            Assert.Equal(5, CInt(query.ExecuteScalar()))
        End Using
    End Sub

    <Fact>
    Public Sub SystemStatusTileWithoutTheHistoryCommandChartsTodaysAlertsByType()
        SignedInCompany.Ensure()
        ' A journal saved as pending today raises an alert; the tile's definition carries no history command.
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        ' The same kind of pending header as in the warnings test, this time with DocumentNo
        ' PJ-78.
        Dim journal As New SqlClient.SqlCommand("DECLARE @s bigint = (SELECT TOP (1) SheetID FROM dbo.TblSheet WHERE DocumentType = 11 AND Del <> 1 ORDER BY SheetID); " &
            "INSERT dbo.TblQaidNo (DocumentType, DocumentID, DocumentNo, DocumentDate, SaveUser, Del, DocumentWait) VALUES (@s, 0, N'PJ-78', @day, 1, 0, 1); SELECT SCOPE_IDENTITY()", New SqlClient.SqlConnection(company))
        journal.Parameters.AddWithValue("@day", Date.Today)
        journal.Connection.Open()
        Dim qaid = CLng(journal.ExecuteScalar())
        ' Behind the licence (the journal's module), only inside the test.
        SalesTests.Licence(Function(tag) True)
        Try
            ' The factory builds the tile from a module definition that holds only the
            ' SystemStatus provider key.
            Dim tile = SilaWorkspaceModuleDashboardProviderFactory.Create(New VelratoWorkspaceModuleDefinition With {.DashboardProviderKey = "SystemStatus"})
            ' LoadAsync is blocked on through Result, and the chart must have at least one row,
            ' since the pending journal raises an alert today.
            Assert.NotEqual(0, tile.LoadAsync(Nothing, Threading.CancellationToken.None).Result.ChartRows.Rows.Count)
        Finally
            SalesTests.Licence(Nothing)
            journal.CommandText = "DELETE dbo.TblQaidNo WHERE QaidID = @q"
            journal.Parameters.AddWithValue("@q", qaid)
            journal.ExecuteNonQuery()
            journal.Connection.Dispose()
        End Try
    End Sub
End Class
