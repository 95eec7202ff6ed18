' Gates which ribbon pages, groups and items the signed-in user can see and use, and opens child
' forms for shifts, payroll and fixed assets. SetUserRole drives the permission pass: it restores
' the workspace ribbon state, takes a one-time baseline of every named page, group and item,
' restores from it, and then layers the security hierarchy and the module gates on top. Permission
' checks go through SecurityColumnAllowed, which lets logout and administrators through and caches
' results while a security memo is open. The memo and the license-pass scopes are begun and ended
' in pairs, and a counter keeps the ends matched to the begins. Menu handlers check the license
' and the per-user column before showing a form, and bring an already open form with the same Name
' and Text to the front instead of opening a second copy.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.ApplicationServices
Imports DevExpress.LookAndFeel
Imports DevExpress.Pdf.Native.BouncyCastle.Asn1.X500.Style
Imports System.ComponentModel
Imports System.Deployment.Application
Imports System.Diagnostics
Imports System.IO.Compression
imports ZaldaTor.Core
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraBars
Imports System.Security
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraScheduler.Outlook.Interop

Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Management
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports Microsoft.Web.WebView2.WinForms ' مكتبة WebView2

Imports System
Imports DevExpress.Data.Extensions

Imports Renci.SshNet
Imports DevExpress.XtraPrinting


Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Office.History

Imports System.Text.RegularExpressions
Imports System.Security.Cryptography

Imports System.Numerics
Imports Telegram.Bot.Types
Imports Npgsql
Imports Newtonsoft.Json

