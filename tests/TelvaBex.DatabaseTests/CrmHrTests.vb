Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The CRM, shift and payroll tasks as a user runs them, signed in on a company made from the template (SignedInCompany).
Public Class CrmHrTests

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
        CrmDealAndCase()
    End Sub

    Private Shared dealAndCaseDone As Boolean

    ''' <summary>The deal and case tests, once a run and before the other CRM tests add customers: they begin on a CRM with none.</summary>
    Private Shared Sub CrmDealAndCase()
        If dealAndCaseDone Then Return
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
        dealAndCaseDone = True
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
            Dim noted = Answering(Sub() users.GetType().GetMethod("LoadUserByNumber", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(users, {1L, "المدير"}), Function(f) False)
            CType(Member(users, "IsShiftEmployee"), DevExpress.XtraEditors.ToggleSwitch).IsOn = isOn
            noted.AddRange(Answering(Sub() CType(Member(users, "BtnSave"), Button).PerformClick(),
                Function(f)
                    If f.Text <> "تأكيد الـتـعـديـل" Then Return False
                    f.DialogResult = DialogResult.Yes : Return True
                End Function))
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
        ClosedShift()
    End Sub

    Private Shared closedShiftId As Long

    ''' <summary>The shift opened, joined by a cashier and closed from the ribbon (once a run): its ID.</summary>
    Private Shared Function ClosedShift() As Long
        If closedShiftId <> 0 Then Return closedShiftId
        SignedInCompany.Ensure()
        Dim told As New List(Of String)
        Behind({VelratoModuleAccessService.LicenseAccounting}, Sub()
            told.AddRange(ShiftEmployee(True))
            Try
                ' The admin signs in afresh, so the session reads him as a shift employee whatever an earlier test left in it.
                told.AddRange(SignIn(SignedInCompany.AdminUser, SignedInCompany.AdminPassword))
                ' As when the program starts on this company: the shift tables' check is done once per process (its flag is
                ' one for every company), and another company a test made in this run may have had it done already.
                GetType(FrmUser).Assembly.GetType("TelvaBex.SilaShiftService", True).GetField("_schemaEnsured", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, False)
                VelratoStartupSchemaGate.ForgetEnsure("VelratoShiftService.EnsureShiftSchema", CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString)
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
                    Assert.True(shift <> 0, String.Join(" | ", told))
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
                Dim opened = SilaShiftService.GetOpenShiftID(-1)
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
                Dim closed = SilaShiftService.GetShiftRow(opened)
                Assert.Equal({1D, 250D, 250D, 240D, -10D}, {"ShiftStatus", "OpeningCash", "ExpectedBeforeSettlement", "ActualBeforeSettlement", "ShiftDifference"}.Select(Function(c) CDec(closed(c))))
                Assert.NotEqual(0L, CLng(closed("CashSettlementQaidID")))
                Assert.Equal({0L, 0L}, {SilaShiftService.GetOpenShiftID(-1), SilaShiftService.GetOpenShiftID(CLng(cashier))})
                closedShiftId = opened
            Finally
                ' Whatever failed before, the admin is no shift employee again (else every later voucher asks for a shift).
                told.AddRange(ShiftEmployee(False))
                SilaShiftService.RefreshCurrentUserSecurity()
            End Try
        End Sub)
        ' The screens' own checks and answers: the opening cash asked for, then the shift opened, joined and closed.
        Assert.Contains(told, Function(t) t.Contains("يجب إدخال الرصيد الافتتاحي للخزينة"))
        Assert.Contains(told, Function(t) t.Contains("تم فتح الوردية بنجاح"))
        Assert.Contains(told, Function(t) t.Contains("تم الدخول في الوردية بنجاح"))
        Assert.Contains(told, Function(t) t.Contains("تم إقفال الوردية بنجاح"))
        Return closedShiftId
    End Function

    <Fact>
    Public Sub ShiftArchiveListsTheClosedShiftAndItsAnalysisShowsTheCount()
        Dim shift = ClosedShift()
        Dim told As New List(Of String), shown As New List(Of String)
        Behind({VelratoModuleAccessService.LicenseAccounting}, Sub()
            OnMain(Sub(main)
                       told.AddRange(Answering(Sub() CType(Member(main, "BarShiftArchive"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmShiftArchive))
                       Dim archive = Application.OpenForms.OfType(Of FrmShiftArchive)().Single()
                       Dim status = CType(Member(archive, "ShiftStatus"), DevExpress.XtraEditors.ComboBoxEdit), view = CType(Member(archive, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                       ' Today's open shifts: none, so the analysis asks for a shift first.
                       status.SelectedIndex = 1
                       CType(Member(archive, "BtnSearch"), Button).PerformClick()
                       told.AddRange(Answering(Sub() CType(Member(archive, "BtnAnalysis"), Button).PerformClick(), Function(f) False))
                       ' Today's closed shifts: the closed one listed, its analysis opened from it.
                       status.SelectedIndex = 2
                       CType(Member(archive, "BtnSearch"), Button).PerformClick()
                       view.FocusedRowHandle = view.LocateByValue("ShiftID", shift)
                       Assert.True(view.FocusedRowHandle >= 0)
                       Assert.Equal({"المدير", "مقفلة"}, {CStr(view.GetFocusedRowCellValue("UserName")), CStr(view.GetFocusedRowCellValue("ShiftStatusName"))})
                       told.AddRange(Answering(Sub() CType(Member(archive, "BtnAnalysis"), Button).PerformClick(), Function(f) TypeOf f Is FrmShiftAnalysis))
                       Dim analysis = Application.OpenForms.OfType(Of FrmShiftAnalysis)().Single()
                       For Each name In {"ShiftID", "TxtUser", "TxtOpeningCash", "TxtExpectedBeforeSettlement", "TxtActualBeforeSettlement", "TxtDifferenceBeforeSettlement"}
                           shown.Add(CType(Member(analysis, name), Control).Text.Replace(",", ""))
                       Next
                       analysis.Close() : archive.Close()
                   End Sub)
        End Sub)
        Assert.Contains(told, Function(t) t.Contains("الرجاء اختيار وردية من الأرشيف"))
        Assert.Equal({CStr(shift), "المدير", "250.000", "250.000", "240.000", "-10.000"}, shown)
    End Sub

    <Fact>
    Public Sub ShiftAnalysisFromTheRibbonShowsTheLastShiftWhereNoneIsOpen()
        Dim shift = ClosedShift()
        Dim told As New List(Of String), shown As New List(Of String)
        Behind({VelratoModuleAccessService.LicenseAccounting}, Sub()
            OnMain(Sub(main)
                       told.AddRange(Answering(Sub() CType(Member(main, "BarShiftAnalysis"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmShiftAnalysis))
                       Dim analysis = Application.OpenForms.OfType(Of FrmShiftAnalysis)().Single()
                       For Each name In {"ShiftID", "TxtUser", "TxtDifferenceBeforeSettlement"}
                           shown.Add(CType(Member(analysis, name), Control).Text.Replace(",", ""))
                       Next
                       analysis.Close()
                   End Sub)
        End Sub)
        Assert.Empty(told)
        Assert.Equal({CStr(shift), "المدير", "-10.000"}, shown)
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

    ''' <summary>In a search dialog (FrmSearchTree/FrmSearch) once its rows are read: the row showing text (alone or with
    ''' its code) picked.</summary>
    Private Shared Function Pick(f As Form, text As String) As Boolean
        Dim list = CType(Member(f, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView), until = Now.AddSeconds(30), found = -1, typed = False
        Do While found < 0 AndAlso Now < until
            Application.DoEvents() : Threading.Thread.Sleep(20)
            found = Enumerable.Range(0, list.RowCount).Where(Function(r) list.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Any(Function(c) Convert.ToString(list.GetRowCellValue(r, c)).Contains(text))).DefaultIfEmpty(-1).First()
            ' Not listed at first: the name typed in its search box, then Enter.
            If found < 0 AndAlso Not typed AndAlso Now > until.AddSeconds(-27) Then
                typed = True
                Dim box = f.Controls.Find("TxtSearch", True).Single()
                box.Text = text
                GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {New KeyEventArgs(Keys.Enter)})
            End If
        Loop
        If found < 0 Then Return False
        list.FocusedRowHandle = found
        Handler(f, "GridView1_KeyDown", Nothing, Nothing)
        Return True
    End Function

    <Fact>
    Public Sub PayrollComponentTypeGivenToAnEmployeeIsPaidByTheDraft()
        SignedInCompany.Ensure()
        Dim told As New List(Of String), mistakes As New List(Of String), amount = ""
        Behind({VelratoModuleAccessService.LicenseAccounting, VelratoModuleAccessService.LicensePayroll}, Sub()
            Using main As New FrmMain()
                Answering(AddressOf main.Show, Function(f) f Is main)
                told.AddRange(Answering(Sub() CType(Member(main, "BarEmployee"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) f.GetType().Name = "FrmAccountCard"))
                Dim card = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmAccountCard")
                card.Controls.Find("TreeName", True).Single().Text = "هالة يوسف"
                card.Controls.Find("EmpMoratab", True).Single().Text = "800"
                told.AddRange(Answering(Sub() CType(Member(card, "SaveAccount"), Button).PerformClick(), Function(f) False))
                card.Close()
                told.AddRange(Answering(Sub() CType(Member(main, "BarPayrollRun"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmPayrollRun))
                Dim run = Application.OpenForms.OfType(Of FrmPayrollRun)().Single()
                ' The component types: a transport allowance of 75 (first saved without its code), listed once saved.
                Dim listed As New List(Of String)
                told.AddRange(Answering(Sub() CType(Member(run, "BtnComponentTypes"), Button).PerformClick(),
                    Function(f)
                        If TypeOf f IsNot FrmPayrollComponentType Then Return False
                        CType(Member(f, "TxtName"), Control).Text = "بدل مواصلات"
                        mistakes.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                        CType(Member(f, "TxtCode"), Control).Text = "TRANSPORT"
                        CType(Member(f, "TxtDefaultAmount"), Control).Text = "75"
                        told.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                        Dim view = CType(Member(f, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
                        listed.AddRange(Enumerable.Range(0, view.RowCount).Select(Function(r) Convert.ToString(view.GetRowCellValue(r, "ComponentName")) & " " & CDec(view.GetRowCellValue(r, "DefaultAmount")).ToString("0")))
                        f.Close() : Return True
                    End Function))
                Assert.Contains("بدل مواصلات 75", listed)
                ' Given to her on the employee components screen (picked in the account search), with its default amount.
                told.AddRange(Answering(Sub() CType(Member(run, "BtnEmployeeComponents"), Button).PerformClick(),
                    Function(f)
                        If TypeOf f IsNot FrmPayrollEmployeeComponent Then Return False
                        told.AddRange(Answering(Sub() CType(Member(f, "BtnEmployeeSearch"), Button).PerformClick(), Function(x) TypeOf x Is FrmSearchTree AndAlso Pick(x, "هالة يوسف")))
                        Dim types = CType(Member(f, "CmbComponentType"), DevExpress.XtraEditors.ComboBoxEdit)
                        types.SelectedIndex = Enumerable.Range(0, types.Properties.Items.Count).Single(Function(i) types.Properties.Items(i).ToString() = "بدل مواصلات")
                        amount = CType(Member(f, "TxtAmount"), Control).Text
                        told.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                        f.Close() : Return True
                    End Function))
                ' This month's draft from the program's own salaries: her 800 and the allowance.
                told.AddRange(Answering(Sub() CType(Member(run, "BtnPreview"), Button).PerformClick(),
                    Function(f)
                        If f.Text <> "كشف المرتبات" Then Return False
                        f.DialogResult = DialogResult.Yes : Return True
                    End Function))
                Dim line = CType(Member(run, "_currentLines"), DataTable).Rows.Cast(Of DataRow)().Single(Function(r) CStr(r("EmployeeName")) = "هالة يوسف")
                Dim paid = CType(Member(run, "_currentComponents"), DataTable).Rows.Cast(Of DataRow)().Where(Function(r) CLng(r("TreeID")) = CLng(line("TreeID")))
                Assert.Equal({"SILA_BASE 800", "TRANSPORT 75"}, paid.Select(Function(r) CStr(r("ComponentCode")) & " " & CDec(r("Amount")).ToString("0")).OrderBy(Function(t) t))
                Assert.True(875D = CDec(line("FinalNetSalary")), String.Join(" | ", told))
                run.Close()
            End Using
        End Sub)
        ' The type's default amount came with it; its save without a code was refused with the service's reason.
        Assert.Equal("75", amount)
        Assert.Contains(mistakes, Function(m) m.Contains("كود بند المرتبات مطلوب"))
    End Sub

    <Fact>
    Public Sub PayrollDraftEditedWithALineThatFailsToSaveKeepsItsSavedLinesAndTotals()
        SignedInCompany.Ensure()
        Dim told As New List(Of String), failed As New List(Of String)
        Behind({VelratoModuleAccessService.LicenseAccounting, VelratoModuleAccessService.LicensePayroll}, Sub()
            Using main As New FrmMain()
                Answering(AddressOf main.Show, Function(f) f Is main)
                told.AddRange(Answering(Sub() CType(Member(main, "BarEmployee"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) f.GetType().Name = "FrmAccountCard"))
                Dim card = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmAccountCard")
                card.Controls.Find("TreeName", True).Single().Text = "وائل منصور"
                card.Controls.Find("EmpMoratab", True).Single().Text = "700"
                told.AddRange(Answering(Sub() CType(Member(card, "SaveAccount"), Button).PerformClick(), Function(f) False))
                card.Close()
                told.AddRange(Answering(Sub() CType(Member(main, "BarPayrollRun"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmPayrollRun))
                Dim run = Application.OpenForms.OfType(Of FrmPayrollRun)().Single()
                ' A month of its own (no other draft of these employees overlaps it), drafted from the program's salaries and saved.
                Dim month = New Date(2001 + New Random().Next(40), 1 + New Random().Next(12), 1)
                CType(Member(run, "PeriodFrom"), DevExpress.XtraEditors.BaseEdit).EditValue = month
                CType(Member(run, "PeriodTo"), DevExpress.XtraEditors.BaseEdit).EditValue = month.AddMonths(1).AddDays(-1)
                told.AddRange(Answering(Sub() CType(Member(run, "BtnPreview"), Button).PerformClick(),
                    Function(f)
                        If f.Text <> "كشف المرتبات" Then Return False
                        f.DialogResult = DialogResult.Yes : Return True
                    End Function))
                told.AddRange(Answering(Sub() CType(Member(run, "BtnSaveDraft"), Button).PerformClick(), Function(f) False))
                Dim runId = CLng(Member(run, "_currentRunId"))
                Dim saved = SilaPayrollService.PayrollRunLinesTable(runId).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("EmployeeName"))).OrderBy(Function(n) n).ToArray()
                Assert.Contains("وائل منصور", saved)
                ' Saved again with his line's hourly rate larger than a payroll line holds: the save fails.
                Dim line = CType(Member(run, "_currentLines"), DataTable).Rows.Cast(Of DataRow)().Single(Function(r) CStr(r("EmployeeName")) = "وائل منصور")
                line("HourlySalaryRate") = 10000000000000D
                failed.AddRange(Answering(Sub() CType(Member(run, "BtnSaveDraft"), Button).PerformClick(), Function(f) False))
                ' The run keeps every line it had, and its total is still theirs.
                Dim kept = SilaPayrollService.PayrollRunLinesTable(runId)
                Assert.Equal(saved, kept.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("EmployeeName"))).OrderBy(Function(n) n).ToArray())
                Assert.Equal(kept.Rows.Cast(Of DataRow)().Sum(Function(r) CDec(r("FinalNetSalary"))), CDec(SilaPayrollService.PayrollRunRow(runId)("TotalFinalNet")))
                run.Close()
            End Using
        End Sub)
        Assert.Contains(told, Function(t) t.Contains("تم حفظ مسودة كشف المرتبات رقم"))
        Assert.DoesNotContain(failed, Function(t) t.Contains("تم حفظ مسودة كشف المرتبات رقم"))
    End Sub

    ''' <summary>Runs act on the CRM's "my day" screen as FrmMain's CRM button opens it (behind the CRM licence), once loaded;
    ''' the desktop's state is set meanwhile as in the deals test (no headless flag left by an earlier test).</summary>
    Private Shared Sub OnMyDay(act As Action(Of FrmCrmToday), ParamArray alsoLicensed As String())
        CrmDealAndCase()
        Dim headless = GetType(FrmLogin).Assembly.GetType("TelvaBex.SilaHeadlessCompanyHost", True).GetField("_isHeadless", BindingFlags.Static Or BindingFlags.NonPublic)
        Dim wasHeadless = headless.GetValue(Nothing)
        headless.SetValue(Nothing, False)
        Try
            Behind({VelratoModuleAccessService.LicenseCrm, VelratoModuleAccessService.LicenseAccounting}.Concat(alsoLicensed).ToArray(), Sub() OnMain(Sub(main)
                ' The signed-in session's ribbon as the sign-in prepares it (the CRM page and its buttons are built there).
                Handler(main, "InitializeAuthenticatedSessionState", New Object() {Nothing})
                Dim opened = Answering(Sub() CType(Member(main, "crmButton"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmCrmToday)
                Dim today = Application.OpenForms.OfType(Of FrmCrmToday)().SingleOrDefault()
                Assert.True(today IsNot Nothing, String.Join(" | ", opened))
                Try
                    Loaded(today)
                    act(today)
                Finally
                    today.Close()
                End Try
            End Sub))
        Finally
            headless.SetValue(Nothing, wasHeadless)
        End Try
    End Sub

    ''' <summary>Waits until my day's lists are (re)loaded: its status line counts the day's follow-ups.</summary>
    Private Shared Sub Loaded(today As FrmCrmToday)
        Dim until = Now.AddSeconds(60)
        Do
            Application.DoEvents() : Threading.Thread.Sleep(20)
        Loop While (CBool(Member(today, "loading")) OrElse Not CType(Member(today, "StatusLabel"), Control).Text.StartsWith("متابعات اليوم")) AndAlso Now < until
    End Sub

    <Fact>
    Public Sub CrmMyDayListsAFollowUpMadeForToday()
        Dim mistakes As New List(Of String), due As DataRow = Nothing, party = ""
        OnMyDay(Sub(today)
                    Dim service = CType(Member(today, "service"), SilaCrmService), at = Date.Today.AddHours(23)
                    ' A new follow-up for the first customer, saved once without its subject.
                    Answering(Sub() CType(Member(today, "BtnNew"), Button).PerformClick(),
                        Function(f)
                            If TypeOf f IsNot FrmCrmEditor Then Return False
                            Fields(f)
                            mistakes.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                            Dim first = service.List("Party").Rows(0)
                            party = CStr(first("Name"))
                            Return Fill(f, New Dictionary(Of String, Object) From {{"PartyId", first("ID")}, {"Name", "اتصال لمتابعة عرض السعر"}, {"DueDate", at}})
                        End Function)
                    CType(Member(today, "StatusLabel"), Control).Text = ""
                    Loaded(today)
                    due = CType(CType(Member(today, "DueGrid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable).Rows.Cast(Of DataRow)().SingleOrDefault(Function(r) CStr(r("Name")) = "اتصال لمتابعة عرض السعر")
                End Sub)
        Assert.Empty(Saved)
        Assert.True(due IsNot Nothing, String.Join(" | ", mistakes))
        Assert.Equal({"Open", party}, {CStr(due("Status")), CStr(due("PartyName"))})
        Assert.Contains(mistakes, Function(m) m.Contains("الاسم أو الموضوع مطلوب"))
    End Sub

    <Fact>
    Public Sub CrmTeamBoardOfALeaderLeavesOutATeamMemberWhoseCrmIsTurnedOff()
        SignedInCompany.Ensure()
        Dim cs = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        Dim manager As New SilaCrmService(cs, CLng(SignedInCompany.Session("User")), Nothing, AddressOf VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts, Nothing, Nothing, AddressOf SilaCrmDesktop.CanManageSetup)
        manager.EnsureReadyForUse()
        ' Two users of one team: its leader, and a rep whose CRM access the manager turned off.
        Dim users As New List(Of Long), team As Long
        Using connection As New SqlClient.SqlConnection(cs)
            connection.Open()
            team = CLng(New SqlClient.SqlCommand("SELECT MIN(ID) FROM dbo.TblCrmLookup WHERE Kind='Team' AND Archived=0", connection).ExecuteScalar())
            For Each name In {"قائد فريق المعارض", "مندوب المعارض الموقوف"}
                Dim add As New SqlClient.SqlCommand("INSERT dbo.TblUser(UserName,UserPassword,GroupNo,EndSession) VALUES(@name,N'5',1,0); SELECT CONVERT(bigint,SCOPE_IDENTITY());", connection)
                add.Parameters.AddWithValue("@name", name)
                users.Add(CLng(add.ExecuteScalar()))
            Next
        End Using
        Try
            manager.SaveUser(users(0), Nothing, New SilaCrmAccess With {.TeamId = team, .RoleCode = "Leader", .Enabled = True})
            manager.SaveUser(users(1), Nothing, New SilaCrmAccess With {.TeamId = team, .RoleCode = "Employee", .Enabled = False})
            ' The leader's board lists himself and not the rep who is off.
            Dim board = New SilaCrmService(cs, users(0)).TeamBoard()
            Assert.Equal({users(0)}, board.Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("UserNo"))).Where(Function(u) users.Contains(u)).ToArray())
        Finally
            ' The two users were written past the users screen, without the permission records every user has: they go,
            ' or the users screen of the later tests on this company refuses to write.
            SalesTests.Scalar("DELETE dbo.TblCrmAccess WHERE UserNo IN (@p0,@p1); DELETE dbo.TblUser WHERE UserNo IN (@p0,@p1);", users(0), users(1))
        End Try
    End Sub

    <Fact>
    Public Sub CrmFollowUpOpenedFromMyDayIsMarkedDoneWithItsResult()
        Dim mistakes As New List(Of String), id = 0L, listed = True, kept As DataRow = Nothing
        OnMyDay(Sub(today)
                    Dim service = CType(Member(today, "service"), SilaCrmService)
                    ' A follow-up for the first customer, due today (the my-day «new» card), listed on the due tab.
                    Answering(Sub() CType(Member(today, "BtnNew"), Button).PerformClick(),
                        Function(f) TypeOf f Is FrmCrmEditor AndAlso Fill(f, New Dictionary(Of String, Object) From {{"PartyId", service.List("Party").Rows(0)("ID")}, {"Name", "زيارة لتسليم العينات"}, {"DueDate", Date.Today.AddHours(22)}}))
                    CType(Member(today, "StatusLabel"), Control).Text = ""
                    Loaded(today)
                    Dim view = CType(Member(today, "DueView"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim row = Enumerable.Range(0, view.RowCount).Single(Function(r) CStr(view.GetRowCellValue(r, "Name")) = "زيارة لتسليم العينات")
                    id = CLng(view.GetRowCellValue(row, "ID"))
                    view.FocusedRowHandle = row
                    ' Opened with a double click: marked done without its result first (the card's own check), then with it.
                    CType(Member(today, "StatusLabel"), Control).Text = ""
                    Answering(Sub() Handler(today, "DueView_DoubleClick", view, EventArgs.Empty),
                        Function(f)
                            If TypeOf f IsNot FrmCrmEditor Then Return False
                            Dim editors = Fields(f)
                            CType(editors("Status"), DevExpress.XtraEditors.BaseEdit).EditValue = "Done"
                            mistakes.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                            CType(editors("Result"), DevExpress.XtraEditors.BaseEdit).EditValue = "سُلّمت العينات ووقّع الاستلام"
                            Saved.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                            f.Close() : Return True
                        End Function)
                    Loaded(today)
                    listed = CType(CType(Member(today, "DueGrid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable).Rows.Cast(Of DataRow)().Any(Function(r) CLng(r("ID")) = id)
                    kept = service.Read("Activity", id)
                End Sub)
        Assert.Empty(Saved)
        Assert.Contains(mistakes, Function(m) m.Contains("نتيجة المتابعة أو سبب إلغائها"))
        ' Done: off today's open follow-ups, kept with its result.
        Assert.False(listed)
        Assert.Equal({"Done", "سُلّمت العينات ووقّع الاستلام"}, {CStr(kept("Status")), CStr(kept("Result"))})
    End Sub

    <Fact>
    Public Sub CrmSettingsAddASourceAndKeepTheStaleDealDays()
        Dim mistakes As New List(Of String), sources As New List(Of String), told As New List(Of String), stale = -1
        OnMyDay(Sub(today)
                    Dim service = CType(Member(today, "service"), SilaCrmService), was = service.GeneralSettings().StaleDealDays
                    told.AddRange(Answering(Sub() CType(Member(today, "BtnSettings"), Button).PerformClick(),
                        Function(f)
                            If TypeOf f IsNot FrmCrmSettings Then Return False
                            Dim tabs = CType(Member(f, "Tabs"), DevExpress.XtraTab.XtraTabControl)
                            ' The customers' sources: a new one, saved once without its name.
                            tabs.SelectedTabPage = CType(Member(f, "SourcesPage"), DevExpress.XtraTab.XtraTabPage)
                            Answering(Sub() CType(Member(f, "BtnAdd"), Button).PerformClick(),
                                Function(x)
                                    If TypeOf x IsNot FrmCrmEditor Then Return False
                                    Fields(x)
                                    mistakes.AddRange(Answering(Sub() CType(Member(x, "BtnSave"), Button).PerformClick(), Function(y) False))
                                    Return Fill(x, New Dictionary(Of String, Object) From {{"Name", "معرض الرخام السنوي"}})
                                End Function)
                            Dim view = CType(Member(f, "SourcesView"), DevExpress.XtraGrid.Views.Grid.GridView)
                            sources.AddRange(Enumerable.Range(0, view.RowCount).Select(Function(r) Convert.ToString(view.GetRowCellValue(r, "Name"))))
                            ' The general page: deals without a step for 9 days are flagged; saved, read back, then put back.
                            tabs.SelectedTabPage = CType(Member(f, "GeneralPage"), DevExpress.XtraTab.XtraTabPage)
                            For Each days In {9, was}
                                CType(Member(f, "StaleDaysSpin"), DevExpress.XtraEditors.SpinEdit).Value = days
                                told.AddRange(Answering(Sub() CType(Member(f, "BtnSaveGeneral"), Button).PerformClick(), Function(y) False))
                                told.Add(CType(Member(f, "StatusLabel"), Control).Text)
                                If stale < 0 Then stale = service.GeneralSettings().StaleDealDays
                            Next
                            f.Close() : Return True
                        End Function))
                End Sub)
        Assert.Empty(Saved)
        Assert.Contains("معرض الرخام السنوي", sources)
        Assert.True(9 = stale, String.Join(" | ", told))
        Assert.Contains("حُفظت الإعدادات العامة لعلاقات العملاء.", told)
        Assert.Contains(mistakes, Function(m) m.Contains("الاسم أو الموضوع مطلوب"))
    End Sub

    <Fact>
    Public Sub WhatsAppCenterStopsAtTheDeviceIdentityAndBehindItItsSenderAtTheWindowsFileCheck()
        SignedInCompany.Ensure()
        Dim told As New List(Of String), failure As Exception = Nothing, status = "", keyStore As Exception = Nothing
        ' What stops the centre's runtime, as the composition's own failure hook tells it.
        VelratoWhatsAppRuntimeComposition.FailureObserver = Sub(ex, c) failure = ex
        Dim serial = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("MachineSerial")
        Try
            Behind({VelratoModuleAccessService.LicenseWhatsApp, VelratoModuleAccessService.LicenseCrm, VelratoModuleAccessService.LicenseAccounting}, Sub() OnMain(Sub(main)
                ' Opened on this machine, never activated: the centre can't start WhatsApp and closes.
                told.AddRange(Answering(Sub() CType(Member(main, "BarWhatsApp"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmWhatsAppCenter))
                Assert.Empty(Application.OpenForms.OfType(Of FrmWhatsAppCenter)())
                Assert.Equal("WA_DEVICE_IDENTITY_UNAVAILABLE", failure.Message)
                ' Behind that check (the device identity that activation sets, given only meanwhile): the centre opens on its
                ' runtime, and its sending worker doesn't start.
                serial.SetValue(Nothing, "TEST-DEVICE-1")
                Try
                    Answering(Sub() CType(Member(main, "BarWhatsApp"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmWhatsAppCenter)
                Finally
                    serial.SetValue(Nothing, "")
                End Try
                Dim center = Application.OpenForms.OfType(Of FrmWhatsAppCenter)().Single()
                Dim runtime = Member(center, "_runtime")
                status = CType(Member(center, "StatusLabel"), Control).Text
                ' The worker's first step, asked of the centre's runtime: its session key store's recovery check.
                Try
                    runtime.GetType().GetMethod("IsSessionRecoveryPending", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(runtime, Nothing)
                Catch ex As TargetInvocationException
                    keyStore = ex.InnerException
                End Try
                center.Close()
            End Sub))
        Finally
            VelratoWhatsAppRuntimeComposition.FailureObserver = Nothing
        End Try
        Assert.Equal("مركز واتساب: تعذر تهيئة خدمة واتساب. حاول مجددًا أو راجع مسؤول النظام. ", told.Last())
        Assert.Equal("تعذر تشغيل عامل إرسال واتساب. ستبقى الرسائل محفوظة في الطابور حتى إعادة تشغيله.", status)
        ' The key store's path check (SilaWhatsAppProtectedPathGuard: kernel32's GetFileAttributesW, which Mono on Linux
        ' doesn't have) refuses its own folder: protected storage unavailable.
        Assert.Equal("WA_PROTECTED_STORAGE_ERROR", keyStore.Message)
        Assert.Contains("VelratoWhatsAppSessionKeyStore.GuardPath", keyStore.StackTrace)
    End Sub

    <Fact>
    Public Sub CrmWhatsAppMessageToAContactIsReviewedAndStopsAtTheActivationAndTheKeyStore()
        Dim reviews As New List(Of String), told As New List(Of String), empty As New List(Of String)
        Dim serial = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("MachineSerial")
        ' What the compose screen's failure record holds (the program's own failure hook).
        Dim failures As New List(Of String)
        VelratoFailureDiagnostics.CapturedObserver = Sub(record, stage) If stage = "FrmCrmCompose.New" Then failures.Add(record.Text)
        Try
            OnMyDay(Sub(today)
                        ' A new customer with a contact who asked for WhatsApp (as the contact card saves him).
                        Dim service = CType(Member(today, "service"), SilaCrmService)
                        Dim party = service.Save("Party", 0, Nothing, New Dictionary(Of String, Object) From {{"Name", "مطبعة الشروق"}})
                        Dim contact = service.Save("Contact", 0, Nothing, New Dictionary(Of String, Object) From {{"PartyId", party}, {"Name", "سامي الخطيب"}, {"WhatsApp", "+962795551234"}, {"Consent", "Consented"}, {"Evidence", "طلب مكتوب من العميل"}})
                        CType(Member(today, "StatusLabel"), Control).Text = ""
                        CType(Member(today, "BtnRefresh"), Button).PerformClick()
                        Loaded(today)
                        ' On my day's new-customers tab, his row; the WhatsApp button composes to his contact: sent once
                        ' with a placeholder left unfilled (the screen's check), then with the message, on this machine (never activated)
                        ' and then behind that check (the device identity activation sets, given only meanwhile).
                        CType(Member(today, "Tabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(today, "NewPartiesPage"), DevExpress.XtraTab.XtraTabPage)
                        Dim view = CType(Member(today, "NewPartiesView"), DevExpress.XtraGrid.Views.Grid.GridView)
                        view.FocusedRowHandle = Enumerable.Range(0, view.RowCount).Single(Function(r) CLng(view.GetRowCellValue(r, "ID")) = party)
                        For Each device In {"", "TEST-DEVICE-1"}
                            serial.SetValue(Nothing, device)
                            Try
                                told.AddRange(Answering(Sub() CType(Member(today, "BtnWhatsApp"), Button).PerformClick(),
                                    Function(f)
                                        If TypeOf f IsNot FrmCrmCompose Then Return False
                                        CType(Member(f, "ContactsEdit"), DevExpress.XtraEditors.BaseEdit).EditValue = contact
                                        Dim text = CType(Member(f, "MessageEdit"), Control)
                                        For Each typed In {"{الاسم}", "السيد سامي، عرض سعر الطباعة جاهز للاستلام."}
                                            text.Text = typed
                                            Dim heard = Answering(Sub() CType(Member(f, "BtnSend"), Button).PerformClick(),
                                                Function(x)
                                                    If x.Text <> "مراجعة الإرسال" Then Return False
                                                    reviews.Add(Said(x))
                                                    x.DialogResult = DialogResult.OK
                                                    Return True
                                                End Function)
                                            If typed.StartsWith("{") Then empty.AddRange(heard) Else told.AddRange(heard)
                                        Next
                                        f.Close() : Return True
                                    End Function))
                            Finally
                                serial.SetValue(Nothing, "")
                            End Try
                        Next
                    End Sub, VelratoModuleAccessService.LicenseWhatsApp)
        Finally
            VelratoFailureDiagnostics.CapturedObserver = Nothing
        End Try
        Assert.Contains(empty, Function(m) m.Contains("أكمل الخانات بين الأقواس قبل الإرسال"))
        ' The review shows the recipient and the message typed, each time.
        Assert.Equal(2, reviews.Count)
        Assert.All(reviews, Sub(r) Assert.Contains("سامي الخطيب" & Environment.NewLine & "+962795551234" & Environment.NewLine & Environment.NewLine & "السيد سامي، عرض سعر الطباعة جاهز للاستلام.", r))
        Assert.True(told.Count = 2, String.Join(" | ", told))
        ' Never activated here, the message goes no further than the WhatsApp runtime, which can't start; behind that
        ' check it stops before it is queued, at the session key store's Windows-only path check (kernel32).
        Assert.Contains("تعذر تهيئة خدمة واتساب", told(0))
        Assert.Contains("Message=WA_PROTECTED_STORAGE_ERROR", failures.Last())
        Assert.Contains("At=TelvaBex.VelratoWhatsAppSessionKeyStore.GuardPath", failures.Last())
        Assert.Contains("At=TelvaBex.SilaWhatsAppCenterRuntime.Enqueue", failures.Last())
    End Sub

    ''' <summary>A customer's account (BarCustomer) and his unified card (BarParty) on it (with his mobile where given), saved;
    ''' the boxes met.</summary>
    Private Shared Function CustomerWithCard(main As FrmMain, name As String, Optional mobile As String = Nothing) As List(Of String)
        Dim told As New List(Of String)
        told.AddRange(Answering(Sub() CType(Member(main, "BarCustomer"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) f.GetType().Name = "FrmAccountCard"))
        Dim account = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmAccountCard")
        account.Controls.Find("TreeName", True).Single().Text = name
        told.AddRange(Answering(Sub() CType(Member(account, "SaveAccount"), Button).PerformClick(), Function(f) False))
        Dim treeId = account.Controls.Find("TreeID", True).Single().Text
        account.Close()
        told.AddRange(Answering(Sub() CType(Member(main, "BarParty"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmParty))
        Dim card = Application.OpenForms.OfType(Of FrmParty)().Single()
        CType(Member(card, "PartyName"), Control).Text = name
        CType(Member(card, "CustomerTreeID"), Control).Text = treeId
        CType(Member(card, "CustomerName"), Control).Text = name
        If mobile IsNot Nothing Then CType(Member(card, "Phone2"), Control).Text = mobile
        told.AddRange(Answering(Sub() CType(Member(card, "BtnSave"), Button).PerformClick(), Function(f) False))
        card.Close()
        Return told
    End Function

    <Fact>
    Public Sub CrmCustomerFileOpensForAPartyCardPickedByName()
        Dim told As New List(Of String), mistakes As New List(Of String), shown As New List(Of String)
        OnMyDay(Sub(today)
                    Dim main = CType(If(today.Owner, today.MdiParent), FrmMain)
                    ' The customer's account (BarCustomer), then his unified card (BarParty) on it with his mobile.
                    told.AddRange(CustomerWithCard(main, "مكتب الريان للمقاولات", "+962791112233"))
                    ' The customer file from the CRM page: a search that finds nobody, opened anyway (the picker's message),
                    ' then the name searched and opened.
                    told.AddRange(Answering(Sub() CType(Member(main, "crmCustomerFileButton"), DevExpress.XtraBars.BarItem).PerformClick(),
                        Function(f)
                            If TypeOf f Is FrmCrmCustomerFile Then Return True
                            If TypeOf f IsNot FrmCrmPickParty Then Return False
                            Dim search = CType(Member(f, "SearchEdit"), Control)
                            For Each wanted In {"لا أحد بهذا الاسم", "مكتب الريان"}
                                Dim until = Now.AddSeconds(20)
                                Do While Not CType(Member(f, "StatusLabel"), Control).Text.StartsWith("البطاقات المعروضة") AndAlso Now < until
                                    Application.DoEvents() : Threading.Thread.Sleep(20)
                                Loop
                                search.Text = wanted
                                GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(search, {New KeyEventArgs(Keys.Enter)})
                                If wanted.StartsWith("لا") Then mistakes.AddRange(Answering(Sub() Handler(f, "PartyView_DoubleClick", Nothing, EventArgs.Empty), Function(x) False))
                            Next
                            CType(Member(f, "BtnOpen"), Button).PerformClick()
                            Return True
                        End Function))
                    Dim file = Application.OpenForms.OfType(Of FrmCrmCustomerFile)().SingleOrDefault()
                    Assert.True(file IsNot Nothing, String.Join(" | ", told))
                    Dim wait = Now.AddSeconds(30)
                    Do While CType(Member(file, "ValueName"), Control).Text <> "مكتب الريان للمقاولات" AndAlso Now < wait
                        Application.DoEvents() : Threading.Thread.Sleep(20)
                    Loop
                    shown.AddRange({"ValueName", "ValuePhone"}.Select(Function(n) CType(Member(file, n), Control).Text))
                    file.Close()
                End Sub)
        Assert.Equal({"مكتب الريان للمقاولات", "+962791112233"}, shown)
        Assert.Contains(mistakes, Function(m) m.Contains("اختر عميلًا أولًا"))
    End Sub

    ''' <summary>Waits (events running) until done answers True, or 30 seconds pass.</summary>
    Private Shared Sub Until(done As Func(Of Boolean))
        Dim wait = Now.AddSeconds(30)
        Do While Not done() AndAlso Now < wait
            Application.DoEvents() : Threading.Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub CrmAssignGivesTheRepAFollowUpOnANewCustomerListedForToday()
        Dim mistakes As New List(Of String), due As DataRow = Nothing, user = CLng(SignedInCompany.Session("User")), rep = ""
        OnMyDay(Sub(today)
                    ' A new customer: listed on my day's new-customers tab, the assign button on his row.
                    Dim service = CType(Member(today, "service"), SilaCrmService)
                    Dim party = service.Save("Party", 0, Nothing, New Dictionary(Of String, Object) From {{"Name", "معرض السنابل للرخام"}})
                    CType(Member(today, "Tabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(today, "NewPartiesPage"), DevExpress.XtraTab.XtraTabPage)
                    CType(Member(today, "StatusLabel"), Control).Text = ""
                    CType(Member(today, "BtnRefresh"), Button).PerformClick()
                    Loaded(today)
                    Dim view = CType(Member(today, "NewPartiesView"), DevExpress.XtraGrid.Views.Grid.GridView)
                    view.FocusedRowHandle = view.LocateByValue("ID", party)
                    Assert.True(view.FocusedRowHandle >= 0)
                    CType(Member(today, "StatusLabel"), Control).Text = ""
                    Answering(Sub() CType(Member(today, "BtnAssign"), Button).PerformClick(),
                        Function(f)
                            If TypeOf f IsNot FrmCrmAssign Then Return False
                            Dim list = CType(Member(f, "PartiesList"), DevExpress.XtraEditors.CheckedListBoxControl)
                            Until(Function() list.ItemCount > 0)
                            ' No rep chosen first (the screen's own check), then the admin, for today at 23:00.
                            mistakes.AddRange(Answering(Sub() CType(Member(f, "BtnAssign"), Button).PerformClick(), Function(x) False))
                            mistakes.Add(CType(Member(f, "StatusLabel"), Control).Text)
                            Dim reps = CType(CType(Member(f, "RepEdit"), DevExpress.XtraEditors.LookUpEdit).Properties.DataSource, DataTable)
                            rep = CStr(reps.Rows.Cast(Of DataRow)().Single(Function(r) CLng(r("ID")) = user)("Name"))
                            CType(Member(f, "RepEdit"), DevExpress.XtraEditors.LookUpEdit).EditValue = user
                            CType(Member(f, "DueEdit"), DevExpress.XtraEditors.DateEdit).DateTime = Date.Today.AddHours(23)
                            CType(Member(f, "NameEdit"), Control).Text = "زيارة معرض السنابل"
                            list.SetItemChecked(0, True)
                            Saved.AddRange(Answering(Sub() CType(Member(f, "BtnAssign"), Button).PerformClick(), Function(x) False))
                            Return True
                        End Function)
                    Loaded(today)
                    due = CType(CType(Member(today, "DueGrid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable).Rows.Cast(Of DataRow)().SingleOrDefault(Function(r) CLng(r("PartyId")) = party)
                End Sub)
        Assert.Empty(Saved)
        Assert.Contains("اختر المندوب", mistakes)
        ' Today's follow-ups list the assignment: his name, the subject and the rep (the admin took it himself: no assigner).
        Assert.True(due IsNot Nothing, String.Join(" | ", mistakes))
        Assert.Equal({"معرض السنابل للرخام", "زيارة معرض السنابل", "Open", rep, ""}, {"PartyName", "Name", "Status", "OwnerName", "AssignedByName"}.Select(Function(c) CStr(due(c))))
    End Sub

    ''' <summary>The customer file from the CRM page (crmCustomerFileButton), his card picked by name on FrmCrmPickParty;
    ''' the boxes met are added to told.</summary>
    Private Shared Function CustomerFile(main As FrmMain, name As String, told As List(Of String)) As FrmCrmCustomerFile
        told.AddRange(Answering(Sub() CType(Member(main, "crmCustomerFileButton"), DevExpress.XtraBars.BarItem).PerformClick(),
            Function(f)
                If TypeOf f Is FrmCrmCustomerFile Then Return True
                If TypeOf f IsNot FrmCrmPickParty Then Return False
                Until(Function() CType(Member(f, "StatusLabel"), Control).Text.StartsWith("البطاقات المعروضة"))
                CType(Member(f, "SearchEdit"), Control).Text = name
                GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Member(f, "SearchEdit"), {New KeyEventArgs(Keys.Enter)})
                CType(Member(f, "BtnOpen"), Button).PerformClick()
                Return True
            End Function))
        Dim file = Application.OpenForms.OfType(Of FrmCrmCustomerFile)().SingleOrDefault()
        Assert.True(file IsNot Nothing, String.Join(" | ", told))
        Return file
    End Function

    <Fact>
    Public Sub CrmCustomerFileAttachmentsAreAddedListedOpenedAndRemoved()
        Dim told As New List(Of String), mistakes As New List(Of String), listed As New List(Of String), kept As New List(Of String), asked = "", caption = ""
        Dim context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Try
            OnMyDay(Sub(today)
                        Dim main = CType(If(today.Owner, today.MdiParent), FrmMain)
                        told.AddRange(CustomerWithCard(main, "دار الوفاء للتوريدات"))
                        Dim file = CustomerFile(main, "دار الوفاء للتوريدات", told)
                        Until(Function() CType(Member(file, "ValueName"), Control).Text = "دار الوفاء للتوريدات")
                        ' The file's attachments item (its "more" menu; a local pop-up): the attachments tab of his unified card.
                        Handler(file, "CrmArchivePerson")
                        Dim box = CType(Member(file, "Attachments"), UcVelratoAttachments), status = CType(Member(box, "StatusLabel"), Control)
                        Dim items = CType(Member(box, "items"), System.ComponentModel.IBindingList)
                        Dim names = Function() items.Cast(Of Object)().Select(Function(x) CStr(Member(x, "FileName"))).OrderBy(Function(x) x).ToList()
                        Until(Function() status.Text = "لا مرفقات بعد.")
                        ' Words dropped on it (no file, no picture): its own message.
                        Dim drop = Sub(data As IDataObject) Handler(box, "ArchiveDragDrop", box, New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
                        drop(New DataObject(DataFormats.Text, "عقد التوريد"))
                        mistakes.Add(status.Text)
                        ' Two files dropped: listed, the item's caption counts them.
                        Dim paths = {"Supply contract.png", "Price list.png"}.Select(Function(n) IO.Path.Combine(IO.Path.GetTempPath(), n)).ToArray()
                        For Each path In paths
                            Using picture As New Drawing.Bitmap(40, 30) : picture.Save(path, Drawing.Imaging.ImageFormat.Png) : End Using
                        Next
                        told.AddRange(Answering(Sub()
                                                    drop(New DataObject(DataFormats.FileDrop, paths))
                                                    Until(Function() items.Count = 2 AndAlso Not CBool(Member(box, "busy")))
                                                End Sub, Function(f) False))
                        listed.AddRange(names())
                        Assert.True(listed.Count = 2, String.Join(" | ", told) & " / " & status.Text)
                        caption = CType(Member(file, "BtnArchive"), Control).Text
                        ' Opened: no program opens it here, the screen's own message; its offer of a copy declined.
                        Dim tiles = CType(Member(box, "Tiles"), DevExpress.XtraGrid.Views.Base.ColumnView)
                        tiles.FocusedRowHandle = 0
                        asked = SalesTests.Boxes(Sub() Handler(box, "MenuOpen_ItemClick", Nothing, Nothing), Function() Not CBool(Member(box, "busy")), answer:=DialogResult.No)
                        ' The price list removed, with a reason.
                        tiles.FocusedRowHandle = Enumerable.Range(0, tiles.RowCount).Single(Function(r) CStr(Member(tiles.GetRow(r), "FileName")) = "Price list.png")
                        told.AddRange(Answering(Sub()
                                                    Handler(box, "MenuDelete_ItemClick", Nothing, Nothing)
                                                    Until(Function() items.Count = 1)
                                                End Sub,
                            Function(f)
                                ' The confirmation answered yes; the reason box typed in and accepted.
                                told.Add(Said(f))
                                Dim reason = Inside(f).OfType(Of TextBox)().FirstOrDefault()
                                If reason Is Nothing Then f.DialogResult = DialogResult.Yes : Return True
                                reason.Text = "أُرفقت بالخطأ"
                                Inside(f).OfType(Of IButtonControl)().First(Function(b) b.DialogResult = DialogResult.OK).PerformClick()
                                Return True
                            End Function))
                        kept.AddRange(names())
                        file.Close()
                    End Sub, "الأرشيف الالكتروني")
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(context)
        End Try
        Assert.Contains(mistakes, Function(m) m.StartsWith("انسخ صورة أو ملفات من ويندوز"))
        Assert.Equal({"Price list.png", "Supply contract.png"}, listed)
        Assert.Contains("2", caption)
        Assert.Contains("تعذر فتح الملف خارجيًا", asked)
        Assert.True({"Supply contract.png"}.SequenceEqual(kept), String.Join(" | ", told.Concat(kept)))
    End Sub

    <Fact>
    Public Sub CrmCustomerLocationTypedOnHisFileIsKeptAndShown()
        Dim mistakes As New List(Of String), shown As New List(Of String), told As New List(Of String), kept As DataRow = Nothing
        OnMyDay(Sub(today)
                    Dim main = CType(If(today.Owner, today.MdiParent), FrmMain)
                    ' His account (BarCustomer), his unified card (BarParty) on it, then his customer file from the CRM page, picked by name.
                    told.AddRange(CustomerWithCard(main, "مشغل الواحة للجرانيت"))
                    Dim file = CustomerFile(main, "مشغل الواحة للجرانيت", told)
                    Dim place = CType(Member(file, "ValueLocation"), Control)
                    Until(Function() CType(Member(file, "ValueName"), Control).Text = "مشغل الواحة للجرانيت" AndAlso place.Text <> "" AndAlso place.Text <> "—")
                    shown.Add(place.Text)
                    ' The location item of the file's "more" menu (its button is hidden): words the screen can't read first
                    ' (its own message), then the coordinates as Google Maps gives them.
                    told.AddRange(Answering(Sub() Handler(file, "CrmShowLocation"),
                        Function(f)
                            If TypeOf f IsNot FrmCrmPartyLocation Then Return False
                            Dim typed = CType(Member(f, "CoordinatesEdit"), Control)
                            typed.Text = "قرب الجسر"
                            mistakes.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                            mistakes.Add(CType(Member(f, "StatusLabel"), Control).Text)
                            typed.Text = "32.8872, 13.1913"
                            Saved.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                            Return True
                        End Function))
                    Until(Function() place.Text = "محدد")
                    shown.Add(place.Text)
                    kept = CType(Member(file, "service"), SilaCrmService).Read("Party", CLng(Member(file, "crmPartyId")))
                    file.Close()
                End Sub)
        Assert.Empty(Saved)
        Assert.True({"غير محدد", "محدد"}.SequenceEqual(shown), String.Join(" | ", told.Concat(shown).Concat(mistakes).Concat(Saved)))
        Assert.Contains(mistakes, Function(m) m.StartsWith("تعذر قراءة الإحداثيات"))
        Assert.Equal({32.8872D, 13.1913D}, {CDec(kept("Lat")), CDec(kept("Lng"))})
    End Sub

    <Fact>
    Public Sub ShiftPrintOfAllDetailsPreviewsTheChosenParts()
        Dim shift = ClosedShift()
        Dim told As New List(Of String), mistakes As New List(Of String), chosen As New List(Of String), title = "", data As DataSet = Nothing
        Behind({VelratoModuleAccessService.LicenseAccounting}, Sub()
            OnMain(Sub(main)
                       told.AddRange(Answering(Sub() CType(Member(main, "BarShiftArchive"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmShiftArchive))
                       Dim archive = Application.OpenForms.OfType(Of FrmShiftArchive)().Single()
                       Dim view = CType(Member(archive, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                       CType(Member(archive, "ShiftStatus"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 2
                       CType(Member(archive, "BtnSearch"), Button).PerformClick()
                       view.FocusedRowHandle = view.LocateByValue("ShiftID", shift)
                       told.AddRange(Answering(Sub() CType(Member(archive, "BtnAnalysis"), Button).PerformClick(), Function(f) TypeOf f Is FrmShiftAnalysis))
                       Dim analysis = Application.OpenForms.OfType(Of FrmShiftAnalysis)().Single()
                       ' On A4 paper, "all the shift's details" from the print menu: no part ticked first (the dialog's own
                       ' message), then the summary and the account movements; the preview answered with what it shows.
                       CType(Member(analysis, "PrintPaperCombo"), Control).Text = "A4"
                       Dim item = CType(Member(analysis, "PrintMenu"), DevExpress.XtraBars.PopupMenu).ItemLinks.Cast(Of DevExpress.XtraBars.BarItemLink)().Single(Function(l) l.Item.Caption = "طباعة كل تفاصيل الوردية").Item
                       told.AddRange(Answering(Sub() item.PerformClick(),
                           Function(f)
                               If TypeOf f Is FrmShiftPrintParts Then
                                   Dim checks = Inside(f).OfType(Of DevExpress.XtraEditors.CheckEdit)().ToList()
                                   checks.ForEach(Sub(c) c.Checked = False)
                                   mistakes.AddRange(Answering(Sub() CType(Member(f, "BtnOk"), Button).PerformClick(), Function(x) False))
                                   For Each c In checks.Where(Function(x) {"Summary", "AccountMovement"}.Contains(CStr(x.Tag)))
                                       c.Checked = True
                                   Next
                                   CType(Member(f, "BtnOk"), Button).PerformClick()
                                   chosen.AddRange(CType(f, FrmShiftPrintParts).SelectedParts)
                                   Return True
                               End If
                               If TypeOf f IsNot FrmReport Then Return False
                               title = CStr(Member(f, "DocumentTitel"))
                               data = TryCast(CType(CType(Member(f, "docViewer"), DevExpress.XtraPrinting.Preview.DocumentViewer).DocumentSource, DevExpress.XtraReports.UI.XtraReport).DataSource, DataSet)
                               f.Close() : Return True
                           End Function))
                       analysis.Close() : archive.Close()
                   End Sub)
        End Sub)
        Assert.Contains(mistakes, Function(m) m.Contains("يجب اختيار جزء واحد على الأقل للطباعة."))
        Assert.Equal({"Summary", "AccountMovement"}, chosen)
        Assert.True(data IsNot Nothing, String.Join(" | ", told))
        Assert.Equal("كل تفاصيل الوردية", title)
        ' The chosen parts carry rows, the others none.
        Assert.True(data.Tables("Summary").Rows.Count > 0 AndAlso data.Tables("AccountMovement").Rows.Count > 0, String.Join(" | ", told))
        Assert.Equal(0, data.Tables("ReceiptIn").Rows.Count)
    End Sub

    Private Shared owing As String()

    ''' <summary>Once a run: a new customer (BarCustomer, in the accounts group "مقاولو الرخام") who owes 640,
    ''' posted by a journal entry (BarQaidMaly) against sales (4111); his account's id, number and name.</summary>
    Private Shared Function OwingCustomer() As String()
        If owing IsNot Nothing Then Return owing
        SignedInCompany.Ensure()
        Behind({VelratoModuleAccessService.LicenseAccounting, "المحاسبة المالية", "الحسابات"}, Sub() OnMain(Sub(main)
            SalesTests.Boxes(AddressOf CType(Member(main, "BarCustomer"), DevExpress.XtraBars.BarItem).PerformClick)
            Dim card = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmAccountCard")
            card.Controls.Find("TreeName", True).Single().Text = "مؤسسة النخيل للبناء"
            card.Controls.Find("TreeGroup", True).Single().Text = "مقاولو الرخام"
            Dim said = SalesTests.Click(card, "SaveAccount", Function() card.Controls.Find("TreeID", True).Single().Text <> "0")
            Dim account = {card.Controls.Find("TreeID", True).Single().Text, card.Controls.Find("TreeNum", True).Single().Text, "مؤسسة النخيل للبناء"}
            SalesTests.Boxes(AddressOf card.Close)
            Assert.True(Val(account(0)) > 0, said)
            Dim journal = SalesTests.Open(Of FrmQaidMaly)(main, "BarQaidMaly")
            journal.Controls.Find("QaidNote", True).Single().Text = "رخام مورد على الحساب"
            AccountsTests.TypeLine(journal, account(1), "Currma", 640D)
            AccountsTests.TypeLine(journal, "4111", "Currda", 640D)
            said = SalesTests.Click(journal, "BtnQaidDon")
            Dim waiting = journal.Controls.Find("DocumentWait", True).Single().Text
            SalesTests.Boxes(AddressOf journal.Close)
            Assert.True(waiting = "0", said)
            owing = account
        End Sub))
        Return owing
    End Function

    <Fact>
    Public Sub CrmPaymentReminderMakesACollectionFollowUpForACustomerWhoOwes()
        Dim account = OwingCustomer()
        Dim mistakes As New List(Of String), before As DataRow = Nothing, after As DataRow = Nothing, promised = Date.Today.AddDays(5)
        OnMyDay(Sub(today)
                    ' His CRM card, linked to his account (as the card's account search sets it).
                    Dim service = CType(Member(today, "service"), SilaCrmService)
                    Dim party = service.Save("Party", 0, Nothing, New Dictionary(Of String, Object) From {{"Name", account(2)}, {"TreeID", CLng(account(0))}})
                    ' The collections tab lists him with what he owes; the payment reminder on his row.
                    Dim grid = CType(Member(today, "CollectionsGrid"), DevExpress.XtraGrid.GridControl), view = CType(Member(today, "CollectionsView"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim Mine = Function()
                                   Dim until = Now.AddSeconds(30)
                                   Do
                                       Application.DoEvents() : Threading.Thread.Sleep(20)
                                   Loop Until (Not CBool(Member(today, "loading")) AndAlso TypeOf grid.DataSource Is DataTable AndAlso CType(Member(today, "StatusLabel"), Control).Text.StartsWith("فواتير مستحقة")) OrElse Now > until
                                   Dim rows = TryCast(grid.DataSource, DataTable)
                                   Return If(rows Is Nothing, Nothing, rows.Rows.Cast(Of DataRow)().SingleOrDefault(Function(r) CLng(r("CrmPartyId")) = party))
                               End Function
                    CType(Member(today, "Tabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(today, "CollectionsPage"), DevExpress.XtraTab.XtraTabPage)
                    before = Mine()
                    Assert.True(before IsNot Nothing, CType(Member(today, "StatusLabel"), Control).Text)
                    view.FocusedRowHandle = view.GetRowHandle(CType(grid.DataSource, DataTable).Rows.IndexOf(before))
                    CType(Member(today, "StatusLabel"), Control).Text = ""
                    ' The promised date cleared first (the reminder's own message), then in five days with a note.
                    Answering(Sub() CType(Member(today, "BtnReminder"), Button).PerformClick(),
                        Function(f)
                            If TypeOf f IsNot FrmCrmCollectionReminder Then Return False
                            Dim day = CType(Member(f, "PromisedEdit"), DevExpress.XtraEditors.DateEdit)
                            day.EditValue = Nothing
                            Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False)
                            mistakes.Add(CType(Member(f, "StatusLabel"), Control).Text)
                            day.DateTime = promised
                            CType(Member(f, "NoteEdit"), Control).Text = "وعد بالسداد نقدًا"
                            Saved.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                            Return True
                        End Function)
                    after = Mine()
                End Sub)
        Assert.Empty(Saved)
        Assert.Equal(640D, CDec(before("Balance")))
        Assert.Equal({"حدد موعد السداد المتفق"}, mistakes)
        ' His row now carries the promise and the open collection follow-up for that day.
        Assert.Equal(promised, CDate(after("PromisedPayDate")))
        Assert.StartsWith("تحصيل: " & account(2) & " — " & promised.ToString("yyyy/MM/dd"), CStr(after("OpenCollectionActivity")))
    End Sub

    <Fact>
    Public Sub DebtSmsFromTheAccountBalancesStopsAtTheProgramsSmsSettings()
        Dim account = OwingCustomer()
        Dim early = "", told = "", shown = 0D
        Behind({VelratoModuleAccessService.LicenseAccounting, "المحاسبة المالية", "الحسابات"}, Sub() OnMain(Sub(main)
            Dim balances = SalesTests.Open(Of FrmTreeMelsavel)(main, "BarTreeMelsavel")
            Try
                ' Narrowed to his accounts group (as the group search fills it); before the report is shown the button sends nothing.
                CType(Member(balances, "TreeGroup"), Control).Text = "مقاولو الرخام"
                early = SalesTests.Click(balances, "BtnSendSMS")
                Dim grid = CType(Member(balances, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView), go = CType(Member(balances, "BtnSearch"), Button)
                SalesTests.Boxes(AddressOf go.PerformClick, Function() go.Enabled AndAlso grid.RowCount > 0)
                shown = CDec(grid.GetRowCellValue(Enumerable.Range(0, grid.RowCount).Single(Function(r) Convert.ToString(grid.GetRowCellValue(r, "TreeName")) = account(2)), "TreeMelsavel"))
                told = SalesTests.Click(balances, "BtnSendSMS")
            Finally
                SalesTests.Boxes(AddressOf balances.Close)
            End Try
        End Sub))
        Assert.Equal("", early)
        Assert.Equal(640D, shown)
        ' No SMS provider is set in the program's settings: the send ends at its settings check. (The settings hold only
        ' the provider's keys; its address is fixed in the code, so no setting points a send at this machine.)
        Assert.Contains("يرجى التحقق من إعدادات SMS في البرنامج", told)
    End Sub

    ''' <summary>The fingerprint system's web address set in the settings (system page, maintenance session as in
    ''' BioTimeSettings); what the settings screen shows once reopened.</summary>
    Private Shared Function BioTimeAddress(main As FrmMain, url As String) As String
        Dim user = GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetProperty("User"), was = user.GetValue(Nothing)
        user.SetValue(Nothing, "0")
        Try
            Answering(Sub() CType(Member(main, "BarSetting"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmSetting)
            Dim setting = Application.OpenForms.OfType(Of FrmSetting)().Single()
            CType(Member(setting, "BioTimeUrl"), Control).Text = url
            Saved.AddRange(Answering(Sub() CType(Member(setting, "btn_save"), Button).PerformClick(), Function(x) False))
            setting.Close()
            Answering(Sub() CType(Member(main, "BarSetting"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) TypeOf f Is FrmSetting)
            setting = Application.OpenForms.OfType(Of FrmSetting)().Single()
            Dim shown = CType(Member(setting, "BioTimeUrl"), Control).Text
            setting.Close()
            Return shown
        Finally
            user.SetValue(Nothing, was)
        End Try
    End Function

    <Fact>
    Public Sub AttendanceButtonAsksForTheFingerprintSystemsAddressKeptInTheSettings()
        SignedInCompany.Ensure()
        Dim told As New List(Of String), shown = ""
        Behind({VelratoModuleAccessService.LicenseAccounting, VelratoModuleAccessService.LicensePayroll}, Sub() OnMain(Sub(main)
            ' No address of the fingerprint system's web screens yet: the attendance button says so.
            told.AddRange(Answering(Sub() CType(Member(main, "BarBioTime"), DevExpress.XtraBars.BarItem).PerformClick(), Function(f) False))
            ' Its address kept in the settings and shown there again (the button would then open it in the browser,
            ' which isn't had here); put back after.
            Try
                shown = BioTimeAddress(main, "http://biotime.local:8090/att/")
            Finally
                BioTimeAddress(main, "")
            End Try
        End Sub))
        Assert.Contains(told, Function(m) m.Contains("لم يُحدَّد عنوان نظام البصمة BioTime في الإعدادات."))
        Assert.Equal("http://biotime.local:8090/att/", shown)
        Assert.Empty(Saved)
    End Sub

    <Fact>
    Public Sub WhatsAppSessionLinkedWithItsQueueMovesEveryQueuedMessageThePreviewCounted()
        SignedInCompany.Ensure()
        Dim cs = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        SilaWhatsAppMigrationService.EnsureSchema(cs)
        ' A device on session S1 with two queued messages: one on S1, one kept with no session.
        SalesTests.Scalar("INSERT dbo.TblWhatsAppDeviceConfig(DeviceFingerprint,DeviceMode,SessionId,IsEnabled,CreatedByUser,UpdatedByUser) VALUES(N'link-test',0,N'S1',1,1,1);
INSERT dbo.TblWhatsAppOutbox(RequestId,RecipientE164,MessageText,AssignedDispatcherFingerprint,SessionId) VALUES(NEWID(),N'+962795551234',N'a',N'link-test',NULL),(NEWID(),N'+962795551234',N'b',N'link-test',N'S1');")
        Try
            ' The centre's repository, as the session administration calls it: the preview, then the link to S2 with the move.
            Dim repository = Activator.CreateInstance(GetType(FrmLogin).Assembly.GetType("TelvaBex.VelratoWhatsAppCenterRepository", True), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, New Object() {cs}, Nothing)
            Dim [call] = Function(name As String, args As Object()) repository.GetType().GetMethod(name).Invoke(repository, args)
            Dim device = [call]("ReadDevice", {"link-test"})
            Dim counted = CInt([call]("CountQueuedToMove", {"link-test", "S1"}))
            Dim moved = CInt([call]("LinkSession", {"link-test", "S1", New VelratoWhatsAppSessionDetails With {.SessionId = "S2"}, device.GetType().GetProperty("RowVersion").GetValue(device), True, 1L}))
            Assert.Equal({2, 2}, {counted, moved})
        Finally
            SalesTests.Scalar("DELETE dbo.TblWhatsAppOutbox WHERE AssignedDispatcherFingerprint=N'link-test'; DELETE dbo.TblWhatsAppDeviceConfig WHERE DeviceFingerprint=N'link-test';")
        End Try
    End Sub
End Class
