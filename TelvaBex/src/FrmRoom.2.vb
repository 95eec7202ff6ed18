' Edits hospital rooms, which are stored as TblItem rows marked IsRoom=1 and ItemType=1, and lists
' them in a grid that can be printed. On load the form checks access, gives every grid column a
' memo editor, then resets itself through BtnNew_Click, which is also where a successful insert or
' delete returns. Saving takes one of two paths. A new room (ItemID zero) goes through the item
' creation service. An existing room is updated with a parameterized command, then its group and
' classification are saved, then its default unit price. Insert, edit, delete and print each write
' a user history entry, and F1, F10, F11 and F12 run the matching buttons.
Imports DevExpress.Utils
Imports System.Data.SqlClient

Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmRoom
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The dictionary maps each function key to the button it triggers; a form-level KeyDown only
    ''' sees keys typed into child controls when KeyPreview is enabled.
    ''' </summary>
    Private Sub FrmRoom_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        VelratoDocumentKeys.Press(e,
            New System.Collections.Generic.Dictionary(Of System.Windows.Forms.Keys, DevExpress.XtraEditors.SimpleButton) From {
                {System.Windows.Forms.Keys.F1, BtnNew},
                {System.Windows.Forms.Keys.F10, BtnSave},
                {System.Windows.Forms.Keys.F11, BtnDelete},
                {System.Windows.Forms.Keys.F12, BtnPrint}
            })
    End Sub
    ''' <summary>
    ''' Loads a room chosen elsewhere by putting its ID in the ID box and running the handler that
    ''' box uses on a keypress, passing Nothing for sender and event arguments.
    ''' </summary>
    Friend Sub OpenArchiveRecord(ByVal recordId As Long)
        ItemID.Text = recordId.ToString()
        ItemID_KeyDown(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs one parameterized non-query on its own connection and returns the outcome as text: an
    ''' empty string means success, otherwise the exception message is returned instead of thrown,
    ''' so callers must test it. Nothing values are sent as DBNull because a parameter whose value
    ''' is Nothing counts as not supplied.
    ''' </summary>
    Private Function ExecuteRoomCommand(query As String, values As Dictionary(Of String, Object)) As String
        Try
            Using Conn As New SqlConnection(OBJ.SQLconn.ConnectionString)
                Using Cmd As New SqlCommand(query, Conn)
                    For Each Pair In values
                        Cmd.Parameters.AddWithValue(Pair.Key, If(Pair.Value, DBNull.Value))
                    Next
                    ' Parameters are attached before opening, and both Using blocks close the
                    ' connection even when ExecuteNonQuery throws.
                    Conn.Open()
                    Cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Swaps the grid's data source between BeginDataUpdate and EndDataUpdate so the view redraws
    ''' once; the Finally unlocks the view even if binding throws.
    ''' </summary>
    Private Sub BindRoomGrid(table As DataTable)
        GridView1.BeginDataUpdate()
        Try
            GridControl1.DataSource = table
            ' Automatic row height stays on only for a null table or one with at most
            ' RoomGridAutoLayoutRowLimit rows; larger tables get fixed row heights.
            GridView1.OptionsView.RowAutoHeight = table Is Nothing OrElse table.Rows.Count <= RoomGridAutoLayoutRowLimit
        Finally
            GridView1.EndDataUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Walks the container depth-first and fails on the first control tagged "*" whose trimmed text
    ''' is empty, giving it focus. Children are checked before the control itself, so a tagged
    ''' container is tested only after all its contents pass. Any exception, such as a Tag that
    ''' cannot be compared to a string, counts as a failure instead of being raised.
    ''' </summary>
    Function CheckValidation(Container) As Boolean
        Try
            For Each ctrl As Control In Container.Controls
                If ctrl.HasChildren AndAlso Not CheckValidation(ctrl) Then Return False
                If ctrl.Tag = "*" Then
                    If ctrl.Text.Trim() = "" Then
                        ctrl.Select()
                        Return False
                    End If
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form closes only when both checks fail, so either the form's own access right or the
        ' availability of the Hospital scope is enough to open it.
        Dim F1 As Boolean = FormAccess(Tag, False)
        Dim AllowModule = TelvaBex.VelratoModuleAccessService.ScopeAvailable("Hospital")
        If F1 = False And AllowModule = False Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Close()
            Exit Sub
        End If
        ' ForceInitialize makes the view finish creating its columns now, so the loop below finds
        ' them before any data is bound.
        GridControl1.ForceInitialize()
        GridView1.OptionsView.RowAutoHeight = True
        ' Each column gets its own memo editor so long text wraps inside cells, and with
        ' RowAutoHeight the rows grow to fit it.
        For Each col As GridColumn In GridView1.Columns
            Dim MamoEd As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
            col.ColumnEdit = MamoEd
        Next
        ' The form opens on an empty new record with the grid filled.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub Frm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' Required fields are the controls tagged "*" inside GroupControl1; room capacity must
        ' also be non-zero.
        If CheckValidation(GroupControl1) = False Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If RoomCount.Value = 0 Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال سـعـة الغرفــة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        '------------------------------------------------------------------------------------------------------------------
        Del.Text = 0
        ' Both save paths see the record as not deleted, in the system currency, of item type 1
        ' and flagged as a room.
        ItemCurrID.Text = SysCurrID
        ItemType.Text = 1
        ' Display name joins number, name, floor and capacity, for example "12", "Suite", "3" and
        ' "2" give "12 Suite 3 2"; the outer Trim drops the leading space when the number is
        ' blank.
        ItemFullName.Text = (ItemNo.Text.Trim & " " & ItemName.Text.Trim & " " & RoomFloor.Text.Trim & " " & RoomCount.Text.Trim).Trim
        IsRoom.Text = 1
        '----------------------------------------------------------------------------------------------------------------
        If OBJ.ToDec(ItemID.Text) = 0 Then
            ' A zero ItemID means the record is not stored yet, so this branch stamps creator,
            ' date and time and inserts.
            SaveUser.Text = User
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")
            If ItemNo.Text.Trim = "" Then ItemNo.Text = ItemID.Text
            ' When no number is given, the next serial is derived from the number of the room with
            ' the highest ItemID.
            If ItemNo.Text.Trim = "" Then ItemNo.Text = GetNextSerial(OBJ.GetValue("SELECT TOP(1) ItemNo FROM TblItem a WHERE ItemID<>" & OBJ.ToDec(ItemID.Text) & " AND IsRoom=1 ORDER BY ItemID DESC", "ItemNo"))

            ' The creation service receives the core item with a sale unit named for one day and
            ' priced at ItemSar, plus the group and classification names used as filters.
            Dim Request As New VelratoItemCreationRequest With {
                .ItemName = ItemName.Text,
                .IsApprovedSystemGenerated = True,
                .UnitName = "يوم",
                .UnitSalePrice = OBJ.ToDec(ItemSar.Text),
                .SaveUser = User,
                .ItemFilterGroupName = ItemGroup.Text.Trim(),
                .ItemFilterClassificationName = ItemAltasnef.Text.Trim()
            }
            ' Room-specific columns travel as case-insensitive extra item values; HideItem goes
            ' through Math.Abs because VB converts True to -1, so the stored flag is 0 or 1.
            Request.AdditionalItemValues = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"ItemNo", ItemNo.Text.Trim()},
                {"ItemType", 1},
                {"ItemMelsavel", 0D},
                {"ItemSar", OBJ.ToDec(ItemSar.Text)},
                {"ItemSarJ", OBJ.ToDec(ItemSarJ.Text)},
                {"ItemCurrID", OBJ.ToDec(ItemCurrID.Text)},
                {"IsRoom", 1},
                {"RoomFloor", RoomFloor.Text.Trim()},
                {"RoomType", RoomType.SelectedIndex},
                {"RoomCount", OBJ.ToDec(RoomCount.Text)},
                {"RoomStatus", RoomStatus.SelectedIndex},
                {"HideItem", Math.Abs(OBJ.ToDec(HideItem.IsOn))},
                {"ItemAlwasf", ItemAlwasf.Text.Trim()},
                {"ItemNote", ItemNote.Text.Trim()}
            }

            ' The operation token is taken before the write and reported as saved only once the
            ' item exists.
            Dim SaveOperation = SaveStatus.BeginOperation()
            Dim Result = VelratoItemCreationService.CreateItem(Request, OBJ.SQLconn.ConnectionString)
            If Not Result.IsSuccess Then
                XtraMessageBox.Show("لم يتم حفظ السجل" & vbCrLf & Result.UserMessage, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' The new ID is written back before logging, because BtnNew_Click then clears every
            ' field.
            ItemID.Text = Result.ItemID
            SaveStatus.ReportSaved(SaveOperation, "تم الحفظ")

            SetUserHistory(0, 0, "إضافة غرفة", "إضافة الـغرفـة [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            BtnNew_Click(Nothing, Nothing)
        ElseIf IsNothing(e) = True OrElse XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> System.Windows.Forms.DialogResult.No Then
            If ItemNo.Text.Trim = "" Then ItemNo.Text = ItemID.Text.Trim
            Dim FullName = (ItemName.Text.Trim & " " & ItemAlwasf.Text.Trim).Trim
            ' The update also sets Del to 0 and clears the delete user, date and time, so saving
            ' brings the row back as a live room; ItemFullName here joins name and description
            ' rather than using the display text built above.
            Dim Query = "UPDATE TblItem SET ItemNo=@ItemNo, ItemName=@ItemName, ItemFullName=@ItemFullName, ItemAlwasf=@ItemAlwasf, ItemNote=@ItemNote, ItemType=1, IsRoom=1, ItemMelsavel=0, ItemSar=@ItemSar, ItemSarJ=@ItemSarJ, ItemCurrID=@ItemCurrID, RoomFloor=@RoomFloor, RoomType=@RoomType, RoomCount=@RoomCount, RoomStatus=@RoomStatus, HideItem=@HideItem, Del=0, EditUser=@EditUser, EditDate=@EditDate, EditTime=@EditTime, DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL  WHERE ItemID=@ItemID"
            Dim QueryValues As New Dictionary(Of String, Object) From {
                {"@ItemNo", ItemNo.Text.Trim},
                {"@ItemName", ItemName.Text.Trim},
                {"@ItemFullName", FullName},
                {"@ItemAlwasf", ItemAlwasf.Text.Trim},
                {"@ItemNote", ItemNote.Text.Trim},
                {"@ItemSar", OBJ.ToDec(ItemSar.Text)},
                {"@ItemSarJ", OBJ.ToDec(ItemSarJ.Text)},
                {"@ItemCurrID", OBJ.ToDec(ItemCurrID.Text)},
                {"@RoomFloor", RoomFloor.Text.Trim},
                {"@RoomType", RoomType.SelectedIndex},
                {"@RoomCount", OBJ.ToDec(RoomCount.Text)},
                {"@RoomStatus", RoomStatus.SelectedIndex},
                {"@HideItem", Math.Abs(OBJ.ToDec(HideItem.IsOn))},
                {"@EditUser", OBJ.ToDec(User)},
                {"@EditDate", Format(Now, "yyyy-MM-dd")},
                {"@EditTime", Format(Now, "HH:mm:ss")},
                {"@ItemID", OBJ.ToDec(ItemID.Text)}
            }
            ' Each update step runs as its own call: item row, then group and classification
            ' through the service, then default unit price. A failure in either of the first two
            ' stops the save without reporting it saved.
            Dim SaveOperation = SaveStatus.BeginOperation()
            ERR = ExecuteRoomCommand(Query, QueryValues)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                                  "لم يتم حفظ السجل" & vbCrLf & ERR,
                                  "FrmRoom.BtnSave_Click",
                                  Me,
                                  MessageBoxIcon.Error)
                Exit Sub
            End If
            Dim ItemUpdateRequest As New VelratoItemUpdateRequest With {
                .ItemID = OBJ.ToDec(ItemID.Text),
                .SaveUser = OBJ.ToDec(User),
                .ItemFilterGroupName = ItemGroup.Text.Trim(),
                .ItemFilterClassificationName = ItemAltasnef.Text.Trim()
            }
            Dim FilterResult = VelratoItemCreationService.UpdateItem(ItemUpdateRequest, OBJ.SQLconn.ConnectionString)
            If Not FilterResult.Succeeded Then
                XtraMessageBox.Show("لم يتم حفظ المجموعة أو التصنيف" & vbCrLf & FilterResult.UserMessage, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' Only the default unit (UnitDefult=1) takes the room's new price; other units keep
            ' theirs.
            ERR = OBJ.SqlCommand("UPDATE TblUnity SET UnitSar=" & OBJ.ToDec(ItemSar.Text) & " WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND UnitDefult=1", False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                                  "لم يتم تعديل الوحدة" & vbCrLf & ERR.Trim(),
                                  "FrmRoom.BtnSave_Click",
                                  Me,
                                  MessageBoxIcon.Error)
            End If
            ' A unit price failure does not stop the grid refresh or the history entry, but the
            ' save is reported only when ERR is empty.
            If ERR = "" Then SaveStatus.ReportSaved(SaveOperation, "تم الحفظ")
            FillGrid("")
            SetUserHistory(0, 0, "تعديل غرفة", "تعديل بيانات الـغرفـة [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        End If
    End Sub

    ''' <summary>
    ''' An unsaved room has nothing to delete.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If OBJ.ToDec(ItemID.Text) = 0 Then Exit Sub
        ' A room that appears in TblFatoraHAraka by ItemID or in TblFatora as RoomID cannot be
        ' deleted.
        If OBJ.CheckRecordExsist("SELECT TOP(1) ItemID FROM TblFatoraHAraka  WHERE ItemID=" & OBJ.ToDec(ItemID.Text)) OrElse
                OBJ.CheckRecordExsist("SELECT TOP(1) RoomID FROM TblFatora  WHERE RoomID=" & OBJ.ToDec(ItemID.Text)) Then
            XtraMessageBox.Show("لا يمـكن حـذف هذه الغرفة لأن لديـها حـركـة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> System.Windows.Forms.DialogResult.No Then
            ' Removes the room by its ItemID from TblItem, TblUnity and TblBarcode in one call.
            ERR = OBJ.DeleteRowMultiTable("TblItem", "TblUnity", "TblBarcode", "ItemID", "ItemID", "ItemID", OBJ.ToDec(ItemID.Text), OBJ.ToDec(ItemID.Text), OBJ.ToDec(ItemID.Text), Me, False, False, False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                                  "لم يتم حذف السجل" & vbCrLf & ERR,
                                  "FrmRoom.BtnDelete_Click",
                                  Me,
                                  MessageBoxIcon.Error)
                Exit Sub
            End If
            ' History is written before the reset because BtnNew_Click clears ItemID and ItemName.
            SetUserHistory(0, 0, "حذف غرفة", "حذف الـغرفـة [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            BtnNew_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Clearing runs inside the scope from BeginLoading, which is disposed before ReportNew marks
    ''' the form as a new record.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        Using SaveStatus.BeginLoading()
            OBJ.ClearControls(Me, "CLEAR")
            ' DBNull.Value.ToString() is an empty string, so these stamps are blanked.
            SaveUser.Text = System.DBNull.Value.ToString()
            SaveDate.Text = System.DBNull.Value.ToString()
            SaveTime.Text = System.DBNull.Value.ToString()
            ItemName.Select()
            ' New rooms default to the first room type and the second status entry.
            RoomType.SelectedIndex = 0
            RoomStatus.SelectedIndex = 1
            FillGrid("")
            SkipEvent = False
        End Using
        SaveStatus.ReportNew()
    End Sub

    ''' <summary>
    ''' The report header carries a fixed title, the printing user's caption, the current time and
    ''' the grid's active filter, so the printout states which rows it covers.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim Frame As New VelratoReportFrameInfo With {
            .Title = "تقرير الغرف",
            .PrintedBy = System.Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        Frame.AddGridFilter(GridView1)
        Return Frame
    End Function

    ''' <summary>
    ''' Prints the grid as shown, with its filter, through a modal preview.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim PrintSystem As New DevExpress.XtraPrinting.PrintingSystem
        Dim PrintLink As New DevExpress.XtraPrinting.PrintableComponentLink(PrintSystem)
        PrintSystem.Links.Add(PrintLink)

        PrintLink.Component = GridControl1
        ' The link is set right-to-left before the report frame is applied.
        SilaGridPrint.PrepareRightToLeft(PrintLink)
        PrintLink.RightToLeftLayout = True
        VelratoReportFrame.Apply(PrintLink, BuildPrintFrame())

        PrintSystem.ExportOptions.PrintPreview.DefaultFileName = "تقرير الغرف"
        ' The viewer is bound before CreateDocument and refreshed again afterwards so it shows the
        ' generated pages.
        FrmReport.docViewer.DocumentSource = PrintLink
        FrmReport.docViewer.Refresh()

        PrintLink.CreateDocument()
        FrmReport.docViewer.Refresh()

        ' Fields that mean nothing for a room list are blanked so values left on the report form
        ' do not carry over.
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        ' History is written after the preview closes, whether or not anything was printed.
        SetUserHistory(0, 0, "طباعة الغرف", "طباعة قائمة الغرف  عند الساعة: " & Now & " ")
    End Sub

End Class
