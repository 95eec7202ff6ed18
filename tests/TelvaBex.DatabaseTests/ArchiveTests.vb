Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The archive, branch and support tasks as a signed-in user runs them, on a company made from the template on the SQL
' Server stand-in. The licence check (which refuses here) stays in the program; a test begins behind it with the
' licence's answer for its own module, reset after.
Public Class ArchiveTests
    Private Shared Sub Licence(answer As Func(Of String, Boolean?))
        GetType(FrmMain).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer").SetValue(Nothing, answer)
    End Sub

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf All))
    End Function

    Private Shared Function Field(Of T As Control)(form As Control, name As String) As T
        Return CType(form.Controls.Find(name, True).First(), T)
    End Function

    ''' <summary>Runs act while answering the windows it opens: a form of a type in answers gets its answer (posted once);
    ''' any other is noted (its texts) and closed. Returns the noted texts.</summary>
    Private Shared Function Windows(act As Action, Optional answers As Dictionary(Of Type, Action(Of Form)) = Nothing) As List(Of String)
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Dim handled As New HashSet(Of Form)
        Dim seen As New List(Of String)
        ' A window is answered once its handle is made (BeginInvoke on it before that throws, and it was never answered).
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) Not before.Contains(o) AndAlso o.Modal AndAlso o.IsHandleCreated AndAlso Not handled.Contains(o)).ToList()
                                            Dim answer As Action(Of Form) = Nothing
                                            If answers IsNot Nothing AndAlso answers.TryGetValue(f.GetType(), answer) Then
                                                handled.Add(f)
                                                f.BeginInvoke(Sub()
                                                                  Try
                                                                      answer(f)
                                                                  Catch ex As Exception
                                                                      seen.Add(f.Text & ": " & ex.Message)
                                                                      Shut(f)
                                                                  End Try
                                                              End Sub)
                                            Else
                                                seen.Add(f.Text & ": " & String.Join(" ", f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) x.GetValue(f)).Concat(All(f).Select(Function(c) c.Text))))
                                                f.Close()
                                            End If
                                        Next
                                    End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        Return seen
    End Function

    ''' <summary>Closes an answered window whatever it still holds, as «لا» to its unsaved-files question does (a refused close
    ''' left the archive record's dialog open and the test waiting for good); what the test checks afterwards tells what was saved.</summary>
    Private Shared Sub Shut(f As Form)
        Dim allow = f.GetType().GetField("allowClose", BindingFlags.Instance Or BindingFlags.NonPublic)
        If allow IsNot Nothing Then allow.SetValue(f, True)
        f.Close()
    End Sub

    Private Shared Sub WaitFor(done As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim until = Now.AddSeconds(seconds)
        While Not done() AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(50) : End While
    End Sub

    ''' <summary>The technician types this machine's engine (the stand-in) and its SQL login under «إعدادات متقدمة» and goes back; the check runs again.</summary>
    Private Shared Sub TypeEngine(setup As FrmBranchServerSetup, status As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Member(setup, "LinkAdvanced"), {EventArgs.Empty})
        CType(Member(setup, "UseWindows"), DevExpress.XtraEditors.CheckEdit).Checked = False
        CType(Member(setup, "SqlUser"), Control).Text = "sa"
        CType(Member(setup, "SqlPassword"), Control).Text = "Telva.Local1"
        CType(Member(setup, "ServerName"), Control).Text = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "1433")
        Windows(Sub()
                    CType(Member(setup, "BtnBack"), Button).PerformClick()
                    WaitFor(Function() status.Text.StartsWith("ينقص هذا الجهاز"), 60)
                End Sub)
    End Sub

    ''' <summary>The archive record of account 1 as SilaArchiveLauncher opens it from the account card, shown until ready.</summary>
    Private Shared Function OpenArchive(seen As List(Of String)) As FrmArchiveRecord
        Dim record As New FrmArchiveRecord With {.CheckQRCode = False, .TempDocumentID = 1, .TempDocumentType = 7777777, .IsDocumentDon = False, .TempLblTitel = "بيانات حسـاب"}
        Dim ready = False
        AddHandler record.ArchiveReady, Sub() ready = True
        seen.AddRange(Windows(Sub()
                                  record.Show()
                                  WaitFor(Function() ready OrElse record.IsDisposed)
                              End Sub))
        Return record
    End Function

    ''' <summary>The user picks the first file's tile.</summary>
    Private Shared Sub PickFirstFile(record As FrmArchiveRecord)
        Dim tiles = CType(CType(Member(record, "FilesGrid"), DevExpress.XtraGrid.GridControl).MainView, DevExpress.XtraGrid.Views.Base.ColumnView)
        tiles.FocusedRowHandle = DevExpress.XtraGrid.GridControl.InvalidRowHandle : tiles.FocusedRowHandle = 0
        WaitFor(Function() Member(record, "currentEntry") IsNot Nothing)
    End Sub

    <Fact>
    Public Sub DocumentArchivedWithAnEditedVersionIsShownAgain()
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "الأرشيف الالكتروني", True, CType(Nothing, Boolean?)))
        Dim seen As New List(Of String), record As FrmArchiveRecord = Nothing
        Try
            record = OpenArchive(seen)
            Assert.False(record.IsDisposed, String.Join(" | ", seen))
            Dim grid = Field(Of Control)(record, "FilesGrid")
            Dim drop = Sub(data As IDataObject) grid.GetType().GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
            ' Dropped text is no attachment: the screen says so.
            seen.AddRange(Windows(Sub() drop(New DataObject(DataFormats.UnicodeText, "not a file"))))
            WaitFor(Function() Field(Of Control)(record, "StatusLabel").Text.Contains("ليست مرفقات"), 5)
            Assert.Contains("ليست مرفقات", Field(Of Control)(record, "StatusLabel").Text)
            ' A scanned page dropped as a file is archived.
            Dim page = IO.Path.Combine(IO.Path.GetTempPath(), "Contract page 1.png")
            Using picture As New Drawing.Bitmap(40, 30) : picture.Save(page, Drawing.Imaging.ImageFormat.Png) : End Using
            Dim files As New DataObject(DataFormats.FileDrop, New String() {page})
            Dim entries = CType(Member(record, "entries"), System.ComponentModel.IBindingList)
            seen.AddRange(Windows(Sub()
                                      drop(files)
                                      WaitFor(Function() entries.Cast(Of Object)().Any(Function(x) CLng(Member(x, "IDNumber")) > 0 AndAlso Not CBool(Member(record, "busy"))))
                                  End Sub))
            Assert.True(entries.Cast(Of Object)().Any(Function(x) CLng(Member(x, "IDNumber")) > 0), String.Join(" | ", seen) & " / " & Field(Of Control)(record, "StatusLabel").Text)
            ' An edit without a description is refused by the editor; with one (a turn of the page) it becomes version 1.
            Dim answers As New Dictionary(Of Type, Action(Of Form)) From {
                {GetType(FrmArchivePrepareBatch), Sub(f) f.Close()},
                {GetType(FrmArchiveEditor), Sub(f)
                                                CType(Member(f, "EditSave"), Button).PerformClick()
                                                CType(Member(f, "EditDescription"), Control).Text = "Turned upright"
                                                CType(Member(f, "EditRotate"), Button).PerformClick()
                                                CType(Member(f, "EditSave"), Button).PerformClick()
                                            End Sub}}
            Dim status = Field(Of Control)(record, "StatusLabel")
            PickFirstFile(record)
            seen.AddRange(Windows(Sub()
                                      CType(Member(record, "MenuEdit"), DevExpress.XtraBars.BarItem).PerformClick()
                                      WaitFor(Function() status.Text.Contains("الإصدار"))
                                  End Sub, answers))
            Assert.Contains(seen, Function(b) b.Contains("اكتب وصفًا مختصرًا للتعديل"))
            Assert.True(status.Text.Contains("حُفظ الإصدار الجديد — Turned upright"), String.Join(" | ", seen) & " / " & status.Text)
            record.Close()
            ' Opened again, the file shows its version, and the versions window lists it beside the original.
            record = OpenArchive(seen)
            entries = CType(Member(record, "entries"), System.ComponentModel.IBindingList)
            Assert.Equal("إصدار 1 — ", Left(CStr(Member(entries(0), "RevisionCaption")), 10))
            PickFirstFile(record)
            Dim versions As New List(Of String)
            seen.AddRange(Windows(Sub()
                                      CType(Member(record, "MenuVersions"), DevExpress.XtraBars.BarItem).PerformClick()
                                      WaitFor(Function() versions.Count > 0)
                                  End Sub, New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmArchiveVersions), Sub(f)
                                                                                                                             Dim table = CType(CType(Member(f, "VersionsGrid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable)
                                                                                                                             versions.AddRange(table.AsEnumerable().Select(Function(r) CStr(r("Description"))))
                                                                                                                             f.Close()
                                                                                                                         End Sub}}))
            Assert.Equal({"Turned upright", "الملف الأصلي دون تعديل"}, versions)
        Finally
            If record IsNot Nothing Then record.Close() : record.Dispose()
            Licence(Nothing)
        End Try
    End Sub
    <Fact>
    Public Sub PhoneUploadIsNotOfferedOnTheArchiveRecordWhereSilaWebIsNotSetUp()
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "الأرشيف الالكتروني", True, CType(Nothing, Boolean?)))
        Dim seen As New List(Of String), record As FrmArchiveRecord = Nothing
        Try
            ' The archive record of a saved account, open for writing: its add button is on. The phone upload
            ' (FrmArchivePhoneUpload) is offered only where Sila Web's upload tables are set up and Sila Web is on;
            ' Sila Web's setup is behind the private-features licence check, so the button stays hidden here.
            record = OpenArchive(seen)
            Assert.False(record.IsDisposed, String.Join(" | ", seen))
            Assert.True(Field(Of Control)(record, "BtnAttachment").Enabled)
            Assert.False(Field(Of Control)(record, "BtnPhoneUpload").Visible)
        Finally
            If record IsNot Nothing Then record.Close() : record.Dispose()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub FilesDroppedOnAnArchiveRecordAreSavedOnlyWhereContentSearchIsNotAvailable()
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "الأرشيف الالكتروني", True, CType(Nothing, Boolean?)))
        Dim seen As New List(Of String), record As FrmArchiveRecord = Nothing, caption = "", offered = True
        Try
            record = OpenArchive(seen)
            Assert.False(record.IsDisposed, String.Join(" | ", seen))
            Dim grid = Field(Of Control)(record, "FilesGrid"), entries = CType(Member(record, "entries"), System.ComponentModel.IBindingList)
            Dim files = {"Invoice scan 7.png", "Invoice scan 8.png"}.Select(Function(n) IO.Path.Combine(IO.Path.GetTempPath(), n)).ToArray()
            For Each file In files
                Using picture As New Drawing.Bitmap(40, 30) : picture.Save(file, Drawing.Imaging.ImageFormat.Png) : End Using
            Next
            Dim saved = Function() files.All(Function(n) entries.Cast(Of Object)().Any(Function(x) CStr(Member(x, "FileName")) = IO.Path.GetFileName(n) AndAlso CLng(Member(x, "IDNumber")) > 0))
            ' Two files dropped: the batch window (FrmArchivePrepareBatch) asks whether to prepare their content for search;
            ' content search (Full-Text) is not to be had here, so it says so and offers saving only, which is chosen.
            seen.AddRange(Windows(Sub()
                                      grid.GetType().GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {New DragEventArgs(New DataObject(DataFormats.FileDrop, files), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
                                      WaitFor(Function() saved() AndAlso Not CBool(Member(record, "busy")))
                                  End Sub, New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmArchivePrepareBatch), Sub(f)
                                      Dim label = CType(Member(f, "BatchCaption"), Control)
                                      WaitFor(Function() label.Text.StartsWith("بحث المحتوى"), 20)
                                      caption = label.Text
                                      offered = CType(Member(f, "PrepareSelected"), Control).Enabled
                                      CType(Member(f, "SaveOnly"), Button).PerformClick()
                                  End Sub}}))
            Assert.True(saved(), String.Join(" | ", seen) & " / " & Field(Of Control)(record, "StatusLabel").Text)
            Assert.True(caption.StartsWith("بحث المحتوى غير متاح حاليًا"), String.Join(" | ", seen) & " / " & caption)
            Assert.False(offered)
        Finally
            If record IsNot Nothing Then record.Close() : record.Dispose()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateCheckEndsInItsOwnMessageWhereNoUpdateServerAnswers()
        SignedInCompany.Ensure()
        Dim main As New FrmMain()
        Try
            ' The update server's setting names this machine, where none answers: the check ends in its own message.
            Dim shown = Windows(AddressOf CType(Member(main, "BarUpdate"), DevExpress.XtraBars.BarItem).PerformClick, New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmCheckUpdate), Sub(f)
                                                                                                                                                                                          End Sub}})
            Assert.Contains(shown, Function(b) b.Contains("تعذر إكمال فحص التحديث"))
        Finally
            main.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub LicenceInfoOfAnUnactivatedDeviceSaysSoAndItsRefreshEndsInItsOwnMessage()
        Dim database = SignedInCompany.Ensure()
        Dim main As New FrmMain(), status = "", told As New List(Of String), context = Threading.SynchronizationContext.Current
        ' The refresh's worker ends on the screen's window thread, as under Application.Run.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' What the company screen's open sets before the sign-in (the licence's company on the registry), cleared after.
        SilaActivationRuntime.SelectLicenseCompany("Data Source=127.0.0.1," & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "1433") & ";Initial Catalog=A_TelvaBex;User ID=sa;Password=Telva.Local1", database)
        Try
            ' The licence screen (home «License» → BarActiveInfo) of a device never activated; its refresh reads the device's activation first.
            Dim shown = Windows(AddressOf CType(Member(main, "BarActiveInfo"), DevExpress.XtraBars.BarItem).PerformClick, New Dictionary(Of Type, Action(Of Form)) From {{GetType(frmActivationInfo), Sub(f)
                                                                                                                                                                                                    status = CType(Member(f, "LBLACTIVATIONSTATUS"), Control).Text
                                                                                                                                                                                                    Dim refresh = CType(Member(f, "SimpleButton1"), Button)
                                                                                                                                                                                                    told.AddRange(Windows(Sub()
                                                                                                                                                                                                                              Press(refresh)
                                                                                                                                                                                                                              WaitFor(Function() refresh.Enabled, 60)
                                                                                                                                                                                                                          End Sub))
                                                                                                                                                                                                    f.Close()
                                                                                                                                                                                                End Sub}})
            Assert.Equal("غير مفعّل", status)
            Assert.Contains(shown.Concat(told), Function(b) b.StartsWith("تحديث الاشتراك: تعذر قراءة بيانات التفعيل على هذا الجهاز"))
        Finally
            main.Dispose()
            SilaActivationRuntime.ClearLicenseCompany()
            Threading.SynchronizationContext.SetSynchronizationContext(context)
        End Try
    End Sub
    <Fact>
    Public Sub SupportTicketTypedInEndsInTheSupportScreensOwnMessageWhereNoSupportServerAnswers()
        SignedInCompany.Ensure()
        ' What the company screen sets for a company of the product with support; its server is the stand-in.
        Dim product = Session("SystemTypeName"), server = Session("ServerConnectionString")
        Dim moduleType = GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule", True)
        moduleType.GetField("SystemTypeName").SetValue(Nothing, Session("VelratoName"))
        moduleType.GetField("ServerConnectionString").SetValue(Nothing, "Server=127.0.0.1," & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "1433") & ";Database=dbVelratoActivation;User Id=Velrato;Password=x;")
        Dim main As New FrmMain(), context = Threading.SynchronizationContext.Current
        ' The screen's awaits go on on its window thread, as under Application.Run.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Try
            Dim shown = Windows(AddressOf CType(Member(main, "BarHelp"), DevExpress.XtraBars.BarItem).PerformClick)
            Dim screen = Application.OpenForms.OfType(Of FrmZaldaTorClient)().Single()
            WaitFor(Function() CType(Member(screen, "btnSubmit"), Control).Enabled, 20)
            Dim submit = CType(Member(screen, "btnSubmit"), Button)
            CType(Member(screen, "memoDescription"), Control).Text = "The stock balance report shows last month's totals."
            Dim subject = CType(Member(screen, "txtSubject"), Control)
            subject.Text = "Stock report totals"
            ' The support server (the stand-in here) refuses the maker's login: the screen says so and keeps the request.
            shown.AddRange(Windows(Sub()
                                       submit.PerformClick()
                                       WaitFor(Function() Member(screen, "_lastSupportFailure") IsNot Nothing OrElse subject.Text = "", 120)
                                   End Sub))
            Assert.Contains(shown, Function(b) b.Contains("تعذر إكمال إرسال الطلب"))
            Assert.Equal("Stock report totals", subject.Text)
        Finally
            For Each f In Application.OpenForms.OfType(Of FrmZaldaTorClient)().ToList() : f.Close() : Next
            main.Dispose()
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            moduleType.GetField("SystemTypeName").SetValue(Nothing, product)
            moduleType.GetField("ServerConnectionString").SetValue(Nothing, server)
        End Try
    End Sub
    <Fact>
    Public Sub BranchCardSavedIsListedAgain()
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "إدارة الفروع" OrElse tag = "مراكز التكلفة", True, CType(Nothing, Boolean?)))
        Dim main As New FrmMain()
        Try
            Dim open = Function()
                           Windows(AddressOf CType(Member(main, "BarBranch"), DevExpress.XtraBars.BarItem).PerformClick)
                           Return Application.OpenForms.OfType(Of FrmBranch)().Single()
                       End Function
            Dim card = open()
            Dim status = CType(Member(card, "StatusLabel"), Control)
            ' Setting up a branch that isn't saved yet: the card says to save it first.
            Windows(AddressOf CType(Member(card, "BtnSetupBranch"), Button).PerformClick)
            Assert.Contains("احفظ الفرع أو اختره من القائمة أولًا", status.Text)
            CType(Member(card, "BranchName"), Control).Text = "Alexandria branch"
            CType(Member(card, "BranchNo"), Control).Text = "2"
            CType(Member(card, "BranchAddress"), Control).Text = "12 Corniche Rd"
            ' Saved; the offer to set its books up now is declined.
            Dim asked = Windows(AddressOf CType(Member(card, "BtnSave"), Button).PerformClick)
            Assert.Contains("حُفظ الفرع «Alexandria branch» بالكود 2", status.Text)
            Assert.Contains(asked, Function(b) b.Contains("هل تهيّئ الفرع الآن"))
            card.Close()
            Dim view = CType(Member(open(), "View"), DevExpress.XtraGrid.Views.Grid.GridView)
            Assert.Contains("Alexandria branch", Enumerable.Range(0, view.RowCount).Select(Function(r) CStr(view.GetRowCellValue(r, "BranchName"))))
        Finally
            For Each f In Application.OpenForms.OfType(Of FrmBranch)().ToList() : f.Close() : Next
            main.Dispose()
            Licence(Nothing)
            ' The first branch saved turns the company's branches on and starts a branch session: both put back.
            Using connection As New Data.SqlClient.SqlConnection(Session("OBJ").SQLconn.ConnectionString), off As New Data.SqlClient.SqlCommand("UPDATE dbo.TblProgSetting SET UseBranches = 0", connection)
                connection.Open() : off.ExecuteNonQuery()
            End Using
            SilaBranchSession.Reset()
        End Try
    End Sub
    <Fact>
    Public Sub BranchServerSetupChecksTheEngineTypedInItsAdvancedSettings()
        SignedInCompany.Ensure()
        Dim setup As New FrmBranchServerSetup()
        Try
            Windows(Sub()
                        setup.Show()
                        WaitFor(Function() Not CBool(Member(setup, "_busy")), 60)
                    End Sub)
            Dim status = CType(Member(setup, "StatusLine"), Control)
            ' No engine answers here under the usual local names: the check says so.
            Assert.Contains("لا يوجد SQL Server يعمل على هذا الجهاز", status.Text)
            TypeEngine(setup, status)
            ' Checked again: the engine and its SQL sign-in are ready; network access, a fixed port and the firewall rule are
            ' what the device still lacks.
            Assert.Contains("جاهز — محرك قاعدة البيانات: SQL Server 2022", CType(Member(setup, "CheckMemo"), Control).Text)
            Assert.StartsWith("ينقص هذا الجهاز: تفعيل اتصال الشبكة، ومنفذ ثابت، وقاعدة الجدار الناري.", status.Text)
        Finally
            setup.Close()
        End Try
    End Sub
    <Fact>
    Public Sub BranchServerOfflineSetupOnTheCompanysEngineRunsUnderAnotherCopyName()
        SignedInCompany.Ensure()
        Dim setup As New FrmBranchServerSetup()
        GetType(FrmBranchServerSetup).GetProperty("TestTargetDatabase", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(setup, "TelvaBexBranchCopy")
        Try
            Windows(Sub()
                        setup.Show()
                        WaitFor(Function() Not CBool(Member(setup, "_busy")), 60)
                    End Sub)
            Dim status = CType(Member(setup, "StatusLine"), Control)
            TypeEngine(setup, status)
            ' «الإعداد بدون إنترنت» for the branch chosen, its copy under another name on the company's own engine.
            Windows(Sub()
                        CType(Member(setup, "BtnOffline"), Button).PerformClick()
                        WaitFor(Function() Not CBool(Member(setup, "_running")) AndAlso Not CBool(Member(setup, "_busy")), 240)
                    End Sub)
            ' The copy's name is free on this engine, so the first step passes; the first copy is then fetched until the work
            ' folder's access grant, which needs Windows.
            Dim lines = CType(Member(setup, "_stepLines"), String())
            Assert.Equal("1 - الجهاز: تم (localhost)", lines(0))
            Assert.Equal("2 - النسخة الأولى من الشركة: تعذر", lines(1))
            Assert.Equal("BRANCH_REMOTE_FAILED NotImplementedException", CallByName(GetType(FrmBranchServerSetup).GetProperty("LastRemote", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(setup), "Detail", CallType.Get))
        Finally
            setup.Close()
        End Try
    End Sub
    ''' <summary>A click on a button however deep in the form's panels (PerformClick needs it selectable).</summary>
    Private Shared Sub Press(button As Object)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(button, {EventArgs.Empty})
    End Sub

    ''' <summary>The archive centre from the ribbon (BarArchiveCenter), shown until its folder tree has loaded.</summary>
    Private Shared Function OpenCentre(main As FrmMain) As FrmArchiveCenter
        Dim centre As FrmArchiveCenter = Nothing
        Dim seen = Windows(Sub()
                               CType(Member(main, "BarArchiveCenter"), DevExpress.XtraBars.BarItem).PerformClick()
                               centre = Application.OpenForms.OfType(Of FrmArchiveCenter)().SingleOrDefault()
                               If centre IsNot Nothing Then WaitFor(Function() CType(Member(centre, "NavigationTree"), DevExpress.XtraTreeList.TreeList).GetNodeList().Any() OrElse CType(Member(centre, "StatusLabel"), Control).Text <> "")
                           End Sub)
        Assert.True(centre IsNot Nothing AndAlso CType(Member(centre, "NavigationTree"), DevExpress.XtraTreeList.TreeList).GetNodeList().Any(), String.Join(" | ", seen))
        Return centre
    End Function

    <Fact>
    Public Sub ArchiveCentreFoldersAreMadeAndTheirAccessSavedAndShownAgain()
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "الأرشيف الالكتروني", True, CType(Nothing, Boolean?)))
        Dim main As New FrmMain(), context = Threading.SynchronizationContext.Current
        ' The screen's awaits go on on its window thread, as under Application.Run.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Try
            Dim centre = OpenCentre(main)
            Dim tree = CType(Member(centre, "NavigationTree"), DevExpress.XtraTreeList.TreeList), status = CType(Member(centre, "StatusLabel"), Control)
            Dim names = Function() tree.GetNodeList().Where(Function(n) n.ParentNode IsNot Nothing AndAlso CStr(n.GetValue(0)) <> "تحميل…").Select(Function(n) CStr(n.GetValue(0))).ToList()
            ' A folder name longer than 255 letters is refused with the store's message; two folders are made.
            Dim newFolder = CType(Member(centre, "NewFolder"), Button)
            SalesTests.Boxes(AddressOf newFolder.PerformClick, Function() status.Text <> "", typed:=New String("x"c, 256))
            Assert.Equal("أدخل اسم مجلد لا يتجاوز 255 حرفًا.", status.Text)
            For Each name In {"Contracts 2026", "Scanned letters"}
                SalesTests.Boxes(AddressOf newFolder.PerformClick, Function() names().Contains(name), typed:=name)
            Next
            Assert.Equal({"Contracts 2026", "Scanned letters"}, names().Where(Function(n) n.StartsWith("Contracts") OrElse n.StartsWith("Scanned")))
            ' Its access: renamed, and Delete and Export taken from the creator's group, which has every right on a new folder
            ' (once without a name: the store's message).
            Dim access = CType(Member(centre, "FolderAccess"), ToolStripMenuItem)
            Dim picked = Windows(Sub()
                                     tree.FocusedNode = tree.GetNodeList().Single(Function(n) CStr(n.GetValue(0)) = "Contracts 2026")
                                     WaitFor(Function() access.Available)
                                 End Sub)
            Assert.True(access.Available, String.Join(" | ", picked))
            Dim saved = Windows(AddressOf access.PerformClick, New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmArchiveFolderAccess), Sub(f)
                Dim rights = CType(CType(Member(f, "RightsGrid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable)
                Dim own = rights.AsEnumerable().Single(Function(r) CLng(r("GroupNo")) = CLng(CType(SignedInCompany.Session("UserDr"), DataRow)("GroupNo")))
                own("Delete") = False : own("Export") = False
                CType(Member(f, "FolderName"), Control).Text = ""
                CType(Member(f, "SaveFolder"), Button).PerformClick()
                CType(Member(f, "FolderName"), Control).Text = "Contracts 2026 signed"
                CType(Member(f, "SaveFolder"), Button).PerformClick()
            End Sub}})
            Assert.Contains(saved, Function(b) b.Contains("اسم المجلد غير صالح."))
            WaitFor(Function() names().Contains("Contracts 2026 signed"))
            Assert.Contains("Contracts 2026 signed", names())
            ' The link diagnostics are the system manager's (user 0) only: not offered to the company's admin.
            Assert.False(CType(Member(centre, "Diagnostics"), ToolStripMenuItem).Available)
            ' Opened again, the folder's access shows what was saved.
            Dim shown As DataRow = Nothing
            Windows(AddressOf access.PerformClick, New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmArchiveFolderAccess), Sub(f)
                shown = CType(CType(Member(f, "RightsGrid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable).AsEnumerable().Single(Function(r) CLng(r("GroupNo")) = CLng(CType(SignedInCompany.Session("UserDr"), DataRow)("GroupNo")))
                f.Close()
            End Sub}})
            WaitFor(Function() shown IsNot Nothing)
            Assert.Equal({True, True, True, False, False, True}, {"View", "Add", "Edit", "Delete", "Export", "Manage"}.Select(Function(c) CBool(shown(c))))
        Finally
            For Each f In Application.OpenForms.OfType(Of FrmArchiveCenter)().ToList() : f.Close() : Next
            main.Dispose()
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub AutomaticSearchPreparationTickedInTheArchiveCentreIsSaved()
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "الأرشيف الالكتروني", True, CType(Nothing, Boolean?)))
        Dim main As New FrmMain(), context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim Stored = Function() As Integer
                         Using connection As New Data.SqlClient.SqlConnection(Session("OBJ").SQLconn.ConnectionString), read As New Data.SqlClient.SqlCommand("SELECT TOP(1) ISNULL(ArchivePrepareMode,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0", connection)
                             connection.Open() : Return Convert.ToInt32(read.ExecuteScalar())
                         End Using
                     End Function
        Try
            Dim centre = OpenCentre(main)
            Dim prepare = CType(Member(centre, "PrepareAuto"), ToolStripMenuItem), status = CType(Member(centre, "StatusLabel"), Control)
            Assert.True(prepare.Available)
            ' Ticked in the centre's menu, automatic preparation is said on and saved in the company's settings; unticked, off.
            For Each turnOn In {Not prepare.Checked, prepare.Checked}
                status.Text = ""
                Dim seen = Windows(Sub()
                                       prepare.PerformClick()
                                       WaitFor(Function() status.Text <> "")
                                   End Sub)
                Assert.True(status.Text.StartsWith(If(turnOn, "التجهيز التلقائي للبحث مفعّل", "التجهيز التلقائي للبحث متوقف")), status.Text & " | " & String.Join(" | ", seen))
                Assert.Equal(If(turnOn, 1, 0), Stored())
            Next
        Finally
            For Each f In Application.OpenForms.OfType(Of FrmArchiveCenter)().ToList() : f.Close() : Next
            main.Dispose()
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Two more branches saved on the branch card (BarBranch) unless saved before; the offer to set up their books is declined.</summary>
    Private Shared Sub EnsureBranches(main As FrmMain)
        Windows(AddressOf CType(Member(main, "BarBranch"), DevExpress.XtraBars.BarItem).PerformClick)
        Dim card = Application.OpenForms.OfType(Of FrmBranch)().Single()
        Dim view = CType(Member(card, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
        For Each branch In {({"Cairo branch", "3"}), ({"Giza branch", "4"})}
            If Enumerable.Range(0, view.RowCount).Any(Function(r) CStr(view.GetRowCellValue(r, "BranchName")) = branch(0)) Then Continue For
            If CType(Member(card, "BranchName"), Control).Text <> "" Then Windows(AddressOf CType(Member(card, "BtnNew"), Button).PerformClick)
            CType(Member(card, "BranchName"), Control).Text = branch(0)
            CType(Member(card, "BranchNo"), Control).Text = branch(1)
            Windows(AddressOf CType(Member(card, "BtnSave"), Button).PerformClick)
            Assert.Contains("حُفظ الفرع «" & branch(0) & "»", CType(Member(card, "StatusLabel"), Control).Text)
        Next
        card.Close()
    End Sub

    ''' <summary>Runs the test on the company's branches, then turns them off and ends the branch session as they were.</summary>
    Private Shared Sub OnBranches(test As Action(Of FrmMain))
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "إدارة الفروع" OrElse tag = "مراكز التكلفة", True, CType(Nothing, Boolean?)))
        Dim main As New FrmMain()
        Try
            EnsureBranches(main)
            ' Branches left off by an earlier test are turned on as the settings screen saves it, and the session starts
            ' in the default branch as after setup.
            Using connection As New Data.SqlClient.SqlConnection(Session("OBJ").SQLconn.ConnectionString), turnOn As New Data.SqlClient.SqlCommand("UPDATE TblProgSetting SET UseBranches=1 WHERE ISNULL(ProgGroupNo,0)=0", connection)
                connection.Open() : turnOn.ExecuteNonQuery()
            End Using
            SilaBranchSession.ActivateAfterSetup()
            test(main)
        Finally
            For Each f In Application.OpenForms.OfType(Of Form)().Where(Function(o) o IsNot main AndAlso (TypeOf o Is FrmBranch OrElse TypeOf o Is FrmBranchReports OrElse TypeOf o Is FrmUser)).ToList() : f.Close() : Next
            main.Dispose()
            Licence(Nothing)
            Using connection As New Data.SqlClient.SqlConnection(Session("OBJ").SQLconn.ConnectionString), off As New Data.SqlClient.SqlCommand("UPDATE dbo.TblProgSetting SET UseBranches = 0; UPDATE dbo.TblUserBranch SET Del = 1", connection)
                connection.Open() : off.ExecuteNonQuery()
            End Using
            SilaBranchSession.Reset()
        End Try
    End Sub

    <Fact>
    Public Sub WorkingBranchSwitchedFromTheRibbonShowsInTheStatusBar()
        OnBranches(Sub(main)
                       Dim switch = CType(Member(main, "BarSwitchBranch"), DevExpress.XtraBars.BarItem)
                       ' With a screen open the switch is refused: its documents belong to the branch now worked in.
                       Windows(AddressOf CType(Member(main, "BarBranch"), DevExpress.XtraBars.BarItem).PerformClick)
                       Assert.Contains(Windows(AddressOf switch.PerformClick), Function(b) b.Contains("أغلق الشاشات المفتوحة أولًا"))
                       Application.OpenForms.OfType(Of FrmBranch)().Single().Close()
                       ' Screens that earlier tests of the run left shown are closed too, as a user closes his screens before switching.
                       For Each stray In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not TypeOf f Is FrmMain AndAlso Not TypeOf f Is FrmLogin).ToList()
                           stray.Close()
                       Next
                       ' The chooser lists the branches; Giza is picked.
                       Dim listed As New List(Of String)
                       Dim chosen = Windows(AddressOf switch.PerformClick, New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmChooseBranch), Sub(f)
                           Dim view = CType(Member(f, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
                           listed.AddRange(Enumerable.Range(0, view.RowCount).Select(Function(r) CStr(view.GetRowCellValue(r, "BranchName"))))
                           view.FocusedRowHandle = listed.IndexOf("Giza branch")
                           CType(Member(f, "BtnEnter"), Button).PerformClick()
                       End Sub}})
                       Assert.True(listed.Contains("Cairo branch"), String.Join(" | ", chosen))
                       Assert.Equal("Giza branch", CStr(Session("CurrentBranchName")))
                       Assert.Contains("الفرع: Giza branch", CType(Member(main, "TxtBranchName"), DevExpress.XtraBars.BarItem).Caption)
                   End Sub)
    End Sub

    <Fact>
    Public Sub BranchSetUpThroughItsWizardIsListedAndChosenInTheSwitchChooser()
        OnBranches(Sub(main)
                       Windows(AddressOf CType(Member(main, "BarBranch"), DevExpress.XtraBars.BarItem).PerformClick)
                       Dim card = Application.OpenForms.OfType(Of FrmBranch)().Single()
                       If CType(Member(card, "BranchName"), Control).Text <> "" Then Windows(AddressOf CType(Member(card, "BtnNew"), Button).PerformClick)
                       CType(Member(card, "BranchName"), Control).Text = "Suez branch"
                       CType(Member(card, "BranchNo"), Control).Text = "5"
                       ' Saved, the card offers to set the branch up now: yes. The wizard's steps are walked; its first book's
                       ' name is blanked (refused with the wizard's message), then typed again; the books are left out (books of
                       ' a branch would change what the journal and invoice screens of later tests open), and the setup makes
                       ' the branch's cost centre and store.
                       Dim told As New List(Of String), walked As New List(Of String), summary = ""
                       Dim answer = Sub(box As Form)
                                        Dim text = String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) x.GetValue(box)).Concat(All(box).Select(Function(c) c.Text)))
                                        told.Add(text)
                                        box.DialogResult = If(text.Contains("هل تهيّئ الفرع الآن") OrElse text.Contains("تنفيذ تهيئة الفرع"), DialogResult.Yes, If(text.Contains("دفاتر الشركة الأصلية"), DialogResult.Cancel, DialogResult.OK))
                                    End Sub
                       Dim seen = Windows(AddressOf CType(Member(card, "BtnSave"), Button).PerformClick, New Dictionary(Of Type, Action(Of Form)) From {
                           {GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic), answer}, {GetType(DevExpress.XtraEditors.XtraMessageBoxForm), answer},
                           {GetType(FrmBranchSetupWizard), Sub(w)
                                                               Dim status = CType(Member(w, "StatusLine"), Control), nextStep = CType(Member(w, "BtnNext"), Control)
                                                               Dim books = CType(Member(w, "ViewBooks"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                               Dim name = CStr(books.GetRowCellValue(0, "Name"))
                                                               walked.Add(status.Text)
                                                               While nextStep.Visible
                                                                   Press(nextStep) : walked.Add(status.Text)
                                                               End While
                                                               books.SetRowCellValue(0, "Name", "")
                                                               Press(Member(w, "BtnExecute"))
                                                               books.SetRowCellValue(0, "Name", name)
                                                               For r = 0 To books.RowCount - 1 : books.SetRowCellValue(r, "Include", False) : Next
                                                               Press(Member(w, "BtnExecute"))
                                                               summary = CType(Member(w, "SummaryMemo"), Control).Text
                                                               Press(Member(w, "BtnOpenBranch"))
                                                           End Sub}})
                       Assert.True(walked.Count = 4, String.Join(" | ", seen.Concat(told).Concat(walked)) & " / " & CType(Member(card, "StatusLabel"), Control).Text)
                       Assert.Equal({"الخطوة 1 من 4", "الخطوة 2 من 4", "الخطوة 3 من 4", "الخطوة 4 من 4"}, walked.Select(Function(t) Left(t, 13)))
                       Assert.Contains(told, Function(t) t.Contains("اكتب اسمًا لدفتر «"))
                       Assert.True(summary.StartsWith("تمت تهيئة الفرع «Suez branch»."), String.Join(" | ", seen.Concat(told)) & " / " & summary)
                       Assert.Contains("مركز التكلفة: أُنشئ", summary)
                       Assert.Contains("المخزن: أُنشئ", summary)
                       Assert.Contains("اكتملت تهيئة الفرع", CType(Member(card, "StatusLabel"), Control).Text)
                       Dim view = CType(Member(card, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
                       Assert.Contains("Suez branch", Enumerable.Range(0, view.RowCount).Select(Function(r) CStr(view.GetRowCellValue(r, "BranchName"))))
                       card.Close()
                       ' The switch-branch chooser offers it; picked, the session works in it.
                       For Each stray In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not TypeOf f Is FrmMain AndAlso Not TypeOf f Is FrmLogin).ToList()
                           stray.Close()
                       Next
                       Windows(AddressOf CType(Member(main, "BarSwitchBranch"), DevExpress.XtraBars.BarItem).PerformClick, New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmChooseBranch), Sub(f)
                           Dim branches = CType(Member(f, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
                           branches.FocusedRowHandle = Enumerable.Range(0, branches.RowCount).First(Function(r) CStr(branches.GetRowCellValue(r, "BranchName")) = "Suez branch")
                           CType(Member(f, "BtnEnter"), Button).PerformClick()
                       End Sub}})
                       Assert.Equal("Suez branch", CStr(Session("CurrentBranchName")))
                   End Sub)
        ' Out of the branches, the session's user row holds the card's own cost centre again, not the branch's (kept, the
        ' report studio refused a trial balance run later in the session).
        Dim user = CType(SignedInCompany.Session("UserDr"), DataRow)
        Assert.Equal(CDec(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).GetValue("SELECT ISNULL(TreeCostID,0) AS c FROM TblUser WHERE UserNo=" & CStr(user("UserNo")), "c")), CDec(If(IsDBNull(user("TreeCostID")), 0, user("TreeCostID"))))
    End Sub

    <Fact>
    Public Sub CostCentresJournalEntriesAreCopiedToTheBranchesTheyAreMappedTo()
        SignedInCompany.Ensure()
        ' Two cost centres (BarTreeCost) and, before the company works in branches, a journal entry whose expense line
        ' carries each.
        Dim mark = Guid.NewGuid().ToString("N").Substring(0, 6), centres = {"Workshop " & mark, "Showroom " & mark}
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات", "مراكز التكلفة"}, Sub()
            For Each centre In centres
                Dim costCard = LedgerTests.Open(Of FrmTreeCost)("BarTreeCost")
                LedgerTests.Type(costCard.Controls.Find("TreeCostName", True).Single(), centre)
                Assert.Equal("", LedgerTests.Boxes(AddressOf CType(costCard.Controls.Find("BtnSave", True).Single(), DevExpress.XtraEditors.SimpleButton).PerformClick))
                LedgerTests.Boxes(AddressOf costCard.Close)
                Dim journal = LedgerTests.Open(Of FrmQaidMaly)("BarQaidMaly")
                journal.Controls.Find("QaidNote", True).Single().Text = "Supplies for " & centre
                AccountsTests.TypeLine(journal, "3112", "Currma", 90D)
                Dim lines = CType(Member(journal, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                lines.FocusedRowHandle = 0
                lines.FocusedColumn = lines.Columns("TreeCostName")
                Assert.Equal("", LedgerTests.Boxes(Sub() LedgerTests.Press(CType(Member(journal, "GridControl1"), Control), Keys.Down), centre))
                AccountsTests.TypeLine(journal, "1111", "Currda", 90D)
                LedgerTests.Click(journal, "BtnQaidDon")
                LedgerTests.Boxes(AddressOf journal.Close)
            Next
        End Sub)
        OnBranches(Sub(main)
                       Windows(AddressOf CType(Member(main, "BarBranch"), DevExpress.XtraBars.BarItem).PerformClick)
                       Dim card = Application.OpenForms.OfType(Of FrmBranch)().Single()
                       ' «نسخ الفروع من مراكز التكلفة»: a preview with no cost centre mapped is refused with the screen's message;
                       ' the workshop mapped to Cairo and the showroom to Giza, previewed and copied (its question answered yes).
                       Dim refused = "", previewed = "", copied = "", byBranch As New List(Of String), lastRun = ""
                       Dim migrate = Sub(f As Form)
                                         Dim map = CType(Member(f, "MappingView"), DevExpress.XtraGrid.Views.Grid.GridView), label = CType(Member(f, "StatusLabel"), Control)
                                         Dim branches = CType(CType(Member(f, "BranchLookup"), DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit).DataSource, DataTable)
                                         If lastRun = "" AndAlso copied <> "" Then lastRun = label.Text : f.Close() : Return
                                         For r = 0 To map.RowCount - 1 : map.SetRowCellValue(r, "BranchID", DBNull.Value) : Next
                                         Press(Member(f, "BtnPreview"))
                                         refused = label.Text
                                         For Each pair In {({centres(0), "Cairo branch"}), ({centres(1), "Giza branch"})}
                                             Dim row = Enumerable.Range(0, map.RowCount).Single(Function(r) CStr(map.GetRowCellValue(r, "TreeCostName")) = pair(0))
                                             map.SetRowCellValue(row, "BranchID", branches.AsEnumerable().Single(Function(b) CStr(b("BranchName")) = pair(1))("BranchID"))
                                         Next
                                         Press(Member(f, "BtnPreview"))
                                         previewed = label.Text
                                         Dim shown = CType(Member(f, "PreviewView"), DevExpress.XtraGrid.Views.Grid.GridView)
                                         byBranch.AddRange(Enumerable.Range(0, shown.RowCount).Select(Function(r) CStr(shown.GetRowCellValue(r, "BranchName")) & ": " & CStr(shown.GetRowCellValue(r, "Journals"))))
                                         Press(Member(f, "BtnExecute"))
                                         copied = label.Text
                                         f.Close()
                                     End Sub
                       Dim answers As New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmBranchMigrate), migrate}, {GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic), Sub(box) box.DialogResult = DialogResult.Yes}}
                       Dim seen = Windows(AddressOf CType(Member(card, "BtnMigrate"), Button).PerformClick, answers)
                       Assert.Equal("اختر فرعًا لمركز تكلفة واحد على الأقل.", refused)
                       Assert.True(previewed.StartsWith("المعاينة: "), String.Join(" | ", seen) & " / " & previewed)
                       Assert.Equal({"Cairo branch: 1", "Giza branch: 1"}, byBranch)
                       Assert.True(copied.StartsWith("تم: كُتب الفرع على "), String.Join(" | ", seen) & " / " & copied)
                       ' The copy's backup of the company, which the status names, is not kept.
                       IO.File.Delete(copied.Substring(copied.IndexOf("النسخة الاحتياطية: ") + "النسخة الاحتياطية: ".Length))
                       ' Opened again, the screen names the copy just run.
                       Windows(AddressOf CType(Member(card, "BtnMigrate"), Button).PerformClick, answers)
                       Assert.StartsWith("آخر عملية نسخ: رقم " & Text.RegularExpressions.Regex.Match(copied, "العملية (\d+)").Groups(1).Value & " ", lastRun)
                   End Sub)
    End Sub

    <Fact>
    Public Sub BranchReportsCompareTheSavedBranches()
        OnBranches(Sub(main)
                       Windows(AddressOf CType(Member(main, "BarBranchReports"), DevExpress.XtraBars.BarItem).PerformClick)
                       Dim reports = Application.OpenForms.OfType(Of FrmBranchReports)().Single()
                       Dim status = CType(Member(reports, "StatusLabel"), Control), search = CType(Member(reports, "BtnSearch"), Button)
                       ' An end date before the start: the report's message.
                       CType(Member(reports, "DateTo"), DevExpress.XtraEditors.DateEdit).EditValue = Date.Today.AddYears(-2)
                       Windows(AddressOf search.PerformClick)
                       Assert.Equal("تاريخ النهاية قبل تاريخ البداية.", status.Text)
                       CType(Member(reports, "DateTo"), DevExpress.XtraEditors.DateEdit).EditValue = Date.Today
                       Windows(AddressOf search.PerformClick)
                       Dim view = CType(Member(reports, "CompareView"), DevExpress.XtraGrid.Views.Grid.GridView)
                       Dim names = Enumerable.Range(0, view.RowCount).Select(Function(r) CStr(view.GetRowCellValue(r, "BranchName"))).ToList()
                       Assert.True(names.Contains("Cairo branch") AndAlso names.Contains("Giza branch"), status.Text & " / " & String.Join(",", names))
                       Assert.StartsWith("عدد الفروع: " & names.Count, status.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub AllowedBranchesOfAUserAreSavedAndTickedAgain()
        OnBranches(Sub(main)
                       ' A user card not saved yet: the card says to save the user first.
                       Using unsaved As New FrmUser()
                           Windows(AddressOf unsaved.Show)
                           Dim refused = Windows(Sub() Press(Member(unsaved, "BtnUserBranches")))
                           Assert.True(refused.Any(Function(b) b.Contains("احفظ المستخدم أولًا ثم حدّد فروعه المسموحة.")), String.Join(" | ", refused) & CType(Member(unsaved, "UserNo"), Control).Text)
                           unsaved.Close()
                       End Using
                       Dim ticked As New List(Of String)
                       For Each pass In {1, 2}
                           Using card As New FrmUser()
                               Windows(AddressOf card.Show)
                               card.GetType().GetMethod("LoadUserByNumber", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(card, {1L, "المدير"})
                               Windows(Sub() Press(Member(card, "BtnUserBranches")), New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmUserBranches), Sub(f)
                                   Dim table = CType(CType(Member(f, "Grid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable)
                                   If pass = 2 Then
                                       ticked.AddRange(table.AsEnumerable().Where(Function(r) CBool(r("Allowed"))).Select(Function(r) CStr(r("BranchName"))))
                                       f.Close()
                                   Else
                                       For Each row In table.AsEnumerable().Where(Function(r) {"Cairo branch", "Giza branch"}.Contains(CStr(r("BranchName"))))
                                           row("Allowed") = True
                                       Next
                                       CType(Member(f, "BtnSave"), Button).PerformClick()
                                   End If
                               End Sub}})
                               WaitFor(Function() pass = 1 OrElse ticked.Count > 0, 10)
                               card.Close()
                           End Using
                       Next
                       Assert.Equal({"Cairo branch", "Giza branch"}, ticked)
                   End Sub)
    End Sub
    <Fact>
    Public Sub VoiceNoteOnAFolderEndsInTheRecordersOwnMessageWhereNoMicrophoneIs()
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "الأرشيف الالكتروني", True, CType(Nothing, Boolean?)))
        Dim main As New FrmMain(), context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Try
            Dim centre = OpenCentre(main)
            Dim tree = CType(Member(centre, "NavigationTree"), DevExpress.XtraTreeList.TreeList)
            SalesTests.Boxes(AddressOf CType(Member(centre, "NewFolder"), Button).PerformClick, Function() tree.GetNodeList().Any(Function(n) CStr(n.GetValue(0)) = "Meeting notes"), typed:="Meeting notes")
            ' On a folder the user may add to, the recorder is offered; it opens on the folder, and with no microphone
            ' here (no Windows audio devices) it says so and offers no recording.
            Dim record = CType(Member(centre, "RecordAudio"), Control)
            Dim picked = Windows(Sub()
                                     tree.FocusedNode = tree.GetNodeList().First(Function(n) CStr(n.GetValue(0)) = "Meeting notes")
                                     WaitFor(Function() record.Visible)
                                 End Sub)
            Assert.True(record.Visible, String.Join(" | ", picked) & " " & CStr(Member(record, "ToolTip")))
            Windows(Sub() Press(record))
            Dim recorder = Application.OpenForms.OfType(Of FrmArchiveAudio)().Single()
            Assert.StartsWith("Meeting notes / بدون مجموعة", CType(Member(recorder, "Destination"), Control).Text)
            Assert.False(CType(Member(recorder, "StartRecord"), Control).Enabled, CType(Member(recorder, "StateLabel"), Control).Text)
            Assert.Equal("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", CType(Member(recorder, "StateLabel"), Control).Text)
        Finally
            For Each f In Application.OpenForms.OfType(Of FrmArchiveAudio)().ToList() : f.Close() : Next
            For Each f In Application.OpenForms.OfType(Of FrmArchiveCenter)().ToList() : f.Close() : Next
            main.Dispose()
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>A journal entry typed in on the journal screen (BarQaidMaly): a note and two lines, each saved as its account is picked.</summary>
    Private Shared Function SavedJournal(main As FrmMain, note As String) As FrmQaidMaly
        Dim journal = SalesTests.Open(Of FrmQaidMaly)(main, "BarQaidMaly")
        Field(Of Control)(journal, "QaidNote").Text = note
        Assert.Equal("", AccountsTests.TypeLine(journal, "3112", "Currma", 120D))
        Assert.Equal("", AccountsTests.TypeLine(journal, "1111", "Currda", 120D))
        Return journal
    End Function

    <Fact>
    Public Sub HistoryOfASavedJournalEntryListsItsEvents()
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "المحاسبة المالية", True, CType(Nothing, Boolean?)))
        Dim main As New FrmMain()
        Try
            Noting(main, AddressOf main.Show)
            Dim journal = SalesTests.Open(Of FrmQaidMaly)(main, "BarQaidMaly")
            ' An entry not saved yet has no history: its button is off.
            Dim history = Field(Of DevExpress.XtraEditors.SimpleButton)(journal, VelratoDocumentHistory.ButtonName)
            Assert.False(history.Enabled)
            SalesTests.Boxes(AddressOf journal.Close)
            journal = SavedJournal(main, "Office rent history")
            history = Field(Of DevExpress.XtraEditors.SimpleButton)(journal, VelratoDocumentHistory.ButtonName)
            Assert.True(history.Enabled)
            Dim summary = "", events As New List(Of String), tries = 0
            ' The program writes each history row on a task of its own: under load a line's row may come a moment later.
            Do
                summary = "" : events.Clear() : tries += 1
                If tries > 1 Then Threading.Thread.Sleep(2000)
                Windows(Sub()
                            history.PerformClick()
                        End Sub, New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmDocumentHistory), Sub(f)
                            Dim label = CType(Member(f, "SummaryLabel"), Control)
                            WaitFor(Function() label.Text.Contains("عدد الحركات") OrElse label.Text.Contains("تعذرت") OrElse label.Text.Contains("لا توجد"))
                            summary = CType(Member(f, "HeaderLabel"), Control).Text & " / " & label.Text
                            Dim rows = CType(CType(Member(f, "GridControl1"), DevExpress.XtraGrid.GridControl).DataSource, DataTable)
                            If rows IsNot Nothing Then events.AddRange(rows.AsEnumerable().Select(Function(r) CStr(r("UserName")) & ": " & CStr(r("HarakaType"))))
                            f.Close()
                        End Sub}})
                WaitFor(Function() summary <> "")
            Loop While tries < 5 AndAlso events.Where(Function(e) e.EndsWith(": إضافة بند قيد")).Count() < 2
            Assert.True(summary.Contains("عدد الحركات"), summary & " | " & String.Join(", ", events))
            ' The entry's making and its two lines, by the user who typed them.
            Assert.Contains(events, Function(e) e.EndsWith(": إنشاء قيد"))
            Assert.Equal(2, events.Where(Function(e) e.EndsWith(": إضافة بند قيد")).Count())
        Finally
            For Each f In Application.OpenForms.OfType(Of FrmQaidMaly)().ToList() : SalesTests.Boxes(AddressOf f.Close) : Next
            main.Dispose()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SecrecyLevelOfAJournalEntryIsSavedAndShownWhenItIsOpenedAgain()
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "المحاسبة المالية", True, CType(Nothing, Boolean?)))
        Dim main As New FrmMain()
        Try
            Noting(main, AddressOf main.Show)
            Dim journal = SavedJournal(main, "Board fees secrecy")
            Dim id = Field(Of Control)(journal, "QaidID").Text
            Dim editor = Field(Of VelratoDocumentClassificationEditor)(journal, "ClassificationEditor")
            Assert.Equal(SilaDocumentClassificationLevel.Normal, editor.Level)
            ' One press on the level button makes the saved entry confidential; the pick is stored after a pause.
            Press(Member(editor, "LevelButton"))
            Assert.True(editor.HasPendingCommit)
            WaitFor(Function() Not editor.HasPendingCommit, 10)
            Assert.Equal(SilaDocumentClassificationLevel.Confidential, editor.CommittedLevel)
            SalesTests.Boxes(AddressOf journal.Close)
            ' Opened again by its number, the entry shows the level saved.
            journal = SalesTests.Open(Of FrmQaidMaly)(main, "BarQaidMaly")
            Field(Of Control)(journal, "QaidID").Text = id
            SalesTests.Boxes(Sub() journal.GetType().GetMethod("QaidID_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(journal, {Nothing, Nothing, False}))
            Assert.Equal("Board fees secrecy", Field(Of Control)(journal, "QaidNote").Text)
            Assert.Equal(SilaDocumentClassificationLevel.Confidential, Field(Of VelratoDocumentClassificationEditor)(journal, "ClassificationEditor").Level)
        Finally
            For Each f In Application.OpenForms.OfType(Of FrmQaidMaly)().ToList() : SalesTests.Boxes(AddressOf f.Close) : Next
            main.Dispose()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub FileImportedIntoAGeneralFolderIsListedInTheFolder()
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "الأرشيف الالكتروني", True, CType(Nothing, Boolean?)))
        Dim main As New FrmMain(), context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Try
            Dim centre = OpenCentre(main)
            Dim tree = CType(Member(centre, "NavigationTree"), DevExpress.XtraTreeList.TreeList), status = CType(Member(centre, "StatusLabel"), Control)
            Dim rows = CType(Member(centre, "rows"), System.ComponentModel.BindingList(Of SilaArchiveCenterRow))
            ' Adding with no folder or file picked: the centre's message.
            Dim refused = Windows(Sub() Press(Member(centre, "AddFiles")))
            Assert.True(refused.Any(Function(b) b.Contains("حدد مجلدًا عامًا من القائمة")), String.Join(" | ", refused) & " / " & status.Text)
            SalesTests.Boxes(AddressOf CType(Member(centre, "NewFolder"), Button).PerformClick, Function() tree.GetNodeList().Any(Function(n) CStr(n.GetValue(0)) = "Imported papers"), typed:="Imported papers")
            Windows(Sub()
                        tree.FocusedNode = tree.GetNodeList().First(Function(n) CStr(n.GetValue(0)) = "Imported papers")
                        WaitFor(Function() CLng(Member(Member(centre, "currentFilter"), "FolderID")) > 0)
                    End Sub)
            ' Two files are dropped into the folder's archive window that «إضافة ملفات» opens.
            Dim files = {"Lease 2026.png", "Lease annex.png"}.Select(Function(n) IO.Path.Combine(IO.Path.GetTempPath(), n)).ToArray()
            For Each file In files
                Using picture As New Drawing.Bitmap(40, 30) : picture.Save(file, Drawing.Imaging.ImageFormat.Png) : End Using
            Next
            Dim archived As New List(Of String), record As Form = Nothing
            ' The record, once ready, opens the file chooser: the chooser is closed and the files are dropped on the record (dropped
            ' before, they were now and then left unsaved while the record was still loading).
            Dim seen = Windows(Sub() Press(Member(centre, "AddFiles")), New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmArchiveRecord), Sub(f) record = f}, {GetType(CommonDialog).GetNestedType("DialogForm", BindingFlags.NonPublic), Sub(chooser)
                chooser.Close()
                Dim f = record
                Dim entries = CType(Member(f, "entries"), System.ComponentModel.IBindingList)
                WaitFor(Function() Not CBool(Member(f, "busy")) AndAlso f.Visible)
                Dim grid = Field(Of Control)(f, "FilesGrid")
                grid.GetType().GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {New DragEventArgs(New DataObject(DataFormats.FileDrop, files), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
                ' Under load the upload outlasted 30 s, and the record refuses to close while busy (the test then waited for good).
                WaitFor(Function() entries.Cast(Of Object)().Count(Function(x) CLng(Member(x, "IDNumber")) > 0) >= 2 AndAlso Not CBool(Member(f, "busy")), 120)
                archived.Add(Field(Of Control)(f, "StatusLabel").Text)
                Shut(f)
            End Sub}, {GetType(FrmArchivePrepareBatch), Sub(f)
                ' The batch window the drop opens: saving only, once it has found content search unavailable (closed unanswered,
                ' the files were now and then left unsaved and the record open).
                WaitFor(Function() CType(Member(f, "BatchCaption"), Control).Text.StartsWith("بحث المحتوى"), 20)
                CType(Member(f, "SaveOnly"), Button).PerformClick()
            End Sub}})
            WaitFor(Function() rows.Count >= 2, 20)
            Assert.True(rows.Count >= 2, String.Join(" | ", seen) & " / " & String.Join(" | ", archived) & " / " & status.Text)
            Assert.Equal(files.Select(Function(x) IO.Path.GetFileName(x)).OrderBy(Function(x) x), rows.Select(Function(r) r.FileName).OrderBy(Function(x) x))
            ' Prepared for content search (an index job), the first is refused with the store's message where Full-Text is not
            ' installed (the stand-in has none); the index jobs window («طلبات التجهيز للبحث») then lists no job.
            CType(CType(Member(centre, "FileGrid"), DevExpress.XtraGrid.GridControl).MainView, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedRowHandle = 0
            Dim prepared = Windows(Sub()
                                       Press(Member(centre, "PrepareSearch"))
                                       WaitFor(Function() status.Text.StartsWith("بحث المحتوى غير متاح"))
                                   End Sub, New Dictionary(Of Type, Action(Of Form)) From {{GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic), Sub(box) box.DialogResult = DialogResult.Yes}})
            Assert.True(status.Text.StartsWith("بحث المحتوى غير متاح؛ يلزم تجهيز مكوّن Full-Text"), String.Join(" | ", prepared) & " / " & status.Text)
            Dim listed = -1
            Windows(AddressOf CType(Member(centre, "Jobs"), ToolStripMenuItem).PerformClick, New Dictionary(Of Type, Action(Of Form)) From {{GetType(FrmArchiveIndexJobs), Sub(f)
                listed = CType(CType(Member(f, "JobsGrid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable).Rows.Count
                f.Close()
            End Sub}})
            Assert.Equal(0, listed)
        Finally
            For Each f In Application.OpenForms.OfType(Of FrmArchiveCenter)().ToList() : f.Close() : Next
            main.Dispose()
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Licence(Nothing)
        End Try
    End Sub
End Class
