' Ribbon click handlers of the main form that open feature screens, plus the status-bar item that
' shows the current branch. Most handlers build a fresh form and scan My.Application.OpenForms for
' an open form with the same Name and Text. On a match they bring that form forward and dispose
' the fresh instance; otherwise they pass the fresh instance to ShowWorkspaceAwareForm. Some
' handlers first gate the screen through PermissionLicenseAllowed, using the ribbon item's own
' name as the key, while others open unconditionally. Branch changes go through
' SwitchBranchInteractive, which refuses while other screens are open, then refreshes the branch
' caption and clears the workspace caches in the same order RefreshBranchSession uses.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Finiancial"
    ''' <summary>
    ''' The fresh instance is built first so its Name and constructor-set Text can be compared with
    ''' each open form. A match restores that form to Normal, raises it, disposes the unused
    ''' instance and returns, so a second click does not open a second copy with the same caption.
    ''' With no match the fresh instance itself is shown. Nothing opens when
    ''' PermissionLicenseAllowed returns False.
    ''' </summary>
    Private Sub BarProjectHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarProjectHaraka.ItemClick
        If PermissionLicenseAllowed("BarProjectHaraka", True) Then
            Dim FrmProjectHaraka As New FrmProjectHaraka
            For Each FrmMdi As Form In My.Application.OpenForms
                ' Matching needs both the form Name and the caption to be equal, so an open copy
                ' whose caption changed after construction is not found and a new copy is shown.
                If FrmMdi.Name = CType(FrmProjectHaraka, Control).Name And FrmProjectHaraka.Text = FrmMdi.Text Then
                    FrmMdi.WindowState = FormWindowState.Normal
                    ' Setting TopMost on and then off lifts the window above the others without
                    ' leaving it pinned on top.
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    ' This instance was built only for the comparison and never shown, so it is
                    ' released here.
                    CType(FrmProjectHaraka, IDisposable).Dispose()
                    Return
                End If
            Next
            ShowWorkspaceAwareForm(FrmProjectHaraka, Me)
        End If
    End Sub

    ''' <summary>
    ''' Same reuse pattern as the handler above, gated by the BarProjectVariance key.
    ''' </summary>
    Private Sub BarProjectVariance_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarProjectVariance.ItemClick
        If PermissionLicenseAllowed("BarProjectVariance", True) Then
            Dim FrmProjectVariance As New FrmProjectVariance
            For Each FrmMdi As Form In My.Application.OpenForms
                If FrmMdi.Name = CType(FrmProjectVariance, Control).Name And FrmProjectVariance.Text = FrmMdi.Text Then
                    FrmMdi.WindowState = FormWindowState.Normal
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    CType(FrmProjectVariance, IDisposable).Dispose()
                    Return
                End If
            Next
            ShowWorkspaceAwareForm(FrmProjectVariance, Me)
        End If
    End Sub

    Private Sub BarWebSyncCenter_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarWebSyncCenter.ItemClick
        ' AndAlso short-circuits, so the permission check runs only when the web service is
        ' available and the private-feature check passes; if any of the three fails, the click
        ' does nothing.
        If SilaWebAvailability.IsAvailable AndAlso VelratoPrivateFeatures.IsEligible() AndAlso PermissionLicenseAllowed("BarWebSyncCenter", True) Then
            Dim FrmSilaSyncCenter As New FrmSilaSyncCenter
            For Each FrmMdi As Form In My.Application.OpenForms
                If FrmMdi.Name = CType(FrmSilaSyncCenter, Control).Name And FrmSilaSyncCenter.Text = FrmMdi.Text Then
                    FrmMdi.WindowState = FormWindowState.Normal
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    CType(FrmSilaSyncCenter, IDisposable).Dispose()
                    Return
                End If
            Next

            ShowWorkspaceAwareForm(FrmSilaSyncCenter, Me)
        End If
    End Sub
#End Region

