' A modal dialog that shows the supplied branch table in a grid, focuses the row whose BranchID
' equals the default, and returns the user's pick through SelectedBranchID with DialogResult.OK.
' The Enter button, the Enter key and a double-click on a row all go through Choose, which reads
' the focused row. Escape cancels. The switching flag changes only the captions and the button
' tooltip.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Public Class FrmChooseBranch

    Private ReadOnly defaultBranchId As Long
    ''' <summary>
    ''' Stays 0 unless Choose succeeds, so callers should read it only after an OK result.
    ''' </summary>
    Private _selectedBranchId As Long

    Public ReadOnly Property SelectedBranchID As Long
        Get
            Return _selectedBranchId
        End Get
    End Property

    Public Sub New(branches As DataTable, defaultId As Long, switching As Boolean)
        InitializeComponent()
        defaultBranchId = defaultId
        Grid.DataSource = branches
        If switching Then
            Me.Text = "الإعدادات | تبديل الفرع"
            HeaderLabel.Text = "تبديل الفرع"
            DescriptionLabel.Text = "اختر الفرع الذي تريد العمل فيه؛ المستندات الجديدة تُسجَّل عليه من الآن."
            StatusLabel.Text = "الفرع الحالي محدد في القائمة. Esc للإلغاء دون تغيير."
            Me.BtnEnter.ToolTip = "تبديل إلى الفرع المحدد (Enter)"
        End If
    End Sub

    Private Sub ChooseBranchShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' LocateByValue returns Integer.MinValue when no row has this BranchID, for example when
        ' the default matches nothing; the grid's own initial focus is then kept.
        Dim idx As Integer = View.LocateByValue("BranchID", defaultBranchId)
        If idx <> Integer.MinValue Then
            View.FocusedRowHandle = idx
            View.MakeRowVisible(idx)
        End If
        Grid.Focus()
    End Sub

    Private Sub Choose()
        Dim row As DataRow = View.GetFocusedDataRow
        If row Is Nothing Then
            StatusLabel.Text = "اختر فرعًا من القائمة."
            Return
        End If
        ' The invariant culture makes the conversion independent of the current culture if the
        ' column holds text.
        _selectedBranchId = Convert.ToInt64(row("BranchID"), Globalization.CultureInfo.InvariantCulture)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub EnterClick(sender As Object, e As EventArgs) Handles BtnEnter.Click
        Choose()
    End Sub

    Private Sub GridDoubleClick(sender As Object, e As EventArgs) Handles View.DoubleClick
        Dim dx = TryCast(e, DXMouseEventArgs)
        If dx IsNot Nothing Then
            Dim hit As GridHitInfo = View.CalcHitInfo(dx.Location)
            ' Double-clicks on headers or empty grid space are ignored, so only a real row is
            ' chosen.
            If hit.InRow OrElse hit.InRowCell Then
                Choose()
            End If
        End If
    End Sub

    Private Sub ChooseBranchKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            Choose()
        ElseIf e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub
End Class
