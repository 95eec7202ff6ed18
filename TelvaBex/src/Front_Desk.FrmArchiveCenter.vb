' Handles mouse, drag-and-drop and keyboard input for the archive center form, plus its disposal.
' A left-button press on the file grid records a start point, and a drag of the selected files
' begins once the pointer has moved far enough. Drags in that private files format show a move
' effect only over the navigation tree, while outside file or bitmap drops show a copy effect.
' Keyboard shortcuts route paste, refresh and search focus.
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList.Nodes

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmArchiveCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Set on every grid mouse-down, in grid client coordinates, and read by the move handler as
    ''' the drag origin.
    ''' </summary>
    Private dragStart As Point
    Private components As System.ComponentModel.IContainer
    Friend Root As TableLayoutPanel
    Friend HeaderBar As TableLayoutPanel
    Friend Commands As FlowLayoutPanel
    Friend MainSplit As SplitContainer
    Friend PreviewPanel As Panel
    Friend PreviewHost As Panel
    Friend FileActions As FlowLayoutPanel
    Friend TreeIcons As SvgImageCollection
    Friend Footer As TableLayoutPanel
    Friend TitleLabel As DevExpress.XtraEditors.LabelControl
    Private previewGeneration As Integer
    Private currentPage As Integer
    Private Const TreeIconAll As Integer = 0
    Private Const TreeIconFolder As Integer = 1
    Private Const TreeIconSource As Integer = 2
    Private Const TreeIconRecord As Integer = 3

    ' ----- الشبكة -----
    Private Sub GridMouseDown(sender As Object, e As MouseEventArgs) Handles FileGrid.MouseDown
        dragStart = e.Location
    End Sub

    Private Sub GridMouseMove(sender As Object, e As MouseEventArgs) Handles FileGrid.MouseMove
        ' Distance is summed per axis: from (10,10), a pointer at (15,16) gives 5+6=11, so no drag
        ' starts, while (15,17) gives 12 and does.
        If e.Button <> MouseButtons.Left OrElse Math.Abs(e.X - dragStart.X) + Math.Abs(e.Y - dragStart.Y) < 12 Then Exit Sub
        Dim files = SelectedFiles()
        If files.Count > 0 Then FileGrid.DoDragDrop(New DataObject("SilaArchiveCenterFiles", files), DragDropEffects.Move)
    End Sub

    Private Sub CenterDragEnter(sender As Object, e As DragEventArgs) Handles NavigationTree.DragEnter, NavigationTree.DragOver, FileGrid.DragEnter
        If e.Data Is Nothing Then Exit Sub
        If e.Data.GetDataPresent("SilaArchiveCenterFiles") Then
            ' Over the grid its own files get no effect, so they cannot be dropped back onto the
            ' grid.
            e.Effect = If(sender Is NavigationTree, DragDropEffects.Move, CType(DragDropEffects.None, DragDropEffects))
        Else
            e.Effect = If(e.Data.GetDataPresent(DataFormats.FileDrop) OrElse e.Data.GetDataPresent(DataFormats.Bitmap), DragDropEffects.Copy, CType(DragDropEffects.None, DragDropEffects))
        End If
    End Sub

    ' ----- لوحة المفاتيح -----
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Ctrl+V is passed on unchanged while a text field has focus, so ordinary text paste still
        ' works.
        If keyData = (Keys.Control Or Keys.V) AndAlso Not TextFieldFocused() Then
            PasteIntoArchive() : Return True
        ElseIf keyData = Keys.F5 Then
            RefreshFiles.PerformClick() : Return True
        ElseIf keyData = (Keys.Control Or Keys.F) Then
            SearchBox.Focus() : Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Function TextFieldFocused() As Boolean
        Dim focused As Control = Me
        Do
            ' Walks down the ContainsFocus chain to the deepest focused control.
            Dim descendant = focused.Controls.Cast(Of Control)().FirstOrDefault(Function(control) control.ContainsFocus)
            If descendant Is Nothing Then Exit Do
            focused = descendant
        Loop
        Return TypeOf focused Is TextBoxBase OrElse TypeOf focused Is DevExpress.XtraEditors.TextEdit
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ReleaseCenter()
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
