' Maintains hospital rooms, which are TblItem rows with IsRoom=1, and doubles as a room picker
' when PickerMode is set before the form is shown. FillGrid lists the rooms with live occupancy
' from TblEwa and a FreeBeds column computed locally. Loading a room goes through ItemID_KeyDown,
' which fills the editors and then FillAttachedEditor. Saving either creates the item through the
' item creation service or updates it with SQL, and in both cases then calls SaveAttachedServices
' with the room's ID and refreshes the grid. The in-memory attachedRows table and the SkipEvent
' flag are shared by these steps.
Imports System.Globalization
Imports DevExpress.XtraEditors
Public Class FrmHospitalRoom

#Region "Public Properties"

    ''' <summary>
    ''' The Returned* values are set only by PickFocusedRoom. ReturnedRoomID holds the number parsed
    ''' from the ID cell, while the other three hold the grid's display text. If the form closes
    ''' without a pick they keep these defaults, so callers should check DialogResult first.
    ''' </summary>
    Public Property ReturnedRoomID As Object = 0
    Public Property ReturnedRoomName As Object = ""
    Public Property ReturnedRoomNo As Object = ""
    Public Property ReturnedRoomCount As Object = 0

    ''' <summary>
    ''' Set to True while ItemID_KeyDown fills the editors, so that RoomType_SelectedIndexChanged
    ''' does not replace the loaded RoomCount with the type's default bed count.
    ''' </summary>
    Dim SkipEvent = False

    ''' <summary>
    ''' Walks the controls depth-first and returns False at the first control whose Tag is "*" and
    ''' whose trimmed text is empty, after giving that control focus. Any exception during the walk
    ''' also yields False, which BtnSave_Click reports as missing data.
    ''' </summary>
    Public Function CheckValidation(Container As Object) As Boolean

        Try

            For Each Ctrl As Control In Container.Controls

                ' Children are checked before the control itself, so the first empty required
                ' field inside a nested group is the one that gets selected.
                If Ctrl.HasChildren AndAlso Not CheckValidation(Ctrl) Then Return False

                If Ctrl.Tag = "*" AndAlso Ctrl.Text.Trim = "" Then
                    Ctrl.Select()
                    Return False
                End If

            Next

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the grid from one query that lists every non-deleted room, with two correlated
    ''' subqueries over the current stays in TblEwa. It then adds free-bed figures and the summary
    ''' line, and refocuses the room shown in the editors.
    ''' </summary>
    Public Sub FillGrid(Optional Query As String = "")

        ' Read before the grid is rebound, so the room being edited stays focused after the
        ' reload.
        Dim ThisRoomID = OBJ.ToDec(ItemID.Text, Nothing)

        ' This one filter text is shared by both subqueries, so Status and Occupied count the same
        ' stays. The a.ItemID=y.ItemID part ties each subquery to the outer TblItem alias y.
        Dim Condition = " ISNULL(a.Del,0)<>1 AND ISNULL(a.FileExit,0)<>1 AND a.ItemID=y.ItemID "

        ' STRING_AGG joins one line per stay, separated by CR LF, and returns NULL for a room with
        ' no stays. Because of the inner joins to TblSick and TblEiada, a stay that has no
        ' matching patient or ward row still counts in Occupied but does not appear in Status.
        Dim StatusQuery = "(SELECT STRING_AGG(EiadaName + ' | ' + BedNo + ' : ' + SickName, CHAR(13) + CHAR(10)) AS RoomState " &
                          " FROM TblEwa a" &
                          " JOIN TblSick b ON a.SickNo =b.SickNo" &
                          " JOIN TblEiada c ON a.EiadaNo =c.EiadaNo " &
                          " WHERE" & Condition & ") AS Status," &
                          " (SELECT COUNT(*) FROM TblEwa a WHERE" & Condition & ") AS Occupied"

        ' The prices come back as text formatted with three decimals ('n3'), ahead of y.* and the
        ' category and legacy taxonomy columns.
        Dim DataQuery = "SELECT FORMAT(ItemSar, 'n3') AS ItemSar, FORMAT(ItemSarJ, 'n3') AS ItemSarJ, " &
                        StatusQuery & ", y.*," &
                        " p.FullPath AS ItemCategory, l.LegacyGroupName AS ItemGroup, l.LegacyClassificationName AS ItemAltasnef" &
                        " FROM TblItem y" &
                        " LEFT JOIN ViewItemCategoryPath p ON p.CategoryID=y.ItemCategoryID" &
                        " LEFT JOIN TblItemLegacyTaxonomy l ON l.ItemID=y.ItemID" &
                        " WHERE y.IsRoom=1 AND ISNULL(y.Del,0)<>1"

        ' Clearing the source first means the TryCast below only sees the table this call
        ' produced. If nothing is bound, the summary line keeps its earlier text.
        GridControl1.DataSource = Nothing
        OBJ.FillDataGrid(GridControl1, DataQuery, False)

        Dim GridTable As DataTable = TryCast(GridControl1.DataSource, DataTable)

        If GridTable IsNot Nothing Then

            ' The free-bed column is added only when it is missing, so the loop below always has a
            ' column to write to.
            If Not GridTable.Columns.Contains("FreeBeds") Then
                GridTable.Columns.Add("FreeBeds", GetType(Integer))
            End If

            Dim TotalBeds = 0
            Dim TotalOccupied = 0

            ' Free beds are clamped at zero per room, but the totals use the raw counts. For
            ' example, rooms with (4 beds, 5 occupied) and (2 beds, 0 occupied) show 0 and 2 free,
            ' while the summary shows max(0, 6 − 5) = 1 vacant.
            For Each Row As DataRow In GridTable.Rows

                Dim Beds = CInt(OBJ.ToDec(Row("RoomCount"), Nothing))
                Dim Occupied = CInt(OBJ.ToDec(Row("Occupied"), Nothing))

                Row("FreeBeds") = Math.Max(0, Beds - Occupied)
                TotalBeds += Beds
                TotalOccupied += Occupied

            Next

            ' The summary line shows room count, total beds, occupied beds and vacant beds, in
            ' that order.
            RegisterTitle.Text = "الغرف: " & GridTable.Rows.Count & "   |   الأسرّة: " & TotalBeds & "   |   المشغولة: " & TotalOccupied & "   |   الشاغرة: " & Math.Max(0, TotalBeds - TotalOccupied)

        End If

        ' LocateByValue returns a negative handle when the ID is not in the list, for example
        ' after the room was deleted. In that case focus is left where the grid put it.
        If ThisRoomID > 0 Then

            Dim RowHandle = GridView1.LocateByValue("ItemID", CLng(ThisRoomID))

            If RowHandle >= 0 Then
                GridView1.FocusedRowHandle = RowHandle
                GridView1.MakeRowVisible(RowHandle)
            End If

        End If

        ' Forces a redraw so RowCellStyle recolours the Status cells for the new data.
        GridView1.LayoutChanged()

    End Sub

    ''' <summary>
    ''' ForceInitialize creates GridView1 and its columns before FillGrid and LocateByValue run
    ''' during load. The check just after it turns off the attached-service group and the care-type
    ''' choice on databases that have no TblRoomAttachedService table.
    ''' </summary>
    Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        GridControl1.ForceInitialize()

        If Not HasRoomAttachedTable() Then
            AttachedGroup.Visible = False
            RoomCareType.Enabled = False
            RoomCareHintLabel.Text = "بعد تحديث قاعدة الشركة تتوفر أنواع الإيواء (سرير بالساعة/VIP/عناية) والخدمات المرفقة اليومية."
        End If

        ' PickerMode is read only here. Hiding the edit buttons also turns off their F-key
        ' shortcuts, because ProcessCmdKey checks whether each button is visible.
        If PickerMode Then

            EditorsGroup.Visible = False
            AttachedGroup.Visible = False
            BtnSave.Visible = False
            BtnNew.Visible = False
            BtnDelete.Visible = False
            BtnPrint.Visible = False
            BtnPick.Visible = True

            HeaderLabel.Text = "اختيار غرفة"
            DescriptionLabel.Text = "اختر الغرفة ثم «اختيار» أو Enter أو نقرتين؛ عمود «الشاغرة» يبيّن الأسرّة المتاحة الآن."
            Text = "المستشفى | اختيار غرفة"

            FillGrid()
            StatusLabel.Text = "اختر غرفة فيها سرير شاغر واحد على الأقل."

        Else

            ' Outside picker mode the form starts on a blank new record, which also fills the
            ' grid.
            BtnNew_Click(Nothing, Nothing)

        End If

    End Sub

    ' True when the database has the TblRoomAttachedService table.
    Private Function HasRoomAttachedTable() As Boolean
        ' Runs a query on every call: on load, in FillAttachedEditor and in SaveAttachedServices.
        ' OBJECT_ID with type 'U' matches user tables only.
        Return OBJ.ToDec(OBJ.GetValue("SELECT CASE WHEN OBJECT_ID(N'TblRoomAttachedService',N'U') IS NULL THEN 0 ELSE 1 END AS Ready", "Ready"), Nothing) = 1
    End Function

    ' True when TblItem has the RoomCareType column.
    Private Function HasRoomCareColumn() As Boolean
        ' COL_LENGTH returns NULL when either the table or the column does not exist, and that
        ' maps to False.
        Return OBJ.ToDec(OBJ.GetValue("SELECT CASE WHEN COL_LENGTH(N'dbo.TblItem',N'RoomCareType') IS NULL THEN 0 ELSE 1 END AS Ready", "Ready"), Nothing) = 1
    End Function

    ' The care type decides the unit of the room price: the bed is priced by the hour,
    ' every other type by the night.
    Private Sub RoomCareType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles RoomCareType.SelectedIndexChanged

        ' Index 1 is the hourly bed type. Every other index, including -1 when nothing is
        ' selected, gets the nightly wording.
        Dim IsBed = RoomCareType.SelectedIndex = 1
        ItemSarLabel.Text = If(IsBed, "سعر الساعة :", "سعر الليلة :")
        ItemSar.ToolTip = If(IsBed,
                             "سعر الساعة الواحدة؛ فاتورة الإيواء = سقف ساعات الإقامة × هذا السعر (أي جزء من ساعة = ساعة)",
                             "سعر الليلة الواحدة؛ فاتورة الإيواء = الأيام × هذا السعر")
        RoomCareHintLabel.Text = If(IsBed,
                                    "السرير يُحسب بالساعة (سقف الساعات، وأي جزء من ساعة = ساعة)؛ الخدمات المرفقة أدناه تُحسب باليوم.",
                                    "سعر الليلة يُستعمل كما هو؛ الخدمات المرفقة أدناه تُحسب باليوم.")

    End Sub

    ' Columns of the attached-services editor, added once so an empty editor
    ' still accepts new services.
    Private Sub EnsureAttachedColumns()
        ' The check makes repeated calls harmless. The column order must match the positional
        ' Rows.Add calls: ID, name, then quantity per day.
        If attachedRows.Columns.Count = 0 Then
            attachedRows.Columns.Add("ServiceItemID", GetType(Long))
            attachedRows.Columns.Add("ServiceItemName", GetType(String))
            attachedRows.Columns.Add("QtyPerDay", GetType(Decimal))
        End If
    End Sub

    ''' <summary>
    ''' Backing table for AttachedGrid, living as long as the form. FillAttachedEditor clears and
    ''' reloads it for each room; additions and removals stay in memory until SaveAttachedServices
    ''' writes them.
    ''' </summary>
    Private attachedRows As New DataTable

    ''' <summary>
    ''' Clears the list and reloads it only for a saved room (ItemID &gt; 0) on a database that has
    ''' the table. For a new room it stays empty but bound, so services can be added before the
    ''' first save.
    ''' </summary>
    Private Sub FillAttachedEditor()

        EnsureAttachedColumns()
        attachedRows.Rows.Clear()

        If OBJ.ToDec(ItemID.Text, Nothing) > 0 AndAlso HasRoomAttachedTable() Then

            Dim Dt = AdmissionRoomChargeService.ReadAttachedServices(MedicalClinicalSql.ConnectionString(), CLng(OBJ.ToDec(ItemID.Text, Nothing)))

            If Dt IsNot Nothing Then

                For Each SRow As DataRow In Dt.Rows
                    attachedRows.Rows.Add(CLng(SRow("ServiceItemID")),
                              Convert.ToString(SRow("ServiceItemName")),
                              Convert.ToDecimal(SRow("QtyPerDay"), Globalization.CultureInfo.InvariantCulture))
                Next

            End If

        End If

        ' The same table instance is bound every time, so the grid always shows what
        ' SaveAttachedServices will read.
        AttachedGrid.DataSource = attachedRows

    End Sub

    ''' <summary>
    ''' Refuses to attach services to a completely blank form (no ID, no number, no name). Picked
    ''' services are only added to attachedRows here; nothing reaches the database until the room is
    ''' saved.
    ''' </summary>
    Private Sub BtnAttachedAdd_Click(sender As System.Object, e As System.EventArgs) Handles BtnAttachedAdd.Click

        If OBJ.ToDec(ItemID.Text, Nothing) = 0 AndAlso OBJ.ToDec(RoomNo.Text, Nothing) = 0 AndAlso ItemName.Text.Trim = "" Then
            StatusLabel.Text = "اكتب بيانات الغرفة أولًا ثم أضف خدماتها المرفقة."
            Exit Sub
        End If

        ' Using disposes the picker once its selected lines have been read.
        Using picker As New FrmSearchAlkhadamat
            picker.ServiceRequestMode = True
            picker.GlobalCatalogMode = True
            picker.PromptForOptionalDoctor = False
            picker.ShowDialog(Me)

            ' An empty selection leaves the list unchanged.
            If picker.SelectedLines.Count = 0 Then Exit Sub

            EnsureAttachedColumns()
            Dim AddedCount = 0

            ' A service appears at most once per room. Rows already marked deleted are skipped,
            ' because reading a field of a deleted DataRow throws.
            For Each Line As MedicalServiceSelectionLine In picker.SelectedLines

                Dim Dupe = False

                For Each ARow As DataRow In attachedRows.Rows
                    If ARow.RowState <> DataRowState.Deleted Then
                        If CLng(ARow("ServiceItemID")) = Line.ItemID Then
                            Dupe = True
                            Exit For
                        End If
                    End If
                Next

                If Not Dupe Then

                    ' Name and price are read with separate queries, and a service whose price is
                    ' null or not above zero is skipped. The skip message survives only if nothing
                    ' was added: when at least one service is added, the count message after the
                    ' loop replaces it.
                    Dim ServiceName As String = OBJ.GetValue("SELECT ItemName FROM TblItem WHERE ItemID=" & Line.ItemID, "ItemName")

                    If OBJ.ToDec(OBJ.GetValue("SELECT ISNULL(ItemSar,0) AS ItemSar FROM TblItem WHERE ItemID=" & Line.ItemID, "ItemSar"), Nothing) <= 0 Then
                        StatusLabel.Text = "الخدمة «" & Convert.ToString(ServiceName).Trim & "» بلا سعر بيع؛ حدد سعرها من بطاقتها قبل إرفاقها."
                        Continue For
                    End If

                    ' A new service starts at one unit per day, and the user edits the quantity in
                    ' the grid.
                    attachedRows.Rows.Add(Line.ItemID, Convert.ToString(ServiceName).Trim, Decimal.One)
                    AddedCount += 1

                End If

            Next

            ' Rows were added straight to the bound table, so the grid is refreshed to show them.
            AttachedGrid.RefreshDataSource()

            If AddedCount > 0 Then
                StatusLabel.Text = "أُضيفت " & AddedCount & " خدمة مرفقة؛ عدّل كميتها اليومية ثم «تخزين» (F10)."
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Removes the row from the in-memory list only. AcceptChanges drops the deleted row at once,
    ''' so at save time its ID is missing from the kept set and its database row is soft-deleted.
    ''' </summary>
    Private Sub BtnAttachedDelete_Click(sender As System.Object, e As System.EventArgs) Handles BtnAttachedDelete.Click

        If AttachedView.FocusedRowHandle >= 0 Then
            AttachedView.DeleteRow(AttachedView.FocusedRowHandle)
            attachedRows.AcceptChanges()
            StatusLabel.Text = "أُزيلت الخدمة من قائمة هذه الغرفة؛ اضغط «تخزين» (F10) للتثبيت."
        End If

    End Sub

    ' Saves the editor rows to TblRoomAttachedService: inserts or updates each line
    ' and soft-deletes the lines that are no longer listed.
    Private Sub SaveAttachedServices(roomItemId As Long)

        ' Needs a saved room ID. Without the table the method writes nothing and reports nothing.
        If roomItemId <= 0 OrElse Not HasRoomAttachedTable() Then Exit Sub

        ' Commits a quantity still open in the cell editor into attachedRows; otherwise the value
        ' typed last would be lost.
        AttachedView.CloseEditor()
        AttachedView.UpdateCurrentRow()

        Dim KeptIDs As New HashSet(Of Long)

        For Each ARow As DataRow In attachedRows.Rows

            ' Rows with no ID or a quantity of zero or less are not kept. Setting a quantity to 0
            ' therefore removes that service in the delete step below.
            If ARow.RowState = DataRowState.Deleted Then Continue For

            Dim ServiceItemID As Long = OBJ.ToDec(ARow("ServiceItemID"), Nothing)
            Dim QtyPerDay As Decimal = Convert.ToDecimal(OBJ.ToDec(ARow("QtyPerDay"), Nothing), Globalization.CultureInfo.InvariantCulture)

            If ServiceItemID <= 0 OrElse QtyPerDay <= 0 Then Continue For

            KeptIDs.Add(ServiceItemID)

            ' One upsert per row: it inserts when the room has no active row for this service, and
            ' otherwise updates the quantity and the edit stamp. The quantity is written with the
            ' invariant culture so 1.5 is written as "1.5", never "1,5", which would split the
            ' VALUES list.
            ERR = OBJ.SqlCommand("IF NOT EXISTS(SELECT 1 FROM TblRoomAttachedService WHERE RoomItemID=" & roomItemId & " AND ServiceItemID=" & ServiceItemID & " AND ISNULL(Del,0)=0)" &
                                 " INSERT TblRoomAttachedService(RoomItemID,ServiceItemID,QtyPerDay,SaveUser,SaveDate,SaveTime,Del)" &
                                 " VALUES(" & roomItemId & "," & ServiceItemID & "," & QtyPerDay.ToString(Globalization.CultureInfo.InvariantCulture) & "," & OBJ.ToDec(User, Nothing) & ",'" & Format(Now, "yyyy-MM-dd") & "','" & Format(Now, "HH:mm:ss") & "',0)" &
                                 " ELSE UPDATE TblRoomAttachedService SET QtyPerDay=" & QtyPerDay.ToString(Globalization.CultureInfo.InvariantCulture) & ",EditUser=" & OBJ.ToDec(User, Nothing) & ",EditDate='" & Format(Now, "yyyy-MM-dd") & "',EditTime='" & Format(Now, "HH:mm:ss") & "'" &
                                 " WHERE RoomItemID=" & roomItemId & " AND ServiceItemID=" & ServiceItemID & " AND ISNULL(Del,0)=0", False)

            ' Stops at the first failure. Rows already written stay, and the soft-delete step is
            ' not reached, so nothing is removed after a partial save.
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmHospitalRoom.SaveAttachedServices", Me, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

        Next

        ' Only IDs kept in this pass appear in KeepList. For example, kept IDs {12, 40} give the
        ' clause NOT IN (12,40).
        Dim KeepList = ""

        If KeptIDs.Count > 0 Then
            KeepList = String.Join(",", KeptIDs)
        End If

        Dim DeleteQ = "UPDATE TblRoomAttachedService SET Del=1, DeleteUser=" & OBJ.ToDec(User, Nothing) & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "'" &
                      " WHERE RoomItemID=" & roomItemId & " AND ISNULL(Del,0)=0"

        ' With nothing kept, the NOT IN clause is left out, because an empty NOT IN () is invalid
        ' SQL. Every active service of the room is then soft-deleted.
        If KeepList <> "" Then
            DeleteQ &= " AND ServiceItemID NOT IN (" & KeepList & ")"
        End If

        ERR = OBJ.SqlCommand(DeleteQ, False)
        If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmHospitalRoom.SaveAttachedServices", Me, MessageBoxIcon.Exclamation)

    End Sub

    ''' <summary>
    ''' F10, F11, F1 and F12 click their buttons only while those buttons are visible. Otherwise the
    ''' key falls through to normal processing, as in picker mode. Escape always closes the form.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean

        Select Case keyData

            Case Keys.F10
                If BtnSave.Visible Then
                    BtnSave.PerformClick()
                    Return True
                End If

            Case Keys.F11
                If BtnDelete.Visible Then
                    BtnDelete.PerformClick()
                    Return True
                End If

            Case Keys.F1
                If BtnNew.Visible Then
                    BtnNew.PerformClick()
                    Return True
                End If

            Case Keys.F12
                If BtnPrint.Visible Then
                    BtnPrint.PerformClick()
                    Return True
                End If

            Case Keys.Escape
                Me.Close()
                Return True

        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

