' Adds a command to the stock movement grid that turns the selected movement rows into one
' combined manufacturing demand, offered both as a toolbar button and as a context-menu item.
' RefreshManufacturingDemandCommand runs on load, on selection change, on activation and when the
' data source changes. It sets the button's visibility and enabled state and switches the grid to
' checkbox multi-select. SelectedManufacturingDemandMovements turns the selected rows into
' distinct positive movement IDs, which the preview dialog receives together with the ToDate
' value. A confirmed dialog opens the created document and reruns the search, while the flags
' _reportQueryRunning and _manufacturingSelectionMode are shared across all these paths.
Imports System.Globalization
Imports DevExpress.Data
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeManufacturingDemandCommands(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        RefreshManufacturingDemandCommand()
    End Sub

    Private Sub RefreshManufacturingDemandCommand()
        ' Any of the refresh triggers may fire before the controls exist, so the method exits
        ' quietly rather than dereferencing Nothing.
        If BtnManufacturingDemand Is Nothing OrElse GridView1 Is Nothing Then Exit Sub
        ' Visibility depends only on module availability and display permission, while enabling
        ' also requires no running report query, create permission and at least one usable
        ' selected movement.
        Dim available As Boolean = VelratoModuleAccessService.ManufacturingActivityAvailable() _
            AndAlso VelratoManufacturingDemandService.CanDisplay()
        BtnManufacturingDemand.Visible = available
        BtnManufacturingDemand.Enabled = available AndAlso Not _reportQueryRunning _
            AndAlso VelratoManufacturingDemandService.CanCreate() _
            AndAlso SelectedManufacturingDemandMovements().Count > 0
        If Not available Then Exit Sub

        ' The checkbox multi-select options are reapplied on every refresh, but the flag ensures
        ' the selection appearance is applied only once.
        GridView1.OptionsSelection.MultiSelect = True
        GridView1.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect
        If Not _manufacturingSelectionMode Then
            _manufacturingSelectionMode = True
            VelratoManufacturingDemandGridSupport.ApplySelectionAppearance(GridView1)
        End If
    End Sub

    Private Sub ManufacturingDemandSelectionChanged(sender As System.Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles GridView1.SelectionChanged
        RefreshManufacturingDemandCommand()
    End Sub

    Private Sub ManufacturingDemandDataChanged(sender As System.Object, e As System.EventArgs) Handles Me.Activated, GridControl1.DataSourceChanged
        RefreshManufacturingDemandCommand()
    End Sub

    Private Function SelectedManufacturingDemandMovements() As System.Collections.Generic.List(Of Long)
        Dim movementIDs As New System.Collections.Generic.List(Of Long)
        For Each rowHandle As Integer In GridView1.GetSelectedRows()
            ' Negative handles are group rows, which have no DataRow behind them.
            If rowHandle < 0 Then Continue For
            Dim row As DataRow = GridView1.GetDataRow(rowHandle)
            Dim movementID As Long
            ' A row counts only if it has a non-null IDNumber that parses with the invariant
            ' culture to a positive Long. For example, "125" yields 125, while 0, negatives, text
            ' and repeated IDs are skipped, so the list holds distinct IDs in selection order.
            If row IsNot Nothing AndAlso row.Table.Columns.Contains("IDNumber") AndAlso Not row.IsNull("IDNumber") _
               AndAlso Long.TryParse(Convert.ToString(row("IDNumber"), CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, movementID) _
               AndAlso movementID > 0 AndAlso Not movementIDs.Contains(movementID) Then
                movementIDs.Add(movementID)
            End If
        Next
        Return movementIDs
    End Function

    Private Sub ManufacturingDemandPopup(sender As System.Object, e As PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
        If e.Menu IsNot Nothing Then
            ' Walking backwards keeps RemoveAt from shifting unvisited indices, and clearing
            ' tagged items stops a reused menu from collecting duplicates.
            For i As Integer = e.Menu.Items.Count - 1 To 0 Step -1
                If Object.Equals(e.Menu.Items(i).Tag, ManufacturingDemandCommandTag) Then
                    e.Menu.Items.RemoveAt(i)
                End If
            Next
        End If

        If Not VelratoModuleAccessService.ManufacturingActivityAvailable() _
           OrElse Not VelratoManufacturingDemandService.CanDisplay() Then Exit Sub
        ' The item is added only to row menus and user menus.
        If e.MenuType <> GridMenuType.Row AndAlso e.MenuType <> GridMenuType.User Then Exit Sub
        Dim hit As GridHitInfo = e.HitInfo
        ' Right-clicking an unselected data row adds it to the selection so the command includes
        ' it, except while a report query is running.
        If Not _reportQueryRunning AndAlso hit IsNot Nothing AndAlso hit.RowHandle >= 0 AndAlso Not GridView1.IsRowSelected(hit.RowHandle) Then
            GridView1.SelectRow(hit.RowHandle)
        End If
        ' When the grid supplies no menu for this spot, one is created and allowed to show so the
        ' item still appears.
        If e.Menu Is Nothing Then
            e.Menu = New GridViewMenu(GridView1)
            e.Allow = True
        End If
        Dim item As New DevExpress.Utils.Menu.DXMenuItem("إنشاء مذكرة تصنيع مجمعة", AddressOf CreateManufacturingDemand) With {
            .Tag = ManufacturingDemandCommandTag,
            .BeginGroup = e.Menu.Items.Count > 0,
            .Enabled = Not _reportQueryRunning AndAlso VelratoManufacturingDemandService.CanCreate() AndAlso SelectedManufacturingDemandMovements().Count > 0
        }
        item.ImageOptions.SvgImage = BtnManufacturingDemand.ImageOptions.SvgImage
        e.Menu.Items.Add(item)
    End Sub

    Private Sub CreateManufacturingDemand(sender As System.Object, e As System.EventArgs) Handles BtnManufacturingDemand.Click
        ' The state is rechecked at click time because the selection or the running-query flag may
        ' have changed since the last refresh.
        RefreshManufacturingDemandCommand()
        If Not BtnManufacturingDemand.Visible OrElse Not BtnManufacturingDemand.Enabled Then Exit Sub
        Try
            Dim movementIDs = SelectedManufacturingDemandMovements()
            If movementIDs.Count = 0 Then
                Throw New InvalidOperationException("حدد سطور حركة فعلية أولاً؛ الرصيد الافتتاحي ليس مصدر تصنيع.")
            End If
            ' Only the date part of ToDate is passed on, and an empty or DBNull editor leaves the
            ' date as Nothing.
            Dim collectionDate As Date? = Nothing
            If ToDate.EditValue IsNot Nothing AndAlso ToDate.EditValue IsNot DBNull.Value Then
                collectionDate = Convert.ToDateTime(ToDate.EditValue).Date
            End If
            Dim created As Boolean = False
            Using form As New FrmManufacturingDemandPreview(OBJ.SQLconn.ConnectionString, movementIDs, Nothing, collectionDate)
                Dim result = form.ShowDialog(Me)
                ' Ignore is the dialog's signal that nothing needs producing, so its note goes to
                ' the label and no document opens.
                If result = DialogResult.Ignore Then
                    ShowManufacturingNote(form.NothingToProduceNote)
                    Exit Sub
                End If
                If result <> DialogResult.OK Then Exit Sub
                ' The created document opens modelessly, owned by this form.
                Dim demand As New FrmFatora With {
                    .DocumentType_Sheet = form.CreatedSheetID,
                    .SelectedFatoraID = form.CreatedInvoiceID,
                    .FormType_Number = 14,
                    .MinimizeBox = False
                }
                demand.Show(Me)
                created = True
            End Using
            ' The search reruns only when the grid already held results, so the movement list
            ' reloads after a demand is created.
            If created AndAlso GridControl1.DataSource IsNot Nothing Then
                BtnSearch_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            ' Every failure, including the empty-selection exception above, is reported through
            ' the error details dialog as a warning.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmMakhzonHaraka.CreateManufacturingDemand", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub ShowManufacturingNote(text As String)
        If LblLastManufactured IsNot Nothing Then
            ' A Nothing note becomes empty, and the label hides when the text is blank or
            ' whitespace.
            LblLastManufactured.Text = If(text, String.Empty)
            LblLastManufactured.Visible = Not String.IsNullOrWhiteSpace(LblLastManufactured.Text)
        End If
    End Sub

End Class
