' Lists companies in a grid and drives the cloud selection flow, where binding state decides
' whether the companies are refreshed or the accounts, administration or trial dialogs are shown
' first. Each of those modal dialogs either clears the grid to an empty table and refreshes, or
' restores the selector when cancelled. Offline, RefreshCompanyMarkers caches the device's default
' company key and the set of databases whose service status files report them running. The row
' style, cell draw and tooltip handlers all read that cache. FormClosed cancels pending cloud work
' and disposes the lazily created marker font, images and tooltip controller.
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmChoseCombany
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Shared, so it is built once, when the class is first used. It captures the main-server
    ''' setting, whether any command-line argument matches the startup flag ignoring case, and the
    ''' UTC time at that moment.
    ''' </summary>
    Private Shared ReadOnly ResidentStartup As New SilaResidentStartupPolicy(
        My.Settings.IsMainServer,
        Environment.GetCommandLineArgs().Any(Function(value) String.Equals(value, "--main-server-startup", StringComparison.OrdinalIgnoreCase)),
        Date.UtcNow)

    ''' <summary>
    ''' Busy flags checked by ShowCloudClients and OpenCloudAdministration, which return without
    ''' doing anything while either is set.
    ''' </summary>
    Private _cloudLoading As Boolean
    Private _cloudOpening As Boolean
    Private _cloudLoadCancellation As Threading.CancellationTokenSource
    ''' <summary>
    ''' ReadOnly, so one source serves the whole form lifetime; it is cancelled on FormClosed and
    ''' stays cancelled.
    ''' </summary>
    Private ReadOnly _cloudCreateCancellation As New Threading.CancellationTokenSource()
    ''' <summary>
    ''' Marker cache: default company key, time of last read, DataSource reference it was read for,
    ''' and running database names compared ignoring case.
    ''' </summary>
    Private _markerDefaultKey As String = String.Empty
    Private _markerReadUtc As Date = Date.MinValue
    Private _markerSource As Object
    Private _markerRunning As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Drawing resources created on first use and disposed in ReleaseCompanyMarkers.
    ''' </summary>
    Private _markerBoldFont As System.Drawing.Font
    Private _markerStar As System.Drawing.Image
    Private _markerServer As System.Drawing.Image
    Private _markerTips As ToolTipController

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SelectorHeading As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReleaseInformation As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SelectionSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CompanySearchPanel As System.Windows.Forms.Panel
    Friend WithEvents CompanySearch As DevExpress.XtraEditors.SearchControl
    Friend WithEvents SelectorHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnCloudClients As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteDB As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnEditDB As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSQL As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewDB As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnHelp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnUpdate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefreshCompanies As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnActivation As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colCOMPANY As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents coldatabasename As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents lbllogo As System.Windows.Forms.Label
    Friend WithEvents SidebarTools As System.Windows.Forms.Panel
    Friend WithEvents SidebarScroll As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents SidebarContent As System.Windows.Forms.Panel
    Friend WithEvents SidebarCommands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SidebarFooter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SidePanelLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents BtnReturnLogo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PictureEditLogo As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents LogginTimer As System.Windows.Forms.Timer
    Friend WithEvents ResidentFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ResidentStartupStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnResidentDefault As DevExpress.XtraEditors.SimpleButton

    Private residentInputFilter As ResidentCompanyInputFilter
    Private _selectorStatusLifecycle As String = String.Empty
    Private Const FailedUpdateMarkerName As String = "TelvaBex-Update.failed.json"
    Dim objMutex As Threading.Mutex
    ''' <summary>
    ''' Writable delegate fields whose defaults call the runtime directly; reassigning them changes
    ''' which routine opens support or loads the license.
    ''' </summary>
    Private _companySelectionSupportLauncher As Func(Of IWin32Window, ZaldaTorEntryPoint, String, String, Boolean) =
        Function(owner, entryPoint, companyKey, companyName) ZaldaTorRuntime.Open(owner, entryPoint, companyKey, companyName, Nothing)
    Private _companySelectionLicenseLoader As Func(Of Boolean) = Function() SilaActivationRuntime.LoadLocalLicense(True)
    Private _companySelectionSupportOpening As Boolean
    Private _selectorClosing As Boolean
    Private _refreshingCompanies As Boolean

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub InitializeCloudSelector()

        ' Stops the login timer before the cloud flow takes over, so it cannot fire while
        ' selection dialogs are open. Edit and delete stay disabled until a client is bound.
        UpdateResidentDefaultAvailability(True)
        LogginTimer.Stop()
        ApplySelectorProductCaption()
        BtnEditDB.Enabled = SilaCloudRuntime.IsBound
        BtnDeleteDB.Enabled = SilaCloudRuntime.IsBound

        If Not SilaCloudRuntime.IsBound Then

            ' Queued with BeginInvoke rather than called, so the welcome dialog opens after the
            ' current message has finished being processed; this requires the form handle to
            ' exist.
            BeginInvoke(New MethodInvoker(AddressOf ShowTrialWelcome))
            Return

        End If

        RefreshCloudCompanies(False)

    End Sub

    ''' <summary>
    ''' Picks one of three paths in priority order: saved but unbound clients open the accounts
    ''' dialog; a pending administration opens that dialog; otherwise the trial dialog is shown.
    ''' </summary>
    Private Sub ShowTrialWelcome()

        If SilaCloudRuntime.SavedClients().Count > 0 AndAlso Not SilaCloudRuntime.IsBound Then

            ShowCloudClients()
            Return

        End If

        If SilaCloudRuntime.PendingAdministration() IsNot Nothing Then

            OpenCloudAdministration()
            Return

        End If

        Using dialog As New FrmCloudTrial()

            If dialog.ShowDialog(Me) = DialogResult.OK Then

                RefreshCloudCompanies(True)

            ElseIf Not IsDisposed AndAlso Not _selectorClosing Then

                ResetCloudSelectorAfterCancel()

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Re-enables the grid after a cancelled dialog. When still unbound it also shows an empty
    ''' table and a prompt, and keeps the default button disabled.
    ''' </summary>
    Private Sub ResetCloudSelectorAfterCancel()

        GridControl1.Enabled = True
        BtnEditDB.Enabled = SilaCloudRuntime.IsBound
        BtnDeleteDB.Enabled = SilaCloudRuntime.IsBound

        If Not SilaCloudRuntime.IsBound Then

            GridControl1.DataSource = CreateEmptyCompanyTable()
            ApplySelectorProductCaption()
            ResidentStartupStatus.Text = "أضف شركة جديدة أو عدّل الاتصال"
            BtnResidentDefault.Enabled = False

        End If

    End Sub

    Private Sub UpdateCloudTrialActions()

        If _selectorClosing OrElse IsDisposed Then

            Return

        End If

        ' Disables the button and resets its text first, so every early return below leaves it
        ' disabled.
        BtnResidentDefault.Enabled = False
        BtnResidentDefault.Text = "تفعيل النسخة"
        ApplySelectorStatusColor(String.Empty)

        If Not SilaCloudRuntime.IsReady Then

            Return

        End If

        Dim focusedCompany As SilaCloudCompany = FocusedCloudCompany()
        ResidentStartupStatus.Text = "اختر شركة لعرض حالة اشتراكها"

        ' A company with no Features is skipped unless scoped device access is in use.
        If focusedCompany Is Nothing OrElse (focusedCompany.Features Is Nothing AndAlso Not SilaCloudRuntime.UsesScopedDeviceAccess) Then

            Return

        End If

        BtnNewDB.Enabled = True
        ResidentStartupStatus.Text = SilaCloudRuntime.TrialCaption(focusedCompany)
        ApplySelectorStatusColor(focusedCompany.Lifecycle)
        ' For example, "TrialActive" shows the activate text and "Paid" the activation-data text,
        ' and both are enabled while the grid is enabled. Any other lifecycle shows the
        ' activation-data text but stays disabled.
        BtnResidentDefault.Text = If(focusedCompany.Lifecycle = "TrialActive", "تفعيل النسخة", "بيانات التفعيل")
        BtnResidentDefault.Enabled = (focusedCompany.Lifecycle = "TrialActive" OrElse focusedCompany.Lifecycle = "Paid") AndAlso GridControl1.Enabled

    End Sub

    ''' <summary>
    ''' Opens the activation dialog for the focused company and reloads the companies only when it
    ''' closes with OK.
    ''' </summary>
    Private Sub PromoteCloudCompany()

        If Not SilaCloudRuntime.IsReady Then

            Return

        End If

        Dim company As SilaCloudCompany = FocusedCloudCompany()

        If company Is Nothing Then

            Return

        End If

        Using promotion As New frmActivate(company)

            If promotion.ShowDialog(Me) = DialogResult.OK Then

                RefreshCloudCompanies(False)

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Matches the focused row's databasename cell against the profile's companies. A null cell
    ''' becomes an empty string, and no match returns Nothing.
    ''' </summary>
    Private Function FocusedCloudCompany() As SilaCloudCompany

        If Not SilaCloudRuntime.IsReady Then

            Return Nothing

        End If

        Dim databaseName As String = Convert.ToString(GridView1.GetFocusedRowCellValue("databasename"))
        Return SilaCloudRuntime.Profile.Companies.FirstOrDefault(Function(company) company.DatabaseName = databaseName)

    End Function

    ''' <summary>
    ''' Trial actions are recalculated only in online mode; offline rows keep their current button
    ''' state.
    ''' </summary>
    Private Sub CloudCompanyFocusChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged

        If SilaCloudRuntime.IsOnline Then

            UpdateCloudTrialActions()

        End If

    End Sub

    ''' <summary>
    ''' Serves both the button click and ShowTrialWelcome. The logo is shown even when the busy or
    ''' offline guard then returns.
    ''' </summary>
    Public Sub ShowCloudClients() Handles BtnCloudClients.Click

        ShowSelectorLogo()

        If _cloudLoading OrElse _cloudOpening OrElse Not SilaCloudRuntime.IsOnline Then

            Return

        End If

        ' Stops any pending automatic resident selection before the modal dialog, so a company
        ' cannot open behind it.
        CancelResidentAutomaticSelection()

        Using accounts As New FrmCloudAccounts()

            accounts.ShowDialog(Me)

            If Not accounts.BindingChanged Then

                Return

            End If

            ' The grid is emptied before any reload, so companies of the previous client never
            ' remain visible under a new binding.
            GridControl1.DataSource = CreateEmptyCompanyTable()
            ApplySelectorProductCaption()
            ResidentStartupStatus.Text = "اختر عميلًا لعرض شركاته"
            BtnResidentDefault.Enabled = False
            BtnEditDB.Enabled = SilaCloudRuntime.IsBound
            BtnDeleteDB.Enabled = SilaCloudRuntime.IsBound

            If SilaCloudRuntime.IsBound Then

                RefreshCloudCompanies(False)

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Public entry point that reloads the list without forcing, only when online.
    ''' </summary>
    Public Sub ResumeCloudCompanySelection()

        If SilaCloudRuntime.IsOnline Then

            RefreshCloudCompanies(False)

        End If

    End Sub

    Private Sub CloudSelectorClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        If _cloudLoadCancellation IsNot Nothing Then

            ' The load source may still be Nothing if no load has started yet.
            _cloudLoadCancellation.Cancel()

        End If

        _cloudCreateCancellation.Cancel()

    End Sub

    Private Sub OpenCloudAdministration()

        If _cloudLoading OrElse _cloudOpening Then

            Return

        End If

        ' The focused company's CompanyId becomes the primary client passed to the dialog. It
        ' stays Nothing when the runtime is not ready or no company matches the focused row.
        Dim primaryClientId As Guid? = Nothing

        If SilaCloudRuntime.IsReady Then

            Dim databaseName As String = Convert.ToString(GridView1.GetFocusedRowCellValue("databasename"))
            Dim focusedCompany As SilaCloudCompany = SilaCloudRuntime.Profile.Companies.
                FirstOrDefault(Function(company) company.DatabaseName = databaseName)

            If focusedCompany IsNot Nothing Then

                primaryClientId = focusedCompany.CompanyId

            End If

        End If

        Using administration As New FrmCloudAdministration(primaryClientId)

            If administration.ShowDialog(Me) <> DialogResult.OK Then

                Return

            End If

            ' After OK the grid is emptied. A bound client is then reloaded; otherwise control
            ' returns to the welcome flow, which may open another dialog.
            GridControl1.DataSource = CreateEmptyCompanyTable()

            If SilaCloudRuntime.IsBound Then

                RefreshCloudCompanies(False)

            Else

                ShowTrialWelcome()

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Called from every RowCellStyle event, so reads are throttled. Unless forced, nothing is
    ''' reread while the DataSource is the same object and the last read is under 5 seconds old. For
    ''' example, a read at 0 s is reused at 3 s and refreshed at 6 s.
    ''' </summary>
    Private Sub RefreshCompanyMarkers(Optional ByVal force As Boolean = False)

        If Not force AndAlso ReferenceEquals(_markerSource, GridControl1.DataSource) AndAlso
           DateTime.UtcNow - _markerReadUtc < TimeSpan.FromSeconds(5) Then

            Return

        End If

        _markerSource = GridControl1.DataSource
        _markerReadUtc = DateTime.UtcNow
        ' Cleared before reading, so online mode and failed reads leave no star or running icon.
        _markerDefaultKey = String.Empty
        _markerRunning.Clear()

        If SilaCloudRuntime.IsOnline Then

            Return

        End If

        Try

            Dim dataTable As DataTable = TryCast(GridControl1.DataSource, DataTable)
            ' Errors are swallowed, leaving the default key empty. TryCast yields Nothing when the
            ' source is not a DataTable.
            _markerDefaultKey = SilaResidentStartupPolicy.ResolveDefault(dataTable,
                SilaResidentDeviceSettings.ReadDefault(My.Settings.server_name, My.Settings.Company_db))

        Catch

        End Try

        Try

            If Not System.IO.Directory.Exists(VelratoServicePaths.StatusFolder) Then

                Return

            End If

            ' A status file counts only when its state is the running text and it was updated
            ' within 2 minutes. For example, a file 90 s old counts, while one 3 minutes old does
            ' not. An exception stops the loop but keeps names already added.
            For Each statusPath As String In System.IO.Directory.GetFiles(VelratoServicePaths.StatusFolder, "company-*.json")

                Dim status As VelratoServiceCompanyStatus = VelratoServicePaths.ReadJson(Of VelratoServiceCompanyStatus)(statusPath)

                If status IsNot Nothing AndAlso status.State = "تعمل" AndAlso DateTime.UtcNow - status.UpdatedUtc < TimeSpan.FromMinutes(2) Then

                    _markerRunning.Add(status.Database)

                End If

            Next

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Group or other non-data rows give an empty key. Values are trimmed so padded names still
    ''' match.
    ''' </summary>
    Private Function MarkerKey(ByVal rowHandle As Integer) As String

        If Not GridView1.IsDataRow(rowHandle) Then

            Return String.Empty

        End If

        Return Convert.ToString(GridView1.GetRowCellValue(rowHandle, "databasename")).Trim()

    End Function

    Private Function IsDefaultCompanyRow(ByVal rowHandle As Integer) As Boolean

        Dim key As String = MarkerKey(rowHandle)
        ' An empty key never matches, so an empty default key marks no row.
        Return key.Length > 0 AndAlso String.Equals(key, _markerDefaultKey, StringComparison.OrdinalIgnoreCase)

    End Function

    ''' <summary>
    ''' The default row gets bold text and the selected-row colours. The bold font is derived once
    ''' from the row font and reused.
    ''' </summary>
    Private Sub MarkDefaultCompanyRow(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle

        RefreshCompanyMarkers(False)

        If Not IsDefaultCompanyRow(e.RowHandle) Then

            Return

        End If

        If _markerBoldFont Is Nothing Then

            _markerBoldFont = New System.Drawing.Font(GridView1.Appearance.Row.Font, System.Drawing.FontStyle.Bold)

        End If

        e.Appearance.Font = _markerBoldFont
        e.Appearance.BackColor = GridView1.Appearance.SelectedRow.BackColor
        e.Appearance.ForeColor = GridView1.Appearance.SelectedRow.ForeColor

    End Sub

    Private Sub DrawCompanyMarkers(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridView1.CustomDrawCell

        ' Only data cells in the company column are custom drawn; all other cells keep default
        ' drawing.
        If Not Object.ReferenceEquals(e.Column, colCOMPANY) OrElse Not GridView1.IsDataRow(e.RowHandle) Then

            Return

        End If

        Dim isDefault As Boolean = IsDefaultCompanyRow(e.RowHandle)
        Dim isRunning As Boolean = _markerRunning.Contains(MarkerKey(e.RowHandle))

        If Not isDefault AndAlso Not isRunning Then

            Return

        End If

        ' Default text is drawn first, then icons are painted over its left edge. For example,
        ' with a top of 100 and a height of 30, y is 100 + (30 − 20) \ 2 = 105.
        e.DefaultDraw()

        Dim iconSize As New System.Drawing.Size(20, 20)
        Dim x As Integer = e.Bounds.Left + 8
        Dim y As Integer = e.Bounds.Top + (e.Bounds.Height - iconSize.Height) \ 2

        If isDefault Then

            If _markerStar Is Nothing Then _markerStar = VelratoWorkspaceThemeHelper.RenderSvgIcon(LoadMarkerSvg("DefaultCompanySvg"), iconSize)
            If _markerStar IsNot Nothing Then e.Cache.DrawImage(_markerStar, New System.Drawing.Rectangle(New System.Drawing.Point(x, y), iconSize))
            ' The running icon is shifted 26 px right when a star precedes it. The shift happens
            ' even if the star resource failed to load.
            x += iconSize.Width + 6

        End If

        If isRunning Then

            If _markerServer Is Nothing Then _markerServer = VelratoWorkspaceThemeHelper.RenderSvgIcon(LoadMarkerSvg("ServiceRunningSvg"), iconSize)
            If _markerServer IsNot Nothing Then e.Cache.DrawImage(_markerServer, New System.Drawing.Rectangle(New System.Drawing.Point(x, y), iconSize))

        End If

        ' Marks the cell handled so the grid does not draw the text again over the icons.
        e.Handled = True

    End Sub

    Private Sub DrawSelectedCompanyArrow(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowIndicatorCustomDrawEventArgs) Handles GridView1.CustomDrawRowIndicator

        If e.Info Is Nothing Then

            Return

        End If

        ' Clears the indicator image so the grid's own focus glyph is not drawn under the custom
        ' arrow.
        e.Info.ImageIndex = -1
        e.DefaultDraw()

        ' Non-focused and non-data rows keep only the default indicator background.
        If e.RowHandle < 0 OrElse e.RowHandle <> GridView1.FocusedRowHandle OrElse Not GridView1.IsDataRow(e.RowHandle) Then

            e.Handled = True
            Return

        End If

        Dim rect As System.Drawing.Rectangle = e.Bounds
        ' An indicator whose centre lies in the right half of the grid gets a left-pointing arrow.
        ' For example, a centre at (200, 50) on the right side gives a tip at (194, 50) and base
        ' points at (205, 42) and (205, 58).
        Dim onRightSide As Boolean = rect.Left + rect.Width \ 2 > GridControl1.ClientSize.Width \ 2
        Dim centerX As Integer = rect.Left + rect.Width \ 2
        Dim centerY As Integer = rect.Top + rect.Height \ 2
        Dim tip As System.Drawing.Point = If(onRightSide,
                                             New System.Drawing.Point(centerX - 6, centerY),
                                             New System.Drawing.Point(centerX + 6, centerY))
        Dim baseX As Integer = If(onRightSide, centerX + 5, centerX - 5)
        Dim arrow() As System.Drawing.Point = {tip,
                                               New System.Drawing.Point(baseX, centerY - 8),
                                               New System.Drawing.Point(baseX, centerY + 8)}
        Dim arrowColor As System.Drawing.Color = DXSkinColors.FillColors.Primary
        ' Fallback colour used when the current skin supplies no primary fill colour.
        If arrowColor.IsEmpty Then arrowColor = System.Drawing.Color.FromArgb(17, 38, 89)

        Using brush As New System.Drawing.SolidBrush(arrowColor)
            Dim graphics As System.Drawing.Graphics = e.Cache.Graphics
            Dim previous As System.Drawing.Drawing2D.SmoothingMode = graphics.SmoothingMode
            graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            graphics.FillPolygon(brush, arrow)
            ' Restores the previous smoothing mode, because the Graphics object is shared with the
            ' rest of the grid painting.
            graphics.SmoothingMode = previous
        End Using

        e.Handled = True

    End Sub

    ''' <summary>
    ''' Reads SVG markup stored as a string resource and parses it from its UTF-8 bytes. A missing
    ''' or empty resource returns Nothing.
    ''' </summary>
    Private Shared Function LoadMarkerSvg(ByVal key As String) As SvgImage

        Dim content As String = New System.ComponentModel.ComponentResourceManager(GetType(FrmChoseCombany)).GetString(key)
        If String.IsNullOrEmpty(content) Then Return Nothing
        Return SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(content)))

    End Function

    Private Sub ShowCompanyMarkerTip(ByVal sender As Object, ByVal e As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs)

        If e.SelectedControl IsNot GridControl1 Then

            Return

        End If

        Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = GridView1.CalcHitInfo(e.ControlMousePosition)

        ' Tooltips appear only over company-column data cells.
        If Not hitInfo.InRowCell OrElse Not Object.ReferenceEquals(hitInfo.Column, colCOMPANY) Then

            Return

        End If

        Dim tips As New System.Collections.Generic.List(Of String)()

        If IsDefaultCompanyRow(hitInfo.RowHandle) Then

            tips.Add("الشركة الافتراضية لهذا الجهاز: تُفتح تلقائيًا عند تشغيل ويندوز، وتشغّل خدمات الجهاز كله.")

        End If

        If _markerRunning.Contains(MarkerKey(hitInfo.RowHandle)) Then

            tips.Add("تعمل في خدمات alronor: alronor ويب والمتجر وسيلا AI وواتساب لهذه الشركة تعمل الآن حتى لو كان البرنامج مغلقًا.")

        End If

        If tips.Count > 0 Then

            ' The object key combines the row handle with a suffix, so the tooltip is recreated
            ' when the mouse moves to another row. Both texts are shown, on separate lines, when a
            ' row is default and running.
            e.Info = New ToolTipControlInfo(hitInfo.RowHandle.ToString() & "|marker", String.Join(Environment.NewLine, tips))

        End If

    End Sub

    Private Sub AttachCompanyMarkers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Runs once per form instance. If the grid already has a controller, only the handler is
        ' attached to it, so that controller's existing settings remain in use.
        If _markerTips IsNot Nothing Then Return

        _markerTips = New ToolTipController()
        AddHandler _markerTips.GetActiveObjectInfo, AddressOf ShowCompanyMarkerTip

        If GridControl1.ToolTipController Is Nothing Then

            GridControl1.ToolTipController = _markerTips

        Else

            AddHandler GridControl1.ToolTipController.GetActiveObjectInfo, AddressOf ShowCompanyMarkerTip

        End If

    End Sub

    Private Sub RepaintAfterDefaultSaved(ByVal sender As Object, ByVal e As EventArgs) Handles BtnResidentDefault.Click

        ' Deferred with BeginInvoke until the current click has been fully processed, including
        ' other handlers for the same button. It then forces a reread past the 5-second throttle
        ' and repaints the grid.
        BeginInvoke(New MethodInvoker(
            Sub()
                RefreshCompanyMarkers(True)
                GridView1.LayoutChanged()
            End Sub))

    End Sub

    ''' <summary>
    ''' Releases the resources created lazily by the marker drawing and tooltip handlers, and nulls
    ''' the fields after disposal.
    ''' </summary>
    Private Sub ReleaseCompanyMarkers(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed

        If _markerBoldFont IsNot Nothing Then _markerBoldFont.Dispose()
        _markerBoldFont = Nothing
        If _markerTips IsNot Nothing Then _markerTips.Dispose()
        _markerTips = Nothing
        If _markerStar IsNot Nothing Then _markerStar.Dispose()
        _markerStar = Nothing
        If _markerServer IsNot Nothing Then _markerServer.Dispose()
        _markerServer = Nothing

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
