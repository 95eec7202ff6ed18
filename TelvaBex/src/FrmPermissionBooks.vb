' Lets the user choose which books in a permission draft are assigned, by ticking the Assigned
' flag on rows of a grid bound to a DataTable built by VelratoPermissionBookSelection.CreateDraft.
' The caller reads the edited table through Selection after the dialog returns OK. Every bulk
' action first commits any open cell editor so it reads current values, then refreshes the
' "selected of total" count in the status label.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmPermissionBooks
    Private _Selection As DataTable

    ''' <summary>
    ''' Rows are edited in place on this table, so the caller sees exactly what the grid changed;
    ''' Apply only sets the dialog result.
    ''' </summary>
    Public ReadOnly Property Selection As DataTable
        Get
            Return _Selection
        End Get
    End Property

    Public Sub New(buffer As DataTable, resourceKey As String, functionCaption As String)
        InitializeComponent()
        _Selection = VelratoPermissionBookSelection.CreateDraft(buffer, resourceKey)
        HeaderLabel.Text = "دفاتر " & functionCaption
        BooksGrid.DataSource = Selection
        ' The branch-books button appears only when at least one row has a positive SheetBranchID,
        ' meaning there is some branch book to add.
        BtnBranchBooks.Visible = Selection.Rows.Cast(Of DataRow)().Any(Function(row) CLng(row("SheetBranchID")) > 0)
        UpdateSelectionStatus()
    End Sub

    ''' <summary>
    ''' Rows with SheetBranchID 0 are treated as shared books. For example, if a shared book of type
    ''' 5 is assigned and two unassigned branch books have type 5, both are assigned and 2 is
    ''' returned. A branch book of type 7 stays unchanged unless a shared type-7 book is assigned.
    ''' </summary>
    Friend Function SelectBranchBooks() As Integer
        BooksView.CloseEditor()
        BooksView.UpdateCurrentRow()
        Dim branchDocumentTypes As New HashSet(Of Integer)
        For Each row As DataRow In Selection.Rows
            If CBool(row("Assigned")) AndAlso CLng(row("SheetBranchID")) = 0 Then branchDocumentTypes.Add(CInt(row("DocumentType")))
        Next
        Dim added = 0
        For Each row As DataRow In Selection.Rows
            If Not CBool(row("Assigned")) AndAlso CLng(row("SheetBranchID")) > 0 AndAlso branchDocumentTypes.Contains(CInt(row("DocumentType"))) Then
                row("Assigned") = True
                added += 1
            End If
        Next
        UpdateSelectionStatus()
        Return added
    End Function

    Private Sub BtnBranchBooks_Click(sender As Object, e As EventArgs) Handles BtnBranchBooks.Click
        ' A zero count means either no shared book is assigned or the matching branch books were
        ' already chosen, so the message explains both cases.
        If SelectBranchBooks() = 0 Then StatusLabel.Text = "لا توجد دفاتر فروع جديدة: اختر الدفتر المشترك أولًا، أو دفاتر الفروع مختارة."
    End Sub

    Private Sub UpdateSelectionStatus()
        ' PostEditor saves the value being edited without closing the editor, so a checkbox click
        ' is counted at once.
        BooksView.PostEditor()
        BooksView.UpdateCurrentRow()
        Dim selected = Selection.Rows.Cast(Of DataRow)().Count(Function(row) CBool(row("Assigned")))
        StatusLabel.Text = "المختار: " & selected & " من " & Selection.Rows.Count & "  |  لا يُحفظ إلا مع تخزين الدور، ولا يمنح صلاحيات الإجراءات."
    End Sub

    Private Sub BtnApply_Click(sender As Object, e As EventArgs) Handles BtnApply.Click
        UpdateSelectionStatus()
        DialogResult = DialogResult.OK
    End Sub

    Private Sub BooksView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles BooksView.CellValueChanged
        ' Returns early while no draft table exists yet.
        If Selection Is Nothing Then Return
        UpdateSelectionStatus()
    End Sub

    Private Sub SetVisibleSelection(selected As Boolean)
        BooksView.CloseEditor()
        BooksView.UpdateCurrentRow()
        BooksView.BeginDataUpdate()
        Try
            ' DataRowCount covers the rows the view currently shows, so rows hidden by a filter
            ' keep their Assigned value. EndDataUpdate sits in Finally so grid refreshing resumes
            ' even if an assignment throws.
            For index = 0 To BooksView.DataRowCount - 1
                Dim row = BooksView.GetDataRow(index)
                If row IsNot Nothing Then row("Assigned") = selected
            Next
        Finally
            BooksView.EndDataUpdate()
        End Try
        UpdateSelectionStatus()
    End Sub

    Private Sub BtnSelect_Click(sender As Object, e As EventArgs) Handles BtnSelect.Click
        SetVisibleSelection(True)
    End Sub

    Private Sub BtnClear_Click(sender As Object, e As EventArgs) Handles BtnClear.Click
        SetVisibleSelection(False)
    End Sub

    Private Sub FrmPermissionBooks_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Esc with no modifiers closes as Cancel, but only when VelratoEscClose.ShouldClose
        ' agrees.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            DialogResult = DialogResult.Cancel
            Close()
        End If
    End Sub

    Private Sub AddBookColumn(field As String, caption As String, index As Integer, width As Integer)
        Dim column As New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "col" & field,
            .FieldName = field,
            .Caption = caption,
            .Visible = True,
            .VisibleIndex = index,
            .Width = width
        }
        ' Added book columns are read-only display columns.
        column.OptionsColumn.AllowEdit = False
        BooksView.Columns.Add(column)
        SilaGridAlignment.CenterColumn(column)
    End Sub

    Private Shared Sub ConfigureCommand(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As ComponentResourceManager)
        button.Name = name
        button.Text = caption
        button.ToolTip = hint
        button.AccessibleName = caption
        button.Size = New System.Drawing.Size(120, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        ' The resource string holds SVG markup; it is encoded to UTF-8 bytes for
        ' SvgImage.FromStream, and the stream is disposed once loading finishes.
        Using stream As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey)))
            button.ImageOptions.SvgImage = SvgImage.FromStream(stream)
        End Using
    End Sub

End Class
