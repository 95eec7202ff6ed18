Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Side-by-side compare of the company and branch versions of a document that a branch
''' changed or deleted while it was offline. The user applies the branch version or keeps the
''' company version; the two grids keep one row per section and field.
''' </summary>
Public Class FrmBranchDocCompare
    Private ReadOnly _connection As String
    Private ReadOnly _actor As Long
    Private ReadOnly _requestId As Guid
    ''' <summary>The request is the branch's deletion of the document (delete or work order).</summary>
    Private ReadOnly _deleting As Boolean
    Private ReadOnly _gone As Boolean
    Private ReadOnly _changed As Boolean
    Private ReadOnly _workOrder As Boolean
    Private ReadOnly _moves As Boolean
    Private _busy As Boolean
    Private _loaded As Boolean
    Private _syncing As Boolean
    ''' <summary>Set when the test answers a question instead of the offline dialog.</summary>
    Friend Shared TestAsk As Func(Of String, Boolean)
    ''' <summary>The lines a resolved request reports through ResultLine.</summary>
    Friend Const ApplyDoneLine As String = "طُبّقت نسخة الفرع على المستند."
    Friend Const DeleteDoneLine As String = "حُذف المستند من الشركة كما حذفه الفرع."
    Friend Const KeepDoneLine As String = "بقيت نسخة الشركة كما هي."
    Friend Const ChangedLine As String = "غُيِّر هذا المستند في الشركة أثناء انقطاع الفرع. اختر النسخة الصحيحة."
    Friend Const GoneLine As String = "حُذف هذا المستند في الشركة أثناء انقطاع الفرع. نسخة الفرع أمامك للاطلاع."
    Friend Const DeleteChangedLine As String = "حذف الفرع هذا المستند، لكنه تغيّر في الشركة أثناء انقطاعه. اختر النسخة الصحيحة."
    Friend Const WaitingLine As String = "هذا التعديل من الفرع ينتظر قرارك. قارن النسختين واختر."
    Friend Const WaitingDeleteLine As String = "حذف الفرع هذا المستند وهو ينتظر قرارك. قارن النسختين واختر."
    Friend Const WorkOrderMovesLine As String = "حذف الفرع أمر العمل، لكن لديه حركة في الشركة فلا يُحذف. اختر «أبقِ نسخة الشركة»."
    Friend Const WorkOrderWaitingLine As String = "حذف الفرع أمر العمل وهو ينتظر قرارك. أبقِ نسخة الشركة."
    Private _differences As Integer
    Private _resultLine As String = ""
    ''' <summary>The line describing the decision once the request is resolved.</summary>
    Public ReadOnly Property ResultLine As String
        Get
            Return _resultLine
        End Get
    End Property
    ''' <summary>True once both versions are read and shown.</summary>
    Friend ReadOnly Property Loaded As Boolean
        Get
            Return _loaded
        End Get
    End Property
    ''' <summary>Number of field rows whose values differ.</summary>
    Friend ReadOnly Property Differences As Integer
        Get
            Return _differences
        End Get
    End Property

    ''' <summary>Designer constructor.</summary>
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>A connected compare; a demo opens without a connection and reads nothing.</summary>
    Public Sub New(ByVal connectionString As String,
                   ByVal actor As Long,
                   ByVal requestId As Guid,
                   ByVal kind As String,
                   ByVal resultCode As String)
        Me.New()
        _connection = connectionString
        _actor = actor
        _requestId = requestId
        ' Matches are ordinal and case-sensitive. An unknown kind counts as an edit, and an
        ' unknown result code gives the waiting wording.
        _workOrder = String.Equals(kind, "workorder.delete", StringComparison.Ordinal)
        _moves = String.Equals(resultCode, "WEB_DESKTOP_WORK_ORDER_MOVES", StringComparison.Ordinal)
        _deleting = _workOrder OrElse String.Equals(kind, "branch.doc.delete", StringComparison.Ordinal)
        _gone = String.Equals(resultCode, "WEB_DESKTOP_DOC_GONE", StringComparison.Ordinal)
        _changed = String.Equals(resultCode, "WEB_DESKTOP_DOC_CHANGED", StringComparison.Ordinal)
        ApplyMode()
    End Sub

    ''' <summary>Word the intro for the request's kind; a company-deleted document offers no apply.</summary>
    Private Sub ApplyMode()
        ' _gone is tested first and wins over _changed. For example, a deletion with DOC_CHANGED
        ' shows DeleteChangedLine, while a deletion with DOC_GONE shows GoneLine.
        DescriptionLabel.Text = If(_gone, GoneLine,
                                   If(_changed,
                                      If(_deleting, DeleteChangedLine, ChangedLine),
                                      If(_deleting, WaitingDeleteLine, WaitingLine)))
        ' A work order the branch still asks to delete is never applied from here.
        If _workOrder AndAlso Not _changed AndAlso Not _gone Then
            DescriptionLabel.Text = If(_moves, WorkOrderMovesLine, WorkOrderWaitingLine)
            ApplyButton.Visible = False
        End If
        If _gone Then
            ' The document is gone: there is no company copy left to keep, so the company
            ' side is hidden and only the branch version is shown.
            ApplyButton.Visible = False
            CompanyGroup.Visible = False
            ' Hiding the group alone would leave an empty half. The company column collapses to
            ' zero and the branch column takes the full width.
            Sides.ColumnStyles(0).SizeType = SizeType.Absolute
            Sides.ColumnStyles(0).Width = 0
            Sides.ColumnStyles(1).SizeType = SizeType.Percent
            Sides.ColumnStyles(1).Width = 100
        End If
        UpdateCommands()
    End Sub

    ''' <summary>Read and build both versions; the caller runs this on a worker thread.</summary>
    Private Shared Function ReadRows(ByVal connection As String, ByVal id As Guid, ByVal deleting As Boolean, ByVal actor As Long) As SilaBranchDocCompareRows.Result
        Dim branchTable As DataTable = Nothing
        Dim companyTable As DataTable = Nothing
        If Not SilaWebRequests.ReadBranchDocComparison(connection, id, branchTable, companyTable, actor) Then
            Return Nothing
        End If
        Return SilaBranchDocCompareRows.Build(branchTable, companyTable, deleting, Nothing)
    End Function

    ''' <summary>Show the two versions; rows of Nothing are ignored.</summary>
    Friend Sub Bind(ByVal rows As SilaBranchDocCompareRows.Result)
        If rows Is Nothing Then
            Return
        End If
        CompanyGrid.DataSource = rows.Company
        BranchGrid.DataSource = rows.Branch
        ' Differences is written only here. It stays 0 until a load succeeds, so 0 alone does not
        ' mean the versions match.
        _differences = rows.Differences
        StatusLabel.Text = If(rows.Differences = 0, "لا فروق في الحقول المعروضة.", "الصفوف المختلفة: " & rows.Differences.ToString())
        _loaded = True
        UpdateCommands()
    End Sub

    ''' <summary>Re-enable the commands when the window is idle and the request still waits.</summary>
    Private Sub UpdateCommands()
        ' This must stay in step with the guard at the top of ApplyButton_Click. Keep and Close
        ' depend only on _busy, so Keep works before the rows load and when the document is gone.
        ApplyButton.Enabled = Not _busy AndAlso _loaded AndAlso Not _gone AndAlso (Not _workOrder OrElse _changed)
        KeepButton.Enabled = Not _busy
        CloseButton.Enabled = Not _busy
    End Sub

    ''' <summary>A row whose two sides differ is highlighted.</summary>
    Private Sub View_RowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles CompanyView.RowStyle, BranchView.RowStyle
        Dim view As GridView = TryCast(sender, GridView)
        ' Negative handles are not data rows and have no DataRow behind them.
        If view Is Nothing OrElse e.RowHandle < 0 Then Return
        Dim row As DataRow = view.GetDataRow(e.RowHandle)
        ' A null or false Differs keeps the default look. Both views handle this event, so a
        ' differing field is tinted on both sides.
        If row Is Nothing OrElse IsDBNull(row("Differs")) OrElse Not Convert.ToBoolean(row("Differs")) Then Return
        e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.WarningColor, 0.22F)
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub

    ''' <summary>The two columns of one field are one fact and never scroll apart; one scrollbar
    ''' steers both grids.</summary>
    Private Sub CompanyView_TopRowChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CompanyView.TopRowChanged
        FollowTop(CompanyView, BranchView)
    End Sub
    Private Sub BranchView_TopRowChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BranchView.TopRowChanged
        FollowTop(BranchView, CompanyView)
    End Sub
    Private Sub FollowTop(ByVal source As GridView, ByVal target As GridView)
        ' Setting the other grid's top row raises its own TopRowChanged. The shared flag drops
        ' that echo, and any scroll raised while focus is being copied, so the two handlers never
        ' bounce back and forth.
        If _syncing Then Return
        _syncing = True
        Try
            If target.TopRowIndex <> source.TopRowIndex Then
                target.TopRowIndex = source.TopRowIndex
            End If
        Finally
            _syncing = False
        End Try
    End Sub
    Private Sub CompanyView_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) Handles CompanyView.FocusedRowChanged
        FollowFocus(CompanyView, BranchView)
    End Sub
    Private Sub BranchView_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) Handles BranchView.FocusedRowChanged
        FollowFocus(BranchView, CompanyView)
    End Sub
    Private Sub FollowFocus(ByVal source As GridView, ByVal target As GridView)
        If _syncing Then Return
        _syncing = True
        Try
            ' Focus moves only to a real data row (handle 0 or more) that the other grid also has.
            ' Both grids hold one row per section and field in the same order, so the same handle
            ' is the same field on both sides.
            If target.FocusedRowHandle <> source.FocusedRowHandle AndAlso source.FocusedRowHandle >= 0 AndAlso source.FocusedRowHandle < target.RowCount Then
                target.FocusedRowHandle = source.FocusedRowHandle
            End If
        Finally
            _syncing = False
        End Try
    End Sub

    ''' <summary>One confirmation before a decision is written; the tests answer without a window.</summary>
    Private Function Ask(ByVal question As String) As Boolean
        If TestAsk IsNot Nothing Then
            Return TestAsk(question)
        End If
        Return VelratoOfflineDialogs.AskOne(Me, "قارن النسختين", question, "متابعة", "رجوع", False, VelratoOfflineDialogs.DialogIcon.Warning)
    End Function

    ''' <summary>The apply question names what happens to the document in the company.</summary>
    Friend Shared Function ApplyQuestion(ByVal deleting As Boolean) As String
        If Not deleting Then Return "ستحل نسخة الفرع محل نسخة الشركة في هذا المستند. هل تريد المتابعة؟"
        Return "سيُحذف هذا المستند من الشركة كما حذفه الفرع. هل تريد المتابعة؟"
    End Function
    ''' <summary>The keep question names what the document stays.</summary>
    Friend Shared Function KeepQuestion(ByVal deleting As Boolean) As String
        If Not deleting Then Return "سيبقى هذا المستند في الشركة كما هو الآن، ولن يُطبَّق عليه تعديل الفرع. هل تريد المتابعة؟"
        Return "سيبقى هذا المستند في الشركة كما هو الآن، ولن يُحذف. هل تريد المتابعة؟"
    End Function

    ''' <summary>Close the window without choosing; the request stays available.</summary>
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub

    ''' <summary>Both versions are read when the window appears.</summary>
    Private Async Sub FrmBranchDocCompare_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Await LoadAsync()
    End Sub

    ''' <summary>Reads both versions once and builds the grids.</summary>
    Friend Async Function LoadAsync() As System.Threading.Tasks.Task
        ' The demo constructor and an empty id read nothing. _loaded stays False, so Apply stays
        ' disabled.
        If String.IsNullOrEmpty(_connection) OrElse _requestId = Guid.Empty Then
            Return
        End If
        StatusLabel.Text = "جارٍ قراءة النسختين..."
        Try
            ' The worker lambda captures these locals only and never touches the form from the
            ' pool thread.
            Dim connection As String = _connection
            Dim id As Guid = _requestId
            Dim deleting As Boolean = _deleting
            Dim actor As Long = _actor
            Dim rows As SilaBranchDocCompareRows.Result = Await System.Threading.Tasks.Task.Run(Function() ReadRows(connection, id, deleting, actor))
            ' The window may have been closed while the read ran. Touching its controls after
            ' disposal would throw.
            If IsDisposed Then Return
            ' ReadRows returns Nothing when the comparison read reports false. This is shown as a
            ' request that no longer waits, not as a failure.
            If rows Is Nothing Then
                StatusLabel.Text = "لم يعد هذا الطلب ينتظر المقارنة. حدّث قائمة مركز المزامنة."
                Return
            End If
            Bind(rows)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            If IsDisposed Then Return
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmBranchDocCompare.LoadAsync", "تعذر قراءة النسختين. أعد المحاولة.")
        End Try
    End Function

    ''' <summary>Apply the branch version; the server checks the decision and records it.</summary>
    Private Async Sub ApplyButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ApplyButton.Click
        ' Each condition is checked before Ask, so the confirmation appears only when the apply
        ' could actually be sent.
        If _busy OrElse _gone OrElse Not _loaded OrElse (_workOrder AndAlso Not _changed) OrElse Not Ask(ApplyQuestion(_deleting)) Then Return
        _busy = True
        UpdateCommands()
        StatusLabel.Text = "جارٍ تطبيق نسخة الفرع..."
        Try
            Dim connection As String = _connection
            Dim actor As Long = _actor
            Dim requestId As Guid = _requestId
            Dim result As SilaWebRequests.SilaWebBatchApproveResult =
                Await System.Threading.Tasks.Task.Run(Function() SilaWebRequests.ApplyBranchDocVersion(connection, actor, requestId))
            If IsDisposed Then Return
            If result IsNot Nothing AndAlso result.Approved Then
                _resultLine = If(_deleting, DeleteDoneLine, ApplyDoneLine)
                ' DialogResult is set before Close so the caller sees OK and can read ResultLine.
                DialogResult = DialogResult.OK
                Close()
                Return
            End If
            ' The server's note is preferred. When it is empty, the text comes from the refusal
            ' code, and a result of Nothing yields the code "".
            Dim stateText As String = If(result Is Nothing, "", result.Note)
            If stateText = "" Then
                stateText = SilaWebSyncCenterService.BatchRefusalText(If(result Is Nothing, "", result.Code))
            End If
            StatusLabel.Text = stateText
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            If Not IsDisposed Then
                StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmBranchDocCompare.ApplyButton_Click", "تعذر تطبيق نسخة الفرع. لم يُكتب شيء. أعد المحاولة.")
            End If
        Finally
            ' _busy is cleared even after a successful close. Controls are updated only while the
            ' form is alive.
            _busy = False
            If Not IsDisposed Then
                UpdateCommands()
            End If
        End Try
    End Sub

    ''' <summary>Keep the company version; the branch edit is not applied.</summary>
    Private Async Sub KeepButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles KeepButton.Click
        If _busy OrElse Not Ask(KeepQuestion(_deleting)) Then Return
        _busy = True
        UpdateCommands()
        StatusLabel.Text = "جارٍ إبقاء نسخة الشركة..."
        Try
            Dim connection As String = _connection
            Dim actor As Long = _actor
            Dim requestId As Guid = _requestId
            ' A False result means the request was no longer waiting, which differs from the
            ' exception path below.
            Dim ok As Boolean = Await System.Threading.Tasks.Task.Run(Function() SilaWebRequests.KeepBranchDocCompanyVersion(connection, actor, requestId))
            If IsDisposed Then Return
            If ok Then
                _resultLine = KeepDoneLine
                DialogResult = DialogResult.OK
                Close()
                Return
            End If
            StatusLabel.Text = "لم يعد هذا الطلب ينتظر الاختيار. حدّث قائمة مركز المزامنة."
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            If Not IsDisposed Then
                StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmBranchDocCompare.KeepButton_Click", "تعذر إبقاء نسخة الشركة. أعد المحاولة.")
            End If
        Finally
            _busy = False
            If Not IsDisposed Then
                UpdateCommands()
            End If
        End Try
    End Sub
End Class
