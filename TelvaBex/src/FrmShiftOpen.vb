' Lets the current user either open a new shift with opening cash and bank balances or join a
' shift that is already open. On load the form checks the shift schema and the user's permissions,
' shows only the parts that are allowed, and fills previews and suggested balances. If the user
' already has an open shift, it closes at once with OK. The join grid is bound to the service's
' table, then formatted, then widened to fill the grid, and its empty state is painted by hand.
' Saving or joining goes through SilaShiftService and closes the form with OK on success.
Imports DevExpress.XtraEditors

Public Class FrmShiftOpen
    ''' <summary>
    ''' Caller-side switch. At load it is ANDed with the service's permission check, so setting it
    ''' False hides the open-shift section even for a permitted user.
    ''' </summary>
    Public Property AllowOpenShift As Boolean = True
    ''' <summary>
    ''' Caller-side switch for the join section, combined at load with the service's join permission
    ''' in the same way.
    ''' </summary>
    Public Property AllowJoinShift As Boolean = True
    ''' <summary>
    ''' Records whether the join section was shown at load. UpdateOpenShiftJoinState reads it, so
    ''' the join button and status label stay off in open-only mode even when rows exist.
    ''' </summary>
    Private JoinModeShown As Boolean = False

    Public Sub New()

        InitializeComponent()
        ' Handlers are attached here in code rather than through Handles clauses, so any new
        ' control event must be wired the same way.
        AddHandler BtnSave.Click, AddressOf BtnSave_Click
        AddHandler BtnJoin.Click, AddressOf BtnJoin_Click
        AddHandler BtnRefresh.Click, AddressOf BtnRefresh_Click
        AddHandler GridViewOpenShifts.DoubleClick, AddressOf GridViewOpenShifts_DoubleClick
        AddHandler GridViewOpenShifts.CustomDrawEmptyForeground, AddressOf GridViewOpenShifts_CustomDrawEmptyForeground
        AddHandler GridOpenShifts.SizeChanged, AddressOf GridOpenShifts_SizeChanged
        AddHandler Me.Load, AddressOf FrmShiftOpen_Load

    End Sub
    Private Sub GridOpenShifts_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Size changes can arrive before the grid has been bound and has columns, so the width
        ' policy is skipped until columns exist.
        If GridViewOpenShifts Is Nothing OrElse GridViewOpenShifts.Columns.Count = 0 Then Exit Sub
        ApplyOpenShiftGridWidthPolicy()

    End Sub
    Private Sub FrmShiftOpen_Load(ByVal sender As Object, ByVal e As EventArgs)

        ' Nothing else is read from the service until the schema check passes; on failure the form
        ' closes without setting DialogResult.
        If Not SilaShiftService.EnsureShiftSchemaReady() Then
            Me.Close()
            Exit Sub
        End If

        Dim CanOpenShift As Boolean = AllowOpenShift AndAlso SilaShiftService.CanCurrentUserOpenShift(False)
        Dim CanJoinShift As Boolean = AllowJoinShift AndAlso SilaShiftService.CanCurrentUserJoinShift(False)
        ' When neither action is possible, both checks are run again with True before closing. The
        ' join check is repeated only if it still fails.
        If Not CanOpenShift AndAlso Not CanJoinShift Then
            SilaShiftService.CanCurrentUserOpenShift(True)
            If Not SilaShiftService.CanCurrentUserJoinShift(False) Then SilaShiftService.CanCurrentUserJoinShift(True)
            Me.Close()
            Exit Sub
        End If

        ' The open-shift controls and the join controls are shown independently, so the form can
        ' be open-only, join-only, or both.
        MainGroup.Visible = CanOpenShift
        BtnSave.Visible = CanOpenShift
        BtnJoin.Visible = CanJoinShift
        BtnRefresh.Visible = CanJoinShift
        JoinModeShown = CanJoinShift

        TxtShiftNo.Text = SilaShiftService.GetNextShiftNoPreview(-1)
        TxtUser.Text = If(UserCaption.Trim() <> "", UserCaption.Trim(), Convert.ToString(OBJ.GetValue("SELECT UserName FROM TblUser WHERE UserNo=" & OBJ.ToDec(User, Nothing), "UserName")))
        TxtKhazena.Text = SilaShiftService.GetUserKhazenaName(-1)
        TxtCardKhazena.Text = SilaShiftService.GetUserCardKhazenaName(-1)
        If TxtCardKhazena.Text.Trim() = "" Then TxtCardKhazena.Text = "لا يوجد"

        ' The current balance appears only in the hint label. The cash box is cleared on purpose,
        ' so the user must type a value, which ValidateManualOpeningValues enforces.
        Dim CurrentCashBalance As Decimal = SilaShiftService.GetTreeBalance(SilaShiftService.GetUserKhazenaID(-1))
        LblOpeningCashHint.Text = "القيمة المقترحة حسب رصيد الحساب الحالي: " & OBJ.ToDec(CurrentCashBalance, "n3")
        TxtOpeningCash.Text = ""

        Dim CardKhazenaID As Long = SilaShiftService.GetUserCardKhazenaID(-1)
        Dim CurrentBankBalance As Decimal = SilaShiftService.GetTreeBalance(CardKhazenaID)
        TxtOpeningBank.Text = ""
        ' A card account ID of 0 means none is linked. The bank box is disabled, and validation
        ' later writes "0" into it, which matches the hint saying the opening is saved as 0.000.
        TxtOpeningBank.Enabled = CardKhazenaID <> 0
        If CardKhazenaID <> 0 Then
            LblOpeningBankHint.Text = "القيمة المقترحة حسب رصيد الحساب الحالي: " & OBJ.ToDec(CurrentBankBalance, "n3")
            LblOpeningBankHint.Enabled = True
        Else
            LblOpeningBankHint.Text = "لا يوجد مصرف مرتبط بهذا المستخدم، وسيحفظ الافتتاح بقيمة 0.000"
            LblOpeningBankHint.Enabled = False
        End If

        ' The open shifts are loaded before the own-shift check, so the grid is already filled
        ' even if the form closes right after.
        If CanJoinShift Then LoadOpenShifts()
        ' A user who already has an open shift closes the form with OK, the same result as a
        ' successful open or join, so callers see them as being in a shift.
        If SilaShiftService.GetOpenShiftID(-1) <> 0 Then
            XtraMessageBox.Show(
                "توجد وردية مفتوحة لهذا المستخدم",
                "الورديات",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Rebinds the grid to a fresh table, then reapplies column formatting and the join-button
    ''' state. The Refresh button calls this again, so every step here must be safe to repeat.
    ''' </summary>
    Private Sub LoadOpenShifts()

        Dim TblShifts As DataTable = SilaShiftService.GetAvailableOpenShiftsForJoin(-1)
        GridOpenShifts.DataSource = TblShifts
        FormatOpenShiftGrid()
        UpdateOpenShiftJoinState()

    End Sub

    Private Sub UpdateOpenShiftJoinState()

        ' DataRowCount counts bound data rows only, so the button and label follow the number of
        ' shifts actually listed.
        Dim OpenShiftsCount As Integer = If(GridViewOpenShifts Is Nothing, 0, GridViewOpenShifts.DataRowCount)
        BtnJoin.Enabled = JoinModeShown AndAlso OpenShiftsCount > 0
        If LblOpenShiftStatus IsNot Nothing Then
            LblOpenShiftStatus.Visible = JoinModeShown AndAlso OpenShiftsCount > 0
            LblOpenShiftStatus.Text = "توجد ورديات مفتوحة: " & OpenShiftsCount
        End If

        ' Forces a repaint so the custom empty-grid message appears or disappears right after a
        ' reload.
        GridViewOpenShifts.Invalidate()

    End Sub

    ''' <summary>
    ''' Paints a centred title, plus a hint when the open-shift button is visible, whenever the grid
    ''' has no data rows.
    ''' </summary>
    Private Sub GridViewOpenShifts_CustomDrawEmptyForeground(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs)

        If GridViewOpenShifts.DataRowCount > 0 Then Exit Sub

        Dim HelpBounds As Rectangle = e.Bounds
        ' Falls back to the grid's client area when the event supplies an empty rectangle.
        If HelpBounds.Width <= 0 OrElse HelpBounds.Height <= 0 Then HelpBounds = GridOpenShifts.ClientRectangle
        Dim HelpTopPadding As Integer = Math.Max(0, CInt(HelpBounds.Height * 0.06))
        ' Keeps 6% of the height as padding at top and bottom, with at least 10 px left. For
        ' example, a 400 px area gives 24 px padding and a 352 px inner height.
        HelpBounds = New Rectangle(HelpBounds.Left, HelpBounds.Top + HelpTopPadding, HelpBounds.Width, Math.Max(10, HelpBounds.Height - (HelpTopPadding * 2)))
        Dim ShowCreateButtonHint As Boolean = BtnSave.Visible
        Dim TitleHeight As Integer = 62
        Dim HintHeight As Integer = If(ShowCreateButtonHint, 30, 0)
        Dim ContentHeight As Integer = TitleHeight + HintHeight
        ' Centres the title-plus-hint block vertically. With the 352 px height above and a 92 px
        ' block (62 + 30), TitleTop is the padded top plus 130.
        Dim TitleTop As Integer = HelpBounds.Top + CInt(Math.Max(0, HelpBounds.Height - ContentHeight) / 2)
        Dim TitleBounds As New RectangleF(HelpBounds.Left, TitleTop, HelpBounds.Width, TitleHeight)
        Dim HintBounds As New RectangleF(HelpBounds.Left, TitleTop + TitleHeight, HelpBounds.Width, HintHeight)

        Using TitleFont As New Font("Tahoma", 30.0!, FontStyle.Bold),
              HintFont As New Font("Tahoma", 12.0!, FontStyle.Regular),
              TitleBrush As New SolidBrush(Color.FromArgb(255, 112, 67)),
              HintBrush As New SolidBrush(Color.FromArgb(120, 120, 120)),
              HelpFormat As New StringFormat(StringFormatFlags.DirectionRightToLeft)

            HelpFormat.Alignment = StringAlignment.Center
            HelpFormat.LineAlignment = StringAlignment.Center

            e.Graphics.DrawString("لا توجد وردية مفتوحة", TitleFont, TitleBrush, TitleBounds, HelpFormat)
            If ShowCreateButtonHint Then
                e.Graphics.DrawString("يمكنك فتح وردية جديدة من الزر بالأسفل", HintFont, HintBrush, HintBounds, HelpFormat)
            End If
        End Using

        ' Marking the event handled stops the grid's default empty-view drawing from painting over
        ' this text.
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Makes every column centred and read-only, sets starting widths, hides the ID and display
    ''' columns, captions the rest, then spreads spare width. An exception at any step ends the
    ''' method silently, so the later steps are skipped.
    ''' </summary>
    Private Sub FormatOpenShiftGrid()

        Try
            For Each Column As DevExpress.XtraGrid.Columns.GridColumn In GridViewOpenShifts.Columns
                Column.AppearanceCell.Options.UseTextOptions = True
                Column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                Column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                Column.AppearanceHeader.Options.UseTextOptions = True
                Column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                Column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                Column.OptionsColumn.AllowEdit = False
                Column.OptionsColumn.ReadOnly = True
                ' MinWidth is set before Width so the starting width is never below the minimum.
                Column.MinWidth = GetOpenShiftColumnMinWidth(Column.FieldName)
                Column.Width = GetOpenShiftColumnWidth(Column.FieldName)
            Next
            GridViewOpenShifts.OptionsBehavior.ReadOnly = True
            GridViewOpenShifts.OptionsSelection.EnableAppearanceFocusedCell = False
            GridViewOpenShifts.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
            ' Auto width is turned off so the widths set here hold. When the columns exceed the
            ' grid, the horizontal scrollbar takes over.
            GridViewOpenShifts.OptionsView.ColumnAutoWidth = False
            GridViewOpenShifts.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
            GridViewOpenShifts.Appearance.FooterPanel.Options.UseTextOptions = True
            GridViewOpenShifts.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            GridViewOpenShifts.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            GridViewOpenShifts.Appearance.GroupRow.Options.UseTextOptions = True
            GridViewOpenShifts.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            GridViewOpenShifts.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            GridViewOpenShifts.Appearance.GroupFooter.Options.UseTextOptions = True
            GridViewOpenShifts.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            GridViewOpenShifts.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            ' ShiftID is only hidden, not removed, because JoinSelectedShift reads it from the
            ' focused DataRow.
            HideOpenShiftColumn("ShiftID")
            SetOpenShiftCaption("ShiftNo", "رقم الوردية")
            SetOpenShiftCaption("UserName", "صاحب الوردية")
            SetOpenShiftCaption("KhazenaName", "الخزينة الرئيسية")
            SetOpenShiftCaption("CardKhazenaName", "المصرف الرئيسي")
            SetOpenShiftCaption("OpenDate", "تاريخ الفتح")
            SetOpenShiftCaption("OpenTime", "وقت الفتح")
            SetOpenShiftCaption("MemberCount", "عدد المشاركين")
            SetOpenShiftCaption("MemberNames", "المشاركون")
            HideOpenShiftColumn("DisplayName")
            ApplyOpenShiftGridWidthPolicy()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Raises each visible column to its minimum, then shares any leftover grid width among the
    ''' visible columns. Widths are only ever increased here, so after the grid shrinks the columns
    ''' keep their enlarged widths and scroll instead.
    ''' </summary>
    Private Sub ApplyOpenShiftGridWidthPolicy()

        Dim VisibleColumns As New List(Of DevExpress.XtraGrid.Columns.GridColumn)
        For Each Column As DevExpress.XtraGrid.Columns.GridColumn In GridViewOpenShifts.Columns
            If Column.Visible Then VisibleColumns.Add(Column)
        Next
        If VisibleColumns.Count = 0 Then Exit Sub

        Dim TotalMinWidth As Integer = 0
        For Each Column As DevExpress.XtraGrid.Columns.GridColumn In VisibleColumns
            Column.MinWidth = GetOpenShiftColumnMinWidth(Column.FieldName)
            If Column.Width < Column.MinWidth Then Column.Width = Column.MinWidth
            ' Despite its name, TotalMinWidth sums the current widths after clamping, not the
            ' minimums.
            TotalMinWidth += Column.Width
        Next

        ' 24 px is held back from the client width before any space is shared out.
        Dim AvailableWidth As Integer = If(GridOpenShifts Is Nothing, 0, GridOpenShifts.ClientSize.Width - 24)
        If AvailableWidth <= TotalMinWidth Then Exit Sub

        Dim RemainingWidth As Integer = AvailableWidth - TotalMinWidth
        ' Splits the spare width evenly, and the remainder goes one pixel at a time to the first
        ' columns. For example, a 1050 px grid gives 1026 available; with 990 used there are 36
        ' spare over 8 columns, so each gets 4 and the first four get 5.
        Dim ExtraWidthPerColumn As Integer = CInt(Math.Floor(RemainingWidth / VisibleColumns.Count))
        Dim RemainingSingles As Integer = RemainingWidth Mod VisibleColumns.Count
        For Each Column As DevExpress.XtraGrid.Columns.GridColumn In VisibleColumns
            Column.Width += ExtraWidthPerColumn
            If RemainingSingles > 0 Then
                Column.Width += 1
                RemainingSingles -= 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' MemberCount gets a 70 px minimum; every other field gets 90.
    ''' </summary>
    Private Function GetOpenShiftColumnMinWidth(ByVal FieldName As String) As Integer

        Return If(FieldName = "MemberCount", 70, 90)

    End Function

    ''' <summary>
    ''' Starting widths by field name. Unlisted fields fall through to the Max call, which yields 90
    ''' because every minimum is at most 90.
    ''' </summary>
    Private Function GetOpenShiftColumnWidth(ByVal FieldName As String) As Integer

        Select Case FieldName
            Case "MemberNames"
                Return 180
            Case "KhazenaName", "CardKhazenaName", "UserName"
                Return 140
            Case "ShiftNo"
                Return 120
            Case "OpenDate", "OpenTime", "MemberCount"
                Return 90
        End Select

        Return Math.Max(90, GetOpenShiftColumnMinWidth(FieldName))

    End Function

    ''' <summary>
    ''' Does nothing if the field is absent from the bound table. The column is also kept out of the
    ''' customization form so users cannot show it again.
    ''' </summary>
    Private Sub HideOpenShiftColumn(ByVal FieldName As String)

        Dim Column As DevExpress.XtraGrid.Columns.GridColumn = GridViewOpenShifts.Columns.ColumnByFieldName(FieldName)
        If Column IsNot Nothing Then
            Column.Visible = False
            Column.OptionsColumn.ShowInCustomizationForm = False
        End If

    End Sub

    Private Sub SetOpenShiftCaption(ByVal FieldName As String, ByVal Caption As String)

        Dim Column As DevExpress.XtraGrid.Columns.GridColumn = GridViewOpenShifts.Columns.ColumnByFieldName(FieldName)
        If Column IsNot Nothing Then Column.Caption = Caption

    End Sub

    ''' <summary>
    ''' Validation runs first and may rewrite the bank text to "0". Only then are both boxes parsed
    ''' and the shift opened. On failure the form stays open and shows ErrorMessage as a warning.
    ''' </summary>
    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim ErrorMessage As String = ""
        If Not ValidateManualOpeningValues() Then Exit Sub

        Dim OpeningCash As Decimal = OBJ.ToDec(TxtOpeningCash.Text, Nothing)
        Dim OpeningBank As Decimal = OBJ.ToDec(TxtOpeningBank.Text, Nothing)
        If Not SilaShiftService.OpenCurrentUserShift(OpeningCash, OpeningBank, TxtOpenNote.Text.Trim(), ErrorMessage) Then
            XtraMessageBox.Show(
                ErrorMessage,
                "فتح وردية",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Exit Sub
        End If

        XtraMessageBox.Show(
            "تم فتح الوردية بنجاح",
            "فتح وردية",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information)

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub BtnJoin_Click(ByVal sender As Object, ByVal e As EventArgs)

        JoinSelectedShift()

    End Sub
    Private Sub BtnRefresh_Click(ByVal sender As Object, ByVal e As EventArgs)
        LoadOpenShifts()

    End Sub
    Private Sub GridViewOpenShifts_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)

        JoinSelectedShift()

    End Sub
    ''' <summary>
    ''' Shared by the Join button and a grid double-click. The visibility check stops a double-click
    ''' from joining when join mode was not shown at load.
    ''' </summary>
    Private Sub JoinSelectedShift()

        If Not BtnJoin.Visible Then Exit Sub
        Dim FocusedRow As DataRow = GridViewOpenShifts.GetFocusedDataRow()
        If FocusedRow Is Nothing Then
            ' With no focused row, the message depends on whether the grid is empty or the user
            ' simply has not selected a row.
            If GridViewOpenShifts.RowCount = 0 Then
                XtraMessageBox.Show(
                    "لا توجد وردية مفتوحة للدخول إليها.",
                    "الدخول في وردية",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
            Else
                XtraMessageBox.Show(
                    "اختر وردية مفتوحة للدخول إليها.",
                    "الدخول في وردية",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
            End If
            Exit Sub
        End If
        Dim ErrorMessage As String = ""
        ' Reads the hidden ShiftID column of the focused row and converts it to Long before asking
        ' the service to join.
        Dim ShiftID As Long = OBJ.ToDec(FocusedRow("ShiftID"), Nothing)
        If Not SilaShiftService.JoinOpenShift(ShiftID, ErrorMessage) Then
            XtraMessageBox.Show(
                ErrorMessage,
                "الدخول في وردية",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Exit Sub
        End If
        XtraMessageBox.Show(
                    "تم الدخول في الوردية بنجاح",
                    "الدخول في وردية",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Requires a cash value even if it is zero. A bank value is required only while the bank box
    ''' is enabled; otherwise an empty bank box becomes "0" so BtnSave_Click parses zero. The caret
    ''' moves to the first empty required box.
    ''' </summary>
    Private Function ValidateManualOpeningValues() As Boolean

        If TxtOpeningCash.Text.Trim() = "" Then
            XtraMessageBox.Show(
                "يجب إدخال الرصيد الافتتاحي للخزينة عند فتح وردية جديدة، حتى لو كانت القيمة صفر.",
                "فتح وردية",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            TxtOpeningCash.Focus()
            Return False
        End If

        If TxtOpeningBank.Enabled AndAlso TxtOpeningBank.Text.Trim() = "" Then
            XtraMessageBox.Show(
                "يجب إدخال الرصيد الافتتاحي للمصرف عند فتح وردية جديدة، حتى لو كانت القيمة صفر.",
                "فتح وردية",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            TxtOpeningBank.Focus()
            Return False
        End If

        If Not TxtOpeningBank.Enabled AndAlso TxtOpeningBank.Text.Trim() = "" Then
            TxtOpeningBank.Text = "0"
        End If

        Return True

    End Function

    Private Sub BtnClose_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.Close()

    End Sub

End Class