#End Region

#Region "Picker Mode"

    Public Property PickerMode As Boolean

    ' Used by the pick button, the grid double-click and Enter: returns the focused
    ' room and closes with OK.
    Private Sub PickFocusedRoom()

        ' The ID is parsed from the focused row's display text. An empty grid, or a row whose ID
        ' parses to 0, leaves the picker open.
        If GridView1.RowCount = 0 Then Exit Sub

        Dim RoomID = OBJ.ToDec((CType(GridView1, DevExpress.XtraGrid.Views.Base.ColumnView)).GetFocusedRowCellDisplayText(colItemID), Nothing)

        If RoomID = 0 Then Exit Sub

        ReturnedRoomID = RoomID
        ReturnedRoomName = (CType(GridView1, DevExpress.XtraGrid.Views.Base.ColumnView)).GetFocusedRowCellDisplayText(colItemName)
        ReturnedRoomNo = (CType(GridView1, DevExpress.XtraGrid.Views.Base.ColumnView)).GetFocusedRowCellDisplayText(colRoomNo)
        ReturnedRoomCount = (CType(GridView1, DevExpress.XtraGrid.Views.Base.ColumnView)).GetFocusedRowCellDisplayText(colRoomCount)

        ' DialogResult is set before Close so the ShowDialog caller receives OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub BtnPick_Click(sender As System.Object, e As System.EventArgs) Handles BtnPick.Click

        PickFocusedRoom()

    End Sub