Imports System.Data.OleDb
Imports ExcelDataReader
Imports DevExpress.XtraScheduler.Outlook

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Creates the coordinator on first access and keeps it in the backing field for the rest of
    ''' the form's life. Later reads return the same instance.
    ''' </summary>
    Private ReadOnly Property MainShellTransitionCoordinator As VelratoWorkspaceNavigationTransitionCoordinator
        Get
            If _mainShellTransitionCoordinator Is Nothing Then
                _mainShellTransitionCoordinator = New VelratoWorkspaceNavigationTransitionCoordinator(Me, True)
            End If
            Return _mainShellTransitionCoordinator
        End Get
    End Property

    ''' <summary>
    ''' Reads through the property, so starting a transition creates the coordinator if none exists
    ''' yet.
    ''' </summary>
    Private Function BeginMainShellTransition() As IDisposable
        Return MainShellTransitionCoordinator.BeginTransition()
    End Function

    ''' <summary>
    ''' Reads the backing field directly instead of the property, so asking about the state never
    ''' creates a coordinator. Before the first BeginMainShellTransition it reports False.
    ''' </summary>
    Private ReadOnly Property IsMainShellTransitioning As Boolean
        Get
            Return _mainShellTransitionCoordinator IsNot Nothing AndAlso _mainShellTransitionCoordinator.IsTransitioning
        End Get
    End Property

    Public Property UseSilaWorkspace As Boolean
        Get
            Return _useSilaWorkspace
        End Get
        Set(value As Boolean)
            _useSilaWorkspace = value
        End Set
    End Property

    ''' <summary>
    ''' Alias of UseSilaWorkspace: both read and write the same _useSilaWorkspace flag, so setting
    ''' either one changes the other.
    ''' </summary>
    Public Property UseNewMainShell As Boolean
        Get
            Return UseSilaWorkspace
        End Get
        Set(value As Boolean)
            UseSilaWorkspace = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the path of the created backup, or an empty string when automatic backup is switched
    ''' off or the service reports failure. A failure produces only a trace warning and no message
    ''' to the user, so callers must test for the empty string.
    ''' </summary>
    Public Function DB_BackUp() As String
        If VelratoBackupFolderService.IsAutomaticBackupDisabled() Then
            Return ""
        End If

        Dim backupPath As String = ""
        Dim backupError As String = ""
        If VelratoBackupFolderService.CreateDatabaseBackup("_", backupPath, backupError, Nothing, False) Then
            Return backupPath
        End If

        Trace.TraceWarning("SILA_AUTOMATIC_BACKUP MAIN_BACKUP_SKIPPED_OR_FAILED")
        Return ""
    End Function

    Private Sub OnBarButtonItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim clickedItem As DevExpress.XtraBars.BarItem = e.Item
        MessageBox.Show("تم النقر على الزر: " & clickedItem.Caption)
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' دالة لفتح Form الخاص بالضبط في حالة عدم فتحها من قبل
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub ShowSingleSilaForm(frm As Form, Optional maximizeForm As Boolean = False)
        ' A form counts as already open only when both Name and Text match. Two instances with the
        ' same Name but different captions are treated as separate forms.
        For Each form1 As Form In My.Application.OpenForms
            If form1.Name = frm.Name AndAlso
           form1.Text = frm.Text Then
                ' The existing form's state is forced to Maximized or Normal from the argument, so
                ' a minimized copy is restored. Setting TopMost on and then off raises it above
                ' other windows without leaving it pinned there. The frm passed in is not shown in
                ' this case.
                form1.WindowState = If(maximizeForm, FormWindowState.Maximized, FormWindowState.Normal)
                form1.TopMost = True
                form1.TopMost = False
                form1.Activate()
                Exit Sub
            End If
        Next

        ' The state is set before the form is shown, so it opens already maximized.
        If maximizeForm Then frm.WindowState = FormWindowState.Maximized
        ShowWorkspaceAwareForm(frm, Me)
    End Sub
    Private Sub BarShiftOpen_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShiftOpen.ItemClick
        SilaShiftService.PromptOpenOrJoinShift(Me)
    End Sub

    Private Sub BarShiftJoin_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShiftJoin.ItemClick
        If Not SilaShiftService.CanCurrentUserJoinShift(True) Then
            Exit Sub
        End If

        ' The two flags limit the dialog to joining. Using disposes the form once the modal dialog
        ' returns.
        Using frm As New FrmShiftOpen()
            frm.AllowOpenShift = False
            frm.AllowJoinShift = True
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BarShiftClose_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShiftClose.ItemClick
        If Not SilaShiftService.CanCurrentUserCloseShift(True) Then
            Exit Sub
        End If

        ' An id of zero is taken to mean no shift is open. In that case the shift archive is shown
        ' modally instead of the close dialog.
        Dim OpenShift As Long = SilaShiftService.GetOpenShiftID(-1L)
        If OBJ.ToDec(OpenShift, Nothing) <> 0 Then
            Using frm As New FrmShiftClose()
                frm.SelectedShiftID = OpenShift
                frm.ShowDialog(Me)
            End Using
        Else
            Using frm As New FrmShiftArchive()
                frm.ShowDialog(Me)
            End Using
        End If
    End Sub

    Private Sub BarShiftArchive_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShiftArchive.ItemClick
        ' Opens the archive modeless and maximized, or brings an open archive to the front.
        Dim frm As New FrmShiftArchive
        ShowSingleSilaForm(frm, True)
    End Sub

    Private Sub BarShiftAnalysis_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShiftAnalysis.ItemClick
        Dim frm As New FrmShiftAnalysis
        ' Falls back to the last shift when no shift is open (id 0). If an analysis form is
        ' already open, ShowSingleSilaForm only activates it, so the id chosen here is not applied
        ' to that open form.
        frm.SelectedShiftID = SilaShiftService.GetOpenShiftID(-1L)
        If frm.SelectedShiftID = 0 Then
            frm.SelectedShiftID = SilaShiftService.GetLastShiftID(-1L)
        End If
        ShowSingleSilaForm(frm, True)
    End Sub

    ''' <summary>
    ''' Checks the license first, then the per-user permission column, each showing a warning on
    ''' refusal. It then reuses an open matching form like ShowSingleSilaForm, but leaves that
    ''' form's window state unchanged.
    ''' </summary>
    Private Sub OpenFixedAssetForm(frm As Form, permissionName As String)
        If Not FixedAssetLicenseAllowed(True) Then
            Exit Sub
        End If

        If Not FixedAssetUserPermissionAllowed(permissionName, True) Then
            Exit Sub
        End If

        For Each form1 As Form In My.Application.OpenForms
            If form1.Name = frm.Name AndAlso form1.Text = frm.Text Then
                form1.TopMost = True
                form1.TopMost = False
                form1.Activate()
                Exit Sub
            End If
        Next

        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarPayrollRun_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarPayrollRun.ItemClick
        ' Payroll is gated only by the license here, with no per-user column check before the form
        ' opens.
        If Not PayrollLicenseAllowed(True) Then
            Exit Sub
        End If

        ShowSingleSilaForm(New FrmPayrollRun, True)
    End Sub

    Private Sub BarFixedAssetTypes_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFixedAssetTypes.ItemClick
        OpenFixedAssetForm(New FrmFixedAssetType, "BarFixedAssetTypes")
    End Sub

    Private Sub BarFixedAssetCard_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFixedAssetCard.ItemClick
        OpenFixedAssetForm(New FrmFixedAssetCard, "BarFixedAssetCard")
    End Sub

    Private Sub BarFixedAssetMovement_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFixedAssetMovement.ItemClick
        OpenFixedAssetForm(New FrmFixedAssetMovement, "BarFixedAssetMovement")
    End Sub

    Private Sub BarFixedAssetDepreciation_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFixedAssetDepreciation.ItemClick
        OpenFixedAssetForm(New FrmFixedAssetDepreciation, "BarFixedAssetDepreciation")
    End Sub

    Private Sub BarFixedAssetDisposal_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFixedAssetDisposal.ItemClick
        OpenFixedAssetForm(New FrmFixedAssetDisposal, "BarFixedAssetDisposal")
    End Sub

    Private Sub BarFixedAssetInventoryTransfer_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFixedAssetInventoryTransfer.ItemClick
        OpenFixedAssetForm(New FrmFixedAssetInventoryTransfer, "BarFixedAssetInventoryTransfer")
    End Sub

    Private Sub BarFixedAssetReports_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFixedAssetReports.ItemClick
        OpenFixedAssetForm(New FrmFixedAssetReports, "BarFixedAssetReports")
    End Sub

    Private Function FixedAssetLicenseAllowed(Optional showMessage As Boolean = False) As Boolean
        Return PermissionLicenseAllowed("RibbonPageFixedAssets", showMessage)
    End Function

    Private Function PayrollLicenseAllowed(Optional showMessage As Boolean = False) As Boolean
        Return PermissionLicenseAllowed("BarPayrollRun", showMessage)
    End Function

    Private Function PermissionLicenseAllowed(permissionName As String, Optional showMessage As Boolean = False) As Boolean
        Return VelratoModuleAccessService.PermissionLicenseAllowed(permissionName, showMessage)
    End Function

    ''' <summary>
    ''' User 0 passes every check. When there is no user row, no table, or no column with this exact
    ''' name, access is denied, and a warning is shown if requested. Otherwise any nonzero value in
    ''' the column allows access; for example, 1 allows and 0 denies.
    ''' </summary>
    Private Function FixedAssetUserPermissionAllowed(permissionName As String, Optional showMessage As Boolean = False) As Boolean
        If OBJ.ToDec(User, Nothing) = 0 Then Return True

        If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains(permissionName) Then
            If showMessage Then
                XtraMessageBox.Show("عذراً... ليس لديك الصلاحيات اللازمة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        End If

        Dim Result As Object = OBJ.ToDec(UserDr(permissionName), Nothing) <> 0
        If Result = False Then
            If showMessage Then
                XtraMessageBox.Show("عذراً... ليس لديك الصلاحيات اللازمة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Only Enabled is set, with no message. The button stays visible but greyed out when the
    ''' permission is missing.
    ''' </summary>
    Private Sub SetFixedAssetBarState(item As BarButtonItem, permissionName As String)
        item.Enabled = FixedAssetUserPermissionAllowed(permissionName)
    End Sub

    Private Sub RunFixedAssetAutoDepreciationCheckOnce()
        ' Skips the check when it has already run this session, on a branch database, without the
        ' fixed-asset license, or when the user lacks the depreciation permission.
        If FixedAssetAutoDepreciationChecked OrElse SilaBranchMode.IsBranchDatabase OrElse Not FixedAssetLicenseAllowed() OrElse Not FixedAssetUserPermissionAllowed("BarFixedAssetDepreciation") Then Exit Sub

        ' The flag is set before posting, so a failure is not retried in this session. Any
        ' exception from posting is caught here so it cannot stop the caller. This flag, cleared at
        ' each sign-in, is the once-per-session guard; the service's own flag lasts the process.
        FixedAssetAutoDepreciationChecked = True
        Try
            FendaTraedAssetAutoDepreciationService.PostLastCompletedMonthIfDue(False)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Hides the whole fixed-assets page when the license is unavailable, or when a nonzero user
    ''' lacks the page permission. Otherwise it sets each button's enabled state. For user 0 every
    ''' button ends up enabled, because FixedAssetUserPermissionAllowed returns True for that user.
    ''' </summary>
    Private Sub ApplyFixedAssetLicenseGate()
        If Not RibbonPermissionAvailable("RibbonPageFixedAssets") Then
            RibbonPageFixedAssets.Visible = False
            Exit Sub
        End If

        If OBJ.ToDec(User, Nothing) <> 0 AndAlso Not FixedAssetUserPermissionAllowed("RibbonPageFixedAssets") Then
            RibbonPageFixedAssets.Visible = False
            Exit Sub
        End If

        SetFixedAssetBarState(BarFixedAssetTypes, "BarFixedAssetTypes")
        SetFixedAssetBarState(BarFixedAssetCard, "BarFixedAssetCard")
        SetFixedAssetBarState(BarFixedAssetMovement, "BarFixedAssetMovement")
        SetFixedAssetBarState(BarFixedAssetDepreciation, "BarFixedAssetDepreciation")
        SetFixedAssetBarState(BarFixedAssetDisposal, "BarFixedAssetDisposal")
        SetFixedAssetBarState(BarFixedAssetInventoryTransfer, "BarFixedAssetInventoryTransfer")
        SetFixedAssetBarState(BarFixedAssetReports, "BarFixedAssetReports")
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' SetUserRole [  اظهار صلاحيات المستخدم حسب طبيعة تعريفاته في جدول المستخدمين ]
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub SetUserRole(User As Long)
        ' The Finally ends the license pass only if one was actually begun, so begin and end stay
        ' matched even when a step below throws.
        Dim licensePass = BeginLicensePermissionPass()
        Try
            SilaPermissionEvaluator.Invalidate()
            SilaPermissionV2SchemaService.EnsureSchemaForSession(Nothing)

            ' Read before the restore calls below. The value decides at the end whether the
            ' workspace ribbon state is captured again.
            Dim workspaceShellFilteringCompleted = WorkspaceRibbonStateCaptured
            RestoreWorkspaceLiteRibbonProjection(True)
            RestoreWorkspaceRibbonState()

            ' Capture records states only on its first call, so the restore that follows always
            ' works from that first stored baseline.
            CaptureRibbonSecurityBaseline()
            RestoreRibbonSecurityBaseline()

            ' User 0 skips the security hierarchy entirely. The memo is wrapped in Try/Finally so
            ' it is closed even when applying the hierarchy fails.
            If User <> 0 Then
                BeginSecurityMemo()
                Try
                    ApplyRibbonSecurityHierarchy()
                Finally
                    EndSecurityMemo()
                End Try
            End If

            ' These gates run for every user, including user 0, after the hierarchy has been
            ' applied.
            ApplyRibbonAvailabilityGates()
            ApplyShiftSettingGroupGate()
            ApplyBranchSwitchGate()
            ApplyOrderWorkflowGate()
            ApplyMarbleRibbonGate()
            ApplyReportStudioGate()
            ApplySubLedgerCardGate()
            ApplyMainNavigationEntries()
            ' The workspace projection and state are not captured while
            ' _preparingAuthenticatedPresentation is set.
            If UseSilaWorkspace AndAlso Not _preparingAuthenticatedPresentation Then
                CaptureWorkspaceLiteRibbonProjection()
                If workspaceShellFilteringCompleted Then
                    CaptureWorkspaceRibbonState()
                End If
            End If

            ApplyNewModuleSecurity()

        Finally
            EndLicensePermissionPass(licensePass)
        End Try
    End Sub

    ''' <summary>
    ''' Records the visibility of pages and groups and the enabled state and visibility of items,
    ''' keyed by name. Unnamed objects are skipped. ContainsKey keeps the first value seen, so an
    ''' item linked in several groups is recorded once. The scan of Manager.Items also catches items
    ''' that are not linked in any page group. The ready flag makes every later call return at once.
    ''' </summary>
    Private Sub CaptureRibbonSecurityBaseline()
        If RibbonSecurityBaselineReady Then Exit Sub

        For Each page As RibbonPage In GetMainRibbonPages()
            If page Is Nothing OrElse String.IsNullOrWhiteSpace(page.Name) Then Continue For
            If Not RibbonPageVisibleBaseline.ContainsKey(page.Name) Then
                RibbonPageVisibleBaseline(page.Name) = page.Visible
            End If

            For Each group As RibbonPageGroup In page.Groups
                If group Is Nothing OrElse String.IsNullOrWhiteSpace(group.Name) Then Continue For
                If Not RibbonGroupVisibleBaseline.ContainsKey(group.Name) Then
                    RibbonGroupVisibleBaseline(group.Name) = group.Visible
                End If

                For Each link As BarItemLink In group.ItemLinks
                    Dim item As DevExpress.XtraBars.BarItem = link.Item
                    If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Continue For
                    If Not RibbonItemEnabledBaseline.ContainsKey(item.Name) Then
                        RibbonItemEnabledBaseline(item.Name) = item.Enabled
                    End If
                    If Not RibbonItemVisibilityBaseline.ContainsKey(item.Name) Then
                        RibbonItemVisibilityBaseline(item.Name) = item.Visibility
                    End If
                Next
            Next
        Next

        For Each item As DevExpress.XtraBars.BarItem In RibbonControl1.Manager.Items
            If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Continue For
            If Not RibbonItemEnabledBaseline.ContainsKey(item.Name) Then
                RibbonItemEnabledBaseline(item.Name) = item.Enabled
            End If
            If Not RibbonItemVisibilityBaseline.ContainsKey(item.Name) Then
                RibbonItemVisibilityBaseline(item.Name) = item.Visibility
            End If
        Next

        RibbonSecurityBaselineReady = True
    End Sub

    ''' <summary>
    ''' Collects top-level pages and then the pages inside page categories. Duplicate names are
    ''' dropped case-insensitively, so the first page with a given name wins.
    ''' </summary>
    Private Function GetMainRibbonPages() As List(Of RibbonPage)
        Dim pages As New List(Of RibbonPage)()
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each page As RibbonPage In RibbonControl1.Pages
            If page IsNot Nothing AndAlso seen.Add(page.Name) Then
                pages.Add(page)
            End If
        Next

        For Each category As RibbonPageCategory In RibbonControl1.PageCategories
            For Each page As RibbonPage In category.Pages
                If page IsNot Nothing AndAlso seen.Add(page.Name) Then
                    pages.Add(page)
                End If
            Next
        Next

        Return pages
    End Function

    ''' <summary>
    ''' Resolves which column of the user's row holds this permission: the exact name first, then
    ''' its legacy alias. For example, if the table lacks "X" but has the alias "Y", this returns
    ''' "Y". It returns an empty string when the name is blank, there is no user row, or neither
    ''' column exists.
    ''' </summary>
    Private Function SecurityColumnName(permissionName As String) As String
        If String.IsNullOrWhiteSpace(permissionName) OrElse UserDr Is Nothing OrElse UserDr.Table Is Nothing Then Return String.Empty

        If UserDr.Table.Columns.Contains(permissionName) Then Return permissionName

        Dim alias1 = SecurityPermissionAlias(permissionName)
        If alias1 <> String.Empty AndAlso UserDr.Table.Columns.Contains(alias1) Then Return alias1

        Return String.Empty
    End Function

    Private Function SecurityPermissionAlias(permissionName As String) As String
        Return SilaPermissionCatalog.LegacyColumnAlias(permissionName)
    End Function

    Private Function SecurityColumnExists(permissionName As String) As Boolean
        Return SecurityColumnName(permissionName) <> String.Empty
    End Function

    ''' <summary>
    ''' Logout is never denied, and administrators pass every check, before any memo lookup. The
    ''' memo key joins the name and the default, for example "BarShiftOpen|True", because the same
    ''' name can give a different answer with a different default. Results are cached only while
    ''' BeginSecurityMemo has created the dictionary.
    ''' </summary>
    Private Function SecurityColumnAllowed(permissionName As String, defaultAllowed As Boolean) As Boolean
        If String.Equals(permissionName, "BarLogout", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If
        If SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(VelratoWorkspaceAuthorizationService.CurrentUserNumber()) Then
            Return True
        End If

        If _securityColumnMemo IsNot Nothing Then
            Dim memoKey = permissionName & "|" & CStr(defaultAllowed)
            Dim memoValue As Boolean
            If _securityColumnMemo.TryGetValue(memoKey, memoValue) Then
                Return memoValue
            End If
            memoValue = EvaluateSecurityColumnAllowed(permissionName, defaultAllowed)
            _securityColumnMemo(memoKey) = memoValue
            Return memoValue
        End If

        Return EvaluateSecurityColumnAllowed(permissionName, defaultAllowed)
    End Function

    ''' <summary>
    ''' Archive entries need both runtime availability of the archive center and the legacy field.
    ''' CRM navigation depends only on whether the CRM desktop is available, whatever the user
    ''' column says. A blank name returns the default.
    ''' </summary>
    Private Function EvaluateSecurityColumnAllowed(permissionName As String, defaultAllowed As Boolean) As Boolean
        If {"BarArchiveCenter", "RibbonPageArchive", "RibbonGroupArchive"}.Contains(permissionName) Then
            Return SilaArchiveCenterRuntime.NavigationAvailable() AndAlso SilaPermissionEvaluator.EvaluateLegacyField(permissionName, defaultAllowed)
        End If
        If VelratoModuleAccessService.IsCrmNavigation(permissionName) Then
            Return SilaCrmDesktop.Available()
        End If
        If String.IsNullOrWhiteSpace(permissionName) Then
            Return defaultAllowed
        End If
        Return SilaPermissionEvaluator.EvaluateLegacyField(permissionName, defaultAllowed)
    End Function

    ''' <summary>
    ''' The memo dictionary exists only when the CatalogOnce switch is on. The counter goes up only
    ''' when a license pass really began, so EndSecurityMemo ends exactly as many passes as were
    ''' started. This pass nests inside the one SetUserRole opens.
    ''' </summary>
    Private Sub BeginSecurityMemo()
        If VelratoStartupPerformanceSwitches.CatalogOnce Then
            _securityColumnMemo = New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        End If
        BeginReportStudioDenialMemo()
        If BeginLicensePermissionPass() Then
            _securityMemoLicensePasses += 1
        End If
    End Sub

    ''' <summary>
    ''' Drops the memo so cached answers are not reused by checks made after this pass.
    ''' </summary>
    Private Sub EndSecurityMemo()
        _securityColumnMemo = Nothing
        EndReportStudioDenialMemo()
        If _securityMemoLicensePasses > 0 Then
            _securityMemoLicensePasses -= 1
            EndLicensePermissionPass(True)
        End If
    End Sub

    ''' <summary>
    ''' Returns False without starting anything when CatalogOnce is off. Callers pass that result to
    ''' EndLicensePermissionPass so no unmatched end is issued.
    ''' </summary>
    Private Shared Function BeginLicensePermissionPass() As Boolean
        If Not VelratoStartupPerformanceSwitches.CatalogOnce Then Return False
        SilaActivationRuntime.BeginScopedPermissionPass()
        Return True
    End Function

    Private Shared Sub EndLicensePermissionPass(begun As Boolean)
        If begun Then
            SilaActivationRuntime.EndScopedPermissionPass()
        End If
    End Sub

    ''' <summary>
    ''' A missing page, or a page the module service marks as runtime-visible, counts as visible.
    ''' Otherwise the captured value is used, falling back to the page's current Visible when it was
    ''' never captured.
    ''' </summary>
    Private Function GetPageBaseline(page As RibbonPage) As Boolean
        If page Is Nothing Then Return True
        If IsRuntimeVisiblePage(page.Name) Then Return True
        Return If(RibbonPageVisibleBaseline.ContainsKey(page.Name), RibbonPageVisibleBaseline(page.Name), page.Visible)
    End Function

    Private Function IsRuntimeVisiblePage(pageName As String) As Boolean
        Return VelratoModuleAccessService.IsRuntimeVisibleRibbonPage(pageName)
    End Function

    Private Function GetGroupBaseline(group As RibbonPageGroup) As Boolean
        If group Is Nothing Then Return True
        ' The group named RibbonPageGroup_Curr counts as visible whenever its permission is
        ' available, whatever the captured value says.
        If String.Equals(group.Name, "RibbonPageGroup_Curr", StringComparison.OrdinalIgnoreCase) AndAlso RibbonPermissionAvailable(group.Name) Then
            Return True
        End If
        Return If(RibbonGroupVisibleBaseline.ContainsKey(group.Name), RibbonGroupVisibleBaseline(group.Name), group.Visible)
    End Function

    ''' <summary>
    ''' Returns the captured value when the item's name was recorded, otherwise the item's current
    ''' Enabled. A missing item counts as enabled.
    ''' </summary>
    Private Function GetItemBaseline(item As DevExpress.XtraBars.BarItem) As Boolean
        If item Is Nothing Then Return True
        Return If(RibbonItemEnabledBaseline.ContainsKey(item.Name), RibbonItemEnabledBaseline(item.Name), item.Enabled)
    End Function

    ''' <summary>
    ''' A missing item maps to Always. An item that was never captured keeps its current Visibility.
    ''' </summary>
    Private Function GetItemVisibilityBaseline(item As DevExpress.XtraBars.BarItem) As BarItemVisibility
        If item Is Nothing Then Return BarItemVisibility.Always
        Return If(RibbonItemVisibilityBaseline.ContainsKey(item.Name), RibbonItemVisibilityBaseline(item.Name), item.Visibility)
    End Function

    Private Function RibbonPermissionAvailable(permissionName As String) As Boolean
        Return VelratoModuleAccessService.PermissionAvailable(permissionName)
    End Function

    Private Function PermissionScopeAllowed(scopeTag As String) As Boolean
        Return VelratoModuleAccessService.ScopeAvailable(scopeTag)
    End Function

    Private Function SystemTypeAllowsPermission(permissionName As String) As Boolean
        Return VelratoModuleAccessService.SystemTypeAllowsPermission(permissionName)
    End Function

    Private Function RibbonPermissionScope(permissionName As String) As String
        Return VelratoModuleAccessService.PermissionScope(permissionName)
    End Function

    ''' <summary>
    ''' Returns 0 instead of Nothing or DBNull when ProgDr, its table or the column is missing, or
    ''' the value is DBNull, so callers can convert the result without null checks.
    ''' </summary>
    Private Function GetProgValue(columnName As String) As Object
        If ProgDr Is Nothing OrElse ProgDr.Table Is Nothing OrElse Not ProgDr.Table.Columns.Contains(columnName) Then Return 0
        If IsDBNull(ProgDr(columnName)) Then Return 0
        Return ProgDr(columnName)
    End Function

    ''' <summary>
    ''' True as soon as any linked item's name is in ExcludedSystemRibbonItems. Links without an
    ''' item are skipped.
    ''' </summary>
    Private Function GroupContainsExcludedSystemItem(group As RibbonPageGroup) As Boolean
        If group Is Nothing Then Return False

        For Each link As BarItemLink In group.ItemLinks
            Dim item = link.Item
            If item IsNot Nothing AndAlso ExcludedSystemRibbonItems.Contains(item.Name) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' True when any group on the page holds an excluded system item.
    ''' </summary>
    Private Function PageContainsExcludedSystemItem(page As RibbonPage) As Boolean
        If page Is Nothing Then Return False

        For Each group As RibbonPageGroup In page.Groups
            If GroupContainsExcludedSystemItem(group) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Only permissions whose scope is StoreManagement (case-insensitive) ignore the parent's
    ''' system type.
    ''' </summary>
    Private Function PermissionIgnoresParentSystemType(permissionName As String) As Boolean
        Return String.Equals(RibbonPermissionScope(permissionName), "StoreManagement", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A group qualifies through its own name or through the name of any linked item.
    ''' </summary>
    Private Function GroupIgnoresParentSystemType(group As RibbonPageGroup) As Boolean
        If group Is Nothing Then Return False
        If PermissionIgnoresParentSystemType(group.Name) Then Return True

        For Each link As BarItemLink In group.ItemLinks
            If link.Item IsNot Nothing AndAlso PermissionIgnoresParentSystemType(link.Item.Name) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Any visibility other than Never counts as visible, so items that are only shown while
    ''' customizing still keep the group.
    ''' </summary>
    Private Function RibbonGroupHasVisibleItems(group As RibbonPageGroup) As Boolean
        If group Is Nothing Then Return False

        For Each link As BarItemLink In group.ItemLinks
            If link.Item IsNot Nothing AndAlso link.Item.Visibility <> BarItemVisibility.Never Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Checks only each group's Visible flag, not whether the group has visible items.
    ''' </summary>
    Private Function RibbonPageHasVisibleGroups(page As RibbonPage) As Boolean
        If page Is Nothing Then Return False

        For Each group As RibbonPageGroup In page.Groups
            If group IsNot Nothing AndAlso group.Visible Then Return True
        Next

        Return False
    End Function

End Class
