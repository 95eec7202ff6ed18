' Runs a user-account card: shared layout helpers style the designer controls, the load handlers
' prepare schemas and the company identity stamp, and the operator picks, edits, saves or deletes
' a user. Picking a user resets the card, reads the user's edit stamp, fills the fields from one
' data row, then reads the stamp again and accepts the record only if both reads agree. Save and
' delete pass the company, user and role stamps to the native permission calls.
' NativeWritesBlocked and those stamps gate Save, Delete, the revalidation done on activation and
' the services status tab. Side regions manage the optional branch row, the hospital doctor fields
' and a read-only view of the user's web and AI seats.
Imports DevExpress
Imports DevExpress.XtraGrid.Views.Base
Imports System.Data.SqlClient
Public Class FrmUser
    ''' <summary>
    ''' Nothing in this class reads or writes this property; any use is outside it.
    ''' </summary>
    Public Property Frm_load As Long = 0

    'User card permission identity
    Private NativeCompanyStamp As SilaPermissionCompanyEditStamp
    ''' <summary>
    ''' Set only after a load whose two stamp reads agree, or from a committed save. Nothing means
    ''' the card holds a new record, and its UserNo must match the visible UserNo before an update
    ''' or delete is accepted.
    ''' </summary>
    Private NativeUserStamp As SilaPermissionUserEditStamp
    ''' <summary>
    ''' Set by the group picker or TryBindPrimaryGroup and passed into the save. New and clearing
    ''' the group both reset it to Nothing.
    ''' </summary>
    Private SelectedPrimaryRoleStamp As SilaPermissionRoleEditStamp
    ''' <summary>
    ''' Turned on by a failed company or user load, an unknown commit, a committed save or delete;
    ''' turned off by New and by a verified load. While on it disables Delete, skips the activation
    ''' recheck and makes the services frame check fail.
    ''' </summary>
    Private NativeWritesBlocked As Boolean

    ' Query-backed comboboxes act as their own loading guard.
    Private _userMedicalLoading As Boolean

    ' Record load, save, delete, and autocommit cross async reader callbacks.
    Private _cardLoaded As Boolean
    ''' <summary>
    ''' Raised by the save and load wrappers and restored to its previous value afterwards, so a
    ''' load nested inside a save leaves the flag raised until the save finishes.
    ''' </summary>
    Private _cardBusy As Boolean
    ''' <summary>
    ''' Stops FrmUser_Activated from re-entering itself; a reload can show message boxes, and
    ''' closing one activates the form again.
    ''' </summary>
    Private _freshnessChecking As Boolean

    ' Preset group for the virtual-account entry point.
    Private _presetGroupNo As Long
    Private _presetGroupName As String = String.Empty

    ' Hospital visibility is resolved once for this session.
    Private _hospitalShown As Boolean

    ' The branch row stays out of the layout when disabled in settings.
    Private _branchRowWanted As Boolean
    ''' <summary>
    ''' Current state of the branch row, compared by SyncBranchRow so the layout is resized only on
    ''' a real change.
    ''' </summary>
    Private _branchRowOpen As Boolean
    ''' <summary>
    ''' Becomes True only after a successful schema check; a False value is checked again on the
    ''' next call.
    ''' </summary>
    Private _branchSchemaReady As Boolean
    ''' <summary>
    ''' Mirrors whether the branch row is shown. When it is set, the save first copies the branch's
    ''' default cost centre into TreeCostID.
    ''' </summary>
    Private _branchReplacesCostCenter As Boolean

#Region "User Card Layout"

    ''' <summary>
    ''' Adds 38 to the rows' summed height; for example three 40-pixel rows (120) give a group
    ''' height of 158.
    ''' </summary>
    Private Shared Function GroupHeight(ByVal rowsTotal As Integer) As Integer
        ' Group border plus caption plus rows.
        Return 38 + rowsTotal
    End Function

    ''' <summary>
    ''' The resource holds SVG markup as a string; it is turned into UTF-8 bytes and parsed from a
    ''' memory stream. A missing key makes GetString return Nothing, and GetBytes then throws.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Gives each tab page a 4-pixel padding, scrolling for content taller than the page, and an
    ''' 18-pixel SVG icon read from the resources.
    ''' </summary>
    Private Shared Sub ConfigurePage(ByVal page As DevExpress.XtraTab.XtraTabPage, ByVal name As String, ByVal caption As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New System.Windows.Forms.Padding(4)
        page.AutoScroll = True
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    ''' <summary>
    ''' The caption font is applied only because UseFont is set; without that flag the control keeps
    ''' its default caption font.
    ''' </summary>
    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Lays out a four-column grid of label and input pairs: two 120-pixel label columns and two
    ''' inputs that share the spare width equally. It only adds styles, so the table must not have
    ''' styles already. With rowHeights {32, 32, 32} the table gets RowCount 4: three fixed rows and
    ''' a final 100% filler row.
    ''' </summary>
    Private Shared Sub NewMasterGrid(ByVal table As System.Windows.Forms.TableLayoutPanel, ByVal name As String, ByVal rowHeights As Integer())
        ' Fixed narrow label and input shares keep normal resized forms stable.
        table.Name = name
        table.Dock = System.Windows.Forms.DockStyle.Fill
        table.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        table.ColumnCount = 4
        table.RowCount = rowHeights.Length + 1
        table.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        table.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        table.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        table.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        For Each height As Integer In rowHeights
            table.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, height))
        Next
        ' Keep rows top-aligned instead of distributing spare height across them.
        table.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    End Sub

    ''' <summary>
    ''' Far alignment places the caption against the side of its cell next to the input. Vertical
    ''' auto-size lets a long caption grow taller instead of wider, so the fixed 120-pixel column
    ''' stays the same width.
    ''' </summary>
    Private Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        ' Narrow grid cell.
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Same setup as ConfigureLabel except Near alignment and word wrapping, so a long value grows
    ''' downward within its cell.
    ''' </summary>
    Private Shared Sub ConfigureValueLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        ' Current state wraps so word zoom cannot clip critical information.
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Any BaseEdit gets its name, Fill docking and margins. Only TextEdit-derived editors also
    ''' lose AutoHeight, so they stretch to the fixed row height and their text is centred both
    ''' ways.
    ''' </summary>
    Private Shared Sub ConfigureEditor(ByVal editor As DevExpress.XtraEditors.BaseEdit, ByVal name As String)
        ' text readability: controls use the column width.
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Dim textEdit As DevExpress.XtraEditors.TextEdit = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If textEdit IsNot Nothing Then
            textEdit.Properties.AutoHeight = False
            textEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            textEdit.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            textEdit.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces the default buttons with a Delete and a Combo button; each ButtonClick handler
    ''' checks for the Delete button first. HideTextEditor blocks typing, and the KeyDown and Click
    ''' handlers act only while the style is not Standard.
    ''' </summary>
    Private Shared Sub ConfigurePicker(ByVal editor As DevExpress.XtraEditors.ComboBoxEdit, ByVal name As String, ByVal hint As String)
        ' Opening is clicking, never typing.
        ConfigureEditor(editor, name)
        editor.EnterMoveNextControl = True
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete),
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        editor.ToolTip = hint
    End Sub

    ''' <summary>
    ''' The "CLEAR" tag is the marker BtnNew_Click passes to ClearControls, so these hidden ids are
    ''' reset together with the visible fields.
    ''' </summary>
    Private Shared Sub ConfigureHiddenId(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal name As String)
        ' Server fields stay present for code while the card stays free of raw ids.
        editor.Name = name
        editor.Visible = False
        editor.TabStop = False
        editor.Properties.ReadOnly = True
        ' Every id is one the save writes, so «جديد» clears it.
        editor.Tag = "CLEAR"
    End Sub

    ''' <summary>
    ''' With AutoWidth off and Fill docking, the switch takes the full cell width, not the width of
    ''' its caption.
    ''' </summary>
    Private Shared Sub ConfigureToggle(ByVal toggle As DevExpress.XtraEditors.ToggleSwitch, ByVal name As String, ByVal caption As String)
        ' The caption is set on both sides, so on-off swapping never loses it.
        toggle.Name = name
        toggle.Properties.OnText = caption
        toggle.Properties.OffText = caption
        toggle.Properties.AutoWidth = False
        toggle.Dock = System.Windows.Forms.DockStyle.Fill
        toggle.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        ' A caption toggle has no text to type, so it stays out of the tab order
        toggle.TabStop = False
    End Sub

    ''' <summary>
    ''' Builds a one-row, two-column table: the editor takes all spare width and the companion
    ''' button gets a fixed 28-pixel column.
    ''' </summary>
    Private Shared Sub ConfigureCell(ByVal cell As System.Windows.Forms.TableLayoutPanel, ByVal name As String)
        ' A shared cell keeps a companion button attached to its editor.
        cell.Name = name
        cell.Dock = System.Windows.Forms.DockStyle.Fill
        cell.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        cell.Padding = New System.Windows.Forms.Padding(0)
        cell.ColumnCount = 2
        cell.RowCount = 1
        cell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        cell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        cell.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    End Sub

    ''' <summary>
    ''' Unlike LoadSvg, the image is read as a ready SvgImage object, so the cast throws if the
    ''' resource has another type. TabStop is off so keyboard navigation stays on the editors.
    ''' </summary>
    Private Shared Sub ConfigureCellButton(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal hint As String, ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal resourceKey As String)
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = System.Windows.Forms.DockStyle.Fill
        button.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImage = CType(resources.GetObject(resourceKey), DevExpress.Utils.Svg.SvgImage)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        button.TabStop = False
    End Sub

    ''' <summary>
    ''' Each command docks to the right at a fixed 51 by 41 size with a 24-pixel icon; the name goes
    ''' into the tooltip and the accessible name because the button shows no text.
    ''' </summary>
    Private Shared Sub ConfigureIconCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        ' Accessible command controls keep their names while remaining icon-only.
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.Size = New System.Drawing.Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        button.TabStop = False
    End Sub

#End Region

    ''' <summary>
    ''' The order matters: schemas, hospital visibility and branch layout come first, then the
    ''' company stamp. Only after that is _cardLoaded set, so a preset applied below, or any later
    ''' PresetPrimaryGroup call, binds against the loaded company stamp.
    ''' </summary>
    Private Sub FrmUser_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SilaShiftService.EnsureShiftSchema()
        SetHospitalUserControls()
        ApplyBranchControls()
        LoadNativeCompanyContext()
        _cardLoaded = True
        If NativeCompanyStamp IsNot Nothing Then
            SetUserStatus("أدخل اسم المستخدم وكلمة المرور واختر المجموعة، ثم التخزين (F10). لقراءة مستخدم موجود اختره من خانة الاسم.")
        End If

        ' A preset group arrived before the card loaded; apply it now.
        If _presetGroupNo > 0 Then
            ' The pending values are copied and cleared before applying, so the preset is used
            ' once even if binding fails and shows a message.
            Dim presetNo As Long = _presetGroupNo
            Dim presetName As String = _presetGroupName
            _presetGroupNo = 0
            _presetGroupName = String.Empty
            ApplyPrimaryGroupPreset(presetNo, presetName)
        End If
        ' Resizes the branch row only if its wanted state differs from the current one; otherwise
        ' the call does nothing.
        SyncBranchRow()
        SyncServicesRailButton()
        UserName.Select()
    End Sub

    ''' <summary>
    ''' Reading the company stamp is the only step here that can fail. On failure the card shows the
    ''' reason in the status label and in a message box, and writes stay blocked. On success only
    ''' Save is enabled; NativeWritesBlocked is left as it was, and BtnNew_Click clears it before
    ''' calling this.
    ''' </summary>
    Private Sub LoadNativeCompanyContext()
        ' The card proves company identity before it accepts a write.
        Dim companyFailure As String = String.Empty
        NativeCompanyStamp = SilaPermissionV2Repository.TryLoadCompanyEditStampNative(companyFailure)
        If NativeCompanyStamp Is Nothing Then
            NativeWritesBlocked = True
            BtnSave.Enabled = False
            SetUserStatus("التخزين معطل: " & companyFailure)
            DevExpress.XtraEditors.XtraMessageBox.Show(companyFailure, "المستخدم", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            BtnSave.Enabled = True
        End If
        SyncDeleteButton()
    End Sub

    ''' <summary>
    ''' Drops the user stamp and blocks writes. The fields already filled stay on screen but cannot
    ''' be saved or deleted until the operator picks the user again or presses New.
    ''' </summary>
    Private Sub RejectNativeUserLoad()
        ' Compatibility rows cannot satisfy identity and version on first load.
        NativeUserStamp = Nothing
        NativeWritesBlocked = True
        BtnSave.Enabled = False
        SyncDeleteButton()
        DevExpress.XtraEditors.XtraMessageBox.Show("تعذر تحميل بيانات المستخدم بهوية وإصدار ثابتين. أعد اختيار المستخدم؛ لم يتغير شيء في قاعدة البيانات.", "المستخدم", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Raising _cardBusy keeps FrmUser_Activated from reloading the record in the middle of a save,
    ''' including while the save shows its own dialogs.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Dim previousBusy As Boolean = _cardBusy
        _cardBusy = True
        Try
            SaveUserCard()
        Finally
            _cardBusy = previousBusy
        End Try
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order: required text, hospital fields, company stamp, then agreement
    ''' between the user stamp and the visible number. Only then is the confirmation shown and the
    ''' native save called. Each refusal exits before anything is written.
    ''' </summary>
    Private Sub SaveUserCard()

        If UserName.Text.Trim = "" Or UserPassword.Text.Trim = "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show("الـرجـاء الـتأكـد مـن إخـتـيـار كـافـة البـيانـات", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim hospitalFailure As String = ""
        ' This check may also rewrite DocNo and DocName (set to zero and empty when the user is
        ' not a doctor) before the values are saved.
        If Not TryPrepareHospitalUserFields(hospitalFailure) Then
            DevExpress.XtraEditors.XtraMessageBox.Show(hospitalFailure, "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' A proven user card must stay bound to the proven company.
        If NativeWritesBlocked OrElse NativeCompanyStamp Is Nothing Then
            SetUserStatus("لا يمكن الحفظ الآن: لم تتأكد البطاقة من هوية قاعدة الشركة أو من نتيجة الحفظ السابقة. اضغط «جديد» (F1) أو اختر المستخدم من جديد ثم احفظ.")
            DevExpress.XtraEditors.XtraMessageBox.Show("لا يمكن الحفظ الآن: لم تتأكد البطاقة من هوية قاعدة الشركة أو من نتيجة الحفظ السابقة. اضغط «جديد» (F1) أو اختر المستخدم من جديد ثم احفظ.", "المستخدم", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' A visible database number is accepted only with that database stamp.
        Dim isUpdate As Boolean = NativeUserStamp IsNot Nothing
        If isUpdate AndAlso NativeUserStamp.UserNo <> CLng(TelvaBexModule.OBJ.ToDec(UserNo.Text, Nothing)) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("تغير رقم المستخدم المعروض. أعد فتح المستخدم قبل الحفظ.", "المستخدم", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' A non-zero number without a stamp means the fields were never verified by a load, so a
        ' new-record save is refused.
        If Not isUpdate AndAlso TelvaBexModule.OBJ.ToDec(UserNo.Text, Nothing) <> 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("أعد تحميل المستخدم قبل تعديله؛ لم يتغير شيء.", "المستخدم", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' For a new record the short-circuit skips the confirmation; updates ask first, with No as
        ' the default button.
        If Not isUpdate OrElse DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد تأكـيـد الـتـعـديـل ؟", "تأكيد الـتـعـديـل", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> DialogResult.No Then

            ' Branch replaces cost centre when branches are enabled
            SyncCostCenterFromBranch()

            Dim operation As SilaSaveStatusOperation = SaveStatus.BeginOperation()
            ' User-card native save: identity, role edit stamp, active role.
            Dim userWrite As SilaPermissionUserWriteResult = TelvaBexModule.OBJ.SavePermissionUserNative(Me, NativeCompanyStamp, NativeUserStamp, SelectedPrimaryRoleStamp, CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)))
            ' An unknown outcome may have committed, so it is reported as unknown rather than
            ' failed, and writes stay blocked until the record is reopened.
            If userWrite.CommitOutcomeUnknown Then
                SaveStatus.ReportSaveUnknown(operation)
                NativeWritesBlocked = True
                SyncDeleteButton()
                FrmVelratoErrorDetails.ShowResultFailure("تعذر تأكيد الحفظ. أعد فتح السجل قبل إعادة المحاولة.", userWrite.ErrorMessage, "FrmUser.SaveUserCard", Me, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf Not userWrite.Committed Then
                ' The failure code is turned into a message that also marks whether the user or
                ' the role stamp was stale, and that choice decides which recovery runs below.
                Dim staleUser As Boolean = False
                Dim staleRole As Boolean = False
                Dim failureText As String = DescribeUserSaveFailure(userWrite.DiagnosticCode, userWrite.ErrorMessage, staleUser, staleRole)
                If staleUser AndAlso isUpdate Then
                    ' Try to load the record again to display latest data
                    If LoadUserByNumber(NativeUserStamp.UserNo, UserName.Text.Trim()) Then
                        failureText &= " أُعيدت قراءته بقيمه الحالية ولم تُحفظ تعديلاتك؛ راجع ثم احفظ من جديد."
                    Else
                        SetUserStatus(failureText & " تعذرت إعادة قراءته؛ اختر المستخدم من جديد.")
                        Exit Sub
                    End If
                ElseIf staleRole Then
                    ' Attempt binding to the latest role information again
                    Dim roleNumber As Long = CLng(TelvaBexModule.OBJ.ToDec(GroupNo.Text, Nothing))
                    Dim bindFailure As String = String.Empty
                    If roleNumber > 0 AndAlso TryBindPrimaryGroup(roleNumber, GroupName.Text, bindFailure) Then
                        failureText &= " أُعيدت قراءة المجموعة؛ راجع ثم احفظ من جديد."
                    Else
                        SelectedPrimaryRoleStamp = Nothing
                        failureText &= " اختر المجموعة من القائمة من جديد ثم احفظ."
                    End If
                End If
                SetUserStatus(failureText)
                FrmVelratoErrorDetails.ShowFailureWithSeverity(failureText, New InvalidOperationException(userWrite.ErrorMessage), "FrmUser.SaveUserCard", Me, userWrite.DiagnosticCode, MessageBoxIcon.Exclamation, "")
                Exit Sub
            Else
                ' Writes are blocked before the refresh steps, so an exception in any of them
                ' leaves the card blocked. Only after the history entry is written does the block
                ' fall back to NeedsRefresh.
                NativeWritesBlocked = True
                NativeUserStamp = userWrite.NativeStamp

                ' The user was saved — history and card refresh must not turn that into a save failure.
                Try
                    UserNo.Text = userWrite.UserNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    SaveStatus.ReportSaved(operation, "تم الحفظ")
                    TelvaBexModule.SetUserHistory(0, 0, If(isUpdate, "تعديل مستخدم", "إضافة مستخدم"), "حفظ المستخدم [ " & UserName.Text.Trim & " ] عند الساعة: " & Now)
                    NativeWritesBlocked = userWrite.NeedsRefresh
                    SyncDeleteButton()
                    If userWrite.NeedsRefresh Then
                        FrmVelratoErrorDetails.ShowResultFailure("تم الحفظ. أعد فتح السجل لتحديث العرض.", userWrite.ErrorMessage, "FrmUser.SaveUserCard", Me, MessageBoxIcon.Information)
                    End If
                Catch
                    DevExpress.XtraEditors.XtraMessageBox.Show("التُزم حفظ المستخدم رقم " & userWrite.UserNo.ToString(System.Globalization.CultureInfo.InvariantCulture) & "، لكن تعذر تحديث البطاقة. أعد فتح هذا المستخدم ولا تكرر الحفظ.", "حفظ ملتزم", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
                ' Runs after both the Try and the Catch, so Delete always matches the block state
                ' left by either path.
                SyncDeleteButton()
            End If

        End If

    End Sub

    ''' <summary>
    ''' When either the name or the password is empty, the handler does nothing and shows no
    ''' message. Otherwise it needs verified company and user stamps and a user stamp whose number
    ''' matches the visible UserNo.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        Dim ValidatedDelete As SilaPermissionUserWriteResult
        If Not (UserName.Text.Trim = "" Or UserPassword.Text.Trim = "") Then
            If NativeWritesBlocked OrElse NativeCompanyStamp Is Nothing OrElse NativeUserStamp Is Nothing OrElse NativeUserStamp.UserNo <> CLng(TelvaBexModule.OBJ.ToDec(UserNo.Text, Nothing)) Then
                DevExpress.XtraEditors.XtraMessageBox.Show("أعد فتح المستخدم والتحقق من هويته قبل الحذف.", "المستخدم", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> DialogResult.No Then

                ValidatedDelete = TelvaBexModule.OBJ.DeletePermissionUserNative(NativeCompanyStamp, NativeUserStamp, CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)))
                ' An unknown delete outcome blocks writes; the check below then shows the failure
                ' because an unknown outcome is not reported as committed.
                If ValidatedDelete.CommitOutcomeUnknown Then
                    NativeWritesBlocked = True
                    SyncDeleteButton()
                End If
                If Not ValidatedDelete.Committed Then
                    FrmVelratoErrorDetails.ShowResultFailure("تعذر تأكيد الحفظ. أعد فتح السجل قبل إعادة المحاولة.", ValidatedDelete.ErrorMessage, "FrmUser.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' The user stamp is cleared because the record is gone. BtnNew_Click then resets
                ' the card and clears the block, and the history entry is written on a best-effort
                ' basis in between.
                NativeWritesBlocked = True
                NativeUserStamp = Nothing
                Try
                    TelvaBexModule.SetUserHistory(0, 0, "حذف مستخدم", "حذف المستخدم [ " & UserName.Text.Trim & " ]  عند الساعة: " & Now & " ")
                Catch
                    DevExpress.XtraEditors.XtraMessageBox.Show("التُزم حذف المستخدم، لكن تعذر تحديث السجل المعروض. لا تكرر الحذف.", "حذف ملتزم", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
                BtnNew_Click(Nothing, Nothing)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Used by the New button and F1, by delete after a commit, and as the first step of every user
    ''' load. It clears the fields tagged CLEAR, drops both stamps, clears the write block and
    ''' reloads the company stamp, so a company change is noticed on each reset.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click

        Using SaveStatus.BeginLoading()
            TelvaBexModule.OBJ.ClearControls(Me, "CLEAR")
            NativeUserStamp = Nothing
            SelectedPrimaryRoleStamp = Nothing
            NativeWritesBlocked = False
            LoadNativeCompanyContext()
            If NativeCompanyStamp IsNot Nothing Then
                SetUserStatus("مستخدم جديد: أدخل اسم المستخدم وكلمة المرور واختر المجموعة، ثم التخزين (F10).")
            End If
            ' Hospital visibility is refreshed before IsDoctor is turned off and the doctor fields
            ' are emptied; DocName is then disabled directly.
            SetHospitalUserControls()
            IsDoctor.IsOn = False
            DocNo.Text = 0
            DocName.Text = ""
            DocName.Enabled = False
            ' The name is tagged SKIP (the load sets it from the list), so it is cleared here.
            UserName.Text = ""
            UserName.Select()
        End Using

        SaveStatus.ReportNew()

    End Sub

    ''' <summary>
    ''' The search lists every user with its group name in the extra column. A choice loads through
    ''' LoadUserByNumber, and the result is not checked here because a failed load already shows its
    ''' own message.
    ''' </summary>
    Private Sub UserName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles UserName.ButtonClick

        Using Frm As New FrmSearch
        Frm.Query = "SELECT UserNo AS i, UserNo AS no, UserName AS name, (SELECT GroupName FROM TblSecurity WHERE a.GroupNo=GroupNo) AS Col5 FROM TblUser a"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـمـسـتـخـدم"
        Frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
        Frm.GridView1.Columns.ColumnByName("colCol5").Caption = "اسـم الـمجمـوعة"
        Frm.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        Frm.ShowDialog()
        If Not Frm.ReturnedNo = Nothing Then
            LoadUserByNumber(Frm.ReturnedNo, Frm.ReturnedName)
        End If
        End Using

    End Sub

    ''' <summary>
    ''' Keeps _cardBusy raised for the whole load and restores the caller's value afterwards, so a
    ''' load started from inside a save does not lower the save's flag.
    ''' </summary>
    Private Function LoadUserByNumber(ByVal userNumber As Long, ByVal displayName As String) As Boolean
        Dim previousBusy As Boolean = _cardBusy
        _cardBusy = True
        Try
            Return LoadUserByNumberCore(userNumber, displayName)
        Finally
            _cardBusy = previousBusy
        End Try
    End Function

    ''' <summary>
    ''' The card is reset first so no value from the previous user survives. The number and name are
    ''' shown, and the stamp is read before and after the row fills the controls. The load is
    ''' accepted only if both reads agree and the stamp belongs to the held company instance and
    ''' source binding; any gap ends in RejectNativeUserLoad and returns False without reporting the
    ''' card as loaded.
    ''' </summary>
    Private Function LoadUserByNumberCore(ByVal userNumber As Long, ByVal displayName As String) As Boolean

        Using SaveStatus.BeginLoading()
            BtnNew_Click(Nothing, Nothing)

            UserNo.Text = userNumber.ToString(System.Globalization.CultureInfo.InvariantCulture)
            UserName.Text = displayName

            ' First read proves the record identity and edit version.
            Dim identityRead As SilaPermissionV2Repository.SilaUserAssignmentsLoadResult = SilaPermissionV2Repository.LoadUserAssignmentsNative(userNumber)
            ' A missing company stamp here means the reload done by BtnNew_Click has just failed.
            If Not identityRead.Loaded OrElse NativeCompanyStamp Is Nothing Then
                RejectNativeUserLoad()
                Return False
            End If

            ' Same reader then loads compatibility fields.
            Dim SQL_User As String = "SELECT *, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.KhazenaID) AS KhazenaName, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.CardKhazenaID) AS CardKhazenaName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, (SELECT StoreName FROM TblStore WHERE StoreID=a.StoreID) AS StoreName, " & BranchNameSelectSql() & If(HospitalUserFieldsAvailable(), "(SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo)", "CAST(N'' AS nvarchar(250))") & " AS DocName FROM TblUser a LEFT JOIN TblSecurity b ON a.GroupNo=b.GroupNo WHERE UserNo=" & userNumber.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Dim wasMedicalLoading As Boolean = _userMedicalLoading
            _userMedicalLoading = True
            Try
                TelvaBexModule.ERR = TelvaBexModule.OBJ.GetDataRowByQuery(SQL_User, Me)
            Finally
                _userMedicalLoading = wasMedicalLoading
            End Try

            ' Second read protects the whole hydration from a concurrent change.
            Dim identityCheck As SilaPermissionV2Repository.SilaUserAssignmentsLoadResult = SilaPermissionV2Repository.LoadUserAssignmentsNative(userNumber)
            ' A non-empty ERR means the row did not fill the card; any change to the stamp between
            ' the two reads also rejects the load.
            If TelvaBexModule.ERR <> String.Empty OrElse Not identityCheck.Loaded OrElse Not SilaPermissionV2Repository.SameUserEditStamp(identityRead.NativeStamp, identityCheck.NativeStamp) OrElse
                identityCheck.NativeStamp.CompanyInstance <> NativeCompanyStamp.CompanyInstance OrElse identityCheck.NativeStamp.SourceBinding <> NativeCompanyStamp.SourceBinding Then
                RejectNativeUserLoad()
                Return False
            Else
                NativeUserStamp = identityCheck.NativeStamp
                NativeWritesBlocked = False
                ShowUserCardRoles(identityCheck)
                BtnSave.Enabled = True
                SyncDeleteButton()
            End If

            ' Runs after the medical flag is restored, so DocName's enabled state follows the
            ' IsDoctor value just loaded.
            SetHospitalUserControls()

            SetUserStatus("تعديل المستخدم «" & UserName.Text.Trim & "». غيّر البيانات ثم التخزين (F10).")
        End Using

        SaveStatus.ReportLoaded()
        Return True
    End Function

    ''' <summary>
    ''' When the form regains focus, a verified record is compared with the stored edit stamp. The
    ''' record is reloaded only when the stamp changed but the user instance, company instance and
    ''' source binding are still the same; any other outcome leaves the card as it is.
    ''' </summary>
    Private Sub FrmUser_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Only a still-loaded record matters; bail when nothing could have changed.
        If _freshnessChecking OrElse _cardBusy OrElse Not _cardLoaded OrElse NativeWritesBlocked OrElse NativeUserStamp Is Nothing OrElse NativeCompanyStamp Is Nothing Then
            Return
        End If
        _freshnessChecking = True
        Try
            Dim userNumber As Long = NativeUserStamp.UserNo
            ' A new record card is not silently reloaded.
            If userNumber <= 0 OrElse userNumber <> CLng(TelvaBexModule.OBJ.ToDec(UserNo.Text, Nothing)) Then Return

            Dim identityCheck As SilaPermissionV2Repository.SilaUserAssignmentsLoadResult = SilaPermissionV2Repository.LoadUserAssignmentsNative(userNumber)
            ' An unreadable check keeps the operator's card as it is.
            If identityCheck Is Nothing OrElse Not identityCheck.Loaded OrElse identityCheck.NativeStamp Is Nothing Then Return
            ' Current edit stamp
            If SilaPermissionV2Repository.SameUserEditStamp(NativeUserStamp, identityCheck.NativeStamp) Then Return
            ' Exact same user instance in the same company.
            If identityCheck.NativeStamp.UserInstance <> NativeUserStamp.UserInstance OrElse identityCheck.NativeStamp.CompanyInstance <> NativeUserStamp.CompanyInstance OrElse identityCheck.NativeStamp.SourceBinding <> NativeUserStamp.SourceBinding Then Return

            ' Accepted change, reload the current data
            If LoadUserByNumber(userNumber, UserName.Text.Trim()) Then
                SetUserStatus("أُعيدت قراءة المستخدم لأن بياناته تغيّرت من شاشة أخرى؛ أي تعديل لم يُحفظ قبل ذلك لم يُحتفظ به.")
            End If
        Catch
            ' Revalidation is best-effort; the operator still has the native stamps.
        Finally
            _freshnessChecking = False
        End Try
    End Sub

    ''' <summary>
    ''' Non-positive group numbers are ignored. A Nothing name becomes empty, so the later status
    ''' text never concatenates Nothing.
    ''' </summary>
    Friend Sub PresetPrimaryGroup(ByVal targetGroupNo As Long, ByVal targetGroupName As String)
        ' A new virtual account opens with its role already selected.
        If targetGroupNo <= 0 Then Return
        If Not _cardLoaded Then
            ' Control contents are not installed until the card finishes loading.
            _presetGroupNo = targetGroupNo
            _presetGroupName = If(targetGroupName, String.Empty)
            Return
        End If
        ApplyPrimaryGroupPreset(targetGroupNo, If(targetGroupName, String.Empty))
    End Sub

    ''' <summary>
    ''' Without a company stamp the preset is dropped silently; the company failure has already been
    ''' shown during load.
    ''' </summary>
    Private Sub ApplyPrimaryGroupPreset(ByVal targetGroupNo As Long, ByVal targetGroupName As String)
        If NativeCompanyStamp Is Nothing Then Return
        Dim bindFailure As String = String.Empty
        If TryBindPrimaryGroup(targetGroupNo, targetGroupName, bindFailure) Then
            SetUserStatus("المجموعة «" & targetGroupName & "» جاهزة. أدخل اسم المستخدم وكلمة المرور ثم التخزين (F10).")
        Else
            SetUserStatus(bindFailure)
            DevExpress.XtraEditors.XtraMessageBox.Show(bindFailure, "مجموعة المستخدم", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' The role profile is accepted only when its stamp carries the requested group number and the
    ''' held company instance and source binding. Only then are the stamp and both visible group
    ''' fields set; on refusal they keep their previous values.
    ''' </summary>
    Private Function TryBindPrimaryGroup(ByVal targetGroupNo As Long, ByVal targetGroupName As String, ByRef reason As String) As Boolean
        reason = String.Empty
        ' A user must never be committed with a dangling group.
        Dim groupRead As SilaPermissionV2Repository.SilaRoleProfileLoadResult = SilaPermissionV2Repository.LoadRoleProfile(targetGroupNo)
        If NativeCompanyStamp Is Nothing OrElse groupRead Is Nothing OrElse groupRead.NativeStamp Is Nothing OrElse groupRead.NativeStamp.GroupNo <> targetGroupNo OrElse groupRead.NativeStamp.CompanyInstance <> NativeCompanyStamp.CompanyInstance OrElse groupRead.NativeStamp.SourceBinding <> NativeCompanyStamp.SourceBinding Then
            reason = "تغيرت المجموعة أو الشركة أثناء الاختيار. أعد اختيار المجموعة قبل الحفظ."
            Return False
        End If
        SelectedPrimaryRoleStamp = groupRead.NativeStamp
        GroupNo.Text = targetGroupNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
        GroupName.Text = targetGroupName
        Return True
    End Function

    ''' <summary>
    ''' Called after each change to a stamp or to the write block, so the button state cannot drift
    ''' from them.
    ''' </summary>
    Private Sub SyncDeleteButton()
        ' Deleting is possible only with a verified record and no open write verdict.
        BtnDelete.Enabled = Not NativeWritesBlocked AndAlso NativeCompanyStamp IsNot Nothing AndAlso NativeUserStamp IsNot Nothing
    End Sub

    Private Sub SetUserStatus(ByVal text As String)
        If StatusLabel IsNot Nothing Then StatusLabel.Text = text
    End Sub

    ''' <summary>
    ''' Strips an optional "PERMISSION_PRIOR_" prefix before matching, so
    ''' "PERMISSION_PRIOR_USERNAME_EXISTS" is handled as "USERNAME_EXISTS". A Nothing code falls to
    ''' the generic message. Only the stale-user and stale-role codes set the ByRef flags that
    ''' SaveUserCard uses to choose a recovery.
    ''' </summary>
    Private Shared Function DescribeUserSaveFailure(ByVal code As String, ByVal serviceText As String, ByRef staleUser As Boolean, ByRef staleRole As Boolean) As String
        ' Codes become actionable operator guidance.
        staleUser = False
        staleRole = False
        Dim canonical As String = If(code, String.Empty)
        If canonical.StartsWith("PERMISSION_PRIOR_", StringComparison.Ordinal) Then canonical = canonical.Substring("PERMISSION_PRIOR_".Length)
        Select Case canonical
            Case "SELECTED_ROLE_STAMP_REQUIRED"
                Return "اختر المجموعة من القائمة ثم احفظ."
            ' A stale selected-role instance is grouped with the stale-user codes, so it triggers
            ' a user reload rather than a role rebind.
            Case "STALE_USER_EDIT", "STALE_USER_INSTANCE", "STALE_SELECTED_ROLE_INSTANCE", "USER_INPUT_IDENTITY"
                ' Outdated user data needs to be reloaded.
                staleUser = True
                Return "تغيّرت بيانات هذا المستخدم من شاشة أخرى (مثل حفظ مجموعته أو أدواره)."
            Case "STALE_ROLE_INSTANCE_OR_REPLACEMENT"
                ' Outdated group permissions need to be reloaded.
                staleRole = True
                Return "تغيّرت صلاحيات المجموعة المختارة بعد أن اخترتها."
            Case "USERNAME_EXISTS"
                Return "اسم المستخدم موجود مسبقًا. اختر اسمًا آخر."
            Case "USER_WRITE_NOT_VERIFIED"
                Return "لم يُحفظ شيء: القيم المقروءة بعد الحفظ لا تطابق ما أدخلته فتراجع الحفظ كاملًا. راجع الحقول وأعد المحاولة."
            Case "USER_NOT_FOUND"
                Return "هذا المستخدم لم يعد موجودًا (ربما حُذف من شاشة أخرى). اضغط «جديد» للمتابعة؛ لم يتغير شيء."
            Case "CREDENTIALS_REQUIRED"
                Return "أدخل اسم المستخدم وكلمة المرور ثم احفظ."
            Case "STALE_COMPANY_SOURCE", "GENERATION_MISSING"
                Return "تغيّرت هوية قاعدة الشركة أو إصدار الصلاحيات أثناء العمل. اضغط «جديد» أو أعد فتح البطاقة؛ لم يتغير شيء."
            Case Else
                ' Codes starting with "SQL_" suggest reopening the card; every other unknown code
                ' asks the operator to review the data.
                If canonical.StartsWith("SQL_", StringComparison.Ordinal) Then
                    Return "تعذر حفظ بيانات المستخدم. أعد فتح البطاقة ثم حاول مرة أخرى."
                Else
                    Return "تعذر حفظ بيانات المستخدم. راجع البيانات ثم أعد المحاولة."
                End If
        End Select
    End Function

    Private Sub UserName_KeyDown(sender As Object, e As KeyEventArgs) Handles UserName.KeyDown

        ' In VB, And binds tighter than Or, so the search opens on Enter with an empty name, or on
        ' Up, or on Down.
        If e.KeyCode = Keys.Enter And UserName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            UserName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If UserName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Exit Sub
            End If
            ' Clearing UserNo while a stamp is held makes Save and Delete refuse until the user is
            ' reopened, because their number checks no longer match; the text change also resets
            ' the roles summary and services status.
            UserNo.Text = ""
            UserName.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' A click opens the user search only while typing is disabled in the editor.
    ''' </summary>
    Private Sub UserName_Click(sender As Object, e As EventArgs) Handles UserName.Click
        If UserName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        UserName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Wired to GroupName's events despite its name. The Delete button is marked first, so the
    ''' Click event that follows is ignored. The search returns each role's instance id as text, and
    ''' the pick is accepted only if that id parses and equals the freshly loaded profile's
    ''' RoleInstance and the company stamps match; a role replaced between listing and picking is
    ''' refused.
    ''' </summary>
    Private Sub GroupNo_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles GroupName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            GroupNo_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Using Frm As New FrmSearch
        Frm.Query = "SELECT GroupNo AS i, GroupNo AS no, GroupName AS name, CONVERT(nvarchar(36),PermissionInstanceID) AS Col5 FROM TblSecurity"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "الـمـجـموعـة"
        Frm.ShowDialog()
        If Not Frm.ReturnedNo = Nothing Then
            Dim groupRead As SilaPermissionV2Repository.SilaRoleProfileLoadResult = SilaPermissionV2Repository.LoadRoleProfile(Frm.ReturnedNo)
            Dim roleInstance As Guid
            If NativeCompanyStamp Is Nothing OrElse groupRead.NativeStamp Is Nothing OrElse Not Guid.TryParse(Frm.ReturnedCol5, roleInstance) OrElse groupRead.NativeStamp.RoleInstance <> roleInstance OrElse groupRead.NativeStamp.CompanyInstance <> NativeCompanyStamp.CompanyInstance OrElse groupRead.NativeStamp.SourceBinding <> NativeCompanyStamp.SourceBinding Then
                DevExpress.XtraEditors.XtraMessageBox.Show("تغيرت المجموعة أو الشركة أثناء الاختيار. أعد اختيار المجموعة قبل الحفظ.", "مجموعة المستخدم", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            SelectedPrimaryRoleStamp = groupRead.NativeStamp
            GroupNo.Text = Frm.ReturnedNo
            GroupName.Text = Frm.ReturnedName
        End If
        End Using

    End Sub

    ''' <summary>
    ''' Clearing the group also drops the role stamp, so a cleared group cannot still send its old
    ''' role to the save.
    ''' </summary>
    Private Sub GroupNo_KeyDown(sender As Object, e As KeyEventArgs) Handles GroupName.KeyDown

        If e.KeyCode = Keys.Enter And GroupName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GroupNo_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If GroupName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Exit Sub
            End If
            GroupNo.Text = ""
            GroupName.Text = ""
            SelectedPrimaryRoleStamp = Nothing
        End If

    End Sub

    ''' <summary>
    ''' A click raised by the Delete button is consumed here, so clearing the field does not also
    ''' open the search.
    ''' </summary>
    Private Sub GroupNo_Click(sender As Object, e As EventArgs) Handles GroupName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If GroupName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        GroupNo_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The tree search lists only accounts that are no row's parent. The current cost centre is
    ''' passed through as the selected one. When the program's TreeType is 1, rows are grouped by
    ''' type. The chosen id goes to the hidden KhazenaID and the name to the visible field.
    ''' </summary>
    Private Sub KhazenaName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles KhazenaName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            KhazenaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Using Frm As New FrmSearchTree
        Frm.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        Frm.ChildOnly = False ' False = تظهر كل الاشجار الفرعية وويندوز القابضة
        Frm.SelectedTreeCostID = CLng(TelvaBexModule.OBJ.ToDec(TreeCostID.Text, Nothing))
        ' For treasuries and cards, group by type so accounts and cashboxes form
        ' separate tree sections.
        If TelvaBexModule.ProgDr.Item("TreeType") = 1 Then Frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        Frm.ShowDialog()
        If Not Frm.TreeID = Nothing Then
            KhazenaID.Text = Frm.TreeID
            KhazenaName.Text = Frm.TreeName
        End If
        End Using

    End Sub

    ''' <summary>
    ''' Clears the visible name and the hidden id together, so the save never sends an id without
    ''' its name.
    ''' </summary>
    Private Sub KhazenaName_KeyDown(sender As Object, e As KeyEventArgs) Handles KhazenaName.KeyDown

        If e.KeyCode = Keys.Enter And KhazenaName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            KhazenaName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If KhazenaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Exit Sub
            End If
            KhazenaName.Text = ""
            KhazenaID.Text = ""
        End If

    End Sub

    Private Sub KhazenaName_Click(sender As Object, e As EventArgs) Handles KhazenaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If KhazenaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        KhazenaName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Works like the treasury picker but fills the CardKhazena fields, with the same leaf-only
    ''' filter and TreeType grouping.
    ''' </summary>
    Private Sub CardKhazenaName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CardKhazenaName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CardKhazenaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Using Frm As New FrmSearchTree
        Frm.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        Frm.ChildOnly = False ' False = تظهر كل الاشجار الفرعية وويندوز القابضة
        Frm.SelectedTreeCostID = CLng(TelvaBexModule.OBJ.ToDec(TreeCostID.Text, Nothing))
        ' For treasuries and cards, group by type so accounts and cashboxes form
        ' separate tree sections.
        If TelvaBexModule.ProgDr.Item("TreeType") = 1 Then Frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        Frm.ShowDialog()
        If Not Frm.TreeID = Nothing Then
            CardKhazenaID.Text = Frm.TreeID
            CardKhazenaName.Text = Frm.TreeName
        End If
        End Using

    End Sub

    Private Sub CardKhazenaName_KeyDown(sender As Object, e As KeyEventArgs) Handles CardKhazenaName.KeyDown

        If e.KeyCode = Keys.Enter And CardKhazenaName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CardKhazenaName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If CardKhazenaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Exit Sub
            End If
            CardKhazenaName.Text = ""
            CardKhazenaID.Text = ""
        End If

    End Sub

    Private Sub CardKhazenaName_Click(sender As Object, e As EventArgs) Handles CardKhazenaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If CardKhazenaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        CardKhazenaName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Lists every store without a filter; a cancelled search leaves both fields unchanged.
    ''' </summary>
    Private Sub StoreName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles StoreName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            StoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Using Frm As New FrmSearch
        Frm.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخـزن"
        Frm.ShowDialog()
        If Not Frm.ReturnedNo = Nothing Then
            StoreID.Text = Frm.ReturnedNo
            StoreName.Text = Frm.ReturnedName
        End If
        End Using

    End Sub

    Private Sub StoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles StoreName.KeyDown

        If e.KeyCode = Keys.Enter And StoreName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            StoreName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Exit Sub
            End If
            StoreID.Text = ""
            StoreName.Text = ""
        End If

    End Sub

    Private Sub StoreName_Click(sender As Object, e As EventArgs) Handles StoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        StoreName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The Delete path runs before the ReadOnly check, so a read-only cost centre can still be
    ''' cleared but its search does not open.
    ''' </summary>
    Private Sub TreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If TreeCostName.ReadOnly = False Then

            Using Frm As New FrmSearch
            Frm.Query = "SELECT TreeCostID AS i, TreeCostID AS no, TreeCostName AS name FROM TblTreeCost "
            Frm.GridView1.Columns.ColumnByName("colName").Caption = "مركز التكلفة"
            Frm.ShowDialog()
            If Not Frm.ReturnedNo = Nothing Then
                TreeCostID.Text = Frm.ReturnedNo
                TreeCostName.Text = Frm.ReturnedName
            End If
            End Using

        End If

    End Sub

    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown

        If e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Exit Sub
            End If
            TreeCostName.Text = ""
            TreeCostID.Text = ""
        End If

    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        TreeCostName_ButtonClick(Nothing, Nothing)
    End Sub

#Region "Branches"

    ''' <summary>
    ''' Only a successful check is cached. An exception is swallowed and returns False without
    ''' caching, so the next card checks again.
    ''' </summary>
    Private Function BranchSchemaReadyOnce() As Boolean
        ' A transient failure is retried on the next card, never disables branches.
        If _branchSchemaReady Then Return True
        Try
            If VelratoBranchService.SchemaReady(VelratoFinancialStatementsSchemaService.ResolveConnectionString("")) Then _branchSchemaReady = True
        Catch
        End Try
        Return _branchSchemaReady
    End Function

    ''' <summary>
    ''' Any exception from the settings or the schema check hides the branch controls and keeps the
    ''' cost centre in place.
    ''' </summary>
    Private Sub ApplyBranchControls()
        ' Branch UI appears only when the feature is on and its schema is verified.
        Dim shown As Boolean
        Try
            shown = VelratoBranchSettings.IsEnabled() AndAlso BranchSchemaReadyOnce()
        Catch
            shown = False
        End Try
        ApplyBranchLayout(shown)
    End Sub

    ''' <summary>
    ''' When shown, the branch label and cell move to columns 2 and 3 of row 1 and the cost centre
    ''' is hidden. When hidden, they move to row 2, which stays collapsed because the wanted state
    ''' is reset to False here.
    ''' </summary>
    Private Sub ApplyBranchLayout(ByVal shown As Boolean)
        LabelBranch.Visible = shown
        BranchCell.Visible = shown
        BranchName.Visible = shown
        BtnUserBranches.Visible = shown
        _branchReplacesCostCenter = shown
        TreeCostNameLabel.Visible = Not shown
        TreeCostName.Visible = Not shown
        If shown Then
            DefaultsEditors.SetCellPosition(LabelBranch, New TableLayoutPanelCellPosition(2, 1))
            DefaultsEditors.SetCellPosition(BranchCell, New TableLayoutPanelCellPosition(3, 1))
        Else
            DefaultsEditors.SetCellPosition(LabelBranch, New TableLayoutPanelCellPosition(0, 2))
            DefaultsEditors.SetCellPosition(BranchCell, New TableLayoutPanelCellPosition(1, 2))
        End If
        _branchRowWanted = False
        SyncBranchRow()
    End Sub

    ''' <summary>
    ''' The selected branch's default cost centre is used, or the main branch's when no branch is
    ''' chosen. For BranchID "7" the query reads BranchID=7. A missing or zero result leaves
    ''' TreeCostID unchanged, and a failure is logged by exception type only.
    ''' </summary>
    Private Sub SyncCostCenterFromBranch()
        ' When branches are enabled, the main branch's default cost centre is saved
        ' as the user's TreeCostID so FinancialStatements reads branch values.
        If Not _branchReplacesCostCenter Then Return
        Try
            Dim branchNumber As Long = CLng(TelvaBexModule.OBJ.ToDec(BranchID.Text, Nothing))
            Dim sql As String = If(branchNumber > 0,
                "SELECT TOP(1) DefaultTreeCostID FROM TblBranch WHERE BranchID=" & branchNumber.ToString() & " AND ISNULL(Del,0)=0",
                "SELECT TOP(1) DefaultTreeCostID FROM TblBranch WHERE IsMainBranch=1 AND ISNULL(Del,0)=0")
            ' GetValue's result goes through ToDec, so a missing value compares as zero below.
            Dim costCenter As Object = TelvaBexModule.OBJ.ToDec(TelvaBexModule.OBJ.GetValue(sql, "DefaultTreeCostID"), Nothing)
            If costCenter > 0 Then
                TreeCostID.Text = CLng(costCenter).ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
        Catch ex As Exception
            ' The cost centre sync is non-essential
            Trace.TraceWarning("Branch cost centre unavailable: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Row 2 takes row 0's height when opened and zero when closed, and the group grows or shrinks
    ''' by the same amount. With a 32-pixel row 0, opening adds 32 to DefaultsGroup.Height and
    ''' closing removes 32, so heights stay balanced because the guard allows only alternating
    ''' changes.
    ''' </summary>
    Private Sub SyncBranchRow()
        ' One resize per real change of the wanted state; toggling a hidden
        ' control never moves the layout, only the visibility flip does.
        If _branchRowWanted = _branchRowOpen Then Return
        _branchRowOpen = _branchRowWanted
        Dim rowHeight As Single = DefaultsEditors.RowStyles(0).Height
        DefaultsEditors.RowStyles(2).Height = If(_branchRowOpen, rowHeight, 0.0F)
        DefaultsGroup.Height += If(_branchRowOpen, CInt(rowHeight), -CInt(rowHeight))
    End Sub

    ''' <summary>
    ''' Shown only on the services page. The same tab-change event also triggers the status read in
    ''' UserCardTabs_SelectedPageChanged.
    ''' </summary>
    Private Sub SyncServicesRailButton() Handles UserCardTabs.SelectedPageChanged
        BtnRefreshUserServices.Visible = (UserCardTabs.SelectedTabPage Is UserServicesPage)
    End Sub

    ''' <summary>
    ''' The fragment ends with a comma and space because the DocName expression follows it in the
    ''' query. An empty string leaves the select list valid when the schema is missing.
    ''' </summary>
    Private Function BranchNameSelectSql() As String
        If Not BranchSchemaReadyOnce() Then Return ""
        Return "(SELECT TOP(1) BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName, "
    End Function

    ''' <summary>
    ''' FrmBranch is opened as a tool-window picker; a Nothing ReturnedNo means the operator closed
    ''' it without choosing, and both fields keep their values.
    ''' </summary>
    Private Sub BranchName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles BranchName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            BranchName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' Branch open in shortcut branch picker
        Using Frm As New FrmBranch()
            Frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Frm.ShowDialog(Me)
            If Frm.ReturnedNo = Nothing Then Exit Sub
            BranchID.Text = Frm.ReturnedNo
            BranchName.Text = Frm.ReturnedName
        End Using

    End Sub

    ''' <summary>
    ''' Unlike the other pickers, Back and Delete clear the branch regardless of the editor's text
    ''' style.
    ''' </summary>
    Private Sub BranchName_KeyDown(sender As Object, e As KeyEventArgs) Handles BranchName.KeyDown

        If e.KeyCode = Keys.Enter And BranchName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            BranchName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            BranchID.Text = ""
            BranchName.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Opens the picker on every click, apart from the click raised by the Delete button.
    ''' </summary>
    Private Sub BranchName_Click(sender As Object, e As EventArgs) Handles BranchName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        BranchName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Allowed branches are stored per saved user, so a zero UserNo is refused; the current branch
    ''' id is passed to the dialog as well.
    ''' </summary>
    Private Sub BtnUserBranches_Click(sender As Object, e As EventArgs) Handles BtnUserBranches.Click
        If TelvaBexModule.OBJ.ToDec(UserNo.Text, Nothing) = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("احفظ المستخدم أولًا ثم حدّد فروعه المسموحة.", "الفروع المسموحة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Using permittedBranches As New FrmUserBranches(CLng(TelvaBexModule.OBJ.ToDec(UserNo.Text, Nothing)), UserName.Text.Trim(), CLng(TelvaBexModule.OBJ.ToDec(BranchID.Text, Nothing)))
            permittedBranches.ShowDialog(Me)
        End Using
    End Sub

#End Region

#Region "Hospital user fields"
    ''' <summary>
    ''' Evaluated on every call rather than cached, so each doctor handler sees the current module
    ''' scope and permission.
    ''' </summary>
    Private Function HospitalUserFieldsAvailable() As Boolean
        ' Medical group and doctor schema.
        If Not VelratoModuleAccessService.ScopeAvailable("Hospital") Then Return False
        ' settings entry.
        Return SilaPermissionEvaluator.Evaluate("settings.security.access", False).ExecuteAllowed
    End Function

    ''' <summary>
    ''' Refuses while the card is still filling, so the cleanup below cannot act on half-loaded
    ''' doctor values. When the hospital fields are unavailable the check passes without touching
    ''' them. A doctor needs a non-zero DocNo, and a non-doctor is saved with DocNo "0" and an empty
    ''' name.
    ''' </summary>
    Private Function TryPrepareHospitalUserFields(ByRef errorText As String) As Boolean
        errorText = ""
        ' A query-backed doctor field must finish hydrating before cleanup.
        If _userMedicalLoading Then
            errorText = "انتظر اكتمال تحميل المستخدم قبل الحفظ."
            Return False
        End If
        If Not HospitalUserFieldsAvailable() Then Return True
        ' TblUser stores doctor assignment directly on the account.
        If IsDoctor.IsOn AndAlso TelvaBexModule.OBJ.ToDec(DocNo.Text, Nothing) = 0 Then
            errorText = "الـرجـاء الـتأكـد مـن إخـتـيـار اسم الـطبيـب"
            Return False
        End If
        If Not IsDoctor.IsOn Then
            DocNo.Text = "0"
            DocName.Text = ""
        End If
        Return True
    End Function

    ''' <summary>
    ''' DocName is enabled only when hospital fields are available, the user is a doctor and no load
    ''' is filling the card.
    ''' </summary>
    Private Sub SetHospitalUserControls()
        _hospitalShown = HospitalUserFieldsAvailable()
        GroupHospital.Visible = _hospitalShown
        DocName.Enabled = _hospitalShown AndAlso IsDoctor.IsOn AndAlso Not _userMedicalLoading
    End Sub

    ''' <summary>
    ''' Does nothing during hydration or without hospital access. The doctor search runs only when
    ''' the hospital group is visible and the user is a doctor, and it lists doctors not marked
    ''' deleted, newest number first.
    ''' </summary>
    Private Sub DocName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DocName.ButtonClick
        If _userMedicalLoading OrElse Not HospitalUserFieldsAvailable() Then Exit Sub

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If GroupHospital.Visible AndAlso IsDoctor.IsOn Then
            Using Frm As New FrmSearch
            Frm.Query = "SELECT DocNo AS i, DocNo AS no, DocName AS name FROM TblDoctor WHERE Del<>1 ORDER BY DocNo DESC"
            Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـطـبـيـب"
            Frm.ShowDialog()
            If Not Frm.ReturnedNo = Nothing Then
                DocNo.Text = Frm.ReturnedNo
                DocName.Text = Frm.ReturnedName
            End If
            End Using
        End If

    End Sub
    ''' <summary>
    ''' Same guards as the button. Clearing sets DocNo to 0 rather than empty, matching the zero
    ''' that the save check treats as no doctor.
    ''' </summary>
    Private Sub DocName_KeyDown(sender As Object, e As KeyEventArgs) Handles DocName.KeyDown
        If _userMedicalLoading OrElse Not HospitalUserFieldsAvailable() Then Exit Sub

        If e.KeyCode = Keys.Enter And DocName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Exit Sub
            End If
            DocName.Text = ""
            DocNo.Text = 0
        End If
    End Sub

    ''' <summary>
    ''' The delete-click consumption comes after the hospital guards, so during hydration a pending
    ''' Delete mark is left in place.
    ''' </summary>
    Private Sub DocName_Click(sender As Object, e As EventArgs) Handles DocName.Click
        If _userMedicalLoading OrElse Not HospitalUserFieldsAvailable() Then Exit Sub
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        DocName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' During hydration the doctor values are not cleared, so a loaded DocNo survives while
    ''' IsDoctor is filled from the same row.
    ''' </summary>
    Private Sub IsDoctor_Toggled(sender As Object, e As EventArgs) Handles IsDoctor.Toggled
        Dim hospitalLoaded As Boolean = Not _userMedicalLoading AndAlso HospitalUserFieldsAvailable()
        DocName.Enabled = hospitalLoaded AndAlso IsDoctor.IsOn
        If hospitalLoaded AndAlso Not IsDoctor.IsOn Then
            DocNo.Text = 0
            DocName.Text = ""
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Flips the password masking and returns focus to the field with the caret at the end of the
    ''' text.
    ''' </summary>
    Private Sub btn_show_pass_Click(sender As Object, e As EventArgs) Handles btn_show_pass.Click

        If UserPassword.Properties.UseSystemPasswordChar = False Then
            UserPassword.Properties.UseSystemPasswordChar = True
        Else
            UserPassword.Properties.UseSystemPasswordChar = False
        End If

        UserPassword.Select()
        UserPassword.SelectionStart = UserPassword.Text.Length

    End Sub

    ''' <summary>
    ''' F10 and F11 both save, F12 deletes and F1 starts a new record. Each shortcut runs only while
    ''' its button is enabled, so the button states also govern the keyboard.
    ''' </summary>
    Private Sub Frm_simple_card_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.F10 Then
            If BtnSave.Enabled = True Then BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            If BtnSave.Enabled = True Then BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            If BtnDelete.Enabled = True Then BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F1 Then
            If BtnNew.Enabled = True Then BtnNew_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Only the file name is stored in UserSingPath; the file is copied, overwriting any copy, into
    ''' an "rsc" folder beside the executable. A file already at that destination is not copied onto
    ''' itself. Any failure clears the stored name and shows the error.
    ''' </summary>
    Private Sub BtnSelectImage_Click(sender As Object, e As EventArgs) Handles BtnSelectImage.Click
        Try
            Dim ofd As New OpenFileDialog()
            ofd.Filter = "ملفات الصور (*.jpj, *.jpeg, *.jpe, *.jfif, *.png)|*.jpj; *.jpeg; *.jpe; *.jfif; *.png; *.JPG"
            ofd.Title = "إخـتيـار الصـورة"
            If ofd.ShowDialog() = DialogResult.Cancel Then Exit Sub

            Dim Path As String = ofd.FileName
            ' The text after the last backslash is taken, so "C:\imgs\sig.png" stores "sig.png".
            UserSingPath.Text = Path.Split("\"c)(Path.Split("\"c).Length - 1)
            Dim Dest As String = Application.StartupPath + "\rsc\" & UserSingPath.Text

            If Not IO.Directory.Exists(Application.StartupPath + "\rsc") Then
                IO.Directory.CreateDirectory(Application.StartupPath + "\rsc")
            End If
            ' Copy Selected Pic
            If Not String.Equals(IO.Path.GetFullPath(Path), IO.Path.GetFullPath(Dest), StringComparison.OrdinalIgnoreCase) Then
                My.Computer.FileSystem.CopyFile(Path, Dest, True)
            End If
        Catch ex As Exception
            UserSingPath.Text = ""
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmUser.BtnSelectImage_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub UserSingPath_KeyDown(sender As Object, e As KeyEventArgs) Handles UserSingPath.KeyDown
        ' The field is read-only, so Delete is how the chosen file is cleared.
        If e.KeyValue = Keys.Delete Then
            UserSingPath.Text = ""
        End If
    End Sub

#Region "المجموعات والأدوار والتفويضات - V2"
    ''' <summary>
    ''' A second Load handler on the same form: it prepares the permission schema for the session
    ''' and decides whether the services tab is shown, then puts the placeholder status texts in
    ''' place.
    ''' </summary>
    Private Sub FrmUserPermissionV2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Ensure V2
        SilaPermissionV2SchemaService.EnsureSchemaForSession(Nothing)
        ' The services page is exposed only by an active commercial workspace.
        UserServicesPage.PageVisible = SilaWebAvailability.IsAvailable
        ResetUserServiceStatus()

    End Sub

    ' Handles the Click event on the BtnPermissionV2Roles
    Private Sub OpenPermissionV2Roles(sender As Object, e As EventArgs) Handles BtnPermissionV2Roles.Click
        ' Roles are attached to a stored user, so a zero or negative number sends the operator
        ' back to the name field.
        Dim userNumber As Long = CLng(TelvaBexModule.OBJ.ToDec(UserNo.Text, Nothing))
        If userNumber <= 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("احفظ المستخدم أولاً ثم أضف الأدوار والاستثناءات.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            UserName.Focus()
            Exit Sub
        End If

        Using permissions As New FrmUserSecurityRoles(userNumber, UserName.Text.Trim())
            permissions.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Every UserNo change, including a reset or a load, reverts the roles summary and service
    ''' texts to placeholders. A successful load then writes the real summary after setting the
    ''' number.
    ''' </summary>
    Private Sub ResetUserCardContext(sender As Object, e As EventArgs) Handles UserNo.TextChanged
        If UserRolesSummary IsNot Nothing Then
            UserRolesSummary.Text = "تُعرض الأدوار المسندة بعد قراءة المستخدم."
        End If
        ResetUserServiceStatus()

    End Sub

    Private Sub ResetUserServiceStatus()
        ' The web seat label is used as the null check for all three status labels.
        If UserWebSeatStatus Is Nothing Then Return
        UserWebSeatStatus.Text = "سيلا ويب: لم تُقرأ الحالة"
        UserAiSeatStatus.Text = "سيلا AI: لم تُقرأ الحالة"
        UserServicesStatus.Text = "اختر مستخدمًا محفوظًا ثم أعد قراءة حالته. العرض لآخر حالة محفوظة؛ إدارة المقاعد من إعدادات سيلا ويب."
    End Sub
    ''' <summary>
    ''' Shows roles only for a loaded result whose number matches the visible UserNo. Names come
    ''' from the available roles whose GroupNo is in the assigned set; an empty match shows the
    ''' no-extra-roles text.
    ''' </summary>
    Private Sub ShowUserCardRoles(ByVal native As SilaPermissionV2Repository.SilaUserAssignmentsLoadResult)
        If native Is Nothing OrElse Not native.Loaded OrElse native.NativeStamp Is Nothing OrElse native.NativeStamp.UserNo <> CLng(TelvaBexModule.OBJ.ToDec(UserNo.Text, Nothing)) Then Return
        Dim roleNames As New List(Of String)()
        For Each roleRow As DataRow In native.AvailableRoles.Rows
            If native.Roles.Contains(CLng(TelvaBexModule.OBJ.ToDec(roleRow("GroupNo"), Nothing))) Then roleNames.Add(Convert.ToString(roleRow("GroupName")))
        Next
        UserRolesSummary.Text = "الأدوار المسندة عند آخر قراءة: " &
            If(roleNames.Count = 0, "لا أدوار إضافية", String.Join("، ", roleNames)) &
            Environment.NewLine & "تُراجع الإجراءات والنطاق والاستثناءات من «الأدوار والاستثناءات»."
    End Sub

    ''' <summary>
    ''' Reads the services status each time the services page is selected and skips other pages.
    ''' </summary>
    Private Sub UserCardTabs_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles UserCardTabs.SelectedPageChanged
        If UserServicesPage Is Nothing OrElse UserServicesStatus Is Nothing OrElse UserCardTabs.SelectedTabPage IsNot UserServicesPage Then Return
        ReadUserServiceStatus()
    End Sub

    Private Sub RefreshUserServices_Click(sender As Object, e As EventArgs) Handles BtnRefreshUserServices.Click
        ReadUserServiceStatus()
    End Sub

    ''' <summary>
    ''' Returns False as soon as any held stamp, the visible number, the connection string, the
    ''' actor or the permission identity disagrees with the values passed in. Otherwise it reads the
    ''' stored source binding inside a serializable transaction on a new connection and reports
    ''' whether it still equals the company stamp's binding.
    ''' </summary>
    Private Function UserServiceFrame(ByVal source As String, ByVal userNumber As Long, ByVal actor As Long, ByVal permissionIdentity As String) As Boolean
        ' Frame check reads the committed source binding on the same connection.
        If NativeWritesBlocked OrElse NativeCompanyStamp Is Nothing OrElse NativeUserStamp Is Nothing OrElse userNumber <= 0 OrElse
           NativeUserStamp.UserNo <> userNumber OrElse CLng(TelvaBexModule.OBJ.ToDec(UserNo.Text, Nothing)) <> userNumber OrElse
           Not String.Equals(source, TelvaBexModule.OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
           NativeUserStamp.SourceBinding <> NativeCompanyStamp.SourceBinding OrElse NativeUserStamp.CompanyInstance <> NativeCompanyStamp.CompanyInstance OrElse
           actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse
           Not String.Equals(permissionIdentity, VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), StringComparison.Ordinal) Then Return False
        Using connection As New SqlClient.SqlConnection(source)
            connection.Open()
            Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim committed As Boolean = String.Equals(SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction), NativeCompanyStamp.SourceBinding, StringComparison.Ordinal)
                transaction.Commit()
                Return committed
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Order of checks: no row, then overflow, then enabled, then seated. A row with overflow set
    ''' reads as suspended even when it is enabled and seated, and enabled without a seat reads as
    ''' awaiting seat confirmation.
    ''' </summary>
    Private Shared Function UserSeatText(ByVal row As DataRow, ByVal enabled As String, ByVal seated As String, ByVal overflow As String) As String
        ' Enablement is not confirmed seating.
        If row Is Nothing Then Return "لم تُحفظ صلاحية لهذه الخدمة"
        If Convert.ToBoolean(row(overflow)) Then Return "متوقف حتى يتوفر مقعد صالح"
        If Not Convert.ToBoolean(row(enabled)) Then Return "غير مفعّل لهذا المستخدم"
        If Not Convert.ToBoolean(row(seated)) Then Return "مفعّل، ويحتاج تأكيد المقعد"
        Return "مفعّل بمقعد محفوظ"
    End Function

    ''' <summary>
    ''' Placeholders are shown first, so a refused or failed read never leaves an earlier user's
    ''' status on screen. The actor and permission identity are captured once, so all three frame
    ''' checks compare the same values. The seat texts are written only when exactly one user row
    ''' matches and administration rights still hold, and a final frame check reverts them if the
    ''' binding changed meanwhile.
    ''' </summary>
    Private Sub ReadUserServiceStatus()
        ResetUserServiceStatus()
        ' Services are a workspace concern; the permissions card only shows their state.
        If Not SilaWebAvailability.IsAvailable Then Return
        Dim userNumber As Long = CLng(TelvaBexModule.OBJ.ToDec(UserNo.Text, Nothing))
        Dim source As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        If NativeCompanyStamp Is Nothing OrElse NativeUserStamp Is Nothing OrElse userNumber <= 0 Then Return
        Dim expectedActor As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim permissionIdentity As String = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        Try
            If Not UserServiceFrame(source, userNumber, expectedActor, permissionIdentity) Then Return
            Dim webRepository As New SilaWebRepository(source, expectedActor)
            ' Seat inspection is a permission administration action.
            If Not webRepository.CanAdminister() OrElse Not SilaPermissionEvaluator.Evaluate("settings.security.access", True).ExecuteAllowed Then
                UserServicesStatus.Text = "عرض حالة خدمات المستخدم وإدارتها يتطلب صلاحية إدارة الصلاحيات."
                Return
            End If
            If Not webRepository.IsInstalled() Then
                UserServicesStatus.Text = "لم تُهيأ خدمات سيلا ويب لهذه الشركة. تبقى بيانات المستخدم وصلاحياته المكتبية كما هي."
                Return
            End If
            ' The user list is filtered in memory with DataTable.Select on the invariant-formatted
            ' number; zero or several matches leave the placeholders in place.
            Dim userRows() As DataRow = webRepository.Users().Select("UserNo=" & userNumber.ToString(System.Globalization.CultureInfo.InvariantCulture))
            If userRows.Length <> 1 OrElse Not UserServiceFrame(source, userNumber, expectedActor, permissionIdentity) OrElse
                Not webRepository.CanAdminister() OrElse Not SilaPermissionEvaluator.Evaluate("settings.security.access", True).ExecuteAllowed Then Return
            UserWebSeatStatus.Text = "سيلا ويب: " & UserSeatText(userRows(0), "WebEnabled", "WebSeat", "WebOverflow")
            UserAiSeatStatus.Text = "سيلا AI: " & UserSeatText(userRows(0), "AiEnabled", "AiSeat", "AiOverflow")
            UserServicesStatus.Text = "آخر حالة محفوظة للمستخدم المختار. تُدار المقاعد من إعدادات سيلا ويب؛ قراءة هذه البطاقة لا تحجز مقعدًا ولا تغيّر ترخيصًا."
            ' Consecutive confirmation
            If Not UserServiceFrame(source, userNumber, expectedActor, permissionIdentity) Then ResetUserServiceStatus()
        Catch
            ' Unavailable status is not a native users permission failure; leave the current user card usable.
            ResetUserServiceStatus()
            ' A failed read keeps the rest of the card usable; only the services texts report the
            ' failure.
            UserServicesStatus.Text = "تعذرت قراءة حالة الخدمات. لم تتغير بيانات المستخدم أو مقاعده؛ أعد القراءة بعد التحقق من اتصال الشركة."
        End Try
    End Sub

#End Region

End Class