#End Region

    ''' <summary>
    ''' Runs in this order: required-field check, non-zero capacity, hidden flags, room number, then
    ''' insert or update. Attached services are saved only after the room row exists, because they
    ''' are keyed by its ItemID.
    ''' </summary>
    Private Sub BtnSave_Click(sender As System.Object, e As System.EventArgs) Handles BtnSave.Click

        If Not CheckValidation(EditorsGroup) Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If RoomCount.Value = 0 Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال سـعـة الغرفــة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Hidden editors are set to the active-room values before either save path runs.
        Del.Text = 0
        IsRoom.Text = 1

        ' When no room number is typed, the next one is derived with GetNextSerial from the number
        ' of the most recently created other room. If that yields nothing, the ItemID text is
        ' used.
        If RoomNo.Text.Trim = "" Then
            RoomNo.Text = GetNextSerial(OBJ.GetValue("SELECT TOP(1) RoomNo FROM TblItem a WHERE ItemID<>" & OBJ.ToDec(ItemID.Text, Nothing) & " AND IsRoom=1 ORDER BY ItemID DESC", "RoomNo"))
        End If

        If RoomNo.Text.Trim = "" Then
            RoomNo.Text = ItemID.Text
        End If

        ' An ItemID of 0 means a new room.
        If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then

            ' The extra values go in by column name, matched case-insensitively. Math.Abs keeps
            ' the stored hide flag non-negative whether the Boolean converts to 1 or to -1.
            Dim Request As New VelratoItemCreationRequest With {
                .ItemName = ItemName.Text,
                .IsApprovedSystemGenerated = True,
                .SaveUser = User,
                .AdditionalItemValues = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"ItemType", 1},
                    {"ItemMelsavel", 0D},
                    {"ItemSar", OBJ.ToDec(ItemSar.Text, Nothing)},
                    {"ItemSarJ", OBJ.ToDec(ItemSarJ.Text, Nothing)},
                    {"IsRoom", 1},
                    {"RoomNo", RoomNo.Text.Trim},
                    {"RoomFloor", RoomFloor.Text.Trim},
                    {"RoomType", RoomType.SelectedIndex},
                    {"RoomCount", OBJ.ToDec(RoomCount.Text, Nothing)},
                    {"RoomStatus", RoomStatus.SelectedIndex},
                    {"HideItem", Math.Abs(OBJ.ToDec(HideItem.IsOn, Nothing))},
                    {"ItemAlwasf", ItemAlwasf.Text.Trim},
                    {"ItemNote", ItemNote.Text.Trim}
                }
            }

            ' Sent only when the column exists. Max(0, …) turns "no selection" (-1) into 0 before
            ' the CByte conversion.
            If HasRoomCareColumn() Then
                Request.AdditionalItemValues.Add("RoomCareType", CByte(Math.Max(0, RoomCareType.SelectedIndex)))
            End If

            Dim Result = VelratoItemCreationService.CreateItem(Request, OBJ.SQLconn.ConnectionString)

            ' Storing the new ID means the next save takes the update path. It also lets FillGrid,
            ' which reads ItemID first, focus the new room.
            If Result.IsSuccess Then
                ItemID.Text = Result.ItemID
                ERR = ""
                SaveAttachedServices(OBJ.ToDec(ItemID.Text, Nothing))
                FillGrid()
                StatusLabel.Text = "حُفظت الغرفة «" & ItemName.Text.Trim & "» برقم " & RoomNo.Text.Trim & " (" & OBJ.ToDec(RoomCount.Text, Nothing) & " سرير)."
            Else
                ERR = Result.UserMessage
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR, "FrmHospitalRoom.BtnSave_Click", Me, MessageBoxIcon.Error)
            End If

        Else

            ' The default button is No, so pressing Enter on the prompt cancels the update.
            If XtraMessageBox.Show("هل تريد تأكـيـد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub

            ' Left empty when the column is missing, so the same UPDATE still runs on an older
            ' schema.
            Dim RoomCareSet As String = If(HasRoomCareColumn(), ", RoomCareType=" & Math.Max(0, RoomCareType.SelectedIndex), "")

            ' Text fields double their single quotes and use N'' literals so Arabic text is stored
            ' as Unicode.
            Dim Q As String = "UPDATE TblItem SET RoomNo=N'" & RoomNo.Text.Trim.Replace("'", "''") & "'" &
                          ", ItemName=N'" & ItemName.Text.Trim.Replace("'", "''") & "'" &
                          ", ItemAlwasf=N'" & ItemAlwasf.Text.Trim.Replace("'", "''") & "'" &
                          ", ItemSar=" & OBJ.ToDec(ItemSar.Text, Nothing) &
                          ", ItemSarJ=" & OBJ.ToDec(ItemSarJ.Text, Nothing) &
                          ", RoomFloor=N'" & RoomFloor.Text.Trim.Replace("'", "''") & "'" &
                          ", RoomType=" & RoomType.SelectedIndex &
                          ", RoomCount=" & OBJ.ToDec(RoomCount.Text, Nothing) &
                          ", RoomStatus=" & RoomStatus.SelectedIndex &
                          ", HideItem=" & Math.Abs(OBJ.ToDec(HideItem.IsOn, Nothing)) &
                          ", ItemNote=N'" & ItemNote.Text.Trim.Replace("'", "''") & "'" &
                          RoomCareSet &
                          ", EditUser=" & OBJ.ToDec(User, Nothing) &
                          ", EditDate='" & Format(Now, "yyyy-MM-dd") & "'" &
                          ", EditTime='" & Format(Now, "HH:mm:ss") & "'" &
                          " WHERE ItemID=" & OBJ.ToDec(ItemID.Text, Nothing)

            ' On failure the method exits before SaveAttachedServices, so services are not changed
            ' for a room whose update failed.
            ERR = OBJ.SqlCommand(Q, False)

            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR, "FrmHospitalRoom.BtnSave_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If

            SaveAttachedServices(OBJ.ToDec(ItemID.Text, Nothing))
            FillGrid()
            StatusLabel.Text = "عُدّلت الغرفة «" & ItemName.Text.Trim & "»."

        End If

    End Sub

    ''' <summary>
    ''' Refuses to delete when the room appears on any invoice line or invoice, or still has a
    ''' current stay. Otherwise it soft-deletes the room after confirmation. Its
    ''' TblRoomAttachedService rows are not touched here.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As System.Object, e As System.EventArgs) Handles BtnDelete.Click

        If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then Exit Sub

        If OBJ.CheckRecordExsist("SELECT TOP(1) ItemID FROM TblFatoraHAraka  WHERE ItemID=" & OBJ.ToDec(ItemID.Text, Nothing)) OrElse
           OBJ.CheckRecordExsist("SELECT TOP(1) RoomID FROM TblFatora  WHERE RoomID=" & OBJ.ToDec(ItemID.Text, Nothing)) Then
            XtraMessageBox.Show("لا يمـكن حـذف هذه الغرفة لأن لديـها حـركـة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If OBJ.CheckRecordExsist("SELECT TOP(1) EnterNo FROM TblEwa WHERE ISNULL(Del,0)<>1 AND ISNULL(FileExit,0)<>1 AND ItemID=" & OBJ.ToDec(ItemID.Text, Nothing)) Then
            XtraMessageBox.Show("لا يمـكن حـذف هذه الغرفة لأن فيها مرضى مقيمين الآن؛ انقلهم من لوحة الإيواء أولًا.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then Exit Sub

        Dim Q As String = "UPDATE TblItem SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE ItemID=" & OBJ.ToDec(ItemID.Text, Nothing)

        ERR = OBJ.SqlCommand(Q, False)

        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbCrLf & ERR, "FrmHospitalRoom.BtnDelete_Click", Me, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Logs the deletion with the room ID and name before BtnNew_Click clears the editors.
        SetUserHistory(0, OBJ.ToDec(ItemID.Text, Nothing), "حذف غرفة", "حذف غرفة [ " & OBJ.ToDec(ItemID.Text, Nothing) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")

        ' The name is captured first because BtnNew_Click clears the editor that holds it.
        Dim RemovedName = ItemName.Text.Trim
        BtnNew_Click(Nothing, Nothing)
        StatusLabel.Text = "حُذفت الغرفة «" & RemovedName & "»."

    End Sub

    ''' <summary>
    ''' DBNull.Value.ToString is an empty string, so the save-stamp fields are blanked. Setting
    ''' RoomType to 0 fires its change handler, which sets RoomCount to 1 unless SkipEvent is True.
    ''' FillAttachedEditor then finds no saved ID and leaves the service list empty.
    ''' </summary>
    Private Sub BtnNew_Click(sender As System.Object, e As System.EventArgs) Handles BtnNew.Click

        OBJ.ClearControls(Me, "CLEAR")

        SaveUser.Text = DBNull.Value.ToString
        SaveDate.Text = DBNull.Value.ToString
        SaveTime.Text = DBNull.Value.ToString

        ItemName.Select()
        RoomType.SelectedIndex = 0
        RoomCareType.SelectedIndex = 0
        FillAttachedEditor()
        FillGrid()

        SkipEvent = False

        StatusLabel.Text = "غرفة جديدة: اكتب الاسم وعدد الأسرّة ونوع الإيواء وسعر الوحدة ثم «تخزين» (F10). لتعديل غرفة انقر عليها نقرتين."

    End Sub

