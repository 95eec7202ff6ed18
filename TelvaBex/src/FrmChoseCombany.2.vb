' Runs the company-selection form: it applies the product theme when the form is shown, and lets
' the user override, or save locally, the company picked automatically at startup. Any mouse or
' key press in the grid cancels the pending automatic selection. Grid focus, row-count and enabled
' changes refresh the heading, the summary and the buttons. UpdateResidentDefaultAvailability
' switches the sidebar, the database column and the default button between online and local
' layouts. The message filter for resident input is removed when the form closes.
Imports PrivaFen
Imports ZaldaTor.Core
Imports System.Data.SqlClient
Imports System.Management
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmChoseCombany
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub SetVisibleCore(value As Boolean)
        ' The theme is applied only when the form is being shown at runtime, not in the designer.
        ' It runs before the base call so the form first appears already themed.
        If value AndAlso Not ComponentModel.LicenseManager.UsageMode = ComponentModel.LicenseUsageMode.Designtime Then
            VelratoProductThemePolicy.ApplyForCompanySelection()
        End If
        MyBase.SetVisibleCore(value)
    End Sub

    Public Sub CancelResidentAutomaticSelection()
        ' Both the startup and the timer are stopped so that no automatic selection fires after
        ' the user has acted.
        ResidentStartup.Cancel()
        LogginTimer.Stop()
    End Sub

    Private Sub ResidentManualInteraction(sender As Object, e As EventArgs) Handles GridControl1.MouseDown, GridControl1.KeyDown
        CancelResidentAutomaticSelection()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Ctrl+F jumps to the company search box. Returning True consumes the key, so the base
        ' form does not process it further.
        If keyData = (Keys.Control Or Keys.F) Then
            CompanySearch.Focus()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub RemoveResidentInputFilter(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The filter is removed only if one was registered. Clearing the field afterwards turns a
        ' repeated close into a no-op.
        If residentInputFilter IsNot Nothing Then
            Application.RemoveMessageFilter(residentInputFilter)
        End If
        residentInputFilter = Nothing
    End Sub

    Private Sub BtnResidentDefault_Click(sender As Object, e As EventArgs) Handles BtnResidentDefault.Click
        ShowSelectorLogo()

        ' Online mode never saves a device default. A ready profile with at least one company
        ' whose Features is set gets that company promoted. Otherwise the layout is switched to
        ' online mode and the method returns.
        If SilaCloudRuntime.IsOnline Then
            If SilaCloudRuntime.IsReady Then
                If SilaCloudRuntime.Profile.Companies.Any(Function(c) c.Features IsNot Nothing) Then
                    PromoteCloudCompany()
                    Return
                End If
            End If
            UpdateResidentDefaultAvailability(online:=True)
            Return
        End If

        ' In local mode the automatic selection is cancelled before saving, so the timer cannot
        ' pick a company in the middle of the save.
        CancelResidentAutomaticSelection()
        Try
            ' The save passes the server, the company database, the grid's table (Nothing if the
            ' source is not a DataTable) and the focused row's databasename.
            SilaResidentDeviceSettings.SaveDefault(
                My.Settings.server_name,
                My.Settings.Company_db,
                TryCast(GridControl1.DataSource, DataTable),
                Convert.ToString(GridView1.GetFocusedRowCellValue("databasename")))
            ResidentStartupStatus.Text = "تم حفظ الشركة المحددة للتشغيل التلقائي على هذا الجهاز."
        Catch ex As Exception
            ResidentStartupStatus.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                ex, "FrmChoseCombany.BtnResidentDefault_Click",
                "لم يتم حفظ الشركة الافتراضية: " & ex.Message)
        End Try
    End Sub

    Private Sub UpdateResidentDefaultAvailability(online As Boolean)
        ' Online layout is used only if the runtime supports it; for example, online:=True with
        ' SupportsOnline False gives the local layout.
        online = online AndAlso SilaCloudRuntime.SupportsOnline
        ApplySelectorStatusColor(String.Empty)

        BtnCloudClients.Visible = online
        ' Sidebar row 4 takes row 0's height when online and collapses to zero otherwise.
        SidebarCommands.RowStyles(4).Height = If(online, SidebarCommands.RowStyles(0).Height, 0)
        If Not online Then ApplySelectorProductCaption()
        Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        SidePanelLeft.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        SidePanel1.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        PictureEditLogo.Properties.Appearance.BackColor = If(VelratoWorkspaceThemeHelper.IsDarkTheme, VelratoWorkspaceThemeHelper.ControlTextColor, VelratoWorkspaceThemeHelper.WindowColor)
        ' The button is enabled only in local mode, with the grid enabled and a real data row
        ' focused.
        BtnResidentDefault.Enabled = Not online AndAlso GridControl1.Enabled AndAlso GridView1.IsDataRow(GridView1.FocusedRowHandle)
        If Not online Then BtnResidentDefault.Text = "الشركة الافتراضية"
        coldatabasename.Visible = Not online
        If Not online Then coldatabasename.VisibleIndex = 1
        If online Then
            ResidentStartupStatus.Text = "التشغيل التلقائي متاح في الوضع المحلي فقط"
        ElseIf ResidentStartupStatus.Text.StartsWith("التشغيل التلقائي متاح في الوضع المحلي فقط", StringComparison.Ordinal) Then
            ResidentStartupStatus.Text = "اختر شركة افتراضية للتشغيل التلقائي على هذا الجهاز"
        End If
    End Sub

    Private Sub UpdateSelectorSelection(sender As Object, e As EventArgs) Handles GridView1.FocusedRowChanged, GridView1.RowCountChanged, GridControl1.EnabledChanged
        ' Skipped while the summary label is not yet created or the form is closing, because these
        ' events can fire then.
        If SelectionSummary Is Nothing OrElse _selectorClosing Then Return
        Dim rowSelected As Boolean = GridView1.IsDataRow(GridView1.FocusedRowHandle)
        UpdateSelectorHeading()
        If SilaCloudRuntime.IsOnline Then
            UpdateCloudTrialActions()
        Else
            BtnResidentDefault.Enabled = rowSelected AndAlso GridControl1.Enabled
        End If
        ' Priority order: a disabled grid shows "preparing", then an empty list shows "no
        ' companies", otherwise the row count is shown.
        SelectionSummary.Text = If(Not GridControl1.Enabled, "جارٍ تجهيز الشركات…",
                                   If(GridView1.DataRowCount = 0, "لا توجد شركات في القائمة",
                                      "الشركات المعروضة: " & GridView1.DataRowCount.ToString()))
    End Sub

    Private Sub UpdateSelectorHeading()
        Dim selectedCompany = FocusedCompanySupportValue("COMPANY")
        ' A blank company name leaves the plain heading; otherwise the name is appended after a
        ' dash.
        SelectorHeading.Text = If(String.IsNullOrWhiteSpace(selectedCompany),
                                  "الشركات",
                                  "الشركات — " & selectedCompany)
        SelectorHeading.ToolTip = SelectorHeading.Text
    End Sub

    Private Sub SelectorStatusChanged(sender As Object, e As EventArgs) Handles ResidentStartupStatus.TextChanged
        ' The tooltip mirrors the status text so that long messages can still be read in full.
        ResidentStartupStatus.ToolTip = ResidentStartupStatus.Text
    End Sub

End Class
