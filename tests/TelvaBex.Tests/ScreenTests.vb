' Exercises single screens from start to end: the connection screen writing user settings, the
' splash closing itself, workspaces raising events to their host, dialogs that show a message box,
' a report preview and one private return-collecting routine. Tests that touch the shared settings
' object take a copy of the values first, then write them back and save in Finally, so later tests
' and the user's file keep the old values. A modal dialog is released by a Windows Forms timer
' that ticks inside the dialog's message loop and closes the box it finds.
Imports System.Windows.Forms
Imports TelvaBex

Public Class ScreenTests
    <Fact>
    Public Sub ConnectServerSavesTheTypedServerAndAnswersOk()
        ' The default MySettings instance is reached by reflection, so the test reads the same
        ' object the form saves into.
        Dim settings = CType(GetType(FrmConnectServer).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        Dim before = settings("server_name")
        Using form As New FrmConnectServer()
            form.Show()
            Application.DoEvents()
            ' The spaces around the server name are typed on purpose, because the saved value must
            ' come back trimmed.
            form.Controls.Find("ServerName", True).Single().Text = "  .\SQLEXPRESS "
            Try
                CType(form.Controls.Find("BtnSave", True).Single(), DevExpress.XtraEditors.SimpleButton).PerformClick()
                Assert.Equal(DialogResult.OK, form.DialogResult)
                Assert.Equal(".\SQLEXPRESS", settings("server_name"))
                ' A new start reads what was saved, and the settings left at their defaults keep them.
                Dim nextStart = CType(Activator.CreateInstance(settings.GetType(), True), Configuration.ApplicationSettingsBase)
                Assert.Equal(".\SQLEXPRESS", nextStart("server_name"))
                Assert.Equal("TelvaBex", nextStart("ApplicationName_"))
            Finally
                ' Restoring and saving here keeps the typed server out of the user's settings file
                ' even when an assertion above fails.
                settings("server_name") = before
                settings.Save()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ConnectServerSavesAPasswordWithAnEmojiWhole()
        Dim settings = CType(GetType(FrmConnectServer).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        ' The test treats all three values as written by the save, copies each one first and puts
        ' each back in Finally.
        Dim before = {"pas_sa", "serverCn", "CnServer"}.ToDictionary(Function(name) name, Function(name) settings(name))
        Using form As New FrmConnectServer()
            form.Show()
            Application.DoEvents()
            ' The emoji is a surrogate pair, so the assertion below fails if saving splits it or
            ' drops it.
            form.Controls.Find("LoginPassword", True).Single().Text = "Sila😀2026"
            Try
                CType(form.Controls.Find("BtnSave", True).Single(), DevExpress.XtraEditors.SimpleButton).PerformClick()
                Assert.Equal(DialogResult.OK, form.DialogResult)
                Assert.Equal("Sila😀2026", settings("pas_sa"))
            Finally
                For Each pair In before
                    settings(pair.Key) = pair.Value
                Next
                settings.Save()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SplashClosesByItselfSoTheLoginGoesOn()
        Using splash As New frmSplashScreen()
            Dim shown = Diagnostics.Stopwatch.StartNew()
            ' ShowDialog blocks until the splash closes itself, so the elapsed time is how long it
            ' stayed: at least one second and under ten.
            splash.ShowDialog()
            Assert.InRange(shown.ElapsedMilliseconds, 1000L, 10000L)
        End Using
    End Sub

    <Fact>
    Public Sub ReceiptsWorkspaceAsksItsHostForANewFinancialVoucher()
        Using form As New FrmWorkspaceReceipts()
            Dim askedType As Integer
            ' The handler keeps only the form type from the event's arguments.
            AddHandler form.EsalRequested, Sub(owner, formType, title, esalId, sheet) askedType = formType
            Dim ribbon = CType(form.Controls.Find("ribbonReceiptCommands", True).Single(), DevExpress.XtraBars.Ribbon.RibbonControl)
            ribbon.Items.OfType(Of DevExpress.XtraBars.BarButtonItem)().Single(Function(item) item.Name = "barFinancialVoucher").PerformClick()
            ' The financial voucher button must ask for form type 25, checked exactly as the event
            ' carries it.
            Assert.Equal(25, askedType)
        End Using
    End Sub

    <Fact>
    Public Sub ModuleDashboardIsBuiltWithItsFilterBarOnThisWeek()
        Using board As New UcWorkspaceModuleDashboard()
            board.InitializeDashboard("المبيعات", Drawing.Color.SteelBlue, True)
            Dim bar = CType(board.Controls.Find("workspaceFilterBar", True).Single(), UcSilaWorkspaceFilterBar)
            ' Only FromDate is compared, so the bar's first range must start where the helper's
            ' current week starts.
            Assert.Equal(VelratoWorkspaceDateRangeHelper.CurrentWeek().FromDate, bar.CurrentDateRangeSelection.FromDate)
        End Using
    End Sub

    <Fact>
    Public Sub PartySearchWithoutCrmAccessTellsTheUserAndHandsBackNoParty()
        ' The timer is enabled when it is created and ticks inside ShowDialog's message loop. Each
        ' tick looks for a modal form other than the picker, records its title and closes it.
        Using picker As New FrmCrmPartySearch(), closer As New Timer With {.Interval = 200, .Enabled = True}
            Dim told As String = Nothing
            AddHandler closer.Tick, Sub()
                                        Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot picker AndAlso f.Modal)
                                        If box Is Nothing Then Return
                                        told = box.Text
                                        box.Close()
                                    End Sub
            ' Once the message box is closed, the picker ends without OK and leaves SelectedId at
            ' 0.
            Assert.NotEqual(DialogResult.OK, picker.ShowDialog())
            Assert.Equal("رسـالة", told)
            Assert.Equal(0L, picker.SelectedId)
        End Using
    End Sub

    <Fact>
    Public Sub ReportPreviewShowsAReportItsCallerHandsOverUnbuilt()
        Dim sections As New DataTable()
        sections.Columns.Add("SectionTitle", GetType(String))
        sections.Columns.Add("SectionBody", GetType(String))
        sections.Rows.Add("Histology", "Adenocarcinoma")
        ' The report is configured but not built here, so the preview has to build it once it
        ' becomes the viewer's document source.
        Using report As New RptCancerRegistry(), preview As New FrmReport(), closer As New Timer With {.Interval = 200, .Enabled = True}
            report.ConfigureReport(sections, "Patient 7", "Registry form")
            Dim viewer = preview.Controls.OfType(Of DevExpress.XtraPrinting.Preview.DocumentViewer)().Single()
            viewer.DocumentSource = report
            Dim shown As String = Nothing
            ' After 200 ms the tick reads the viewer's single TextBox and closes the preview,
            ' which lets ShowDialog return.
            AddHandler closer.Tick, Sub()
                                        shown = viewer.Controls.OfType(Of TextBox)().Single().Text
                                        preview.Close()
                                    End Sub
            preview.ShowDialog()
            Assert.Contains("Adenocarcinoma", shown)
        End Using
    End Sub

    <Fact>
    Public Sub ManufacturingDemandReturnLineWithItsQuantityClearedIsLeftOutOfTheReturnMaps()
        Using preview As New FrmManufacturingDemandPreview()
            ' _returnTable and CollectReturnMaps are private, so the test sets the table and calls
            ' the method through reflection with these flags.
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            Dim returns As New DataTable()
            For Each name In {"ReturnDocumentType", "ReturnFatoraID", "ReturnMovementID", "SourceDocumentType", "SourceFatoraID", "SourceMovementID"}
                returns.Columns.Add(name, GetType(Long))
            Next
            returns.Columns.Add("Quantity", GetType(Decimal))
            ' Two return lines: one linked for 2, the other's quantity cell cleared by the user.
            returns.Rows.Add(3L, 10L, 100L, 1L, 5L, 50L, 2D)
            ' This row differs from the first only in its movement and in its DBNull quantity.
            returns.Rows.Add(3L, 10L, 101L, 1L, 5L, 51L, DBNull.Value)
            GetType(FrmManufacturingDemandPreview).GetField("_returnTable", flags).SetValue(preview, returns)
            Dim maps = CType(GetType(FrmManufacturingDemandPreview).GetMethod("CollectReturnMaps", flags).Invoke(preview, Nothing), List(Of SilaManufacturingDemandReturnMap))
            ' Only the row that still has a quantity yields a map, so the result holds movement
            ' 100 alone.
            Assert.Equal({100L}, maps.Select(Function(map) map.ReturnMovementID))
        End Using
    End Sub
End Class