#Region "Print"

    ''' <summary>
    ''' The frame carries the title, the printing user, the time and the grid's current filter, so
    ''' the printout shows which rows it covers.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo

        Dim PeriodInfo As New VelratoReportFrameInfo With {
            .Title = "تقرير الغرف",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }

        PeriodInfo.AddGridFilter(GridView1)

        Return PeriodInfo

    End Function

    ''' <summary>
    ''' Prints GridControl1 as it is currently displayed, filter and sort included, laid out right
    ''' to left. The document is created after the viewer is bound. The history entry is written
    ''' after the modal viewer closes.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As System.Object, e As System.EventArgs) Handles BtnPrint.Click

        Dim ps As New DevExpress.XtraPrinting.PrintingSystem
        Dim link1 As New DevExpress.XtraPrinting.PrintableComponentLink(ps)

        ps.Links.Add(link1)

        link1.Component = Me.GridControl1

        SilaGridPrint.PrepareRightToLeft(link1)

        link1.RightToLeftLayout = True

        VelratoReportFrame.Apply(link1, BuildPrintFrame)

        ps.ExportOptions.PrintPreview.DefaultFileName = "تقرير الغرف"

        FrmReport.DocViewer.DocumentSource = link1
        FrmReport.DocViewer.Refresh()
        link1.CreateDocument()
        FrmReport.DocViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()

        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")

    End Sub

#End Region

#Region "Get Data Item"

    ''' <summary>
    ''' Loads a room whenever a key is pressed in ItemID, and LoadFocusedRoom also calls it directly
    ''' with no arguments. The query result goes to the form (Me), and SkipEvent is held True during
    ''' that fill so the RoomType change handler leaves the loaded RoomCount alone.
    ''' </summary>
    Private Sub ItemID_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles ItemID.KeyDown

        SkipEvent = True

        ERR = OBJ.GetDataRowByQuery("SELECT FORMAT(y.ItemSar, 'n3') AS ItemSar, FORMAT(y.ItemSarJ, 'n3') AS ItemSarJ, y.*, p.FullPath AS ItemCategory, l.LegacyGroupName AS ItemGroup, l.LegacyClassificationName AS ItemAltasnef FROM TblItem y" &
                                    " LEFT JOIN ViewItemCategoryPath p ON p.CategoryID=y.ItemCategoryID" &
                                    " LEFT JOIN TblItemLegacyTaxonomy l ON l.ItemID=y.ItemID" &
                                    " WHERE y.ItemID=" & ItemID.Text, Me)

        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmHospitalRoom.ItemID_KeyDown", Me, MessageBoxIcon.Error)
        End If

        SkipEvent = False

        ' When the stored care type gives no selection, it falls back to index 0 before the
        ' service list and the status text use it.
        If ERR = "" AndAlso OBJ.ToDec(ItemID.Text, Nothing) > 0 Then

            If RoomCareType.SelectedIndex < 0 Then RoomCareType.SelectedIndex = 0

            FillAttachedEditor()

            StatusLabel.Text = "الغرفة «" & ItemName.Text.Trim & "»: " & OBJ.ToDec(RoomCount.Text, Nothing) & " سرير بسعر " & ItemSar.Text & " " & AdmissionRoomChargeService.CareUnitName(RoomCareType.SelectedIndex) & ". عدّل ثم «تخزين» (F10)."

        End If

    End Sub

    ''' <summary>
    ''' The hit test makes double-clicks on headers or empty space do nothing. In picker mode the
    ''' row is returned; otherwise it is loaded into the editors.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As System.EventArgs) Handles GridView1.DoubleClick

        Dim Args = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim Res = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView).CalcHitInfo(Args.Location)

        If Res.InRow OrElse Res.InRowCell Then
            If PickerMode Then
                PickFocusedRoom()
            Else
                LoadFocusedRoom()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the editors, sets the focused ID, and reuses the ItemID_KeyDown load path.
    ''' </summary>
    Private Sub LoadFocusedRoom()

        Dim RoomID = OBJ.ToDec((CType(GridView1, DevExpress.XtraGrid.Views.Base.ColumnView)).GetFocusedRowCellDisplayText(colItemID), Nothing)

        If RoomID = 0 Then Exit Sub

        OBJ.ClearControls(Me, "CLEAR")
        ItemID.Text = RoomID
        ItemID_KeyDown(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Acts only on Enter, or on a call with no event arguments. Handled stops the grid from also
    ''' moving to the next row.
    ''' </summary>
    Private Sub GridView1_KeyDown(sender As System.Object, e As KeyEventArgs) Handles GridView1.KeyDown

        Try

            If Not IsNothing(e) AndAlso
            e.KeyCode <> Windows.Forms.Keys.Enter Then
                Exit Sub
            End If

            If GridView1.RowCount = 0 Then Exit Sub

            If e IsNot Nothing Then e.Handled = True

            If PickerMode Then
                PickFocusedRoom()
            Else
                LoadFocusedRoom()
            End If

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmHospitalRoom.GridView1_KeyDown", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try

    End Sub

    ''' <summary>
    ''' The wheel moves focus by one row per event instead of scrolling, staying between the first
    ''' and last row; for example, wheel-up on row 0 stays on row 0. Handled suppresses the normal
    ''' scroll.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles GridView1.MouseWheel

        If GridView1.RowCount > 0 Then
            GridView1.Focus()

            Dim ThisRowHandle = (CType(GridView1, DevExpress.XtraGrid.Views.Base.ColumnView)).FocusedRowHandle

            If e.Delta > 0 Then
                If ThisRowHandle > 0 Then CType(GridView1, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedRowHandle = ThisRowHandle - 1
            Else
                If ThisRowHandle < GridView1.RowCount - 1 Then CType(GridView1, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedRowHandle = ThisRowHandle + 1
            End If

            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If

    End Sub

#End Region

#Region "Get Data Item Group"

    ''' <summary>
    ''' The button only clears the text.
    ''' </summary>
    Private Sub ItemGroup_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemGroup.ButtonClick
        ItemGroup.Text = ""
    End Sub

    Private Sub ItemGroup_KeyDown(sender As System.Object, e As KeyEventArgs) Handles ItemGroup.KeyDown

        ' And binds tighter than Or, so this reads (Enter and empty) Or Up Or Down.
        If e.KeyCode = Keys.Enter And ItemGroup.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemGroup_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ItemGroup.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then ItemGroup.Text = ""
        End If

        ' Backspace on an empty group field sends focus back to ItemName with all of its text
        ' selected.
        If e.KeyCode = Keys.Back And ItemGroup.Text.Trim = "" Then
            ItemName.Select()
            ItemName.SelectionLength = ItemName.Text.Length + 1
        End If

    End Sub

    Private Sub ItemGroup_Click(sender As System.Object, e As System.EventArgs) Handles ItemGroup.Click
        If ItemGroup.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then ItemGroup_ButtonClick(Nothing, Nothing)
    End Sub

#End Region

#Region "Get Data Item Altasnef"

    ''' <summary>
    ''' Clears the classification text; the key and click handlers below call it the same way as for
    ''' ItemGroup.
    ''' </summary>
    Private Sub ItemAltasnef_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemAltasnef.ButtonClick
        ItemAltasnef.Text = ""
    End Sub

    Private Sub ItemAltasnef_KeyDown(sender As System.Object, e As KeyEventArgs) Handles ItemAltasnef.KeyDown

        If e.KeyCode = Keys.Enter And ItemAltasnef.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemAltasnef_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ItemAltasnef.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then ItemAltasnef.Text = ""
        End If

    End Sub

    Private Sub ItemAltasnef_Click(sender As System.Object, e As System.EventArgs) Handles ItemAltasnef.Click
        If ItemAltasnef.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then ItemAltasnef_ButtonClick(Nothing, Nothing)
    End Sub

#End Region

#Region "Get Data RoomFloor"

    ''' <summary>
    ''' Offers the distinct floors already used by rooms, so floor names stay consistent. The
    ''' constant i and no columns fill the fixed columns of the search form's grid. An empty choice
    ''' leaves the current floor unchanged.
    ''' </summary>
    Private Sub RoomFloor_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RoomFloor.ButtonClick

        Dim frm As New FrmSearch
        frm.Query = "SELECT DISTINCT i=0, no=0, RoomFloor AS name FROM TblItem WHERE RoomFloor IS NOT NULL  AND IsRoom=1 "
        CType(frm.GridView1, DevExpress.XtraGrid.Views.Base.ColumnView).Columns.ColumnByName("colName").Caption = "التصنيـف"
        frm.ShowDialog()

        If frm.ReturnedName <> "" Then
            RoomFloor.Text = frm.ReturnedName
            RoomFloor.Select()
        End If
        frm.Dispose()

    End Sub

    Private Sub RoomFloor_KeyDown(sender As System.Object, e As KeyEventArgs) Handles RoomFloor.KeyDown

        If e.KeyCode = Keys.Enter And RoomFloor.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            RoomFloor_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If RoomFloor.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then RoomFloor.Text = ""
        End If

    End Sub

    Private Sub RoomFloor_Click(sender As System.Object, e As System.EventArgs) Handles RoomFloor.Click
        If RoomFloor.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then RoomFloor_ButtonClick(Nothing, Nothing)
    End Sub

#End Region

#Region "Get Data RoomType"

    ''' <summary>
    ''' Default bed count per type: index 0 → 1, 1 or 2 → 2, 3 → 3, 4 → 4. Any other index leaves
    ''' RoomCount as it is, and the user can still edit it afterwards.
    ''' </summary>
    Private Sub RoomType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles RoomType.SelectedIndexChanged

        If SkipEvent = True Then Exit Sub

        Select Case RoomType.SelectedIndex
            Case 0
                RoomCount.Value = 1
            Case 1, 2
                RoomCount.Value = 2
            Case 3
                RoomCount.Value = 3
            Case 4
                RoomCount.Value = 4
        End Select

    End Sub

#End Region

#Region "Paint"

    ''' <summary>
    ''' Colours cells of any column whose field name starts with "Status". The tests run in order
    ''' and the first match wins; for example, a cell with both the exit text and the
    ''' preliminary-booking text is SteelBlue even if it also contains the entry text. Items 2 to 6
    ''' of the RoomStatus list are matched as text, and alpha 150 keeps the colours
    ''' semi-transparent.
    ''' </summary>
    Private Sub GridView1_RowCellStyle(sender As System.Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle

        Dim View = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)

        If e.Column.FieldName.StartsWith("Status") Then

            Dim CellValue As String = View.GetRowCellDisplayText(e.RowHandle, e.Column)

            If CellValue.Contains("خـروج") AndAlso CellValue.Contains("حجز مبدئي") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.SteelBlue)
            ElseIf CellValue.Contains(RoomStatus.Properties.Items(2)) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSkyBlue)
            ElseIf CellValue.Contains("دخـول") AndAlso CellValue.Contains("خـروج") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Orange)
            ElseIf CellValue.Contains(RoomStatus.Properties.Items(3)) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.MediumSeaGreen)
            ElseIf CellValue.Contains("دخـول") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSeaGreen)
            ElseIf CellValue.Contains("خـروج") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightCoral)
            ElseIf CellValue.Contains(RoomStatus.Properties.Items(4)) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightGray)
            ElseIf CellValue.Contains(RoomStatus.Properties.Items(5)) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Gray)
            ElseIf CellValue.Contains(RoomStatus.Properties.Items(6)) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Red)
            Else
                ' With no match, the second gradient colour is set equal to the first, so the cell
                ' stays a flat colour.
                e.Appearance.BackColor2 = e.Appearance.BackColor
            End If

        End If

    End Sub

#End Region

#Region "Styling helpers"

    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource string is read as SVG markup and wrapped in a UTF-8 memory stream for the
        ' SVG loader.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureEditor(ByVal editor As DevExpress.XtraEditors.BaseEdit, ByVal name As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Dim textEdit = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If textEdit IsNot Nothing Then
            textEdit.EnterMoveNextControl = True
            textEdit.Properties.AutoHeight = False
            textEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            textEdit.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub

    Private Shared Sub ConfigureHidden(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal name As String)
        editor.Name = name
        editor.TabStop = False
    End Sub

    ''' <summary>
    ''' Grid columns are display-only: they cannot take focus and are read-only, because editing
    ''' happens in the editors. MinWidth is capped at 55; for example, width 40 gives a minimum of
    ''' 40, and width 120 gives 55.
    ''' </summary>
    Private Shared Sub ConfigureColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal name As String, ByVal fieldName As String, ByVal caption As String, ByVal index As Integer, ByVal width As Integer)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = System.Math.Min(width, 55)
        column.OptionsColumn.AllowFocus = False
        column.OptionsColumn.ReadOnly = True
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub

    ''' <summary>
    ''' Hidden columns are also kept out of the column-customization list, so users cannot bring
    ''' them back.
    ''' </summary>
    Private Shared Sub ConfigureHiddenColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal name As String, ByVal fieldName As String, ByVal caption As String)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = False
        column.OptionsColumn.AllowFocus = False
        column.OptionsColumn.ReadOnly = True
        column.OptionsColumn.ShowInCustomizationForm = False
    End Sub

    ''' <summary>
    ''' Height 41 fills a rail of height 49 less 4 pixels of padding above and below.
    ''' </summary>
    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        button.TabStop = False
    End Sub

    ''' <summary>
    ''' Leading controls get auto-size columns, then one 100% spacer, then the trailing controls.
    ''' For example, 3 leading and 2 trailing give 6 columns, with the spacer at column 3 and the
    ''' trailing controls at columns 4 and 5.
    ''' </summary>
    Private Shared Sub ConfigureRailTable(ByVal rail As System.Windows.Forms.TableLayoutPanel, ByVal name As String, ByVal leading As System.Windows.Forms.Control(), ByVal trailing As System.Windows.Forms.Control())
        rail.Name = name
        rail.Dock = System.Windows.Forms.DockStyle.Bottom
        rail.Height = 49
        rail.Padding = New System.Windows.Forms.Padding(4)
        rail.ColumnCount = leading.Length + 1 + trailing.Length
        rail.RowCount = 1
        For i As Integer = 0 To leading.Length - 1
            rail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        rail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For i As Integer = 0 To trailing.Length - 1
            rail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        rail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For i As Integer = 0 To leading.Length - 1
            rail.Controls.Add(leading(i), i, 0)
        Next
        For i As Integer = 0 To trailing.Length - 1
            rail.Controls.Add(trailing(i), leading.Length + 1 + i, 0)
        Next
    End Sub

#End Region

End Class
