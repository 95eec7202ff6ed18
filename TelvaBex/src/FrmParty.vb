' Maintains subsidiary-ledger party cards that tie one record to a customer account and a supplier
' account, or, in general mode, to a set of typed posting accounts. It also shows their combined
' statement, contacts and attachments, and can build an offset journal. The Shown handler checks
' schema and permissions, sets which sides are visible, loads the register grid and opens a
' pending party, a pending account or a blank card. Focusing a grid row runs LoadFocusedRow, which
' fills the editors and marks the card loaded; SavePartyClick writes through SilaPartyService and
' then reloads to prove the saved row is shown. _partyKnownPending, _partySaveUnknown,
' _partyLoadedId and _partyReloadDepth carry that save-and-verify state across calls, and New,
' Delete and repeat saves respect it.
Imports System.Data.SqlClient

Partial Public Class FrmParty
    ''' <summary>
    ''' Name typed into the blank card when the form opens without OpenForParty or OpenForAccount
    ''' having been called.
    ''' </summary>
    Public Property PresetName As String = ""
    ''' <summary>
    ''' When True, a verified save, or a verified reopen of a pending save, closes the form with
    ''' DialogResult.OK so the caller can read SavedPartyID.
    ''' </summary>
    Public Property ReturnSavedPartyOnSave As Boolean
    ''' <summary>
    ''' Set only after the saved record has been reloaded and verified; NewParty resets it to 0.
    ''' </summary>
    Public Property SavedPartyID As Long
    ''' <summary>
    ''' Extra legacy permission field accepted at open when BarParty is denied; blank means there is
    ''' no extra field.
    ''' </summary>
    Public Property EntryPermission As String = ""

    ''' <summary>
    ''' PartyID of the card in the editors, or 0 for a new unsaved card. It decides insert versus
    ''' update and feeds RecordIdentity.
    ''' </summary>
    Private _selectedId As Long
    ''' <summary>
    ''' Id whose load finished completely. It is cleared at the start of every load and compared
    ''' with _selectedId and with the saved id to prove that the editors show that record.
    ''' </summary>
    Private _partyLoadedId As Long
    ''' <summary>
    ''' A PartyID that Save already returned but that has not yet been reopened. While it is
    ''' nonzero, F10 reopens it instead of saving again, and New and Delete refuse to run.
    ''' </summary>
    Private _partyKnownPending As Long
    ''' <summary>
    ''' Connection string captured at that save, so the reopen is attempted only against the same
    ''' company.
    ''' </summary>
    Private _partyKnownSource As String
    ''' <summary>
    ''' Set when Save ends in SilaPartySaveUnknownException. It blocks Save, New and Delete, and is
    ''' reported again after each completed load of the selected card.
    ''' </summary>
    Private _partySaveUnknown As Boolean
    ''' <summary>
    ''' Nesting count of ReloadParties. While it is above 0, LoadFocusedRow leaves the loaded report
    ''' to ReloadParties, so that report fires once per reload.
    ''' </summary>
    Private _partyReloadDepth As Integer
    ''' <summary>
    ''' Account id from OpenForAccount, consumed by PartyFormShown.
    ''' </summary>
    Private _pendingTreeID As Long
    ''' <summary>
    ''' Side permissions read from the pick policy in PartyFormShown. They drive editor, column and
    ''' offset-button visibility, and decide which links LinkedAccounts returns.
    ''' </summary>
    Private _canCustomer As Boolean = True
    Private _canSupplier As Boolean = True
    ''' <summary>
    ''' Contacts of the current card; bound to ContactsGrid and passed whole to
    ''' SilaPartyService.Save.
    ''' </summary>
    Private _contacts As DataTable
    ''' <summary>
    ''' True when typed posting accounts replace the fixed customer/supplier pair.
    ''' </summary>
    Private _generalCardMode As Boolean
    ''' <summary>
    ''' Designed editor-group height and side row height, captured once so general mode can be
    ''' toggled on and off and the layout restored.
    ''' </summary>
    Private _cardEditorHeight As Integer
    Private _cardSideRowHeight As Single
    ''' <summary>
    ''' Party id from OpenForParty; at open it takes precedence over _pendingTreeID.
    ''' </summary>
    Private _pendingPartyID As Long

    Public Sub New()
        InitializeComponent()
        ' The save status identifies the record by its PartyID text, or by an empty identity while
        ' the card is new.
        SaveStatus.RecordIdentity = Function() If(_selectedId > 0, _selectedId.ToString(System.Globalization.CultureInfo.InvariantCulture), "")
        AddHandler Attachments.CountChanged, Sub(count As Integer)
                                                 ' The tab caption shows the attachment count in
                                                 ' parentheses only when the count is above zero.
                                                 AttachmentsPage.Text = If(count > 0, "المرفقات (" & count.ToString() & ")", "المرفقات")
                                             End Sub
        ' The quick-action context is built on each use, so it reads whatever account id and name
        ' the editors hold at that moment.
        SilaAccountQuickActions.Attach(CustomerName, CustomerTreeID,
            Function() New SilaAccountQuickActionContext() With {.TreeID = CLng(OBJ.ToDec(CustomerTreeID.Text, Nothing)), .TreeName = CustomerName.Text.Trim(), .Owner = Me},
            New String() {"BarParty"})
        SilaAccountQuickActions.Attach(SupplierName, SupplierTreeID,
            Function() New SilaAccountQuickActionContext() With {.TreeID = CLng(OBJ.ToDec(SupplierTreeID.Text, Nothing)), .TreeName = SupplierName.Text.Trim(), .Owner = Me},
            New String() {"BarParty"})
    End Sub

    ''' <summary>
    ''' Only stores the id. PartyFormShown reads it, so this must be called before the form is
    ''' shown.
    ''' </summary>
    Friend Sub OpenForAccount(ByVal treeID As Long)
        _pendingTreeID = treeID
    End Sub

    Friend Sub OpenForParty(ByVal partyID As Long)
        _pendingPartyID = partyID
    End Sub

    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource string holds SVG markup, which is UTF-8 encoded into a memory stream for
        ' the image loader.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal controlName As String, ByVal caption As String)
        ' The layout helpers below each set a control's name plus a fixed appearance, so controls
        ' of one kind share one look.
        group.Name = controlName : group.Text = caption : group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal controlName As String, ByVal labelText As String)
        label.Name = controlName : label.Text = labelText : label.Dock = System.Windows.Forms.DockStyle.Fill : label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureEditor(ByVal editor As DevExpress.XtraEditors.BaseEdit, ByVal controlName As String)
        ' Every editor fills its layout cell. Turning off AutoHeight on text editors lets the
        ' cell, not the font, set their height.
        editor.Name = controlName : editor.Dock = System.Windows.Forms.DockStyle.Fill : editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Dim textEditor = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If textEditor IsNot Nothing Then
            textEditor.Properties.AutoHeight = False
            textEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            textEditor.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub

    ' حقل الحساب التحليلي: ليس نصًا حرًّا، بل اختيار من الحسابات، مع زر لإنشاء حساب جديد عند الحاجة.
    Private Shared Sub ConfigureAccountPicker(ByVal editor As DevExpress.XtraEditors.ComboBoxEdit, ByVal controlName As String, ByVal hint As String)
        ConfigureEditor(editor, controlName)
        editor.Properties.Buttons.Clear()
        ' Buttons are added in the order Combo, Plus, Delete. AccountButton dispatches on each
        ' button's Kind, so the order only affects display. Hiding the text editor leaves the
        ' value settable only through code such as SetAccount.
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo),
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus) With {.ToolTip = "إنشاء حساب تحليلي جديد"},
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete) With {.ToolTip = "فك الربط"}})
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        editor.ToolTip = hint
    End Sub

    Private Shared Sub ConfigureReadOnly(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal controlName As String, ByVal hint As String)
        ConfigureEditor(editor, controlName)
        editor.Properties.ReadOnly = True : editor.TabStop = False : editor.ToolTip = hint
    End Sub

    Private Shared Sub ConfigureHiddenId(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal controlName As String)
        ' Hidden id editors hold the actual links. IdValue reads them and treats blank text as no
        ' account.
        editor.Name = controlName : editor.Visible = False : editor.TabStop = False : editor.Properties.ReadOnly = True
    End Sub

    ' تاريخ التصفية في الكشف.
    Private Shared Sub ConfigureDate(ByVal editor As DevExpress.XtraEditors.DateEdit, ByVal controlName As String)
        ConfigureEditor(editor, controlName)
        editor.Properties.Buttons.Clear() : editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        ' Starts empty. A null date is an open bound, which DateValue returns as Nothing and the
        ' statement treats as unbounded.
        editor.EditValue = Nothing
        editor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        editor.Properties.NullValuePrompt = "الكل"
        editor.Properties.Mask.EditMask = "yyyy-MM-dd" : editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime : editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime : editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
    End Sub

    Private Shared Sub ConfigureView(ByVal gridView As DevExpress.XtraGrid.Views.Grid.GridView, ByVal editable As Boolean)
        ' The editable flag also decides whether the focused cell is highlighted, so read-only
        ' grids show only row focus.
        gridView.OptionsBehavior.Editable = editable : gridView.OptionsView.ShowGroupPanel = False : gridView.OptionsView.ShowIndicator = False
        gridView.OptionsView.ColumnAutoWidth = True : gridView.OptionsSelection.EnableAppearanceFocusedCell = editable
        gridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        gridView.OptionsCustomization.AllowGroup = False : gridView.RowHeight = 28
    End Sub

    Private Shared Sub AddColumn(ByVal gridView As DevExpress.XtraGrid.Views.Grid.GridView, ByVal columnName As String, ByVal field As String,
        ByVal caption As String, ByVal columnWidth As Integer, ByVal minWidth As Integer, ByVal columnVisible As Boolean)
        ' Hidden columns stay bound to their field but get no position or width, and are kept out
        ' of the customization form so users cannot show them.
        Dim column As New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = columnName, .FieldName = field, .Caption = caption, .Visible = columnVisible}
        If columnVisible Then
            ' The visible index comes from the current column count, so visible columns appear in
            ' the order they are added.
            column.VisibleIndex = gridView.Columns.Count : column.Width = columnWidth : column.MinWidth = minWidth
        End If
        column.OptionsColumn.ShowInCustomizationForm = columnVisible
        gridView.Columns.Add(column)
    End Sub

    ' عمود رقمي مُنسّق بثلاث خانات عشرية وقابل للجمع.
    Private Shared Sub AddAmountColumn(ByVal gridView As DevExpress.XtraGrid.Views.Grid.GridView, ByVal columnName As String, ByVal field As String, ByVal caption As String)
        AddColumn(gridView, columnName, field, caption, 110, 95, True)
        Dim column = gridView.Columns.ColumnByFieldName(field)
        ' Formatting and an n3 footer sum go on the column just added, which is read only. For
        ' example, 1234.5 displays as 1,234.500 under an English culture.
        column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric : column.DisplayFormat.FormatString = "n3"
        column.OptionsColumn.AllowEdit = False
        column.Summary.Add(DevExpress.Data.SummaryItemType.Sum, field, "{0:n3}")
    End Sub

    ' تتوسّط شبكات البطاقة الموحدة عناوينها وقيمها.
    Private Shared Sub CenterGrid(ByVal gridView As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim appearances As DevExpress.Utils.AppearanceObject() = {gridView.Appearance.HeaderPanel, gridView.Appearance.Row, gridView.Appearance.FooterPanel}
        For Each item In appearances
            item.Options.UseTextOptions = True
            item.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            item.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        ' Only columns present at call time are centered; columns added afterwards keep their own
        ' alignment.
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In gridView.Columns
            Dim cellAppearance As DevExpress.Utils.AppearanceObject() = {column.AppearanceHeader, column.AppearanceCell}
            For Each item In cellAppearance
                item.Options.UseTextOptions = True
                item.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                item.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
    End Sub

    Private Shared Sub ConfigureIconCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal controlName As String, ByVal hint As String,
        ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        button.Name = controlName : button.AccessibleName = hint : button.ToolTip = hint
        ' A fixed 51x41 size docked right, with a centered 24x24 SVG image and no tab stop, makes
        ' these buttons act as mouse-driven toolbar icons.
        button.Dock = System.Windows.Forms.DockStyle.Right : button.Size = New System.Drawing.Size(51, 41) : button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey) : button.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        button.TabStop = False
    End Sub

    Friend Sub ApplyGeneralCardMode(ByVal generalMode As Boolean)
        ' The first call records the designed heights and later calls restore from them. In
        ' general mode, side rows 1 and 2 collapse to 0 and the group shrinks by both. For
        ' example, a 200-pixel group with 35-pixel side rows becomes 130.
        If _cardEditorHeight = 0 Then
            _cardEditorHeight = EditorsGroup.Height
            _cardSideRowHeight = Editors.RowStyles(1).Height
        End If
        _generalCardMode = generalMode
        AccountsPage.PageVisible = generalMode
        BtnAddAccount.Visible = generalMode
        BtnFullAccount.Visible = generalMode
        ' Side columns are hidden from the register in general mode, and any column that is absent
        ' is skipped. ReloadParties reapplies these settings together with the side permissions.
        For Each fieldName As String In New String() {"CustomerName", "CustomerBalance", "SupplierName", "SupplierBalance", "NetBalance"}
            If View.Columns.ColumnByFieldName(fieldName) IsNot Nothing Then
                View.Columns.ColumnByFieldName(fieldName).Visible = Not generalMode
            End If
        Next
        Editors.RowStyles(1).Height = If(generalMode, 0.0F, _cardSideRowHeight)
        Editors.RowStyles(2).Height = If(generalMode, 0.0F, _cardSideRowHeight)
        EditorsGroup.Height = _cardEditorHeight - If(generalMode, CInt(_cardSideRowHeight * 2.0F), 0)
        ' Note spans three columns in general mode to fill the width freed by the hidden side
        ' editors.
        Editors.SetColumnSpan(Note, If(generalMode, 3, 1))
        StatementSummary.Text = If(generalMode,
            "لكل نوع حساب وعملة رصيد جارٍ مستقل؛ لا مقاصة تلقائية بين الاستخدامات.",
            "الرصيد الجاري = المدين − الدائن للحسابين معًا؛ الموجب: الجهة مدينة للشركة بالصافي.")
        ' Runs last because editor visibility depends on both the mode just stored and the side
        ' permissions.
        ApplySidePermissions()
    End Sub

    Private Shared Function Cs() As String
        ' Connection string of the shared connection. SavePartyClick compares it before and after
        ' saving to detect a company switch.
        Return OBJ.SQLconn.ConnectionString
    End Function

    Private Shared Function UserNumber() As Long
        Return OBJ.ToDec(User, Nothing)
    End Function

    Private Sub PartyFormShown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Everything runs inside one Try, so any failure, including the schema and permission
        ' checks, shows the message and closes the form.
        Try
            If Not SilaPartyService.SchemaReady(Cs()) Then
                Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإتاحة بطاقة الأستاذ المساعد.")
            End If
            Dim permission As String = EntryPermission.Trim()
            ' Access needs the card scope plus either BarParty or EntryPermission. For example,
            ' BarParty denied with EntryPermission blank fails, while BarParty denied with
            ' EntryPermission granted passes.
            If Not VelratoModuleAccessService.ScopeAvailable("AccountCards") OrElse
               (Not SilaPermissionEvaluator.CanExecuteLegacyField("BarParty", True) AndAlso
                (permission = "" OrElse Not SilaPermissionEvaluator.CanExecuteLegacyField(permission, True))) Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك ترخيص أو صلاحية «بطاقة الأستاذ المساعد».")
            End If
            _canCustomer = VelratoSubLedgerPickPolicy.CanPickType("BarCustomer")
            _canSupplier = VelratoSubLedgerPickPolicy.CanPickType("BarSupplier")
            ' With neither side pickable, the card remains usable only when the link service is
            ' active and offers at least one general control.
            If Not _canCustomer AndAlso Not _canSupplier Then
                If Not VelratoPartyLinkService.Active() OrElse
                   VelratoPartyLinkService.EligibleControls(Cs(), VelratoSubLedgerPickRole.General, "", "").Count = 0 Then
                    Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية أنواع الحسابات التحليلية المسجلة.")
                End If
            End If
            ' Link-service activity selects general mode. This must follow the side-permission
            ' reads, because ApplyGeneralCardMode ends by calling ApplySidePermissions.
            AccountsPage.PageVisible = VelratoPartyLinkService.Active()
            BtnAddAccount.Visible = AccountsPage.PageVisible
            BtnFullAccount.Visible = AccountsPage.PageVisible
            ApplyGeneralCardMode(AccountsPage.PageVisible)
            ' The default statement period runs from January 1 of the current year through today.
            FromDate.EditValue = New Date(Date.Today.Year, 1, 1)
            ToDate.EditValue = Date.Today
            ReloadParties(0)
            ' Opening order: the explicit party first, then an existing card for the pending
            ' account, then a new card linked to that account, then a blank card named from
            ' PresetName.
            If _pendingPartyID > 0 Then
                LocateParty(_pendingPartyID)
            ElseIf _pendingTreeID > 0 Then
                Dim existingParty As Long = SilaPartyService.FindByTreeID(Cs(), _pendingTreeID)
                If existingParty > 0 Then
                    LocateParty(existingParty)
                Else
                    NewParty()
                    LinkPendingAccount()
                End If
            Else
                NewParty()
                PartyName.Text = PresetName
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmParty.PartyFormShown", Me, ex.Message, MessageBoxIcon.Warning, "")
            Close()
        End Try
    End Sub

    Private Sub ApplySidePermissions()
        ' A side is shown only when it is permitted and the form is not in general mode. The
        ' offset button needs both sides, because it pairs the two accounts.
        For Each ctl As Control In New Control() {CustomerNameLabel, CustomerName, CustomerBalanceLabel, CustomerBalance, CreditLabel, CreditInfo}
            ctl.Visible = _canCustomer AndAlso Not _generalCardMode
        Next
        For Each ctl As Control In New Control() {SupplierNameLabel, SupplierName, SupplierBalanceLabel, SupplierBalance}
            ctl.Visible = _canSupplier AndAlso Not _generalCardMode
        Next
        BtnOffset.Visible = _canCustomer AndAlso _canSupplier AndAlso Not _generalCardMode
        CreditLabel.Visible = _canCustomer AndAlso Not _generalCardMode
        CreditInfo.Visible = _canCustomer AndAlso Not _generalCardMode
    End Sub


    ' بطاقة جديدة قادمة من نقر على حساب في الشجرة: تربط ذلك الحساب بالقائمة الصالحة من الجانب المسموح به.
    Private Sub LinkPendingAccount()
        ' Tries the customer side first, and an empty ValidateLink result counts as acceptance.
        ' The supplier side is tried only when the customer side is denied or rejected. If neither
        ' side accepts, only the name is filled.
        Using connection As New SqlConnection(Cs())
            connection.Open()
            Dim accountName As String = Convert.ToString(OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & _pendingTreeID.ToString(System.Globalization.CultureInfo.InvariantCulture), "TreeName"))
            If _canCustomer AndAlso SilaPartyService.ValidateLink(connection, Nothing, _pendingTreeID, "Customer") = "" Then
                SetAccount("Customer", _pendingTreeID)
            ElseIf _canSupplier AndAlso SilaPartyService.ValidateLink(connection, Nothing, _pendingTreeID, "Supplier") = "" Then
                SetAccount("Supplier", _pendingTreeID)
            End If
            ' Overwrites any name that SetAccount filled, using the plain account name without its
            ' number.
            PartyName.Text = accountName
        End Using
        StatusLabel.Text = "بطاقة جديدة مربوطة بالحساب المختار. اربط الحساب الآخر ثم التخزين (F10)."
    End Sub

    ''' <summary>
    ''' Rebinding the grid can raise FocusedRowChanged and so call LoadFocusedRow. The depth counter
    ''' and the loading scope keep those nested loads from reporting status. Column visibility is
    ''' reapplied after each rebind, and NetBalance needs both sides.
    ''' </summary>
    Private Sub ReloadParties(ByVal focusId As Long)
        Using save = SaveStatus.BeginLoading()
            _partyReloadDepth += 1
            Try
                Grid.DataSource = SilaPartyService.ReadParties(Cs())
                View.Columns.ColumnByFieldName("CustomerName").Visible = _canCustomer AndAlso Not _generalCardMode
                View.Columns.ColumnByFieldName("CustomerBalance").Visible = _canCustomer AndAlso Not _generalCardMode
                View.Columns.ColumnByFieldName("SupplierName").Visible = _canSupplier AndAlso Not _generalCardMode
                View.Columns.ColumnByFieldName("SupplierBalance").Visible = _canSupplier AndAlso Not _generalCardMode
                View.Columns.ColumnByFieldName("NetBalance").Visible = _canCustomer AndAlso _canSupplier AndAlso Not _generalCardMode
                If focusId > 0 Then LocateParty(focusId)
            Finally
                ' Decremented in Finally so a failed read cannot leave load reporting suppressed.
                _partyReloadDepth -= 1
            End Try
        End Using
        ' Runs after the loading scope closes and reports loaded once, and only if the focused
        ' card finished loading.
        AcceptPartyLoadedStatus()
    End Sub
    Private Sub LocateParty(ByVal partyId As Long)
        ' Integer.MinValue is the grid's no-row result; in that case the card stays as it was.
        Dim rowHandle As Integer = View.LocateByValue("PartyID", partyId)
        If rowHandle = Integer.MinValue Then Return
        ' LoadFocusedRow is called directly because refocusing the row that is already focused
        ' raises no focus-change event.
        View.FocusedRowHandle = rowHandle : View.MakeRowVisible(rowHandle) : LoadFocusedRow()
    End Sub

    Private Sub FocusedPartyChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles View.FocusedRowChanged
        LoadFocusedRow()
    End Sub

    ''' <summary>
    ''' Clicking a row reloads it even when it is already focused, which discards unsaved editor
    ''' changes.
    ''' </summary>
    Private Sub PartyRowClick(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles View.RowClick
        LoadFocusedRow()
    End Sub

    Private Sub LoadFocusedRow()
        ' Cleared first and set only at the end, so an exception part-way through leaves it 0.
        ' SavePartyClick's check then fails instead of accepting a half-filled card.
        _partyLoadedId = 0
        Dim row As DataRow = View.GetFocusedDataRow()
        If row Is Nothing Then Return
        Using save = SaveStatus.BeginLoading()
            _selectedId = Convert.ToInt64(row("PartyID"), System.Globalization.CultureInfo.InvariantCulture)
            PartyName.Text = Convert.ToString(row("PartyName"), System.Globalization.CultureInfo.InvariantCulture)
            TaxNo.Text = Convert.ToString(row("TaxNo"), System.Globalization.CultureInfo.InvariantCulture)
            Email.Text = Convert.ToString(row("Email"), System.Globalization.CultureInfo.InvariantCulture)
            Phone2.Text = Convert.ToString(row("Phone2"), System.Globalization.CultureInfo.InvariantCulture)
            Note.Text = Convert.ToString(row("Note"), System.Globalization.CultureInfo.InvariantCulture)
            CustomerTreeID.Text = IdText(row("CustomerTreeID")) : CustomerName.Text = Convert.ToString(row("CustomerName"), System.Globalization.CultureInfo.InvariantCulture)
            SupplierTreeID.Text = IdText(row("SupplierTreeID")) : SupplierName.Text = Convert.ToString(row("SupplierName"), System.Globalization.CultureInfo.InvariantCulture)
            CustomerBalance.Text = Convert.ToDecimal(row("CustomerBalance"), System.Globalization.CultureInfo.InvariantCulture).ToString("n3", System.Globalization.CultureInfo.CurrentCulture)
            SupplierBalance.Text = Convert.ToDecimal(row("SupplierBalance"), System.Globalization.CultureInfo.InvariantCulture).ToString("n3", System.Globalization.CultureInfo.CurrentCulture)
            ' When the link service is active, links are read again from TblParty and passed
            ' through SetAccount. That replaces the grid row's names and balances with ones
            ' computed from the ledger.
            If VelratoPartyLinkService.Active() Then
                Dim linksTable As DataTable = OBJ.GetDataTable("SELECT CustomerTreeID,SupplierTreeID FROM dbo.TblParty WHERE PartyID=" & _selectedId.ToString(System.Globalization.CultureInfo.InvariantCulture))
                If linksTable IsNot Nothing AndAlso linksTable.Rows.Count = 1 Then
                    SetAccount("Customer", OBJ.ToDec(linksTable.Rows(0)("CustomerTreeID"), Nothing))
                    SetAccount("Supplier", OBJ.ToDec(linksTable.Rows(0)("SupplierTreeID"), Nothing))
                End If
            End If
            CreditInfo.Text = SilaPartyService.CreditInfo(Cs(), IdValue(CustomerTreeID))
            _contacts = SilaPartyService.LoadContacts(Cs(), _selectedId)
            ' Clearing the statement keeps the previous card's statement from appearing under this
            ' card.
            ContactsGrid.DataSource = _contacts : StatementGrid.DataSource = Nothing
            StatusLabel.Text = "تعديل بطاقة «" & PartyName.Text.Trim() & "». غيّر البيانات أو جهات الاتصال ثم التخزين (F10)."
            ' Uses the same constant and kind as ArchiveClick, so both refer to the same
            ' attachment set.
            Attachments.Bind(55555555L, _selectedId, PartyName.Text.Trim(), "party")
            ' With CRM available, the button is hidden only for cards with a supplier link and no
            ' customer link. For example, customer 0 and supplier 15 hides it, while customer 0
            ' and supplier 0 shows it.
            BtnCustomerFile.Visible = SilaCrmDesktop.Available() AndAlso (IdValue(CustomerTreeID) > 0 OrElse IdValue(SupplierTreeID) <= 0)
            ReloadPartyAccounts() : _partyLoadedId = _selectedId
        End Using
        ' Outside a reload, this load reports its own status; inside one, ReloadParties does it.
        If _partyReloadDepth = 0 Then AcceptPartyLoadedStatus()
    End Sub
    Private Sub AcceptPartyLoadedStatus()
        ' Reports only when the finished load is the selected card. An unknown save is reported
        ' again after loading so the status keeps warning.
        If _partyLoadedId <= 0 OrElse _partyLoadedId <> _selectedId Then Return
        SaveStatus.ReportLoaded()
        If _partySaveUnknown Then SaveStatus.ReportSaveUnknown(SaveStatus.BeginOperation())
    End Sub

    Private Shared Function IdText(ByVal value As Object) As String
        ' Null, DBNull, zero and negative ids all become blank text, matching IdValue's 0 for
        ' blank.
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Dim id As Long = Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture)
        Return If(id > 0, id.ToString(System.Globalization.CultureInfo.InvariantCulture), "")
    End Function

    ' معرّف سجل مختار؛ نص فارغ أو غير صالح يعني جديدًا أو حسابًا لم يُحدَّد بعد.
    Private Shared Function IdValue(ByVal editor As DevExpress.XtraEditors.TextEdit) As Long
        Dim id As Long
        ' Accepts only a positive invariant integer; for example, "", "abc" and "-5" all give 0.
        Return If(Long.TryParse((editor.Text & "").Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, id) AndAlso id > 0, id, 0)
    End Function

    Private Sub NewParty()
        ' Refuses while a save result is pending or unknown, so the form does not lose track of a
        ' record that may already exist.
        If _partySaveUnknown OrElse _partyKnownPending > 0 Then
            StatusLabel.Text = "تحقق من نتيجة الحفظ السابق أو أعد فتح البطاقة المحفوظة قبل بدء أخرى."
            Return
        End If
        Using save = SaveStatus.BeginLoading()
            _partyLoadedId = 0
            _selectedId = 0
            SavedPartyID = 0
            AccountsGrid.DataSource = Nothing
            PartyName.Text = "" : TaxNo.Text = "" : Email.Text = "" : Phone2.Text = "" : Note.Text = ""
            CustomerTreeID.Text = "" : CustomerName.Text = "" : SupplierTreeID.Text = "" : SupplierName.Text = ""
            CustomerBalance.Text = "" : SupplierBalance.Text = "" : CreditInfo.Text = ""
            _contacts = SilaPartyService.EmptyContacts() : ContactsGrid.DataSource = _contacts : StatementGrid.DataSource = Nothing : Attachments.Clear()
            BtnCustomerFile.Visible = False
            StatusLabel.Text = If(SilaSubLedgerSettings.IsEnabled(),
                "أدخل اسم البطاقة وبياناتها ثم التخزين (F10). من «حسابات البطاقة» اختر الاستخدام المالي المناسب.",
                "أدخل اسم الجهة واربط حساب العميل وحساب المورد (أو أنشئهما بـ +) ثم التخزين (F10).")
            PartyName.Focus()
        End Using
        ' Reported after the loading scope closes, so the clearing above does not count as edits.
        SaveStatus.ReportNew()
    End Sub

    Private Sub NewPartyClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnNew.Click
        NewParty()
    End Sub

    Private Sub SavePartyClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSave.Click
        Dim operation As SilaSaveStatusOperation = Nothing
        Try
            ' An uncertain earlier save blocks retries, because a retry could insert the card a
            ' second time.
            If _partySaveUnknown Then Throw New InvalidOperationException("نتيجة الحفظ السابق غير مؤكدة؛ لا تكرر الحفظ قبل التحقق.")
            ' Reopen path: the database already returned this id, so the form reopens it instead
            ' of saving again. For example, if Save returned 42 but the reload failed, the next
            ' F10 reloads 42 and, if it loads fully, sets SavedPartyID to 42.
            If _partyKnownPending > 0 Then
                If Not String.Equals(_partyKnownSource, Cs(), StringComparison.Ordinal) Then
                    Throw New InvalidOperationException("البطاقة محفوظة في شركتها الأصلية؛ عد إليها لفتحها دون إنشاء أخرى.")
                End If
                _partyLoadedId = 0 : ReloadParties(_partyKnownPending)
                If _partyLoadedId <> _partyKnownPending Then Throw New InvalidOperationException("لم تُفتح البطاقة المحفوظة كاملة بعد؛ لا تكرر الحفظ.")
                SavedPartyID = _partyKnownPending : _partyKnownPending = 0
                If ReturnSavedPartyOnSave Then DialogResult = DialogResult.OK : Close()
                Return
            End If
            ' Editing an existing card needs edit permission; a new card needs none beyond opening
            ' the form.
            If _selectedId > 0 AndAlso Not SilaPermissionEvaluator.CanExecuteLegacyField("ChEditHaraka", False) Then Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية تعديل الحركات.")
            ' Commits an in-progress contact cell edit so _contacts holds it before Save reads the
            ' table.
            ContactsView.CloseEditor() : ContactsView.UpdateCurrentRow()
            Dim saved As New SilaPartyRecord() With {.PartyID = _selectedId, .PartyName = PartyName.Text, .TaxNo = TaxNo.Text, .Email = Email.Text,
                .Phone2 = Phone2.Text, .Note = Note.Text, .CustomerTreeID = IdValue(CustomerTreeID), .SupplierTreeID = IdValue(SupplierTreeID)}
            ' Computed before Save overwrites _selectedId, so the history entry records insert
            ' versus update correctly.
            Dim inserted As Boolean = _selectedId = 0
            Dim sourceCompany As String = Cs()
            operation = SaveStatus.BeginOperation()
            Dim partyId As Long = SilaPartyService.Save(sourceCompany, saved, _contacts, UserNumber())
            ' From here on the id is known to exist, so it is recorded as pending before any later
            ' step can fail.
            _selectedId = partyId : _partyKnownPending = partyId : _partyKnownSource = sourceCompany : _partyLoadedId = 0
            ' If the active company changed during the save, the card belongs to the other
            ' company. Pending stays set, so a later click only tries to reopen it there.
            If Not String.Equals(sourceCompany, Cs(), StringComparison.Ordinal) Then Throw New InvalidOperationException("البطاقة محفوظة في شركتها الأصلية؛ عد إليها لفتحها دون إنشاء أخرى.")
            SaveStatus.ReportSaved(operation, "تم الحفظ")
            SetUserHistory(0, partyId, If(inserted, "إضافة بطاقة الأستاذ المساعد", "تعديل بطاقة الأستاذ المساعد"),
                (If(inserted, "إضافة بطاقة الأستاذ المساعد", "تعديل بطاقة الأستاذ المساعد")) & " [ " & partyId & " - " & saved.PartyName.Trim() & " ] حساب العميل: " & saved.CustomerTreeID & " حساب المورد: " & saved.SupplierTreeID & " عند الساعة: " & Now & " ")
            ' The saved record must load completely. Otherwise pending stays set and the next save
            ' click becomes a reopen.
            ReloadParties(partyId) : If _partyLoadedId <> partyId Then Throw New InvalidOperationException("البطاقة محفوظة، ولم يكتمل عرضها بعد. أعد فتحها دون إنشاء أخرى.")
            _partyKnownPending = 0
            StatusLabel.Text = "حُفظت البطاقة «" & saved.PartyName.Trim() & "»."
            SavedPartyID = partyId
            ' In VB's single-line If, both statements after Then run only when the flag is set.
            If ReturnSavedPartyOnSave Then DialogResult = DialogResult.OK : Close()
        Catch unknown As SilaPartySaveUnknownException
            ' An unknown outcome flags the form so nothing repeats the save until the result has
            ' been checked.
            _partySaveUnknown = True : SaveStatus.ReportSaveUnknown(operation)
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(unknown.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", unknown, "FrmParty.SavePartyClick", Me, unknown.Message, MessageBoxIcon.Warning, "")
        Catch ex As Exception
            ' State set before the failure is kept. If the failure came after Save returned,
            ' pending still holds the id for the reopen path.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmParty.SavePartyClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub DeletePartyClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDelete.Click
        ' Deleting is refused while a save is pending or uncertain, because the editors may not
        ' show that record.
        If _partySaveUnknown OrElse _partyKnownPending > 0 Then
            StatusLabel.Text = "تحقق من نتيجة الحفظ السابق أو أعد فتح البطاقة المحفوظة قبل حذفها."
            Return
        End If
        If _selectedId = 0 Then StatusLabel.Text = "اختر بطاقة من السجل أولًا." : Return
        Try
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("ChDeleteHaraka", False) Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية حذف الحركات.")
            End If
            Dim cardName = PartyName.Text.Trim()
            ' Only an explicit Yes continues; any other answer cancels.
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "هل تريد حذف البطاقة «" & cardName & "» وجميع حساباتها غير المستخدمة؟ إذا وُجدت حركة أو ارتباطات تبقى البطاقة وحساباتها محفوظة.", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
            Dim partyId As Long = _selectedId : SilaPartyService.Delete(Cs(), partyId, UserNumber())
            SetUserHistory(0, partyId, "حذف بطاقة الأستاذ المساعد", "حذف بطاقة الأستاذ المساعد [ " & partyId & " - " & cardName & " ] عند الساعة: " & Now & " ")
            ' After reloading, the form switches to a blank card so the deleted id is not left
            ' selected.
            ReloadParties(0) : NewParty() : StatusLabel.Text = "حُذفت البطاقة «" & cardName & "» وحساباتها غير المستخدمة."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmParty.DeletePartyClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub ReloadPartyAccounts()
        ' Lists the card's typed accounts only for a saved card with the link service active;
        ' otherwise the grid is unbound.
        Dim accountTable As DataTable = If(_selectedId > 0 AndAlso VelratoPartyLinkService.Active(), VelratoPartyLinkService.LoadPartyAccounts(Cs(), _selectedId), Nothing)
        If accountTable IsNot Nothing Then
            ' Rows whose type the user cannot pick are dropped. The ToList snapshot allows rows to
            ' be removed during the loop.
            For Each staleRow As DataRow In accountTable.Rows.Cast(Of DataRow)().ToList()
                If Not VelratoSubLedgerPickPolicy.CanPickType(SilaSubLedgerControlService.PartyTypePermission(Convert.ToString(staleRow("PartyType"), System.Globalization.CultureInfo.InvariantCulture))) Then
                    accountTable.Rows.Remove(staleRow)
                End If
            Next
        End If
        AccountsGrid.DataSource = accountTable
        ' The Balance column follows the user's ShowSarPay flag. If the user row lacks that
        ' column, visibility is left as it was.
        If UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("ShowSarPay") Then
            AccountsView.Columns.ColumnByFieldName("Balance").Visible = CDec(OBJ.ToDec(UserDr("ShowSarPay"), Nothing)) <> 0
        End If
    End Sub

    Private Sub AddPartyAccount(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddAccount.Click
        Try
            If Not VelratoPartyLinkService.Active() OrElse _selectedId <= 0 Then
                StatusLabel.Text = "خزّن بطاقة الأستاذ المساعد أولًا ثم أضف حسابها التحليلي."
                Return
            End If
            ' Offers each eligible general control the card is not yet linked under, compared by
            ' control TreeID.
            Dim existing As List(Of SilaPartyLinkInfo) = VelratoPartyLinkService.GetLinks(Cs(), _selectedId, False)
            Dim eligible As List(Of SilaSubLedgerControl) = VelratoPartyLinkService.EligibleControls(Cs(), VelratoSubLedgerPickRole.General, "", "").
                Where(Function(c) Not existing.Any(Function(l) l.ControlTreeID = c.TreeID)).ToList()
            If eligible.Count = 0 Then StatusLabel.Text = "للبطاقة حساب تحت كل حساب إجمالي مسموح." : Return
            Using picker As New FrmPartyControlPick() With {.Kind = FrmPartyControlPick.PickKind.Control, .PartyName = PartyName.Text}
                For Each one In eligible
                    picker.Items.Add(New FrmPartyControlPick.PickItem() With {.Key = one.TreeID, .Caption = one.DisplayName,
                        .TypeCaption = SilaSubLedgerControlService.PartyTypeCaption(one.PartyType)})
                Next
                If picker.ShowDialog(Me) <> DialogResult.OK Then Return
                Dim chosen = eligible.First(Function(c) c.TreeID = picker.ChosenKey)
                ' Creating or reusing the posting account under the chosen control is left to
                ' ResolvePostingAccount. The grid then refreshes and the accounts tab is selected.
                VelratoPartyLinkService.ResolvePostingAccount(Cs(), _selectedId, chosen.TreeID, chosen.PartyType, UserNumber())
            End Using
            ReloadPartyAccounts() : Tabs.SelectedTabPage = AccountsPage
            StatusLabel.Text = "أُضيف الحساب التحليلي إلى حسابات البطاقة."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmParty.AddPartyAccount", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ' فتح بطاقة الحساب الكاملة نفسها من نافذة الأستاذ المساعد بصلاحيات الحساب الترخيصية نفسها.
    Private Sub OpenFullAccount(ByVal sender As Object, ByVal e As EventArgs) Handles BtnFullAccount.Click, AccountsView.DoubleClick
        Try
            ' Shared by the button and by double-clicking the accounts grid. The account type maps
            ' to a permission that must allow creating that type before the full card opens.
            If Not VelratoPartyLinkService.Active() Then Return
            Dim account As DataRow = AccountsView.GetFocusedDataRow() : If account Is Nothing Then Return
            Dim partyType As String = Convert.ToString(account("PartyType"), System.Globalization.CultureInfo.InvariantCulture)
            Dim permission As String = SilaSubLedgerControlService.PartyTypePermission(partyType)
            If Not FrmSearchTree.CanCreateAccountType(permission) Then Return
            Dim treeId As Long = Convert.ToInt64(account("TreeID"), System.Globalization.CultureInfo.InvariantCulture)
            Using full As FrmAccountCard = SilaAccountScreens.CreateCard(permission)
                full.TempParentTreeID = Convert.ToInt64(account("TreeParentID"), System.Globalization.CultureInfo.InvariantCulture) : full.EntryLicensePermission = permission
                full.Name = "بطاقة الحساب الكاملة" : full.Text = "بيانات حساب " & SilaSubLedgerControlService.PartyTypeCaption(partyType)
                full.MinimizeBox = False : full.ForceEmployeeTab = String.Equals(partyType, "Employee", StringComparison.OrdinalIgnoreCase)
                ' The record is opened from the Shown event, after the card's own loading, with
                ' the whole tree shown first.
                AddHandler full.Shown, Sub()
                                           full.ShowAllTree.Checked = True : full.OpenArchiveRecord(treeId)
                                       End Sub
                full.ShowDialog(Me)
            End Using
            ' Refreshes afterwards, since names or balances may have changed in the full card.
            ReloadPartyAccounts()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmParty.OpenFullAccount", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub ArchiveClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnArchive.Click
        If _selectedId <= 0 Then StatusLabel.Text = "احفظ البطاقة أولًا ثم أضف مرفقاتها." : Return
        Try
            ' Rebinding after the archive closes refreshes the attachment list and, through
            ' CountChanged, the tab caption.
            SilaArchiveLauncher.Open(Me, 55555555L, _selectedId, PartyName.Text.Trim(), "party", False, Nothing) : Attachments.Bind(55555555L, _selectedId, PartyName.Text.Trim(), "party")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmParty.ArchiveClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub CustomerFileClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCustomerFile.Click
        If _selectedId <= 0 Then Return
        Try
            FrmCrmCustomerFile.OpenForParty(Me, _selectedId)
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmParty.CustomerFileClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ' زر مسح/إنشاء/اختيار في خانة الحساب التحليلي: المسح يفك الربط، والإنشاء ينشئ حسابًا جديدًا ويربطه.
    Private Sub CustomerButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CustomerName.ButtonClick
        AccountButton("Customer", e)
    End Sub
    Private Sub SupplierButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SupplierName.ButtonClick
        AccountButton("Supplier", e)
    End Sub

    Private Sub AccountButton(ByVal partyType As String, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        ' Delete unlinks by passing 0 to SetAccount, Plus creates and links a new account, and any
        ' other button opens the picker.
        Select Case e.Button.Kind
            Case DevExpress.XtraEditors.Controls.ButtonPredefines.Delete
                SetAccount(partyType, 0)
            Case DevExpress.XtraEditors.Controls.ButtonPredefines.Plus
                CreateAccount(partyType)
            Case Else
                PickAccount(partyType)
        End Select
    End Sub

    ' حسابات الإجمالي المخوّلة لنوع التحليل نفسه.
    Private Function Roots(ByVal partyType As String) As List(Of Long)
        ' Opens its own connection on each call. The list can be empty when no root is configured
        ' for the type.
        Using connection As New SqlConnection(Cs())
            connection.Open() : Return SilaPartyService.AccountRoots(connection, Nothing, partyType)
        End Using
    End Function

    Private Sub PickAccount(ByVal partyType As String)
        Using picker As New FrmSearchTree()
            Dim accountRoots As List(Of Long) = Roots(partyType)
            ' An empty root list leaves the picker unrestricted; in either case, only leaf child
            ' accounts can be chosen.
            If accountRoots.Count > 0 Then picker.AllowedAccountRoots = accountRoots.ToArray()
            picker.RequireLeafAccount = True
            picker.ChildOnly = True
            picker.ShowDialog(Me)
            ' TreeID 0 means the picker closed without a choice.
            If picker.TreeID = 0 Then Return
            SetAccount(partyType, picker.TreeID)
        End Using
    End Sub

    Private Sub CreateAccount(ByVal partyType As String)
        ' Prefers a configured control for the type. Otherwise it falls back to the first account
        ' root; with none, FirstOrDefault gives 0 and the method stops with a setup message.
        Dim control = SilaSubLedgerControlService.LoadControls(Cs()).FirstOrDefault(Function(c) c.PartyType = partyType)
        If control Is Nothing Then
            Dim parentId = Roots(partyType).FirstOrDefault()
            If parentId <= 0 Then StatusLabel.Text = "لم يُحدَّد حساب " & If(partyType = "Customer", "العملاء", "الموردين") & " الرئيسي. حدّده من «إعدادات دليل الحسابات»." : Return
            control = New SilaSubLedgerControl() With {.TreeID = parentId, .PartyType = partyType, .TreeName = Convert.ToString(OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & parentId.ToString(System.Globalization.CultureInfo.InvariantCulture), "TreeName"))}
        End If
        ' The new account is named from the card name; a result of 0 means nothing was created.
        Dim created As Long = FrmSearchTree.CreatePartyUnder(Me, control, PartyName.Text)
        If created > 0 Then SetAccount(partyType, created)
    End Sub

    ' تعبئة بيانات الربط للحساب المختار، وملء اسم البطاقة تلقائيًا عند تركها فارغة.
    Private Sub SetAccount(ByVal partyType As String, ByVal treeID As Long)
        Dim accountName As String = ""
        Dim balance As String = ""
        If treeID > 0 Then
            ' Reads "number - name" and the net of ma minus da for the account, skipping waiting
            ' and deleted entries.
            Dim table As DataTable = OBJ.GetDataTable("SELECT CONVERT(nvarchar(100),TreeNum)+N' - '+TreeName AS Name, (SELECT ISNULL(SUM(ISNULL(ma,0)-ISNULL(da,0)),0) FROM TblQaid WHERE TreeID=t.TreeID AND DocumentWait<>1 AND Del<>1) AS Net FROM TblTree t WHERE TreeID=" & treeID.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ' An unknown id returns early and leaves that side's previous values untouched,
            ' whereas treeID 0 clears them.
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return
            accountName = Convert.ToString(table.Rows(0)("Name"), System.Globalization.CultureInfo.InvariantCulture)
            Dim net As Decimal = Convert.ToDecimal(table.Rows(0)("Net"), System.Globalization.CultureInfo.InvariantCulture)
            ' The customer side shows net as is and the supplier side shows it negated. For
            ' example, a net of -300 shows 300.000 on a supplier link and -300.000 on a customer
            ' link.
            balance = (If(partyType = "Customer", net, -net)).ToString("n3", System.Globalization.CultureInfo.CurrentCulture)
        End If
        If partyType = "Customer" Then
            CustomerTreeID.Text = If(treeID > 0, treeID.ToString(System.Globalization.CultureInfo.InvariantCulture), "")
            ' Credit info is refreshed with the new id, including 0 on unlink; the supplier side
            ' has no credit info.
            CustomerName.Text = accountName : CustomerBalance.Text = balance : CreditInfo.Text = SilaPartyService.CreditInfo(Cs(), treeID)
        Else
            SupplierTreeID.Text = If(treeID > 0, treeID.ToString(System.Globalization.CultureInfo.InvariantCulture), "")
            SupplierName.Text = accountName : SupplierBalance.Text = balance
        End If
        ' Fills a blank card name from the account text after the first " - ". For example, "1203
        ' - Main Store" gives "Main Store".
        If PartyName.Text.Trim() = "" AndAlso accountName.Contains(" - ") Then PartyName.Text = accountName.Substring(accountName.IndexOf(" - ", StringComparison.Ordinal) + 3)
    End Sub

    Private Sub StatementClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnStatement.Click
        ShowStatement()
    End Sub

    ' الرقمان المربوطان الموجودان فعلًا في نطاق صلاحية البطاقة.
    Private Function LinkedAccounts() As List(Of Long)
        ' Only sides the user may see are counted. For example, with the supplier side denied, a
        ' linked supplier account is left out of the statement.
        Dim numbers As New List(Of Long)
        If _canCustomer AndAlso IdValue(CustomerTreeID) > 0 Then numbers.Add(IdValue(CustomerTreeID))
        If _canSupplier AndAlso IdValue(SupplierTreeID) > 0 Then numbers.Add(IdValue(SupplierTreeID))
        Return numbers
    End Function

    Private Sub ShowStatement()
        Try
            ' Party mode (a saved card with the link service active) reads the statement by party
            ' across all owned accounts. Otherwise the statement reads the linked customer and
            ' supplier ids.
            Dim partyMode As Boolean = _selectedId > 0 AndAlso VelratoPartyLinkService.Active()
            Dim linked As List(Of Long) = LinkedAccounts()
            If partyMode Then
                If VelratoPartyLinkService.OwnedTreeIds(Cs(), _selectedId).Count = 0 Then
                    StatusLabel.Text = "لا حسابات تحليلية لهذه البطاقة بعد؛ تُنشأ عند اختيارها في سند أو قيد." : Return
                End If
            ElseIf linked.Count = 0 Then
                StatusLabel.Text = "اربط حسابًا واحدًا على الأقل ثم اعرض الكشف." : Return
            End If
            Dim periodStart As Date? = DateValue(FromDate) : Dim periodEnd As Date? = DateValue(ToDate)
            ' Either bound may be empty; only when both are set must the start not come after the
            ' end.
            If periodStart.HasValue AndAlso periodEnd.HasValue AndAlso periodStart.Value > periodEnd.Value Then StatusLabel.Text = "حدد فترة صحيحة." : Return
            Dim result As DataTable = If(partyMode,
                SilaPartyService.LoadPartyStatement(Cs(), _selectedId, periodStart, periodEnd),
                SilaPartyService.LoadStatement(Cs(), linked, periodStart, periodEnd))
            StatementGrid.DataSource = result : Tabs.SelectedTabPage = StatementPage
            If partyMode Then
                ' Party-mode results can mix types and currencies, so closings are reported per
                ' group rather than as one net.
                StatusLabel.Text = "الكشف الموحد: سطور " & result.Rows.Count.ToString("n0", System.Globalization.CultureInfo.CurrentCulture) & ". " & GroupClosingsText(result, " | ")
            Else
                ' Melsavel is a running balance, so the last row holds the closing net. Positive
                ' means the party owes the company.
                Dim net As Decimal = If(result.Rows.Count = 0, 0D, Convert.ToDecimal(result.Rows(result.Rows.Count - 1)("Melsavel"), System.Globalization.CultureInfo.InvariantCulture))
                ' The sign chooses the wording. For example, -1250.5 shows as 1,250.500 under an
                ' English culture, worded as owed to the party.
                StatusLabel.Text = "الكشف الموحد: سطور " & result.Rows.Count.ToString("n0", System.Globalization.CultureInfo.CurrentCulture) & "، والرصيد الصافي " &
                    Math.Abs(net).ToString("n3", System.Globalization.CultureInfo.CurrentCulture) & If(net > 0, " على الجهة.", If(net < 0, " للجهة.", "."))
            End If
            SetUserHistory(0, _selectedId, "كشف موحد", "عرض الكشف الموحد للبطاقة [ " & _selectedId & " - " & PartyName.Text.Trim() & " ] عند الساعة: " & Now & " ")
        Catch ex As Exception
            ' Statement failures go only to the status label, without the error dialog that the
            ' other actions show.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmParty.ShowStatement", "تعذر تحميل الكشف: " & ex.Message)
        End Try
    End Sub

    ' إقفالات الأرصدة منفصلة لكل نوع حساب وعملة، بلا مقاصة تلقائية بينها.
    Private Shared Function GroupClosingsText(ByVal table As DataTable, ByVal separator As String) As String
        ' Needs the PartyType, CurrID, CurrName and Melsavel columns; with no rows or no PartyType
        ' column it returns empty text.
        If table Is Nothing OrElse table.Rows.Count = 0 OrElse Not table.Columns.Contains("PartyType") Then Return ""
        Dim values As New List(Of String)
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        ' Walking backwards, the first row seen for each type and currency pair is that group's
        ' last row, whose running balance is its closing. Inserting at the front orders groups by
        ' where their last row falls. For example, Customer/1 100, Supplier/1 -40, Customer/1 150
        ' lists the supplier -40, then the customer 150.
        For i As Integer = table.Rows.Count - 1 To 0 Step -1
            Dim currentRow As DataRow = table.Rows(i)
            Dim partyType As String = Convert.ToString(currentRow("PartyType"), System.Globalization.CultureInfo.InvariantCulture)
            Dim currencyName As String = Convert.ToString(currentRow("CurrName"), System.Globalization.CultureInfo.InvariantCulture)
            If seen.Add(partyType & "|" & Convert.ToString(currentRow("CurrID"), System.Globalization.CultureInfo.InvariantCulture)) Then
                Dim closing As Decimal = Convert.ToDecimal(currentRow("Melsavel"), System.Globalization.CultureInfo.InvariantCulture)
                values.Insert(0, SilaSubLedgerControlService.PartyTypeCaption(partyType) & If(currencyName = "", "", " (" & currencyName & ")") & ": " &
                    Math.Abs(closing).ToString("n3", System.Globalization.CultureInfo.CurrentCulture) & If(closing > 0, " على الجهة", If(closing < 0, " للجهة", "")))
            End If
        Next
        Return "الأرصدة منفصلة لكل نوع وعملة بلا مقاصة تلقائية: " & String.Join(separator, values) & "."
    End Function

    Private Shared Function DateValue(ByVal editor As DevExpress.XtraEditors.DateEdit) As Date?
        If editor.EditValue Is Nothing OrElse IsDBNull(editor.EditValue) Then Return Nothing
        ' The time of day is dropped so bounds compare as whole days.
        Return Convert.ToDateTime(editor.EditValue, System.Globalization.CultureInfo.InvariantCulture).Date
    End Function

    Private Sub StatementDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles StatementView.DoubleClick
        Dim row As DataRow = StatementView.GetFocusedDataRow()
        If row Is Nothing Then Return
        Dim treeID As Long = Convert.ToInt64(row("TreeID"), System.Globalization.CultureInfo.InvariantCulture)
        ' Rows without a positive TreeID, and users without movement-inquiry permission, get no
        ' drill-down.
        If treeID <= 0 OrElse Not SilaPermissionEvaluator.CanExecuteLegacyField("BarTreeHaraka", True) Then Return
        Using inquiry As New FrmTreeHaraka()
            inquiry.SelectedTreeID = treeID : inquiry.MinimizeBox = False : inquiry.ShowDialog(Me)
        End Using
    End Sub

    Private Sub PrintClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrint.Click
        Try
            ' Any tab other than the statement tab prints a register grid.
            If Tabs.SelectedTabPage Is StatementPage Then PrintStatement() Else PrintRegister()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.") : FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmParty.PrintClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub PrintStatement()
        ' Printing reuses the displayed statement and does not reload it; the copy detaches the
        ' report from the grid's table.
        Dim dt As DataTable = TryCast(StatementGrid.DataSource, DataTable)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then StatusLabel.Text = "اعرض الكشف الموحد أولًا." : Return
        Dim rpt As New RptTreeHaraka() : rpt.DataSource = dt.Copy()
        ' Report headings come from the first TblInfo row; with no row, the parameters keep their
        ' defaults.
        Dim infoTable As DataTable = OBJ.GetDataTable("SELECT * FROM TblInfo")
        If infoTable IsNot Nothing AndAlso infoTable.Rows.Count > 0 Then
            Dim info As DataRow = infoTable.Rows(0)
            rpt.Parameters("FatoraTitel").Value = Convert.ToString(info("Titel"), System.Globalization.CultureInfo.InvariantCulture)
            rpt.Parameters("FatoraSubTitel").Value = Convert.ToString(info("SubTitel"), System.Globalization.CultureInfo.InvariantCulture)
            rpt.Parameters("Adress").Value = Convert.ToString(info("Adress"), System.Globalization.CultureInfo.InvariantCulture)
            rpt.Parameters("FatoraTitel_2").Value = Convert.ToString(info("Titel_2"), System.Globalization.CultureInfo.InvariantCulture)
            rpt.Parameters("FatoraSubTitel_2").Value = Convert.ToString(info("SubTitel_2"), System.Globalization.CultureInfo.InvariantCulture)
            rpt.Parameters("Adress_2").Value = Convert.ToString(info("Adress_2"), System.Globalization.CultureInfo.InvariantCulture)
            rpt.Parameters("Note").Value = Convert.ToString(info("Note"), System.Globalization.CultureInfo.InvariantCulture)
        End If
        ' Net is the last row's running balance, the same closing figure ShowStatement reports.
        Dim net As Decimal = Convert.ToDecimal(dt.Rows(dt.Rows.Count - 1)("Melsavel"), System.Globalization.CultureInfo.InvariantCulture) : Dim dateText As String = ""
        Dim periodStart As Date? = DateValue(FromDate) : Dim periodEnd As Date? = DateValue(ToDate)
        ' A missing bound prints as "-", and no period text is added when both bounds are empty.
        If periodStart.HasValue OrElse periodEnd.HasValue Then dateText = " | من تاريخ: " & If(periodStart.HasValue, periodStart.Value.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture), "-") & " - إلى تاريخ: " & If(periodEnd.HasValue, periodEnd.Value.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture), "-")
        rpt.Parameters("ReportTitel").Value = "الكشف الموحد للعميل والمورد"
        rpt.Parameters("Header").Value = "الكشف الموحد - " & PartyName.Text.Trim() & dateText
        If dt.Columns.Contains("PartyType") Then
            ' With exactly one type and currency group, the net is printed. With more than one
            ' group, no single net is printed and the footer lists each group's closing.
            Dim closingCount As Integer = dt.Rows.Cast(Of DataRow)().Select(Function(r) Convert.ToString(r("PartyType"), System.Globalization.CultureInfo.InvariantCulture) & "|" & Convert.ToString(r("CurrID"), System.Globalization.CultureInfo.InvariantCulture)).Distinct().Count()
            rpt.Parameters("TreeMelsavel").Value = If(closingCount = 1, CObj(net), Nothing)
            rpt.Parameters("Footer").Value = GroupClosingsText(dt, vbCrLf)
        Else
            rpt.Parameters("TreeMelsavel").Value = net
            rpt.Parameters("Footer").Value = "الرصيد الصافي : [ " & Math.Abs(net).ToString("n3", System.Globalization.CultureInfo.CurrentCulture) & " ] " & Convert.ToString(SysCurrName, System.Globalization.CultureInfo.InvariantCulture) & If(net > 0, " على الجهة", If(net < 0, " للجهة", "")) & vbCrLf & "حساب العميل: " & CustomerName.Text & vbCrLf & "حساب المورد: " & SupplierName.Text
        End If
        rpt.Parameters("UserName").Value = UserCaption
        rpt.DisplayName = "الكشف الموحد للعميل والمورد" : rpt.CreateDocument()
        Using viewer As New FrmReport() : viewer.docViewer.DocumentSource = rpt : viewer.docViewer.Refresh()
            viewer.DocumentTitel = "الكشف الموحد للعميل والمورد" : viewer.ShowDialog(Me)
        End Using
        SetUserHistory(0, _selectedId, "طباعة كشف موحد", "طباعة الكشف الموحد للبطاقة [ " & _selectedId & " - " & PartyName.Text.Trim() & " ] عند الساعة: " & Now & " ")
    End Sub

    Private Sub PrintRegister()
        ' The printing system and its link are disposed after the preview closes.
        Using printing As New DevExpress.XtraPrinting.PrintingSystem(), link As New DevExpress.XtraPrinting.PrintableComponentLink(printing)
        printing.Links.Add(link)
        ' The contacts tab prints contacts; every other tab prints the main register grid.
        Dim selected As DevExpress.XtraGrid.GridControl = If(Tabs.SelectedTabPage Is ContactsPage, ContactsGrid, Grid) : link.Component = selected
        SilaGridPrint.PrepareRightToLeft(link) : link.RightToLeftLayout = True
        Dim frame As New VelratoReportFrameInfo() With {.Title = "البطاقات الموحدة للعملاء والموردين", .PrintedBy = Convert.ToString(UserCaption), .PrintedAt = Now}
        ' The frame writes the tab name and the grid's active filter into the report header.
        frame.AddFilter("القائمة", Tabs.SelectedTabPage.Text) : frame.AddGridFilter(selected) : VelratoReportFrame.Apply(link, frame)
        printing.ExportOptions.PrintPreview.DefaultFileName = "البطاقات الموحدة" : link.CreateDocument()
        Using viewer As New FrmReport() : viewer.docViewer.DocumentSource = link : viewer.docViewer.Refresh()
            viewer.DocumentTitel = "البطاقات الموحدة للعملاء والموردين" : viewer.ShowDialog(Me)
        End Using
        End Using
        ' Logged after the preview closes, with card id 0 because the register spans all cards.
        SetUserHistory(0, 0, "طباعة البطاقات الموحدة", "طباعة " & Tabs.SelectedTabPage.Text & " عند الساعة: " & Now & " ")
    End Sub

    ' المقاصة تنشئ قيدًا مسودة يراجعه المحاسب ويرحّله؛ لا تغيّر رصيدًا في البطاقة.
    Private Shared Function CanOpenJournal() As Boolean
        ' A user number of 0 passes without checking the flag; otherwise the BarQaidMaly column
        ' must exist and be nonzero.
        If CLng(OBJ.ToDec(User, Nothing)) = 0 Then Return True
        Return UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("BarQaidMaly") AndAlso CDec(OBJ.ToDec(UserDr("BarQaidMaly"), Nothing)) <> 0
    End Function

    Private Function PickJournalSheet() As Long
        ' Returns 0 when no journal sheet exists, that sheet when there is exactly one, -1 when
        ' the user cancels the search, and otherwise the chosen SheetID.
        Dim sheets As DataTable = FendaTraedAssetPostingService.QaidSheetsTable()
        If sheets Is Nothing OrElse sheets.Rows.Count = 0 Then Return 0
        If sheets.Rows.Count = 1 Then Return Convert.ToInt64(sheets.Rows(0)("SheetID"), System.Globalization.CultureInfo.InvariantCulture)
        Using finder As New FrmSearch()
            finder.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet " &
                           "WHERE ISNULL(Del,0)<>1 AND DocumentType=11 AND ISNULL(TblNoName,'')<>'' ORDER BY SheetID"
            finder.ShowDialog(Me)
            Return If(finder.ReturnedNo = 0, -1, finder.ReturnedNo)
        End Using
    End Function

    Private Function UserCostCenter() As Long
        If UserDr Is Nothing OrElse Not UserDr.Table.Columns.Contains("ChangeTreeCost") OrElse
           Not UserDr.Table.Columns.Contains("TreeCostID") Then Return 0
        ' A fixed cost center applies only when ChangeTreeCost is 0; otherwise 0 leaves the cost
        ' center unset.
        Return If(CDec(OBJ.ToDec(UserDr("ChangeTreeCost"), Nothing)) = 0, CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing)), 0)
    End Function

    Private Sub OffsetClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOffset.Click
        Try
            If _selectedId = 0 Then StatusLabel.Text = "احفظ البطاقة أولًا ثم المقاصة." : Return
            If Not CanOpenJournal() Then Throw New UnauthorizedAccessException("المقاصة قيد مالي؛ ليس لديك صلاحية القيود المالية.")
            Dim customerId As Long = IdValue(CustomerTreeID)
            Dim supplierId As Long = IdValue(SupplierTreeID)
            ' The service proposes a ceiling amount for offsetting the two accounts, dated today
            ' in the system currency.
            Dim proposal As SilaPartyOffsetProposal = SilaPartyService.ProposeOffset(Cs(), customerId, supplierId, Date.Today, OBJ.ToDec(SysCurrID, Nothing))
            If Not proposal.CanOffset Then
                StatusLabel.Text = proposal.Reason
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, proposal.Reason, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            ' The default text is formatted invariant with "0.###", so it parses back unchanged.
            Dim amountText As String = DevExpress.XtraEditors.XtraInputBox.Show(
                "رصيد العميل المدين: " & proposal.CustomerBalance.ToString("n3", System.Globalization.CultureInfo.CurrentCulture) & vbCrLf &
                "رصيد المورد الدائن: " & proposal.SupplierBalance.ToString("n3", System.Globalization.CultureInfo.CurrentCulture) & vbCrLf &
                "مبلغ المقاصة (لا يزيد عن " & proposal.Amount.ToString("n3", System.Globalization.CultureInfo.CurrentCulture) & "):",
                "مقاصة — " & PartyName.Text.Trim(), proposal.Amount.ToString("0.###", System.Globalization.CultureInfo.InvariantCulture))
            If String.IsNullOrWhiteSpace(amountText) Then Return
            Dim amount As Decimal
            ' Tries invariant parsing without group separators first, then the current culture.
            ' For example, "1200.5" passes the first attempt, and "1,200.5" under an English
            ' culture passes the second.
            If Not Decimal.TryParse(amountText.Trim(), System.Globalization.NumberStyles.Number And Not System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, amount) AndAlso
               Not Decimal.TryParse(amountText.Trim(), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.CurrentCulture, amount) Then
                Throw New ArgumentException("أدخل مبلغًا صحيحًا.")
            End If
            ' Rounded to three decimals before the range check. For example, with a ceiling of
            ' 1200.5, 1200.5004 rounds to 1200.5 and passes, while 0 and 1200.501 are rejected.
            amount = Math.Round(amount, 3)
            If amount <= 0 OrElse amount > proposal.Amount Then
                Throw New ArgumentException("مبلغ المقاصة يجب أن يكون أكبر من صفر ولا يزيد عن " & proposal.Amount.ToString("n3", System.Globalization.CultureInfo.CurrentCulture) & ".")
            End If
            Dim sheetId As Long = PickJournalSheet()
            ' 0 means there is no sheet to post into. -1 means the user cancelled, which returns
            ' without a message.
            If sheetId = 0 Then Throw New InvalidOperationException("لا يوجد دفتر قيود مالية. أنشئ دفتر قيد من شاشة الدفاتر أولًا.")
            If sheetId < 0 Then Return
            Dim offsetNote As String = "مقاصة بين حساب العميل وحساب المورد للجهة: " & PartyName.Text.Trim()
            Dim post As FendaTraedAssetPostResult = FendaTraedAssetPostingService.PostJournal(
                SilaPartyService.OffsetLines(customerId, supplierId, amount, UserCostCenter(), offsetNote), Date.Today, offsetNote, 1, sheetId, False)
            If Not post.Success Then Throw New InvalidOperationException(post.ErrorMessage)
            SetUserHistory(0, post.QaidID, "مقاصة بطاقة الأستاذ المساعد",
                "إنشاء قيد مقاصة مسودة رقم [ " & post.QaidID & " ] بمبلغ " & amount.ToString("n3", System.Globalization.CultureInfo.InvariantCulture) &
                " للبطاقة [ " & _selectedId & " - " & PartyName.Text.Trim() & " ] عند الساعة: " & Now & " ")
            StatusLabel.Text = "أُنشئ قيد المقاصة مسودة. راجعه في شاشة القيد ورحّله؛ لا يتغير أي رصيد قبل الترحيل."
            ' The journal opens on the new entry, and the card reloads after the journal closes to
            ' show any change.
            Using journal As New FrmQaidMaly()
                journal.FormType_Number = 11
                journal.DocumentType_Sheet = CInt(post.DocumentType) : journal.SelectedQaidID = post.QaidID
                journal.ShowDialog(Me)
            End Using : ReloadParties(_selectedId)
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmParty.OffsetClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ' DELETE يحذف جهة الاتصال المختارة من الشبكة دون تخزين مستقل.
    Private Sub ContactsKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ContactsView.KeyDown
        ' Acts only on a data row and outside cell editing, so Delete inside a cell editor still
        ' deletes text.
        If e.KeyCode = Keys.Delete AndAlso ContactsView.FocusedRowHandle >= 0 AndAlso Not ContactsView.IsEditing Then
            Dim countBefore As Integer = ContactsView.DataRowCount : ContactsView.DeleteRow(ContactsView.FocusedRowHandle)
            ' Edited is reported only if a row was actually removed.
            If ContactsView.DataRowCount <> countBefore Then SaveStatus.ReportEdited()
            e.Handled = True
        End If
    End Sub

    Private Sub PartyFormKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        ' Shortcuts go through PerformClick, so they pass the same checks as the buttons. F5
        ' reloads while keeping the current card, and Escape closes without a prompt.
        Select Case e.KeyCode
            Case Keys.Escape : Close()
            Case Keys.F10 : e.Handled = True : BtnSave.PerformClick()
            Case Keys.F11 : e.Handled = True : BtnDelete.PerformClick()
            Case Keys.F1 : e.Handled = True : BtnNew.PerformClick()
            Case Keys.F12 : e.Handled = True : BtnPrint.PerformClick()
            Case Keys.F6 : e.Handled = True : BtnStatement.PerformClick()
            Case Keys.F5 : e.Handled = True : ReloadParties(_selectedId)
            Case Keys.F7 : e.Handled = True : BtnCustomerFile.PerformClick()
        End Select
    End Sub
End Class
