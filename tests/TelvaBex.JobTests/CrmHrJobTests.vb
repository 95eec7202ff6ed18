Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The CRM, shift and payroll jobs as a user runs them, signed in on a company made from the template (SignedInCompany).
Public Class CrmHrJobTests

    Private Shared depth As Integer

    ''' <summary>Runs act; each window opened meanwhile is handed once to answer, which fills it in and closes it
    ''' (returning True), else what it says is noted and it is closed; the program's wait windows close themselves.
    ''' Only the innermost Answering answers; a window still modal after its answer (closed before its modal loop
    ''' ran) is closed again, and at last disposed, so no dialog waits forever.</summary>
    Private Shared Function Answering(act As Action, answer As Func(Of Form, Boolean)) As List(Of String)
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Dim tries As New Dictionary(Of Form, Integer), busy As New HashSet(Of Form), noted As New List(Of String)
        depth += 1
        Dim mine = depth
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       If mine <> depth Then Return
                                       For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) Not before.Contains(x) AndAlso x.Visible AndAlso Not busy.Contains(x) AndAlso TypeOf x IsNot DevExpress.XtraWaitForm.WaitForm).ToList()
                                           If tries.ContainsKey(f) Then
                                               If Not f.Modal Then Continue For
                                               tries(f) += 1
                                               If tries(f) > 30 Then f.Dispose() Else f.Close()
                                               Continue For
                                           End If
                                           tries(f) = 0 : busy.Add(f)
                                           If Not answer(f) Then noted.Add(Said(f)) : f.Close()
                                           busy.Remove(f)
                                       Next
                                   End Sub
            timer.Start()
            Try
                act()
                Application.DoEvents()
            Finally
                depth -= 1
            End Try
        End Using
        Return noted
    End Function

    ''' <summary>A window's caption and text: its labels', or a plain message box's (Mono draws that text itself).</summary>
    Private Shared Function Said(f As Form) As String
        Dim box = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        Return f.Text & ": " & If(box Is Nothing, "", CStr(box.GetValue(f)) & " ") & String.Join(" ", Inside(f).OfType(Of Label)().Select(Function(l) l.Text))
    End Function

    Private Shared Function Inside(root As Control) As IEnumerable(Of Control)
        Return root.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Inside(c)))
    End Function

    ''' <summary>Fills a CRM record card: the values given, then its save button; then closes it.</summary>
    Private Shared ReadOnly Saved As New List(Of String)

    Private Shared Function Fill(f As Form, values As Dictionary(Of String, Object)) As Boolean
        Dim editors = Fields(f)
        For Each pair In values
            CType(editors(pair.Key), DevExpress.XtraEditors.BaseEdit).EditValue = pair.Value
        Next
        Saved.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
        f.Close()
        Return True
    End Function

    ''' <summary>A CRM card's editors by field, once built: the card builds them when first shown, which may come after the window is.</summary>
    Private Shared Function Fields(f As Form) As IDictionary
        Dim editors = CType(Member(f, "editors"), IDictionary), until = Now.AddSeconds(20)
        Do While editors.Count = 0 AndAlso Now < until
            Application.DoEvents() : Threading.Thread.Sleep(20)
        Loop
        Return editors
    End Function

    Private Shared Sub Handler(target As Object, name As String, ParamArray args() As Object)
        target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Sub

    <Fact>
    Public Sub CrmDealMovesThroughItsStagesAndACaseIsSolved()
        SignedInCompany.Ensure()
        ' The desktop's screens: where an earlier test in this process left the headless company host's flag set, the
        ' program logs the cards' refusals instead of showing them; the desktop's state is set for this test and put back.
        ' The customer card reads the account's side behind the accounting licence, which answers yes here as an activated one would.
        Dim headless = GetType(FrmLogin).Assembly.GetType("TelvaBex.SilaHeadlessCompanyHost", True).GetField("_isHeadless", BindingFlags.Static Or BindingFlags.NonPublic)
        Dim wasHeadless = headless.GetValue(Nothing)
        headless.SetValue(Nothing, False)
        Try
            Behind({VelratoModuleAccessService.LicenseAccounting}, AddressOf DealAndCase)
        Finally
            headless.SetValue(Nothing, wasHeadless)
        End Try
    End Sub

    Private Shared Sub DealAndCase()
        ' The CRM buttons' own licence check refuses here (SilaCrmDesktop.Available): the try begins behind it, with the
        ' service SilaCrmDesktop.CreateService makes, short of its licence guard.
        Dim user = CLng(SignedInCompany.Session("User"))
        Dim service As New SilaCrmService(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString, user, Nothing, AddressOf VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts, Nothing, Nothing, AddressOf SilaCrmDesktop.CanManageSetup)
        service.EnsureReadyForUse()
        Dim deals As New FrmCrmDeals(service)
        deals.Show()
        Dim stages As DataTable = Nothing
        For i = 1 To 100
            Application.DoEvents() : Threading.Thread.Sleep(50)
            Dim snapshot = CType(Member(deals, "snapshot"), DataSet)
            If snapshot IsNot Nothing Then stages = snapshot.Tables("Stages") : Exit For
        Next
        Dim mistakes As New List(Of String)
        ' A new deal with no customer yet: the customer card first (saved once without its name), then the deal.
        Dim noted = Answering(Sub() CType(Member(deals, "BtnNewDeal"), Button).PerformClick(),
            Function(f)
                If TypeOf f IsNot FrmCrmEditor Then Return False
                Fields(f)
                Dim kind = CStr(Member(f, "kind"))
                If kind = "Party" Then
                    mistakes.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                    Return Fill(f, New Dictionary(Of String, Object) From {{"Name", "شركة الأفق للرخام"}, {"Phone", "+962791234567"}, {"City", "عمّان"}})
                End If
                Return Fill(f, New Dictionary(Of String, Object) From {{"Name", "توريد رخام للبرج"}, {"Description", "120 متر مربع"}})
            End Function)
        Dim deal = CType(Member(deals, "snapshot"), DataSet).Tables("Deals").Rows.Cast(Of DataRow)().Single()
        Assert.Equal({"توريد رخام للبرج", "Open", "شركة الأفق للرخام"}, {deal("Name"), deal("Status"), deal("CustomerName")})
        ' Dragged on the board from stage to stage, then opened and won (first without the agreement, which the card asks for).
        Dim order = stages.Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("ID"))).ToList()
        For Each stage In {order(1), order(3)}
            Handler(deals, "Board_CardDropped", CLng(deal("ID")), CType(deal("RowVersion"), Byte()), stage)
            deal = CType(Member(deals, "snapshot"), DataSet).Tables("Deals").Rows.Cast(Of DataRow)().Single()
            Assert.Equal(stage, CLng(deal("StageId")))
        Next
        Answering(Sub() Handler(deals, "Board_CardActivated", deal),
            Function(f)
                If TypeOf f IsNot FrmCrmEditor Then Return False
                Dim editors = Fields(f)
                CType(editors("Status"), DevExpress.XtraEditors.BaseEdit).EditValue = "Won"
                CType(editors("IsQualified"), DevExpress.XtraEditors.BaseEdit).EditValue = True
                mistakes.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                CType(editors("Agreement"), DevExpress.XtraEditors.BaseEdit).EditValue = "عقد موقع 2026/12"
                Saved.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                f.Close() : Return True
            End Function)
        Dim won = service.Read("Deal", CLng(deal("ID")))
        Assert.Equal({"Won", "عقد موقع 2026/12"}, {won("Status"), won("Agreement")})
        Assert.Empty(CType(Member(deals, "snapshot"), DataSet).Tables("Deals").Rows)
        deals.Close()
        ' A service case for the same customer: new, taken up, then solved with its solution.
        Dim party = service.List("Party").Rows(0)
        Dim cases As New FrmCrmCases(service)
        Answering(AddressOf cases.Show, Function(f) f Is cases)
        Answering(Sub() CType(Member(cases, "BtnNewCase"), Button).PerformClick(),
            Function(f) TypeOf f Is FrmCrmEditor AndAlso Fill(f, New Dictionary(Of String, Object) From {{"PartyId", party("ID")}, {"Name", "كسر في لوح"}, {"Description", "لوح مكسور عند التسليم"}, {"DueDate", Date.Today.AddDays(2)}}))
        CType(Member(cases, "BtnWorking"), Button).PerformClick()
        Answering(Sub() CType(Member(cases, "BtnSolved"), Button).PerformClick(),
            Function(f)
                Inside(f).OfType(Of TextBox)().Single().Text = "استبدال اللوح"
                f.DialogResult = DialogResult.OK
                Return True
            End Function)
        Dim solved = service.List("Case").Rows.Cast(Of DataRow)().Single()
        Assert.Equal({"كسر في لوح", "Solved", "استبدال اللوح"}, {solved("Name"), solved("Status"), solved("Solution")})
        cases.Close()
        ' The cards' saves told of nothing else; the customer card's and the won deal's own checks answered the mistakes.
        Assert.Empty(Saved)
        Assert.Equal(2, mistakes.Count)
        Assert.Contains(mistakes, Function(m) m.Contains("الاسم أو الموضوع مطلوب"))
        Assert.Contains(mistakes, Function(m) m.Contains("توثيق الاتفاق مطلوب"))
    End Sub

    ''' <summary>Runs act behind the licence check: the licence answers yes for the modules named, as an activated one would.</summary>
    Private Shared Sub Behind(licensed As String(), act As Action)
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) licensed.Contains(tag)))
        Try
            act()
        Finally
            answer.SetValue(Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>On the users screen: the admin read back, made a shift employee (or not), saved and the change confirmed.</summary>
    Private Shared Function ShiftEmployee(isOn As Boolean) As List(Of String)
        Using users As New FrmUser()
            Answering(AddressOf users.Show, Function(f) f Is users)
            Dim loaded = users.GetType().GetMethod("LoadUserByNumber", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(users, {1L, "المدير"})
            CType(Member(users, "IsShiftEmployee"), DevExpress.XtraEditors.ToggleSwitch).IsOn = isOn
            Dim noted = Answering(Sub() CType(Member(users, "BtnSave"), Button).PerformClick(),
                Function(f)
                    If f.Text <> "تأكيد الـتـعـديـل" Then Return False
                    f.DialogResult = DialogResult.Yes : Return True
                End Function)
            users.Close()
            Return noted
        End Using
    End Function

    ''' <summary>Signs a user in through FrmLogin as the startup coordinator opens it.</summary>
    Private Shared Function SignIn(user As String, password As String) As List(Of String)
        Using login As New FrmLogin() With {.UseAtomicStartup = True, .ReturnToCompanySelectionOnCancel = True}
            Answering(AddressOf login.Show, Function(f) f Is login)
            login.Controls.Find("UserNo", True).Single().Text = user
            login.Controls.Find("UserPass", True).Single().Text = password
            Dim shown = Answering(Sub() CType(login.Controls.Find("BtnEnter", True).Single(), Button).PerformClick(), Function(f) False)
            Assert.True(login.DialogResult = DialogResult.OK, String.Join(" | ", shown))
            Return shown
        End Using
    End Function

    ''' <summary>Runs act on FrmMain as the signed-in user sees it once the session's start has read the user's rights.</summary>
    Private Shared Sub OnMain(act As Action(Of FrmMain))
        Using main As New FrmMain()
            Answering(AddressOf main.Show, Function(f) f Is main)
            Handler(main, "PrepareCriticalUserServicesBeforeDisplay")
            act(main)
        End Using
    End Sub

    ''' <summary>On the users screen: a new cashier in the admin group (picked in the group search), a shift employee on the admin's cash box.</summary>
    Private Shared Function NewCashier() As String
        Using card As New FrmUser()
            Answering(AddressOf card.Show, Function(f) f Is card)
            CType(Member(card, "UserName"), Control).Text = "أمين الصندوق"
            CType(Member(card, "UserPassword"), Control).Text = "22"
            Answering(Sub() Handler(card, "GroupNo_ButtonClick", Nothing, Nothing),
                Function(f)
                    If TypeOf f IsNot FrmSearch Then Return False
                    Dim list = CType(Member(f, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView), until = Now.AddSeconds(20)
                    Do While (CBool(Member(f, "_isLoading")) OrElse list.RowCount = 0) AndAlso Now < until
                        Application.DoEvents() : Threading.Thread.Sleep(20)
                    Loop
                    list.FocusedRowHandle = Enumerable.Range(0, list.RowCount).Single(Function(r) CLng(list.GetRowCellValue(r, "no")) = 1)
                    Handler(f, "GridView1_KeyDown", Nothing, Nothing)
                    Return True
                End Function)
            ' The cash box as the account search fills it: the admin's.
            CType(Member(card, "KhazenaID"), Control).Text = CStr(SilaShiftService.GetUserKhazenaID(1))
            CType(Member(card, "KhazenaName"), Control).Text = SilaShiftService.GetUserKhazenaName(1)
            CType(Member(card, "IsShiftEmployee"), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
            Dim noted = Answering(Sub() CType(Member(card, "BtnSave"), Button).PerformClick(), Function(f) False)
            Dim number = CType(Member(card, "UserNo"), Control).Text
            Assert.True(Val(number) > 1, String.Join(" | ", noted))
            card.Close()
            Return number
        End Using
    End Function

    <Fact>
    Public Sub ShiftOpensIsJoinedByASecondUserAndClosesWithItsCountedShortage()
        SignedInCompany.Ensure()
        Dim told As New List(Of String)
        Behind({VelratoModuleAccessService.LicenseAccounting}, Sub()
            told.AddRange(ShiftEmployee(True))
            Dim cashier = NewCashier()
            Try
                ' The shift is opened from the ribbon with 250 in the cash box (first with none).
                OnMain(Sub(main) told.AddRange(Answering(Sub() CType(Member(main, "BarShiftOpen"), DevExpress.XtraBars.BarItem).PerformClick(),
                    Function(f)
                        If TypeOf f IsNot FrmShiftOpen Then Return False
                        told.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                        CType(Member(f, "TxtOpeningCash"), Control).Text = "250"
                        told.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                        Return True
                    End Function)))
                Dim shift = SilaShiftService.GetOpenShiftID(-1)
                Assert.NotEqual(0L, shift)
                ' The cashier signs in and joins it from the ribbon: the open shift listed with its owner.
                told.AddRange(SignIn(cashier, "22"))
                Dim listed As DataRow = Nothing
                OnMain(Sub(main) told.AddRange(Answering(Sub() CType(Member(main, "BarShiftJoin"), DevExpress.XtraBars.BarItem).PerformClick(),
                    Function(f)
                        If TypeOf f IsNot FrmShiftOpen Then Return False
                        listed = CType(Member(f, "GridViewOpenShifts"), DevExpress.XtraGrid.Views.Grid.GridView).GetFocusedDataRow()
                        told.AddRange(Answering(Sub() CType(Member(f, "BtnJoin"), Button).PerformClick(), Function(x) False))
                        Return True
                    End Function)))
                Assert.True(listed IsNot Nothing, String.Join(" | ", told))
                Assert.Equal({CObj(shift), "المدير"}, {listed("ShiftID"), listed("UserName")})
                Assert.Equal(shift, SilaShiftService.GetOpenShiftID(CLng(cashier)))
            Finally
                told.AddRange(SignIn(SignedInCompany.AdminUser, SignedInCompany.AdminPassword))
            End Try
            Try
                Dim shift = SilaShiftService.GetOpenShiftID(-1)
                ' Closed from the ribbon: the cash box counted 240 against its book balance of 250, the shortage noted.
                OnMain(Sub(main) told.AddRange(Answering(Sub() CType(Member(main, "BarShiftClose"), DevExpress.XtraBars.BarItem).PerformClick(),
                    Function(f)
                        If TypeOf f IsNot FrmShiftClose Then Return False
                        Dim rows = CType(Member(f, "AccountCloseRows"), DataTable)
                        rows.Rows(0)("ActualAmount") = 240D
                        rows.Rows(0)("AccountNote") = "نقص 10 عند العد"
                        told.AddRange(Answering(Sub()
                                                    CType(Member(f, "BtnSave"), Button).PerformClick()
                                                    Dim until = Now.AddSeconds(60)
                                                    Do While f.Visible AndAlso Now < until
                                                        Application.DoEvents() : Threading.Thread.Sleep(20)
                                                    Loop
                                                End Sub, Function(x) False))
                        Return True
                    End Function)))
                Dim closed = SilaShiftService.GetShiftRow(shift)
                Assert.Equal({1D, 250D, 250D, 240D, -10D}, {"ShiftStatus", "OpeningCash", "ExpectedBeforeSettlement", "ActualBeforeSettlement", "ShiftDifference"}.Select(Function(c) CDec(closed(c))))
                Assert.NotEqual(0L, CLng(closed("CashSettlementQaidID")))
                Assert.Equal({0L, 0L}, {SilaShiftService.GetOpenShiftID(-1), SilaShiftService.GetOpenShiftID(CLng(cashier))})
            Finally
                told.AddRange(ShiftEmployee(False))
                SilaShiftService.RefreshCurrentUserSecurity()
            End Try
        End Sub)
        ' The screens' own checks and answers: the opening cash asked for, then the shift opened, joined and closed.
        Assert.Contains(told, Function(t) t.Contains("يجب إدخال الرصيد الافتتاحي للخزينة"))
        Assert.Contains(told, Function(t) t.Contains("تم فتح الوردية بنجاح"))
        Assert.Contains(told, Function(t) t.Contains("تم الدخول في الوردية بنجاح"))
        Assert.Contains(told, Function(t) t.Contains("تم إقفال الوردية بنجاح"))
    End Sub

    <Fact>
    Public Sub PayrollDraftPaysTheSalaryOfAnEmployeeMadeOnTheEmployeeCardWithItsComponents()
        SignedInCompany.Ensure()
        Dim told As New List(Of String)
        Behind({VelratoModuleAccessService.LicenseAccounting, VelratoModuleAccessService.LicensePayroll}, Sub()
            Using main As New FrmMain()
                Answering(AddressOf main.Show, Function(f) f Is main)
                ' The employee card from the ribbon: a new employee paid 900 a month.
                told.AddRange(Answering(Sub() CType(Member(main, "BarEmployee"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) f.GetType().Name = "FrmAccountCard"))
                Dim card = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmAccountCard")
                card.Controls.Find("TreeName", True).Single().Text = "سامر الحداد"
                card.Controls.Find("EmpMoratab", True).Single().Text = "900"
                told.AddRange(Answering(Sub() CType(Member(card, "SaveAccount"), Button).PerformClick(), Function(f) False))
                card.Close()
                ' The payroll run from the ribbon: this month's draft.
                told.AddRange(Answering(Sub() CType(Member(main, "BarPayrollRun"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmPayrollRun))
                Dim run = Application.OpenForms.OfType(Of FrmPayrollRun)().Single()
                ' The attendance database is not set (or not reached) here: the run offers the draft from the program's own salaries, which is taken.
                Dim offered As String = Nothing
                told.AddRange(Answering(Sub() CType(Member(run, "BtnPreview"), Button).PerformClick(),
                    Function(f)
                        If f.Text <> "كشف المرتبات" Then Return False
                        offered = Said(f) : f.DialogResult = DialogResult.Yes : Return True
                    End Function))
                Dim lines = CType(Member(run, "_currentLines"), DataTable), components = CType(Member(run, "_currentComponents"), DataTable)
                Dim line = lines.Rows.Cast(Of DataRow)().Single(Function(r) CStr(r("EmployeeName")) = "سامر الحداد")
                Assert.Equal({900D, 900D}, {CDec(line("BaseSalary")), CDec(line("FinalNetSalary"))})
                Dim basic = components.Rows.Cast(Of DataRow)().Single(Function(r) CLng(r("TreeID")) = CLng(line("TreeID")))
                Assert.Equal({"SILA_BASE", "Earning", "900.000"}, {CStr(basic("ComponentCode")), CStr(basic("ComponentDirection")), CDec(basic("Amount")).ToString("0.000", Globalization.CultureInfo.InvariantCulture)})
                Assert.Contains("تعذر استخدام البصمة، هل تريد إنشاء الكشف من رواتب سيلا فقط؟", offered)
                ' On his line a quick bonus of 150 (first saved without its amount), then the draft saved and read back with its components.
                Dim view = CType(Member(run, "GridViewLines"), DevExpress.XtraGrid.Views.Grid.GridView)
                view.FocusedRowHandle = view.LocateByValue("TreeID", line("TreeID"))
                told.AddRange(Answering(Sub() CType(Member(run, "BtnQuickEarning"), Button).PerformClick(),
                    Function(f)
                        If TypeOf f IsNot FrmPayrollQuickComponent Then Return False
                        told.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                        CType(Member(f, "Amount"), Control).Text = "150"
                        CType(Member(f, "BtnSave"), Button).PerformClick()
                        Return True
                    End Function))
                told.AddRange(Answering(Sub() CType(Member(run, "BtnSaveDraft"), Button).PerformClick(), Function(f) False))
                line = CType(Member(run, "_currentLines"), DataTable).Rows.Cast(Of DataRow)().Single(Function(r) CStr(r("EmployeeName")) = "سامر الحداد")
                Assert.Equal({150D, 1050D}, {"ManualIncrease", "FinalNetSalary"}.Select(Function(c) CDec(line(c))))
                Dim saved = CType(Member(run, "_currentComponents"), DataTable).Rows.Cast(Of DataRow)().Where(Function(r) CLng(r("TreeID")) = CLng(line("TreeID")))
                Assert.Equal({"SILA_BASE 900", "Manual 150"}, saved.Select(Function(r) If(CStr(r("ComponentSource")) = "Manual", "Manual", CStr(r("ComponentCode"))) & " " & CDec(r("Amount")).ToString("0")).OrderByDescending(Function(t) t.StartsWith("SILA")))
                Assert.Contains(told, Function(t) t.Contains("الرجاء إدخال قيمة أكبر من صفر."))
                Assert.Contains(told, Function(t) t.Contains("تم حفظ مسودة كشف المرتبات رقم"))
                run.Close()
            End Using
        End Sub)
    End Sub
    ''' <summary>On the settings screen from the ribbon: the fingerprint database's connection, saved. Its page (BioTime) sits
    ''' on the system page that the screen shows to the maintenance session (user 0) only: the session is that one meanwhile.</summary>
    Private Shared Function BioTimeSettings(main As FrmMain, server As String, database As String, password As String) As List(Of String)
        Dim user = GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetProperty("User"), was = user.GetValue(Nothing)
        user.SetValue(Nothing, "0")
        Try
            Dim noted = Answering(Sub() CType(Member(main, "BarSetting"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmSetting)
            Dim setting = Application.OpenForms.OfType(Of FrmSetting)().Single()
            For Each pair In {({"BioServerName", server}), ({"BioDatabaseName", database}), ({"BioUserName", If(server = "", "", "sa")}), ({"BioPassword", password})}
                CType(Member(setting, pair(0)), Control).Text = pair(1)
            Next
            noted.AddRange(Answering(Sub() CType(Member(setting, "btn_save"), Button).PerformClick(), Function(x) False))
            setting.Close()
            Return noted
        Finally
            user.SetValue(Nothing, was)
        End Try
    End Function

    <Fact>
    Public Sub AttendanceRecordedByTheFingerprintSystemIsCheckedAndPaidByThePayrollDraft()
        SignedInCompany.Ensure()
        ' The fingerprint system's own database (BioTime on SQL Server, outside the program): its clock recorded code 7001
        ' checking in at 08:00 and out at 16:30 today, and it counted the day's 510 minutes worked.
        Dim server = CStr(SignedInCompany.ConnectionSettings()("server_name")), bio = "BioTime" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim money = Function(names As String) String.Join(", ", names.Split(" "c).Select(Function(c) c & " decimal(18,3)"))
        Using cn As New SqlClient.SqlConnection("Data Source=" & server & ";User ID=sa;Password=Telva.Local1")
            cn.Open()
            For Each statement In {"CREATE DATABASE " & bio, "USE " & bio,
                             "CREATE TABLE personnel_employee (id int, emp_code nvarchar(20))",
                             "CREATE TABLE payroll_payrollpayload (employee_id int, calc_time datetime, calc_end_time datetime, " & money("net_pay total_salary basic_salary increase deduction extra_increase extra_deduction total_increase total_deduction loan_deduction advance_deduction reimbursement tax_deduction social_security_deduction") & ")",
                             "CREATE TABLE att_payloadbase (emp_id int, att_date date, " & money("actual_worked total_worked duty_worked late early_leave short absent [leave] work_day") & ")",
                             "CREATE TABLE att_payloadpaycode (emp_id int, pay_code_id int, att_date date, " & money("workday minutes hours duration") & ")",
                             "CREATE TABLE att_paycode (id int, code nvarchar(10))",
                             "CREATE TABLE iclock_transaction (emp_id int, emp_code nvarchar(20), punch_time datetime, is_attendance int)",
                             "INSERT INTO personnel_employee VALUES (1, N'7001')",
                             "INSERT INTO iclock_transaction VALUES (1, N'7001', @in, 1), (1, N'7001', @out, 1)",
                             "INSERT INTO att_payloadbase (emp_id, att_date, actual_worked, total_worked, duty_worked, work_day) VALUES (1, @day, 510, 510, 510, 1)"}
                Using cmd As New SqlClient.SqlCommand(statement, cn)
                    cmd.Parameters.AddWithValue("@in", Date.Today.AddHours(8)) : cmd.Parameters.AddWithValue("@out", Date.Today.AddHours(16.5)) : cmd.Parameters.AddWithValue("@day", Date.Today)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim told As New List(Of String), checks As New List(Of String)
        Behind({VelratoModuleAccessService.LicenseAccounting, VelratoModuleAccessService.LicensePayroll}, Sub()
            Using main As New FrmMain()
                Answering(AddressOf main.Show, Function(f) f Is main)
                ' The employee card: code 7001 on the fingerprint system, 1200 a month for 240 hours.
                told.AddRange(Answering(Sub() CType(Member(main, "BarEmployee"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) f.GetType().Name = "FrmAccountCard"))
                Dim card = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmAccountCard")
                For Each pair In {({"TreeName", "ليلى ناصر"}), ({"EmpMoratab", "1200"}), ({"EmpHoures", "240"}), ({"EmpBioID", "7001"})}
                    card.Controls.Find(pair(0), True).Single().Text = pair(1)
                Next
                told.AddRange(Answering(Sub() CType(Member(card, "SaveAccount"), Button).PerformClick(), Function(f) False))
                card.Close()
                Try
                    ' The fingerprint database set in the settings, first without its password; the payroll run's fingerprint check each time.
                    For Each password In {"", "Telva.Local1"}
                        told.AddRange(BioTimeSettings(main, server, bio, password))
                        told.AddRange(Answering(Sub() CType(Member(main, "BarPayrollRun"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmPayrollRun))
                        Dim run = Application.OpenForms.OfType(Of FrmPayrollRun)().Single()
                        checks.AddRange(Answering(Sub() CType(Member(run, "BtnBioTimeCheck"), Button).PerformClick(), Function(f) False))
                        If password = "" Then run.Close() : Continue For
                        ' The draft takes her hours from the fingerprint system: 8.5 hours at 5 an hour.
                        told.AddRange(Answering(Sub() CType(Member(run, "BtnPreview"), Button).PerformClick(), Function(f) False))
                        Dim line = CType(Member(run, "_currentLines"), DataTable).Rows.Cast(Of DataRow)().Single(Function(r) CStr(r("EmployeeName")) = "ليلى ناصر")
                        Assert.Equal({510D, 5D, 42.5D, 42.5D}, {"ActualWorkedMinutes", "HourlySalaryRate", "AttendanceNetSalary", "FinalNetSalary"}.Select(Function(c) CDec(line(c))))
                        Assert.Equal("AttendanceHoursDiff", CStr(line("SalaryCalcMode")))
                        run.Close()
                    Next
                Finally
                    told.AddRange(BioTimeSettings(main, "", "", ""))
                End Try
            End Using
        End Sub)
        Assert.Contains("إعدادات قاعدة البصمة غير مكتملة: كلمة مرور قاعدة البصمة.", checks(0))
        Assert.Contains("البصمات الخام للفحص فقط: 2", checks(1))
        Assert.Contains("صفوف الحضور المحسوب: 1", checks(1))
        Assert.Contains("الأكواد المطابقة: 1", checks(1))
    End Sub
End Class
