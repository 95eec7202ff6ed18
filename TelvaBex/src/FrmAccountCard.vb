' Builds an account card form on top of a shared account editor base. The constructor first lays
' out designer controls at runtime, then binds the shared editor fields, commands and popup menu,
' and attaches secrecy handling when the form loads. Switching tabs triggers a deferred resize of
' the editor host, so that the employee or address grid fits at full height instead of scrolling
' inside its container.
Imports DevExpress.Utils
Imports DevExpress.XtraBars

Friend NotInheritable Class FrmAccountCard
    Inherits VelratoAccountEditorForm

    Public Sub New()
        InitializeComponent()
        ' Runs before the binding calls and before the tab handler is added, so selecting the
        ' first page inside it does not trigger a fit.
        ApplyDesignerRuntimeLayout()
        PopupMenu1 = CardRecordMenu
        BindDesignedAccountFields(AccountNumberDisplay, AccountLevelDisplay, AccountVisibilityChoice, Nothing, Nothing)
        InitializeEditor(HeaderLabel, False)
        ' Secrecy attachment waits for Load, so it runs when the form is first shown rather than
        ' during construction.
        AddHandler Me.Load, Sub()
                                SilaSecretAccount.Attach(Me, AccountSecrecyEditor, TreeID)
                            End Sub
        BindCardCommands(SaveAccount, DeleteAccount, NewAccount, AccountLedger, RefreshAccounts,
                         CardMenuOpen, CardMenuLedger, CardMenuExport, CardMenuNumber, CardMenuMove)
        AddHandler XtraTabControl1.SelectedPageChanged, Sub()
                                                            ' BeginInvoke throws without a window handle, so the
                                                            ' fit is skipped before the handle exists or while
                                                            ' the form is being disposed.
                                                            If Not (IsHandleCreated AndAlso Not Disposing) Then Return
                                                            ' Queuing the fit lets the page switch finish first,
                                                            ' so the sizes read reflect the newly selected page.
                                                            BeginInvoke(DirectCast(AddressOf FitSelectedCardPage, MethodInvoker))
                                                        End Sub
    End Sub

    Private Sub FitSelectedCardPage()
        If IsDisposed OrElse Disposing Then Return

        ' The host's minimum height is the floor; any other page shrinks the host back to it.
        Dim targetHeight = AccountEditorHost.MinimumSize.Height
        If XtraTabControl1.SelectedTabPage Is XtraTabPageEmp Then
            ' Host height minus the scroll viewport plus the full grid height grows the host by
            ' the grid's overflow; host 400, viewport 200, grid 350 gives 550.
            targetHeight = Math.Max(targetHeight, AccountEditorHost.Height - CardFieldsEmployeeGridScroll.ClientSize.Height + CardFieldsEmployeeGrid.Height)
        ElseIf XtraTabControl1.SelectedTabPage Is XtraTabPage2 Then
            ' Same calculation, plus the settlement group's height only when that group is
            ' visible.
            targetHeight = Math.Max(targetHeight, AccountEditorHost.Height - CardFieldsAddressGridScroll.ClientSize.Height + CardFieldsAddressGrid.Height + If(GroupShiftSettlement.Visible, GroupShiftSettlement.Height, 0))
        End If
        ' Assigning only on change avoids a needless layout pass.
        If targetHeight <> AccountEditorHost.Height Then AccountEditorHost.Height = targetHeight
    End Sub

    Private Sub ApplyDesignerRuntimeLayout()
        ' Layout is suspended while controls are re-parented and styled; ResumeLayout(False) below
        ' does not force an immediate layout.
        SuspendLayout()
        AccountRegisterHost.Controls.Add(TreeList1)
        ' The tree is built from flat rows, with each row's TreeParentID matching its parent's
        ' TreeID.
        TreeList1.KeyFieldName = "TreeID"
        TreeList1.ParentFieldName = "TreeParentID"
        TreeList1.Appearance.Row.Font = New Font("Segoe UI", 10.0!)
        TreeList1.Appearance.Row.Options.UseFont = True
        TreeList1.Appearance.HeaderPanel.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        TreeList1.Appearance.HeaderPanel.Options.UseFont = True
        TreeList1.RowHeight = 30
        TreeList1.ColumnPanelRowHeight = 34
        TreeList1.OptionsView.ShowIndicator = False
        TreeList1.OptionsView.ShowVertLines = False
        TreeList1.OptionsSelection.EnableAppearanceFocusedCell = False
        TreeList1.Dock = DockStyle.Fill
        BarManager1.Items.AddRange(New BarItem() {CardMenuOpen, CardMenuLedger, CardMenuExport, CardMenuNumber, CardMenuMove})
        AccountBalancesPage.Controls.Add(GridControl1)
        GridControl1.Dock = DockStyle.Fill

        GridView1.RowHeight = 30
        GridView1.OptionsView.ShowIndicator = False
        GridView1.OptionsView.ShowGroupPanel = False
        GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        colCurrName.AppearanceHeader.Options.UseTextOptions = True
        colCurrName.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        colCurrName.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        colCurrName.AppearanceCell.Options.UseTextOptions = True
        colCurrName.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        colCurrName.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        colCurrMelsavel.AppearanceHeader.Options.UseTextOptions = True
        colCurrMelsavel.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        colCurrMelsavel.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        colCurrMelsavel.AppearanceCell.Options.UseTextOptions = True
        colCurrMelsavel.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        colCurrMelsavel.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center

        ' Brings the docked grid and tree to the front of their hosts' z-order.
        GridControl1.BringToFront()
        TreeList1.BringToFront()
        SilaAccountMenuIcons.Apply(BarExpand, "ExpandSvg")
        SilaAccountMenuIcons.Apply(BarClose, "CollapseSvg")
        SilaAccountMenuIcons.Apply(BarChoseColumns, "CardColumnsSvg")
        ResumeLayout(False)

        ' Removes the default buttons so the single glyph button, reusing the open-menu SVG at
        ' 16×16, is the only one.
        AccountNumberDisplay.Properties.Buttons.Clear()
        Dim openAccountImage = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions With {
            .SvgImage = CardMenuOpen.ImageOptions.SvgImage,
            .SvgImageSize = New Size(16, 16)
        }
        Dim openAccountButton = New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
        openAccountButton.ImageOptions.Assign(openAccountImage)
        openAccountButton.ToolTip = "تغيير رقم الحساب"
        AccountNumberDisplay.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {openAccountButton})
        ' Rebuilding the tab list fixes exactly these five pages in this order and starts on the
        ' first page.
        XtraTabControl1.TabPages.Clear()
        XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {XtraTabPage1, AccountBalancesPage, XtraTabPage2, XtraTabPageEmp, XtraTabPage_Service})
        XtraTabControl1.SelectedTabPage = XtraTabPage1
        GroupShiftSettlement.BringToFront()
        AccountsContent.BringToFront()
    End Sub

End Class
