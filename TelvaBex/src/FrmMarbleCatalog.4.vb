' Turns edits in the services grid and the technician-rates grid into save jobs and tracks each
' row's save state. Each grid validates a row as its editors close and again on commit; RowUpdated
' then builds a SaveJob from the committed DataRow and passes it to Enqueue, which merges it with
' a queued job for the same target or appends it, then calls Pump. The shared _binding flag is
' raised around every write the form makes itself, so handlers that check it ignore those writes.
' Each row's EditSeq counter stamps its jobs, so SeqStillCurrent can tell whether a finished save
' still matches the row. Post and BeginInvoke defer focus changes and row removal until the
' current grid event has finished.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmMarbleCatalog
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Row-style handler: tints rows whose SaveState is 2, the state RatesFocusedRowChanged reports
    ''' as a failed save with an F10 retry hint.
    ''' </summary>
    Private Shared Sub TintFailedRow(view As GridView, e As RowStyleEventArgs)
        ' Negative handles, such as the new-item row or group rows, have no DataRow behind them.
        If e.RowHandle < 0 Then
            Exit Sub
        End If
        Dim row As DataRow = view.GetDataRow(e.RowHandle)

        If row Is Nothing OrElse Lng(row("SaveState")) <> 2 Then
            Exit Sub
        End If
        ' The tint is the window colour blended with the danger colour at weight 0.22, so the row
        ' stays readable.
        e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.DangerColor, 0.22F)
        e.Appearance.Options.UseBackColor = True
    End Sub

    ''' <summary>
    ''' True when a row has no service, no name, a zero price and a blank category.
    ''' ServicesValidateRow uses it to let an untouched new row go without an error.
    ''' </summary>
    Private Function ServiceCellsAreDefault(handle As Integer) As Boolean
        Return Lng(GridViewServices.GetRowCellValue(handle, colServiceID)) <= 0 _
            AndAlso Txt(GridViewServices.GetRowCellValue(handle, colServiceName)).Length = 0 _
            AndAlso Dec(GridViewServices.GetRowCellValue(handle, colSellingPrice)) = 0 _
            AndAlso Txt(GridViewServices.GetRowCellValue(handle, colCategory)).Trim.Length = 0
    End Function

    Private Sub ServicesValidateRow(sender As Object, e As DevExpress.XtraGrid.Views.Base.ValidateRowEventArgs) Handles GridViewServices.ValidateRow
        ' Clears errors left by an earlier failed attempt, so only the current problem is marked.
        GridViewServices.ClearColumnErrors()
        ' A row with no service passes only if it is fully default. Once a service is set, only a
        ' negative price is rejected; zero is accepted.
        If Lng(GridViewServices.GetRowCellValue(e.RowHandle, colServiceID)) <= 0 Then
            If Not ServiceCellsAreDefault(e.RowHandle) Then
                e.Valid = False
                e.ErrorText = "اختر المصنعية أولًا."
                GridViewServices.SetColumnError(colServiceName, e.ErrorText)
                SetStatus(e.ErrorText)
            End If
        ElseIf Dec(GridViewServices.GetRowCellValue(e.RowHandle, colSellingPrice)) < 0 Then
            e.Valid = False
            e.ErrorText = "السعر لا يكون سالبًا."
            GridViewServices.SetColumnError(colSellingPrice, e.ErrorText)
            SetStatus(e.ErrorText)
        End If
    End Sub

    Private Sub ServicesRowUpdated(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowObjectEventArgs) Handles GridViewServices.RowUpdated
        ' Rows changed by the form's own writes are not saved again.
        If _binding Then
            Exit Sub
        End If
        Dim rowView As DataRowView = TryCast(e.Row, DataRowView)

        If rowView Is Nothing Then
            Exit Sub
        End If

        Dim row As DataRow = rowView.Row
        Dim serviceID As Long = Lng(row("ServiceItemID"))

        ' A committed row with no service is removed rather than saved. The removal is posted so
        ' it runs after the grid has finished this update.
        If serviceID <= 0 Then
            Post(Sub() DropRow(row.Table, row))
            Exit Sub
        End If
        ' EditSeq 0 means no job has been built for this row yet. It must be read here, because
        ' ServiceJobFor increments it.
        Dim isNew As Boolean = Lng(row("EditSeq")) = 0 AndAlso Not _catalog.Services.Any(Function(s) s.ServiceItemID = serviceID)

        ' The pending price, category and flags are copied into the first commit of a new row,
        ' then reset so they are used only once.
        If isNew Then
            _binding = True
            Try
                row("PriceEdited") = _pendingPriceEdited
                row("CategoryEdited") = _pendingCategoryEdited
                row("Category") = _pendingCategory
            Finally
                _binding = False
            End Try
            _pendingPriceEdited = False
            _pendingCategoryEdited = False
            _pendingCategory = ""
        End If

        Dim job As SaveJob = ServiceJobFor(row)
        Enqueue(job)

        ' The focus move is posted. It lands on the new-item row only if the catalog already lists
        ' the service.
        If isNew Then
            FocusAfterNewService(serviceID)
        End If
    End Sub

    Private Sub Post(work As Action)
        ' BeginInvoke needs a window handle, so work requested before the handle exists or after
        ' disposal is dropped.
        If IsDisposed OrElse Not IsHandleCreated Then
            Exit Sub
        End If
        BeginInvoke(New Action(Sub() work()))
    End Sub

    Private Sub DropRow(table As DataTable, row As DataRow)
        ' By the time posted work runs, the row may already have left its table; a detached row
        ' needs no removal.
        If row Is Nothing OrElse row.RowState = DataRowState.Detached Then
            Exit Sub
        End If
        ' _binding is raised so handlers reacting to the removal ignore it; the finally block
        ' lowers it even if Remove throws.
        _binding = True
        Try
            table.Rows.Remove(row)
        Finally
            _binding = False
        End Try
        ShowCountStatus()
    End Sub

    Private Sub ServicesInvalidRow(sender As Object, e As DevExpress.XtraGrid.Views.Base.InvalidRowExceptionEventArgs) Handles GridViewServices.InvalidRowException
        ' No dialog is shown: ValidateRow has already set the column error and the status text.
        e.ExceptionMode = ExceptionMode.NoAction
    End Sub

    Private Sub ServicesInvalidValue(sender As Object, e As DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs) Handles GridViewServices.InvalidValueException
        ' The error is shown at the editor. An empty message gets a generic one, which is also
        ' echoed to the status bar.
        e.ExceptionMode = ExceptionMode.DisplayError
        If String.IsNullOrWhiteSpace(e.ErrorText) Then
            e.ErrorText = "القيمة غير صحيحة."
        End If
        SetStatus(e.ErrorText)
    End Sub

    ''' <summary>
    ''' Each call raises the row's EditSeq and stamps the job with the new value. For example, a row
    ''' at 2 gives a job with Seq 3; if the row is edited again before that save ends, it moves to 4
    ''' and SeqStillCurrent returns False for the older job.
    ''' </summary>
    Private Function ServiceJobFor(row As DataRow) As SaveJob
        row("EditSeq") = CInt(Lng(row("EditSeq"))) + 1

        Dim def As New VelratoMarbleServiceDefinition
        def.ServiceItemID = Lng(row("ServiceItemID"))
        def.ServiceName = Txt(row("ServiceName"))
        ' The integer column is cast to the SilaMarbleUnit enum.
        def.SalesUnit = CType(CInt(Lng(row("SalesUnit"))), SilaMarbleUnit)
        def.SellingPrice = Dec(row("SellingPrice"))
        def.Enabled = CBool(row("Enabled"))

        ' Category is filled in only when categories are available and the user changed it;
        ' otherwise the definition keeps its default value.
        If _categoryReady AndAlso CBool(row("CategoryEdited")) Then
            def.Category = Txt(row("Category")).Trim
        End If

        Return New SaveJob With {
            .Kind = JobKind.SaveService,
            .ServiceID = def.ServiceItemID,
            .Definition = def,
            .WritePrice = CBool(row("PriceEdited")),
            .Seq = CInt(Lng(row("EditSeq"))),
            .Row = row,
            .Label = def.ServiceName
        }
    End Function

    Private Sub FocusAfterNewService(id As Long)
        ' Posted so the check sees the catalog after the current event has finished.
        Post(Sub()
                 If _catalog.Services.Any(Function(s) s.ServiceItemID = id) Then
                     FocusNewServiceRow()
                 End If
             End Sub)
    End Sub

    Private Sub FocusNewServiceRow()
        GridControlServices.Focus()
        GridViewServices.FocusedRowHandle = GridControl.NewItemRowHandle
        GridViewServices.FocusedColumn = colServiceName
    End Sub

    Private Sub FocusNewRateRow()
        ' A rate row needs a service to belong to, and the user needs wage permission.
        If Not _allowWages OrElse FocusedServiceRow() Is Nothing Then
            Exit Sub
        End If
        GridControlRates.Focus()
        GridViewRates.FocusedRowHandle = GridControl.NewItemRowHandle
        GridViewRates.FocusedColumn = colTechnicianName
        GridViewRates.ShowEditor()
    End Sub

    Private Sub RatesFocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridViewRates.FocusedRowChanged
        If _binding Then
            Exit Sub
        End If
        Dim row As DataRow = FocusedRateRow()

        ' Moving onto a failed rate row shows why its save failed.
        If row IsNot Nothing AndAlso Lng(row("SaveState")) = 2 Then
            SetStatus("تعذر حفظ الفني: " & Txt(row("SaveError")) & " — F10 لإعادة المحاولة.")
        End If
    End Sub

    Private Sub RatesInitNewRow(sender As Object, e As DevExpress.XtraGrid.Views.Grid.InitNewRowEventArgs) Handles GridViewRates.InitNewRow
        ' A new rate row takes the focused service's ID, which ties it to that service.
        GridViewRates.SetRowCellValue(e.RowHandle, colRateServiceID, FocusedServiceID())
    End Sub

    ''' <summary>
    ''' Returns only the parsed kind; the parsed amount is discarded.
    ''' </summary>
    Private Function RateKindOfCell(handle As Integer) As SilaMarbleRateKind
        Dim kind As SilaMarbleRateKind
        Dim unused As Decimal
        VelratoMarbleMath.ParseRate(Txt(GridViewRates.GetRowCellValue(handle, colRateText)), kind, unused)
        Return kind
    End Function

    Private Sub RatesShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles GridViewRates.ShowingEditor
        If Not _allowWages Then
            e.Cancel = True
            Exit Sub
        End If
        Dim handle As Integer = GridViewRates.FocusedRowHandle
        ' The technician can be chosen only on the new-item row. An existing rate's technician is
        ' fixed, so the duplicate check in RatesValidateRow applies only to new rows.
        If GridViewRates.FocusedColumn Is colTechnicianName AndAlso handle <> GridControl.NewItemRowHandle Then
            e.Cancel = True
        End If
        ' Percent rates have no wage unit, so that cell is locked for them.
        If GridViewRates.FocusedColumn Is colWageUnit AndAlso RateKindOfCell(handle) = SilaMarbleRateKind.Percent Then
            e.Cancel = True
        End If
        ' A new rate needs a focused service to take its ID from.
        If handle = GridControl.NewItemRowHandle AndAlso FocusedServiceRow() Is Nothing Then
            e.Cancel = True
        End If
    End Sub

    Private Sub RatesValidatingEditor(sender As Object, e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs) Handles GridViewRates.ValidatingEditor
        Dim text As String
        Dim kind As SilaMarbleRateKind
        Dim kindValue As Decimal
        ' Empty text passes at cell level so the user can leave the cell; RatesValidateRow makes
        ' the final decision for the row. Non-empty text must parse, as an amount such as 15 or a
        ' percentage such as 10%.
        If GridViewRates.FocusedColumn Is colRateText Then
            text = Txt(e.Value).Trim
            If text.Length > 0 AndAlso Not VelratoMarbleMath.ParseRate(text, kind, kindValue) Then
                e.Valid = False
                e.ErrorText = "اكتب الأجر قيمة مثل 15 أو نسبة مثل 10%."
            End If
        End If
    End Sub

    Private Sub RatesInvalidValue(sender As Object, e As DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs) Handles GridViewRates.InvalidValueException
        e.ExceptionMode = ExceptionMode.DisplayError

        If String.IsNullOrWhiteSpace(e.ErrorText) Then
            e.ErrorText = "القيمة غير صحيحة."
        End If
        SetStatus(e.ErrorText)
    End Sub

    Private Sub RatesInvalidRow(sender As Object, e As DevExpress.XtraGrid.Views.Base.InvalidRowExceptionEventArgs) Handles GridViewRates.InvalidRowException
        e.ExceptionMode = ExceptionMode.NoAction
    End Sub

    Private Sub RatesCellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles GridViewRates.CellValueChanged
        ' Only rate-text changes adjust the unit. _binding also stops this handler from reacting
        ' to its own SetRowCellValue calls.
        If _binding OrElse e.Column IsNot colRateText Then
            Exit Sub
        End If
        Dim kind As SilaMarbleRateKind
        Dim kindValue As Decimal
        VelratoMarbleMath.ParseRate(Txt(e.Value), kind, kindValue)
        ' The new-item row has no DataRow yet, so it has no stored unit to restore.
        Dim row As DataRow = If(e.RowHandle = GridControl.NewItemRowHandle, Nothing, GridViewRates.GetDataRow(e.RowHandle))

        _binding = True
        Try
            ' A percent rate clears the unit. An amount whose unit is blank gets back the last
            ' stored amount unit, or 0 on a new row. For example, changing 10% back to 15 restores
            ' the WageUnitStored value.
            If kind = SilaMarbleRateKind.Percent Then
                GridViewRates.SetRowCellValue(e.RowHandle, colWageUnit, DBNull.Value)
            ElseIf GridViewRates.GetRowCellValue(e.RowHandle, colWageUnit) Is DBNull.Value Then
                GridViewRates.SetRowCellValue(e.RowHandle, colWageUnit, If(row Is Nothing, 0, CInt(Lng(row("WageUnitStored")))))
            End If
        Finally
            _binding = False
        End Try
    End Sub

    Private Sub RatesValidateRow(sender As Object, e As DevExpress.XtraGrid.Views.Base.ValidateRowEventArgs) Handles GridViewRates.ValidateRow
        GridViewRates.ClearColumnErrors()
        Dim technicianID As Long = Lng(GridViewRates.GetRowCellValue(e.RowHandle, colTechnicianName))
        Dim text As String = Txt(GridViewRates.GetRowCellValue(e.RowHandle, colRateText)).Trim
        Dim kind As SilaMarbleRateKind
        Dim rateValue As Decimal

        ' With no technician, an empty row is accepted so a blank new row can be abandoned, but
        ' rate text without a technician is rejected.
        If technicianID <= 0 Then
            If text.Length <> 0 Then
                e.Valid = False
                e.ErrorText = "اختر الفني أولًا."
                GridViewRates.SetColumnError(colTechnicianName, e.ErrorText)
                SetStatus(e.ErrorText)
            End If

            Exit Sub
        End If

        If Not VelratoMarbleMath.ParseRate(text, kind, rateValue) Then
            e.Valid = False
            e.ErrorText = "اكتب الأجر قيمة مثل 15 أو نسبة مثل 10%."
            GridViewRates.SetColumnError(colRateText, e.ErrorText)
            SetStatus(e.ErrorText)
            Exit Sub
        End If

        ' Duplicates are checked only for new rows, because existing rows cannot change
        ' technician. The check matches on both technician and service across all rate rows.
        If e.RowHandle = GridControl.NewItemRowHandle Then
            Dim service As Long = Lng(GridViewRates.GetRowCellValue(e.RowHandle, colRateServiceID))
            Dim taken As Boolean = _rates.Rows.Cast(Of DataRow)().Any(Function(r) Lng(r("TechnicianTreeID")) = technicianID AndAlso Lng(r("ServiceItemID")) = service)

            If taken Then
                e.Valid = False
                e.ErrorText = "هذا الفني موجود في المصنعية."
                GridViewRates.SetColumnError(colTechnicianName, e.ErrorText)
                SetStatus(e.ErrorText)
            End If
        End If
    End Sub

    Private Sub RatesRowUpdated(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowObjectEventArgs) Handles GridViewRates.RowUpdated
        If _binding Then
            Exit Sub
        End If
        Dim rowView As DataRowView = TryCast(e.Row, DataRowView)

        If rowView Is Nothing Then
            Exit Sub
        End If
        Dim row As DataRow = rowView.Row

        ' A committed rate row without a technician is removed after this event instead of being
        ' saved.
        If row.IsNull("TechnicianTreeID") OrElse Lng(row("TechnicianTreeID")) <= 0 Then
            Post(Sub() DropRow(_rates, row))
            Exit Sub
        End If

        ' isNew is read before RateJobFor increments EditSeq.
        Dim isNew As Boolean = Lng(row("EditSeq")) = 0 AndAlso Not _catalog.TechnicianRates.Any(Function(r) r.ServiceItemID = Lng(row("ServiceItemID")) AndAlso r.TechnicianTreeID = Lng(row("TechnicianTreeID")))
        Dim kind As SilaMarbleRateKind
        Dim rateValue As Decimal
        VelratoMarbleMath.ParseRate(Txt(row("WageRateText")), kind, rateValue)

        ' The unit of an amount rate is copied to WageUnitStored, so switching to a percent rate
        ' and back can restore it.
        If kind = SilaMarbleRateKind.Amount AndAlso Not row.IsNull("WageUnit") Then
            _binding = True
            Try
                row("WageUnitStored") = row("WageUnit")
            Finally
                _binding = False
            End Try
        End If

        Enqueue(RateJobFor(row))

        If isNew Then
            ' After a new rate is committed, focus returns to the new-item row for the next entry.
            BeginInvoke(New Action(AddressOf FocusNewRateRow))
        End If
    End Sub

    Private Function TechnicianNameOf(treeID As Long) As String
        ' Returns an empty string when the technician is not in the lookup table.
        Dim technician As DataRow = _technicians.Rows.Cast(Of DataRow)().FirstOrDefault(Function(t) Lng(t("TechnicianTreeID")) = treeID)
        If technician IsNot Nothing Then
            Return Txt(technician("TechnicianName"))
        End If
        Return ""
    End Function

    Private Function RateJobFor(row As DataRow) As SaveJob
        row("EditSeq") = CInt(Lng(row("EditSeq"))) + 1
        Dim kind As SilaMarbleRateKind
        Dim rateValue As Decimal
        VelratoMarbleMath.ParseRate(Txt(row("WageRateText")), kind, rateValue)

        ' Percent rates and rows with no unit save WageUnitStored instead. For example, 10% with
        ' WageUnit null and WageUnitStored 3 saves unit 3, so the last amount unit is kept.
        Dim wageUnit As Integer = If(kind = SilaMarbleRateKind.Percent OrElse row.IsNull("WageUnit"), CInt(Lng(row("WageUnitStored"))), CInt(Lng(row("WageUnit"))))
        Dim technicianName As String = TechnicianNameOf(Lng(row("TechnicianTreeID")))
        Dim tariff As New VelratoMarbleTechnicianRate
        tariff.ServiceItemID = Lng(row("ServiceItemID"))
        tariff.TechnicianTreeID = Lng(row("TechnicianTreeID"))
        tariff.TechnicianName = technicianName
        tariff.WageKind = kind
        tariff.WageRate = rateValue
        tariff.WageUnit = CType(wageUnit, SilaMarbleUnit)
        tariff.Enabled = CBool(row("Enabled"))

        Return New SaveJob With {
            .Kind = JobKind.SaveRate,
            .ServiceID = tariff.ServiceItemID,
            .TechnicianID = tariff.TechnicianTreeID,
            .Tariff = tariff,
            .Seq = CInt(Lng(row("EditSeq"))),
            .Row = row,
            .Label = technicianName
        }
    End Function

    Private Sub TechnicianButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TechnicianLookup.ButtonClick
        ' Only the ellipsis button opens the tree picker; other buttons keep their default
        ' behaviour.
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis Then
            ChooseTechnicianFromTree()
        End If
    End Sub

    Friend Sub ChooseTechnicianFromTree()
        ' _lookupOpen blocks a second picker from opening while one is already shown.
        If _lookupOpen Then
            Exit Sub
        End If
        _lookupOpen = True
        Try
            Using pick As New FrmSearchTree
                pick.RequireLeafAccount = True
                ' The condition limits the picker to tree nodes that are not the parent of any
                ' node.
                pick.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
                pick.PrepareForDialog(Nothing)
                pick.ShowDialog(Me)
                ' TreeID 0 is taken as no choice. Leaving here still disposes the dialog and
                ' clears _lookupOpen.
                If pick.TreeID = 0 Then
                    Exit Sub
                End If
                ApplyTechnicianChoice(pick.TreeID, pick.TreeName)
            End Using
        Finally
            _lookupOpen = False
        End Try
    End Sub

    Friend Sub ApplyTechnicianChoice(treeID As Long, name As String)
        If treeID <= 0 Then
            Exit Sub
        End If
        ' The chosen technician is added to the lookup source if absent, so the lookup column can
        ' show the name.
        If Not _technicians.Rows.Cast(Of DataRow)().Any(Function(t) Lng(t("TechnicianTreeID")) = treeID) Then
            _technicians.Rows.Add(treeID, name)
        End If
        If GridViewRates.FocusedRowHandle = GridControl.InvalidRowHandle Then
            GridViewRates.FocusedRowHandle = GridControl.NewItemRowHandle
        End If
        GridViewRates.FocusedColumn = colTechnicianName
        If GridViewRates.ActiveEditor Is Nothing Then
            GridViewRates.ShowEditor()
        End If
        ' When an editor is open, the value goes through it and is posted; otherwise it is written
        ' straight to the cell. Focus then moves to the rate text.
        If GridViewRates.ActiveEditor IsNot Nothing Then
            GridViewRates.ActiveEditor.EditValue = treeID
            GridViewRates.PostEditor()
            GridViewRates.CloseEditor()
        Else
            GridViewRates.SetRowCellValue(GridViewRates.FocusedRowHandle, colTechnicianName, treeID)
        End If
        GridViewRates.FocusedColumn = colRateText
        GridViewRates.ShowEditor()
    End Sub

    Private Sub ServiceNameButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ServiceNameRepository.ButtonClick
        ChooseNewService()
    End Sub

    Friend Sub ApplyServiceCard(card As VelratoMarbleServiceDefinition)
        If card Is Nothing OrElse card.ServiceItemID <= 0 Then
            Exit Sub
        End If

        ' A service already in the grid is not added again: any pending new row is cancelled and
        ' focus jumps to the existing row.
        Dim row As Integer = GridViewServices.LocateByValue("ServiceItemID", card.ServiceItemID)
        If row >= 0 Then
            If GridViewServices.FocusedRowHandle = GridControl.NewItemRowHandle Then
                GridViewServices.CancelUpdateCurrentRow()
            End If
            GridViewServices.FocusedRowHandle = row
            GridViewServices.MakeRowVisible(row)
            SetStatus("«" & card.ServiceName & "» معرّفة من قبل؛ عدّلها هنا.")
            Exit Sub
        End If

        If GridViewServices.FocusedRowHandle <> GridControl.NewItemRowHandle Then
            FocusNewServiceRow()
        End If
        GridViewServices.AddNewRow()
        Dim newRow As Integer = GridViewServices.FocusedRowHandle
        ' Fills the new row's cells while handlers are suppressed. The row is not committed here;
        ' the status text asks the user to press Enter, which runs validation and RowUpdated.
        _binding = True
        Try
            GridViewServices.SetRowCellValue(newRow, colServiceID, card.ServiceItemID)
            GridViewServices.SetRowCellValue(newRow, colServiceName, card.ServiceName)
            GridViewServices.SetRowCellValue(newRow, colSalesUnit, CInt(card.SalesUnit))
            GridViewServices.SetRowCellValue(newRow, colSellingPrice, card.SellingPrice)
            ' The category comes from SilaMarbleCategories.Effective, given an empty stored
            ' category and the service name.
            GridViewServices.SetRowCellValue(newRow, colCategory, SilaMarbleCategories.Effective("", card.ServiceName))
            GridViewServices.SetRowCellValue(newRow, colAddedAt, Date.Now)
        Finally
            _binding = False
        End Try
        GridViewServices.FocusedColumn = colSalesUnit
        GridViewServices.ShowEditor()
        SetStatus("«" & card.ServiceName & "»: راجع الوحدة والسعر ثم Enter حتى يُحفظ السطر.")
    End Sub

    ''' <summary>
    ''' Same key means the same kind and service, plus the same technician for rate jobs.
    ''' </summary>
    Private Shared Function SameKey(a As SaveJob, b As SaveJob) As Boolean
        If a.Kind <> b.Kind OrElse a.ServiceID <> b.ServiceID Then
            Return False
        End If
        If a.Kind = JobKind.SaveRate OrElse a.Kind = JobKind.DeleteRate Then
            Return a.TechnicianID = b.TechnicianID
        End If
        Return True
    End Function

    ''' <summary>
    ''' Ignores kind: a service job conflicts with any job on the same service, while two rate jobs
    ''' conflict only for the same technician. For example, SaveService(5) and SaveRate(5, tech 9)
    ''' touch the same target but do not share a key.
    ''' </summary>
    Private Shared Function TouchesSameTarget(a As SaveJob, b As SaveJob) As Boolean
        If a.ServiceID <> b.ServiceID Then
            Return False
        End If

        Dim aRate As Boolean = a.Kind = JobKind.SaveRate OrElse a.Kind = JobKind.DeleteRate
        Dim bRate As Boolean = b.Kind = JobKind.SaveRate OrElse b.Kind = JobKind.DeleteRate
        If aRate AndAlso bRate Then
            Return a.TechnicianID = b.TechnicianID
        End If

        Return True
    End Function

    Private Sub Enqueue(job As SaveJob)
        ' Scans from the newest job and stops at the first one touching the same target. A save
        ' with the same key is replaced in place, so only the latest state is written. Anything
        ' else between them forces an append to keep the order. For example, with [SaveRate(5,9),
        ' SaveService(5)] queued, a new SaveRate(5,9) meets SaveService(5) first and is appended.
        For i As Integer = _queue.Count - 1 To 0 Step -1
            If Not TouchesSameTarget(_queue(i), job) Then
                Continue For
            End If
            If SameKey(_queue(i), job) AndAlso (job.Kind = JobKind.SaveService OrElse job.Kind = JobKind.SaveRate) Then
                _queue(i) = job
                MarkRow(job, 1, "")
                Pump()
                Exit Sub
            End If

            Exit For
        Next

        _queue.Add(job)
        MarkRow(job, 1, "")
        SetStatus("جارٍ الحفظ…")
        Pump()
    End Sub

    Private Sub MarkRow(job As SaveJob, state As Integer, errorText As String)
        ' Rows removed from their table are skipped. State 1 marks a queued save and clears any
        ' earlier error.
        If job.Row Is Nothing OrElse job.Row.RowState = DataRowState.Detached Then
            Exit Sub
        End If
        _binding = True
        Try
            job.Row("SaveState") = state
            job.Row("SaveError") = errorText
        Finally
            _binding = False
        End Try
    End Sub

    Private Sub OnSavesIdle()
        ' The waiter list is copied and cleared before completing, so waiters added by
        ' continuations are kept for the next idle point. TrySetResult ignores tasks that are
        ' already completed.
        Dim waiters() As TaskCompletionSource(Of Boolean) = _idleWaiters.ToArray()
        _idleWaiters.Clear()
        For Each waiter As TaskCompletionSource(Of Boolean) In waiters
            waiter.TrySetResult(True)
        Next

        ' A close requested during saving happens now, posted so it runs outside this call.
        If _closeRequested AndAlso Not IsDisposed Then
            _closeRequested = False
            Post(Sub() Close())
        End If
    End Sub

    Friend Function WaitForSavesAsync() As Task
        ' When no save is running the task is already complete; otherwise it completes at the next
        ' OnSavesIdle.
        If Not IsSaving Then
            Return Task.FromResult(True)
        End If
        Dim waiter As New TaskCompletionSource(Of Boolean)
        _idleWaiters.Add(waiter)
        Return waiter.Task
    End Function

    Private Function SeqStillCurrent(job As SaveJob) As Boolean
        ' A result belongs to the row only while the row is still attached and its EditSeq equals
        ' the job's Seq.
        Return job.Row IsNot Nothing AndAlso job.Row.RowState <> DataRowState.Detached AndAlso CInt(Lng(job.Row("EditSeq"))) = job.Seq
    End Function

    Private Sub NoteChange(change As VelratoMarbleCatalogChange, Optional priceWritten As Boolean = False)
        _changed = True
        ' _priceWritten, once set, stays True here. The catalog version follows the change before
        ' CatalogUpdated is raised.
        If priceWritten Then
            _priceWritten = True
        End If
        If change IsNot Nothing Then
            _catalog.Version = change.Version
        End If
        RaiseEvent CatalogUpdated(Me, EventArgs.Empty)
    End Sub

End Class
