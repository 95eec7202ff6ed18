Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The archive, branch and support jobs as a signed-in user runs them, on a company made from the template on the SQL
' Server stand-in. The licence check (which refuses here) stays in the program; a test begins behind it with the
' licence's answer for its own module, reset after.
Public Class ArchiveJobTests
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
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) Not before.Contains(o) AndAlso o.Modal AndAlso Not handled.Contains(o)).ToList()
                                            Dim answer As Action(Of Form) = Nothing
                                            If answers IsNot Nothing AndAlso answers.TryGetValue(f.GetType(), answer) Then
                                                handled.Add(f)
                                                f.BeginInvoke(Sub()
                                                                  Try
                                                                      answer(f)
                                                                  Catch ex As Exception
                                                                      seen.Add(f.Text & ": " & ex.Message)
                                                                      f.Close()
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
                                       WaitFor(Function() Member(screen, "_lastSupportFailure") IsNot Nothing OrElse subject.Text = "")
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
End Class
