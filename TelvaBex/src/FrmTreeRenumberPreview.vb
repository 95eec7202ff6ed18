' Previews and then applies an account-tree renumbering in one of three modes: changing the anchor
' account's own number, numbering its children from a typed start number, or moving the anchor
' under a destination account. The constructors record the company source, user number and
' permission identity, and CheckAccess compares them with the current values before both
' previewing and applying. BuildPreview asks SilaTreeRenumberService for a plan, shows its changes
' and notes, and keeps it in _plan. Any edit to the number clears the plan and disables Confirm,
' so a plan is applied only while it is the one on screen. A successful apply stores UpdatedCount
' and closes the dialog with OK.
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns

Friend NotInheritable Class FrmTreeRenumberPreview

    ''' <summary>
    ''' These read-only fields are set once at construction and act as the reference context that
    ''' CheckAccess requires to be unchanged.
    ''' </summary>
    Private ReadOnly _anchorId As Long
    Private ReadOnly _changeAnchor As Boolean
    Private ReadOnly _destinationId As Long
    Private ReadOnly _source As String
    Private ReadOnly _actor As Long
    Private ReadOnly _permission As String

    ''' <summary>
    ''' Nothing means no preview is currently valid, and ApplyPreview then does nothing.
    ''' </summary>
    Private _plan As SilaTreeRenumberPreview
    Private _updatedCount As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' When changeAnchor is False the form numbers the anchor's children, so currentNumber is
    ''' ignored and the box holds the first child number.
    ''' </summary>
    Friend Sub New(anchorId As Long, changeAnchor As Boolean, currentNumber As String)
        Me.New()
        _anchorId = anchorId
        _changeAnchor = changeAnchor
        _source = VelratoReadOnlyDataLoader.CaptureCompanySource()
        _actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        _permission = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        If changeAnchor Then
            HeaderLabel.Text = "معاينة تغيير رقم الحساب"
            Text = "الحسابات | " & HeaderLabel.Text
            NumberEdit.Text = currentNumber
        Else
            NumberLabel.Text = "رقم أول حساب فرعي :"
        End If
    End Sub

    ''' <summary>
    ''' Chains with changeAnchor True and an empty number. A positive destinationId is required
    ''' because _destinationId &gt; 0 is the test that selects move mode throughout the form. The
    ''' number box becomes read-only, since the service proposes the number.
    ''' </summary>
    Friend Sub New(anchorId As Long, destinationId As Long, destinationName As String)
        Me.New(anchorId, True, "")
        If destinationId <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(destinationId))
        _destinationId = destinationId
        HeaderLabel.Text = "معاينة نقل الحساب"
        Text = "الحسابات | " & HeaderLabel.Text
        EntryGroup.Text = "بيانات النقل"
        ConfirmButton.ToolTip = "اعتماد نقل الحساب والحسابات الفرعية المعروضة"
        NumberLabel.Text = "الرقم المقترح :"
        NumberEdit.Properties.ReadOnly = True
        ParentSummary.Text = "الحساب الرئيسي الجديد: " & destinationName
        ParentSummary.Visible = True
        ChangesView.Columns.ColumnByFieldName("OldLevel").VisibleIndex = 3
        ChangesView.Columns.ColumnByFieldName("NewLevel").VisibleIndex = 4
        ' Move mode needs no typed input, so the preview is built as soon as the form is first
        ' shown.
        AddHandler Shown, Sub() BuildPreview(Me, EventArgs.Empty)
    End Sub

    Friend ReadOnly Property UpdatedCount As Integer
        Get
            Return _updatedCount
        End Get
    End Property

    ''' <summary>
    ''' Runs on every edit of the number, so a stale plan can never be confirmed against a different
    ''' number.
    ''' </summary>
    Private Sub InvalidatePreview(sender As Object, e As EventArgs) Handles NumberEdit.EditValueChanged
        _plan = Nothing
        ChangesGrid.DataSource = Nothing
        CountLabel.Text = If(_destinationId > 0, "اعرض معاينة النقل.", "اكتب الرقم ثم اعرض المعاينة.")
        ConfirmButton.Enabled = False
        NotesPanel.Visible = False
    End Sub

    Private Sub ShowNotes(notes As IReadOnlyList(Of String))
        If notes Is Nothing OrElse notes.Count = 0 Then
            NotesPanel.Visible = False
            Return
        End If
        NotesLabel.Text = String.Join(Environment.NewLine, notes.Select(Function(note) "• " & note))
        ' Measures wrapped text at the panel width less 44, never narrower than 200. A 300-pixel
        ' panel measures at 256, and a 50-pixel text height gives a panel height of 60, while 20
        ' gives the floor of 40.
        Dim textSize = TextRenderer.MeasureText(NotesLabel.Text, NotesLabel.Font, New Size(Math.Max(200, NotesPanel.Width - 44), 0), TextFormatFlags.WordBreak)
        NotesPanel.Height = Math.Max(40, textSize.Height + 10)
        NotesPanel.Visible = True
    End Sub

    Private Function CurrentMoveCost() As Long

        ' The move is limited to the user's TreeCostID only when ShowTreeAsTreeCost is 1 and both
        ' rows exist; otherwise the scope is 0.
        If ProgDr IsNot Nothing AndAlso CDec(OBJ.ToDec(ProgDr("ShowTreeAsTreeCost"), Nothing)) = 1 AndAlso UserDr IsNot Nothing Then Return CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing))

        Return 0

    End Function

    Private Function CanShowHidden() As Boolean
        ' A zero actor always includes hidden accounts.
        Return _actor = 0 OrElse (UserDr IsNot Nothing AndAlso CDec(OBJ.ToDec(UserDr("ShowHideTree"), Nothing)) <> 0)
    End Function

    Private Function CheckAccess() As Boolean
        If SilaBranchMode.IsBranchDatabase Then
            XtraMessageBox.Show(Me, "إعادة ترقيم الحسابات متاحة من قاعدة الشركة الرئيسية.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' Requires a positive anchor, an unchanged user, permission and company source, and edit
        ' rights. For move plans, it also requires the plan's cost scope and hidden-account
        ' setting to still match the current ones.
        If _anchorId > 0 AndAlso _actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber() AndAlso
           String.Equals(_permission, VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), StringComparison.Ordinal) AndAlso
           String.Equals(_source, VelratoReadOnlyDataLoader.CaptureCompanySource(), StringComparison.Ordinal) AndAlso
           (_actor = 0 OrElse (UserDr IsNot Nothing AndAlso CDec(OBJ.ToDec(UserDr("ChEditHaraka"), Nothing)) <> 0)) AndAlso
           (_plan Is Nothing OrElse _plan.Destination Is Nothing OrElse (_plan.CostScope = CurrentMoveCost() AndAlso _plan.IncludeHidden = CanShowHidden())) Then
            Return True
        End If
        XtraMessageBox.Show(Me, "تغيّر سياق الحساب أو صلاحية تعديله. افتح الحساب وأعد المحاولة.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    Private Sub BuildPreview(sender As Object, e As EventArgs) Handles PreviewButton.Click
        ' Clearing first means that a refused or failed preview leaves nothing to confirm.
        InvalidatePreview(sender, e)
        If Not CheckAccess() Then Return
        Try
            Dim connectionString As String = OBJ.SQLconn.ConnectionString
            If _destinationId > 0 Then
                Dim result = SilaTreeRenumberService.PreviewMoveInScope(connectionString, _anchorId, _destinationId, CurrentMoveCost(), CanShowHidden())
                ' The number is set before _plan is assigned, because the EditValueChanged handler
                ' clears _plan.
                NumberEdit.Text = result.RequestedNumber
                Dim parent = result.Scope.AnchorParent
                Dim parentName = If(parent IsNot Nothing, parent.Number & " - " & parent.Name, "المستوى الرئيسي")
                ParentSummary.Text = "الحساب الرئيسي الحالي: " & parentName & Environment.NewLine &
                    "الحساب الرئيسي الجديد: " & result.Destination.Number & " - " & result.Destination.Name
                _plan = result
            Else
                _plan = If(_changeAnchor, SilaTreeRenumberService.PreviewChangeNumber(connectionString, _anchorId, NumberEdit.Text),
                                       SilaTreeRenumberService.PreviewChildren(connectionString, _anchorId, NumberEdit.Text))
            End If
            ChangesGrid.DataSource = _plan.Changes.ToList()
            CountLabel.Text = If(_plan.Changes.Count = 0, "لا توجد أرقام ستتغير.", "عدد الحسابات التي ستتغير: " & _plan.Changes.Count.ToString("n0"))
            ' With zero changes there is nothing to apply, so Confirm stays disabled.
            ConfirmButton.Enabled = _plan.Changes.Count > 0
            ShowNotes(_plan.Notes)
        Catch ex As Exception
            InvalidatePreview(sender, e)
            ShowFailure(ex)
        End Try
    End Sub

    Private Sub ApplyPreview(sender As Object, e As EventArgs) Handles ConfirmButton.Click
        If _plan Is Nothing OrElse Not CheckAccess() Then Return
        ' Disabled during the apply so that a second click cannot submit the plan again.
        ConfirmButton.Enabled = False
        Try
            ' Uses the actor captured at construction, not the current user; CheckAccess has just
            ' confirmed that they match.
            _updatedCount = SilaTreeRenumberService.Apply(OBJ.SQLconn.ConnectionString, _plan, _actor, Date.Now)
        Catch ex As Exception
            InvalidatePreview(sender, e)
            ShowFailure(ex)
            Return
        End Try
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub ShowFailure(ex As Exception)
        Dim fallback = If(_destinationId > 0, "تعذر نقل الحساب. راجع الحساب الرئيسي وأعد المعاينة.", "تعذر إكمال إعادة الترقيم. تحقق من الأرقام وأعد المعاينة.")
        ' Message text comes from the exception, with a mode-specific fallback passed to
        ' CustomerMessage.
        Dim message = VelratoFailureDiagnostics.CustomerMessage(ex.Message, fallback)
        CountLabel.Text = message
        XtraMessageBox.Show(Me, message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

End Class