#Region "Financial Statements"
    ''' <summary>
    ''' Re-reads branch state for the status item, then clears the data-scope and reference caches.
    ''' These are the same steps SwitchBranchInteractive runs after a switch, but here the workspace
    ''' modules are left alone.
    ''' </summary>
    Friend Sub RefreshBranchSession()
        RefreshBranchStatus()
        VelratoWorkspaceAuthorizationService.InvalidateDataScopeCache()
        VelratoWorkspaceReferenceCache.Invalidate()
    End Sub

    ''' <summary>
    ''' Picks one of three displays. A branch database with an active local copy shows that copy's
    ''' branch name, and a branch database without one shows the fixed marker text. Otherwise the
    ''' item shows the session branch when a branch session is active, or is hidden.
    ''' </summary>
    Private Sub RefreshBranchStatus()
        If SilaBranchMode.IsBranchDatabase Then
            Dim local As SilaBranchLocalProfile = VelratoConnectionSettings.LocalCopy
            If VelratoConnectionSettings.LocalCopyActive AndAlso local IsNot Nothing Then
                ' A Nothing branch name is treated as empty. When the profile has no name, the
                ' session's CurrentBranchName is used, but only if a branch session is active.
                Dim branchName As String = If(local.BranchName, String.Empty).Trim()
                If branchName.Length = 0 AndAlso SilaBranchSession.Active() Then
                    branchName = If(CurrentBranchName, String.Empty).Trim()
                End If
                ' The hint keeps the full, untruncated name; only the caption below is shortened.
                Dim fullName As String = If(branchName.Length = 0, String.Empty, "الفرع: " & branchName)
                ' Length is measured in text elements, so a base letter with its combining marks
                ' counts once and is never split. Example: a 25-element name keeps elements 0 to
                ' 18 plus the ellipsis, 20 elements in all; a name of exactly 20 is left whole.
                Dim shown As New System.Globalization.StringInfo(branchName)
                If shown.LengthInTextElements > 20 Then
                    branchName = shown.SubstringByTextElements(0, 19) & "…"
                End If
                ' Embed wraps the labelled, possibly shortened name for the caption; an empty name
                ' leaves the caption empty.
                Me.TxtBranchName.Caption = If(branchName.Length = 0, String.Empty, VelratoBranchStatusItems.Embed("الفرع: " & branchName))
                Dim notice As String = SilaBranchMode.LicenceNoticeLine()
                ' The licence notice goes on its own line after the full name. Trim drops the
                ' leading line break when fullName is empty, so the hint can be the notice alone.
                Me.TxtBranchName.Hint = If(notice.Length = 0, fullName, fullName & Chr(13) & Chr(10) & notice).Trim()
                ' The item is hidden whenever no name was found, even if a licence notice exists.
                Me.TxtBranchName.Visibility = If(branchName.Length = 0, DevExpress.XtraBars.BarItemVisibility.Never, DevExpress.XtraBars.BarItemVisibility.Always)
                Return
            End If

            ' A branch database without an active local copy or profile shows the marker text as
            ' both caption and hint, and the item stays visible.
            Me.TxtBranchName.Caption = SilaBranchMode.MarkerText
            Me.TxtBranchName.Hint = SilaBranchMode.MarkerText
            Me.TxtBranchName.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            Return
        End If

        If SilaBranchSession.Active() Then
            ' This caption is built without the trimming or length cap used for branch databases.
            Me.TxtBranchName.Caption = "الفرع: " & CurrentBranchName
            ' The hint mentions switching only when CanSwitchNow allows it, which matches the
            ' condition checked in TxtBranchName_ItemClick.
            Me.TxtBranchName.Hint = If(SilaBranchSession.CanSwitchNow(), "فرع الجلسة: انقر لتبديل الفرع", "فرع الجلسة")
            Me.TxtBranchName.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        Else
            ' Only the caption is cleared and the item hidden; the hint keeps its previous value.
            Me.TxtBranchName.Caption = String.Empty
            Me.TxtBranchName.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If
    End Sub

    ''' <summary>
    ''' On a branch database the item opens the branch outbox. Otherwise it starts a branch switch
    ''' only when CanSwitchNow allows one, and does nothing else.
    ''' </summary>
    Private Sub TxtBranchName_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles TxtBranchName.ItemClick
        If SilaBranchMode.IsBranchDatabase Then
            FrmBranchOutbox.OpenOnBranch(Me)
        ElseIf SilaBranchSession.CanSwitchNow() Then
            SwitchBranchInteractive()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the status-item click, this calls SwitchBranchInteractive without checking
    ''' CanSwitchNow first.
    ''' </summary>
    Private Sub BarSwitchBranch_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSwitchBranch.ItemClick
        SwitchBranchInteractive()
    End Sub

    ''' <summary>
    ''' Switching is refused while any other visible screen is open, because those screens hold
    ''' documents of the current branch. After a successful switch, the status item and caches are
    ''' refreshed. In workspace mode the active module is also closed and the home page rebuilt.
    ''' </summary>
    Private Sub SwitchBranchInteractive()
        Dim openChildCount As Integer = 0
        For Each FrmMdi As Form In My.Application.OpenForms
            ' The main form itself, hidden forms and the login form do not count as open screens.
            If Not ReferenceEquals(FrmMdi, Me) AndAlso FrmMdi.Visible AndAlso Not TypeOf FrmMdi Is FrmLogin Then
                ' In workspace mode the home page and module-root forms are closed or rebuilt
                ' below, so they do not block the switch.
                If UseSilaWorkspace AndAlso (TypeOf FrmMdi Is FrmWorkspaceHomePage OrElse TypeOf FrmMdi Is ISilaWorkspaceModuleRoot) Then
                    Continue For
                End If
                openChildCount += 1
            End If
        Next
        ' A single counted form is enough to block; the message asks the user to close open
        ' screens first and nothing is switched.
        If openChildCount > 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "أغلق الشاشات المفتوحة أولًا ثم بدّل الفرع؛ مستنداتها تخص الفرع الحالي.",
                                                       "تبديل الفرع", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Only a True result from SwitchBranch leads to the refresh below; otherwise the status
        ' item and caches are left untouched.
        If SilaBranchSession.SwitchBranch(Me) Then
            ' These are the same three steps as RefreshBranchSession, so the workspace rebind
            ' below runs only after both caches are cleared.
            RefreshBranchStatus()
            VelratoWorkspaceAuthorizationService.InvalidateDataScopeCache()
            VelratoWorkspaceReferenceCache.Invalidate()
            If UseSilaWorkspace Then
                ' The active module is closed before the home utilities are rebound and the home
                ' page is shown.
                CloseWorkspaceActiveModule()
                BindWorkspaceHomeUtilities()
                ShowWorkspaceHome()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The branch maintenance screen uses the same reuse pattern, gated by the BarBranch key.
    ''' </summary>
    Private Sub BarBranch_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBranch.ItemClick
        If PermissionLicenseAllowed("BarBranch", True) Then
            Dim FrmBranch As New FrmBranch
            For Each FrmMdi As Form In My.Application.OpenForms
                If FrmMdi.Name = CType(FrmBranch, Control).Name And FrmBranch.Text = FrmMdi.Text Then
                    FrmMdi.WindowState = FormWindowState.Normal
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    CType(FrmBranch, IDisposable).Dispose()
                    Return
                End If
            Next
            ShowWorkspaceAwareForm(FrmBranch, Me)
        End If
    End Sub

    Private Sub BarBranchReports_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBranchReports.ItemClick
        If PermissionLicenseAllowed("BarBranchReports", True) Then
            Dim FrmBranchReports As New FrmBranchReports
            For Each FrmMdi As Form In My.Application.OpenForms
                If FrmMdi.Name = CType(FrmBranchReports, Control).Name And FrmBranchReports.Text = FrmMdi.Text Then
                    FrmMdi.WindowState = FormWindowState.Normal
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    CType(FrmBranchReports, IDisposable).Dispose()
                    Return
                End If
            Next
            ShowWorkspaceAwareForm(FrmBranchReports, Me)
        End If
    End Sub


    ''' <summary>
    ''' The sub-ledger screens in this block each gate on their own ribbon item name and otherwise
    ''' follow the same reuse pattern.
    ''' </summary>
    Private Sub BarSubLedgerSetup_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSubLedgerSetup.ItemClick
        If PermissionLicenseAllowed("BarSubLedgerSetup", True) Then
            Dim FrmSubLedgerSetup As New FrmSubLedgerSetup
            For Each FrmMdi As Form In My.Application.OpenForms
                If FrmMdi.Name = CType(FrmSubLedgerSetup, Control).Name And FrmSubLedgerSetup.Text = FrmMdi.Text Then
                    FrmMdi.WindowState = FormWindowState.Normal
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    CType(FrmSubLedgerSetup, IDisposable).Dispose()
                    Return
                End If
            Next
            ShowWorkspaceAwareForm(FrmSubLedgerSetup, Me)
        End If
    End Sub
    Private Sub BarSubLedgerParties_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSubLedgerParties.ItemClick
        If PermissionLicenseAllowed("BarSubLedgerParties", True) Then
            Dim FrmSubLedgerParties As New FrmSubLedgerParties
            For Each FrmMdi As Form In My.Application.OpenForms
                If FrmMdi.Name = CType(FrmSubLedgerParties, Control).Name And FrmSubLedgerParties.Text = FrmMdi.Text Then
                    FrmMdi.WindowState = FormWindowState.Normal
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    CType(FrmSubLedgerParties, IDisposable).Dispose()
                    Return
                End If
            Next
            ShowWorkspaceAwareForm(FrmSubLedgerParties, Me)
        End If
    End Sub
    Private Sub BarParty_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarParty.ItemClick
        If PermissionLicenseAllowed("BarParty", True) Then
            Dim FrmParty As New FrmParty
            For Each FrmMdi As Form In My.Application.OpenForms
                If FrmMdi.Name = CType(FrmParty, Control).Name And FrmParty.Text = FrmMdi.Text Then
                    FrmMdi.WindowState = FormWindowState.Normal
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    CType(FrmParty, IDisposable).Dispose()
                    Return
                End If
            Next
            ShowWorkspaceAwareForm(FrmParty, Me)
        End If
    End Sub

    Private Sub BarSubLedger_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSubLedger.ItemClick
        If PermissionLicenseAllowed("BarSubLedger", True) Then
            Dim FrmSubLedger As New FrmSubLedger
            For Each FrmMdi As Form In My.Application.OpenForms
                If FrmMdi.Name = CType(FrmSubLedger, Control).Name And FrmSubLedger.Text = FrmMdi.Text Then
                    FrmMdi.WindowState = FormWindowState.Normal
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    CType(FrmSubLedger, IDisposable).Dispose()
                    Return
                End If
            Next
            ShowWorkspaceAwareForm(FrmSubLedger, Me)
        End If
    End Sub

    ''' <summary>
    ''' Delegates to BarFinancialTxn_ItemClick, so both ribbon items share the BarFinancialTxn
    ''' permission key and the same voucher window.
    ''' </summary>
    Private Sub BarAccountTransactions_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarAccountTransactions.ItemClick
        BarFinancialTxn_ItemClick(sender, e)
    End Sub

    ''' <summary>
    ''' Reuse here is by type: any open, undisposed FrmFinancialVoucher is raised regardless of its
    ''' Name or caption. A new voucher form is built only when none is found, so there is no spare
    ''' instance to dispose.
    ''' </summary>
    Private Sub BarFinancialTxn_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFinancialTxn.ItemClick
        If PermissionLicenseAllowed("BarFinancialTxn", True) Then
            For Each openForm As Form In My.Application.OpenForms
                If TypeOf openForm Is FrmFinancialVoucher AndAlso Not openForm.IsDisposed Then
                    openForm.WindowState = FormWindowState.Normal
                    openForm.TopMost = True
                    openForm.TopMost = False
                    Return
                End If
            Next

            ShowWorkspaceAwareForm(New FrmFinancialVoucher(), Me)
        End If
    End Sub

    ''' <summary>
    ''' There is no permission check here; the screen opens for anyone who can click the item, as
    ''' with several handlers below.
    ''' </summary>
    Private Sub BarTreeStatic_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarTreeStatic.ItemClick
        Dim FrmTreeStatic As New FrmTreeStatic
        For Each FrmMdi As Form In My.Application.OpenForms
            If FrmMdi.Name = CType(FrmTreeStatic, Control).Name And FrmTreeStatic.Text = FrmMdi.Text Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                CType(FrmTreeStatic, IDisposable).Dispose()
                Return
            End If
        Next
        ShowWorkspaceAwareForm(FrmTreeStatic, Me)
    End Sub

    Private Sub BarQaid_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarQaidMaly.ItemClick
        Dim FrmQaidMaly As New FrmQaidMaly
        For Each FrmMdi As Form In My.Application.OpenForms
            If FrmMdi.Name = CType(FrmQaidMaly, Control).Name And FrmQaidMaly.Text = FrmMdi.Text Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                CType(FrmQaidMaly, IDisposable).Dispose()
                Return
            End If
        Next
        ' FormType_Number is set only on the fresh instance, after the reuse check, so an
        ' already-open FrmQaidMaly keeps its existing value.
        FrmQaidMaly.FormType_Number = 11
        ShowWorkspaceAwareForm(FrmQaidMaly, Me)
    End Sub

    Private Sub BarMezanAlmoraja_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarMezanAlmoraja.ItemClick
        Dim FrmMezanAlmoraja As New FrmMezanAlmoraja
        For Each FrmMdi As Form In My.Application.OpenForms
            If FrmMdi.Name = CType(FrmMezanAlmoraja, Control).Name And FrmMezanAlmoraja.Text = FrmMdi.Text Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                CType(FrmMezanAlmoraja, IDisposable).Dispose()
                Return
            End If
        Next
        ShowWorkspaceAwareForm(FrmMezanAlmoraja, Me)
    End Sub

    Private Sub BarFinalReport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFinalReport.ItemClick
        Dim FrmFinalReport As New FrmFinalReport
        For Each FrmMdi As Form In My.Application.OpenForms
            If FrmMdi.Name = CType(FrmFinalReport, Control).Name And FrmFinalReport.Text = FrmMdi.Text Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                CType(FrmFinalReport, IDisposable).Dispose()
                Return
            End If
        Next
        ShowWorkspaceAwareForm(FrmFinalReport, Me)
    End Sub

    ''' <summary>
    ''' This form is matched on Name alone, so any open FrmFinancialStatements is reused whatever
    ''' its caption. Activate is also called to give it focus.
    ''' </summary>
    Private Sub BarFinancialStatements_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFinancialStatements.ItemClick
        Dim FrmFinancialStatements As New FrmFinancialStatements
        For Each FrmMdi As Form In My.Application.OpenForms
            If FrmMdi.Name = CType(FrmFinancialStatements, Control).Name Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                FrmMdi.Activate()
                CType(FrmFinancialStatements, IDisposable).Dispose()
                Return
            End If
        Next
        ShowWorkspaceAwareForm(FrmFinancialStatements, Me)
    End Sub

    ''' <summary>
    ''' The settings screen opens without a PermissionLicenseAllowed gate.
    ''' </summary>
    Private Sub BarSetting_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSetting.ItemClick
        Dim FrmSetting As New FrmSetting
        For Each FrmMdi As Form In My.Application.OpenForms
            If FrmMdi.Name = CType(FrmSetting, Control).Name And FrmSetting.Text = FrmMdi.Text Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                CType(FrmSetting, IDisposable).Dispose()
                Return
            End If
        Next
        ShowWorkspaceAwareForm(FrmSetting, Me)
    End Sub

    Private Sub BarSheet_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSheet.ItemClick
        If PermissionLicenseAllowed("BarSheet", True) Then
            Dim FrmSheet As New FrmSheet
            For Each FrmMdi As Form In My.Application.OpenForms
                If FrmMdi.Name = CType(FrmSheet, Control).Name And FrmSheet.Text = FrmMdi.Text Then
                    FrmMdi.WindowState = FormWindowState.Normal
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    CType(FrmSheet, IDisposable).Dispose()
                    Return
                End If
            Next
            ShowWorkspaceAwareForm(FrmSheet, Me)
        End If
    End Sub

    Private Sub BarWelvezoNaqlList_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarWelvezoNaqlList.ItemClick
        Dim FrmWelvezoNaqlList As New FrmWelvezoNaqlList
        For Each FrmMdi As Form In My.Application.OpenForms
            If FrmMdi.Name = CType(FrmWelvezoNaqlList, Control).Name And FrmWelvezoNaqlList.Text = FrmMdi.Text Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                CType(FrmWelvezoNaqlList, IDisposable).Dispose()
                Return
            End If
        Next
        ShowWorkspaceAwareForm(FrmWelvezoNaqlList, Me)
    End Sub

    Private Sub BarWelvezoDriver_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarWelvezoDriver.ItemClick
        Dim FrmWelvezoDriver As New FrmWelvezoDriver
        For Each FrmMdi As Form In My.Application.OpenForms
            If FrmMdi.Name = CType(FrmWelvezoDriver, Control).Name And FrmWelvezoDriver.Text = FrmMdi.Text Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                CType(FrmWelvezoDriver, IDisposable).Dispose()
                Return
            End If
        Next
        ShowWorkspaceAwareForm(FrmWelvezoDriver, Me)
    End Sub

    Private Sub BarUserHistory_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarUserHistory.ItemClick
        If PermissionLicenseAllowed("BarUserHistory", True) Then
            Dim FrmUserHistory As New FrmUserHistory
            For Each FrmMdi As Form In My.Application.OpenForms
                If FrmMdi.Name = CType(FrmUserHistory, Control).Name And FrmUserHistory.Text = FrmMdi.Text Then
                    ' This screen is maximized both when reused and when opened fresh, instead of
                    ' being restored to Normal.
                    FrmMdi.WindowState = FormWindowState.Maximized
                    FrmMdi.TopMost = True
                    FrmMdi.TopMost = False
                    CType(FrmUserHistory, IDisposable).Dispose()
                    Return
                End If
            Next
            ' This is set before ShowWorkspaceAwareForm so the form opens already maximized.
            CType(FrmUserHistory, Form).WindowState = FormWindowState.Maximized
            ShowWorkspaceAwareForm(FrmUserHistory, Me)
        End If
    End Sub

    Private Sub BarSecurity_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSecurity.ItemClick
        Dim FrmSecurity As New FrmSecurity
        For Each FrmMdi As Form In My.Application.OpenForms
            If FrmMdi.Name = CType(FrmSecurity, Control).Name And FrmSecurity.Text = FrmMdi.Text Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                CType(FrmSecurity, IDisposable).Dispose()
                Return
            End If
        Next
        ShowWorkspaceAwareForm(FrmSecurity, Me)
    End Sub

    Private Sub BarInfo_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarInfo.ItemClick
        Dim FrmInfo As New FrmInfo
        For Each FrmMdi As Form In My.Application.OpenForms
            If FrmMdi.Name = CType(FrmInfo, Control).Name And FrmInfo.Text = FrmMdi.Text Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                CType(FrmInfo, IDisposable).Dispose()
                Return
            End If
        Next
        ShowWorkspaceAwareForm(FrmInfo, Me)
    End Sub

    Private Sub BarBackups_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBackups.ItemClick
        Dim backupForm As New FrmBackup()
        ' The restore-context check is attached only when the cloud runtime is not online. The
        ' lambda reads Me.IsDisposed and AuthenticatedSessionInitialized each time it is invoked,
        ' not at the moment it is passed.
        If Not SilaCloudRuntime.IsOnline Then
            backupForm.UseCurrentUserRestoreContext(Function() Not Me.IsDisposed AndAlso AuthenticatedSessionInitialized)
        End If

        For Each FrmMdi As Form In My.Application.OpenForms
            ' The restore context was configured before this reuse check, so when an open backup
            ' form is found the configured instance is disposed unused.
            If FrmMdi.Name = CType(backupForm, Control).Name And backupForm.Text = FrmMdi.Text Then
                FrmMdi.WindowState = FormWindowState.Normal
                FrmMdi.TopMost = True
                FrmMdi.TopMost = False
                CType(backupForm, IDisposable).Dispose()
                Return
            End If
        Next
        ShowWorkspaceAwareForm(backupForm, Me)
    End Sub

    Private Sub BarQuery_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarQuery.ItemClick
        ' Not binds more loosely than <>, so the condition means OBJ.ToDec(User, Nothing) = 0.
        ' There is no reuse check, so each qualifying click shows another FrmQuery.
        If Not OBJ.ToDec(User, Nothing) <> 0 Then
            Dim FrmQuery As New FrmQuery
            ShowWorkspaceAwareForm(FrmQuery, Me)
        End If
    End Sub

    Private Sub BarBarcodeReader_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBarcodeReader.ItemClick
        ' The reader is shown modally with the main form as owner and disposed once ShowDialog
        ' returns; it bypasses ShowWorkspaceAwareForm.
        Dim barcodeReader As New FrmBarcodeReader()
        barcodeReader.ShowDialog(Me)
        barcodeReader.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' Forwards to the overload that takes a SilaWhatsAppCenterDocumentDraft, passing no draft. The
    ''' typed Nothing lets overload resolution pick that overload instead of calling this one again.
    ''' </summary>
    Friend Shared Sub OpenOrActivateWhatsAppCenter(owner As IWin32Window)
        OpenOrActivateWhatsAppCenter(owner, CType(Nothing, SilaWhatsAppCenterDocumentDraft))
    End Sub

End Class
