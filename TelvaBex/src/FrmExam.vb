' Maintains the item records of TblItem for one department (EiadaNo) at a time. The user picks a
' department type, then a department, whose items fill the grid, and then either loads one item to
' edit or leaves the item fields empty to add a new one. Picking a type or a department clears the
' dependent fields through the TextChanged handlers, so selection has to go type, then department,
' then item. Saving goes through VelratoItemCreationService when ItemID is empty, and through a
' direct UPDATE in its own transaction otherwise; both paths write the report group held in
' reportGroupId alongside the item. Save, delete and the F-key shortcuts end in BtnNew_Click,
' which uses ExamNo to decide whether to reload the grid or start over.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Public Class FrmExam
    Public Property Frm_load As Long = 0
    ''' <summary>
    ''' Id of the chosen lab report group, where 0 means none. It is set by the search dialog or by
    ''' LoadHospitalItem, and cleared by the Delete button, by the Delete and Backspace keys, and by
    ''' BtnNew_Click. Both save paths pass it to LabReportGroupService.SetItemGroup.
    ''' </summary>
    Private reportGroupId As Long
    ''' <summary>
    ''' Set in ItemName_Enter and reset to Nothing by BtnNew_Click.
    ''' </summary>
    Private FocussedControl As Object
    ''' <summary>
    ''' A Delete-kind button clears the group at once. Any other button opens a search over active,
    ''' non-deleted groups in display order.
    ''' </summary>
    Private Sub SelectReportGroup(sender As Object, e As ButtonPressedEventArgs) Handles ReportGroupName.ButtonClick
        If e.Button.Kind = ButtonPredefines.Delete Then
            reportGroupId = 0
            ReportGroupName.Text = ""
            Exit Sub
        End If
        Using frm As New FrmSearch
            frm.Query = "SELECT IDNumber AS i,IDNumber AS no,GroupName AS name FROM dbo.TblLabReportGroup WHERE Del=0 AND IsActive=1 ORDER BY DisplayOrder,GroupName"
            frm.ShowDialog(Me)
            ' A ReturnedNo of 0 means nothing was picked, so the current group stays as it is.
            If frm.ReturnedNo = 0 Then Exit Sub
            reportGroupId = frm.ReturnedNo
            ReportGroupName.Text = frm.ReturnedName
        End Using
    End Sub

    Private Sub ReportGroupKeyDown(sender As Object, e As KeyEventArgs) Handles ReportGroupName.KeyDown
        ' Both Delete and Backspace clear the whole selection instead of editing the text.
        ' e.Handled stops the editor from also treating the key as typing.
        If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
            reportGroupId = 0
            ReportGroupName.Text = ""
            e.Handled = True
            Exit Sub
        End If
        If e.KeyCode = Keys.Return OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up Then
            ' Passes the editor's first button, so SelectReportGroup opens the search unless that
            ' button is itself a Delete-kind button.
            SelectReportGroup(sender, New ButtonPressedEventArgs(ReportGroupName.Properties.Buttons(0)))
            e.Handled = True
        End If
    End Sub

    Private Sub FrmExam_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ItemGroup.Visible = False
        ItemAltasnef.Visible = False
        ' Starts from an empty editor by running the same reset as the New button.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' The department is checked before the name, so with both missing only the department
        ' message shows and focus goes to the department picker.
        If OBJ.ToDec(EiadaNo.Text) = 0 Then
            XtraMessageBox.Show("الرجـاء إخـتـيـار الـقـسـم أولاً", "خـطـأ",
            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            EiadaName.Select()
            Exit Sub
        End If
        If ItemName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء إدخـال اسـم الـشـخـيـص أولاً", "خـطـأ",
                                   MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ItemName.Select() : ItemName.SelectAll() : Exit Sub
        End If
        ' The currency always comes from SysCurrID on save, whatever the box held before.
        ItemCurrID.Text = SysCurrID
        ' A new item with no ExamNo gets the value GetMaxID returns for this department, plus one.
        ' For example, if that value is 14, the item is numbered 15. Only items in the same
        ' EiadaNo are considered.
        If OBJ.ToDec(ExamNo.Text) = 0 Then
            ExamNo.Text = OBJ.GetMaxID("TblItem", "ExamNo", "WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text)) + 1
        End If
        ' An empty or zero ItemID means the record is not in the database yet, so it is inserted;
        ' otherwise the existing row is updated.
        If OBJ.ToDec(ItemID.Text) = 0 Then
            ' The BeforeCommit lambda receives the connection, the transaction and the new item
            ' id. This lets the report-group link be written with those same objects as part of
            ' the insert.
            Dim itemPayload = New VelratoItemCreationRequest() With {
                .ItemName = ItemName.Text,
                .IsApprovedSystemGenerated = True,
                .SaveUser = User,
                .BeforeCommit = Sub(connection, transaction, newItemId) LabReportGroupService.SetItemGroup(connection, transaction, newItemId,
                                                                                                             reportGroupId, User),
                .AdditionalItemValues = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"ExamNo", OBJ.ToDec(ExamNo.Text)},
                    {"EiadaNo", OBJ.ToDec(EiadaNo.Text)},
                    {"ItemType", 1},
                    {"ItemSecondName", ItemSecondName.Text.Trim()},
                    {"ItemCurrID", OBJ.ToDec(ItemCurrID.Text)},
                    {"LabMahlolNo", 0},
                    {"ItemSar", OBJ.ToDec(ItemSar.Text)},
                    {"ItemSarJ", OBJ.ToDec(ItemSarJ.Text)},
                    {"IsKashf", Math.Abs(OBJ.ToDec(is_kashf.Checked))},
                    {"IsMorajaa", Math.Abs(OBJ.ToDec(is_morajaa.Checked))}
                }
            }
            ' On failure the service's UserMessage is shown and the form keeps its fields, so the
            ' user can correct them and save again.
            Dim itemCreation As VelratoItemCreationResult = VelratoItemCreationService.CreateItem(itemPayload, OBJ.SQLconn.ConnectionString)
            If Not itemCreation.IsSuccess Then
                XtraMessageBox.Show(itemCreation.UserMessage, "خـطـأ",
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Storing the new ItemID here is what makes a later save on the same fields take the
            ' update branch.
            ItemID.Text = itemCreation.ItemID
            ' ERR is cleared before logging so that no stale error from an earlier call remains.
            ERR = "" : SetUserHistory(0, OBJ.ToDec(ExamNo.Text), "إضافة خدمة مستشفى", "إضافة خدمة مستشفى [ " & OBJ.ToDec(ExamNo.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        Else
            ' The confirmation defaults to its second button (No), so pressing Enter cancels the
            ' update.
            If XtraMessageBox.Show("هل تريد تأكـيـد التعديل ؟", "تأكيد التعديل",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            ' Numeric values are concatenated into the text, while the two names go through
            ' parameters. EditUser is formatted with the invariant culture so that no
            ' culture-specific digits or separators reach the SQL. The WHERE clause matches both
            ' ItemID and EiadaNo, so the row must still belong to the department shown.
            Dim sqlText As String = "UPDATE TblItem SET ExamNo=" & OBJ.ToDec(ExamNo.Text) &
                                     ", ItemName=@ItemName" &
                                     ", ItemSecondName=@ItemSecondName" &
                                     ", ItemSar=" & OBJ.ToDec(ItemSar.Text) &
                                     ", ItemSarJ=" & OBJ.ToDec(ItemSarJ.Text) &
                                     ", IsKashf=" & Math.Abs(OBJ.ToDec(is_kashf.Checked)) &
                                     ", IsMorajaa=" & Math.Abs(OBJ.ToDec(is_morajaa.Checked)) &
                                     ", ItemType=1" &
                                     ", EditUser=" & CLng(User).ToString(CultureInfo.InvariantCulture) &
                                     ", EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(7),GETDATE())" &
                                     " WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
            Try
                Using connection = New SqlConnection(OBJ.SQLconn.ConnectionString)
                    connection.Open()
                    Using transaction = connection.BeginTransaction()
                        Using command = New SqlCommand(sqlText, connection, transaction)
                            command.Parameters.Add("@ItemName", SqlDbType.NVarChar).Value = ItemName.Text.Trim
                            command.Parameters.Add("@ItemSecondName", SqlDbType.NVarChar).Value = ItemSecondName.Text.Trim
                            ' Exactly one row must change. Zero rows (the item is gone or has
                            ' moved department) or more raise DBConcurrencyException, which the
                            ' Catch turns into ERR. Leaving the Using without Commit rolls the
                            ' transaction back.
                            If command.ExecuteNonQuery() <> 1 Then
                                Throw New System.Data.DBConcurrencyException("تغيرت الخدمة؛ أعد تحميلها.")
                            End If
                            ' The report group is written in the same transaction as the UPDATE,
                            ' so both changes commit together or neither does.
                            LabReportGroupService.SetItemGroup(connection, transaction, OBJ.ToDec(ItemID.Text), reportGroupId, User)
                            transaction.Commit()
                        End Using
                    End Using
                End Using
                ERR = ""
            Catch ex As Exception
                ERR = ex.Message
            End Try
            ' When ERR is set, the detail dialog shows and the fields stay loaded, so the reset
            ' below is skipped.
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                    ERR,
                    $"{NameOf(FrmExam)}.{NameOf(BtnSave_Click)}",
                    Me,
                    MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            SetUserHistory(0, OBJ.ToDec(ExamNo.Text), "تعديل خدمة مستشفى", "تعديل خدمة مستشفى [ " & OBJ.ToDec(ExamNo.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        End If
        ' ExamNo is still filled at this point, so BtnNew_Click reloads the department's grid and
        ' keeps the department selected.
        ItemGroup.Visible = False
        ItemAltasnef.Visible = False
        BtnNew_Click(Nothing, Nothing)
    End Sub
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' Nothing is deleted unless an item with an ExamNo is loaded.
        If OBJ.ToDec(ExamNo.Text) = 0 Then Exit Sub
        If ItemName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء إدخـال اسـم الـشـخـيـص أولاً", "خـطـأ",
                                   MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            If XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف ؟", "تأكيد الـحـذف",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            Else
                ' The row is matched by ExamNo and EiadaNo, not by ItemID. The second argument
                ' False is passed to OBJ.SqlCommand as it stands.
                ERR = OBJ.SqlCommand("DELETE FROM TblItem WHERE ExamNo=" & OBJ.ToDec(ExamNo.Text) & " AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text), False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure(
                        "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                        ERR,
                        $"{NameOf(FrmExam)}.{NameOf(BtnDelete_Click)}",
                        Me,
                        MessageBoxIcon.Exclamation)
                Else
                    SetUserHistory(0, OBJ.ToDec(ExamNo.Text), "حذف خدمة مستشفى", "حذف خدمة مستشفى [ " & OBJ.ToDec(ExamNo.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
                End If
                ' The reset runs whether the delete failed or succeeded. Because ExamNo is still
                ' filled, the grid is reloaded and shows the department's current rows.
                ItemGroup.Visible = False
                ItemAltasnef.Visible = False
                BtnNew_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the editor. With a service number shown, it reloads the department's grid; otherwise
    ''' it empties the grid. ClearControls below empties the boxes tagged "CLEAR": a chosen type
    ''' (and after a save its department) stays; the service's own boxes are emptied after it.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        Try
            ' A non-zero ExamNo means an item was just saved, deleted or loaded. In that case the
            ' grid is refreshed for the same department and the department fields are untagged so
            ' ClearControls leaves them alone.
            If OBJ.ToDec(ExamNo.Text) <> 0 Then
                Dim SelectCmd As String = "SELECT FORMAT(a.ItemSar, 'n3') AS ItemSar, FORMAT(a.ItemSarJ, 'n3') AS ItemSarJ, a.*, b.*, p.FullPath AS ItemCategory, l.LegacyGroupName AS ItemGroup, l.LegacyClassificationName AS ItemAltasnef FROM TblItem a JOIN TblEiada b ON a.EiadaNo=b.EiadaNo LEFT JOIN ViewItemCategoryPath p ON p.CategoryID=a.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy l ON l.ItemID=a.ItemID WHERE a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text) & " ORDER BY ExamNo"
                OBJ.FillDataGrid(GridControl1, SelectCmd, False)
                EiadaTypeNo.Tag = "" : EiadaTypeName.Tag = ""
                EiadaNo.Tag = "" : EiadaName.Tag = ""
                ' These two boxes are not covered by the tag handling here, so they are emptied
                ' directly.
                ItemGroup.Text = ""
                ItemAltasnef.Text = ""
                ItemName.Select()
            Else
                ' With no item in play, the grid is dropped. The department type survives only if
                ' one is chosen, and the department is always tagged for clearing.
                GridControl1.DataSource = Nothing
                If OBJ.ToDec(EiadaTypeNo.Text) <> 0 Then
                    EiadaTypeNo.Tag = "" : EiadaTypeName.Tag = ""
                Else
                    EiadaTypeNo.Tag = "CLEAR" : EiadaTypeName.Tag = "CLEAR"
                End If
                EiadaNo.Tag = "CLEAR" : EiadaName.Tag = "CLEAR"
                EiadaTypeName.Select()
            End If
            OBJ.ClearControls(Me, "CLEAR")
            ' These item fields are emptied explicitly after ClearControls, whatever their tags.
            ItemID.Text = "" : ExamNo.Text = "" : ItemName.Text = "" : ItemSecondName.Text = "" : ItemSar.Text = "" : ItemSarJ.Text = ""
            reportGroupId = 0 : ReportGroupName.Text = ""
            ItemCurrID.Text = ""
            ' Empty or non-numeric prices become "0" first, so the "n3" formatting below always
            ' has a number to work on. For example, "" becomes "0" and then the three-decimal
            ' form.
            If OBJ.ToDec(ItemSar.Text) = 0 Then ItemSar.Text = "0"
            If OBJ.ToDec(ItemSarJ.Text) = 0 Then ItemSarJ.Text = "0"
            ItemSar.Text = OBJ.ToDec(ItemSar.Text, "n3")
            ItemSarJ.Text = OBJ.ToDec(ItemSarJ.Text, "n3")
            FocussedControl = Nothing
        Catch ex As Exception
            ' If any step of the reset throws, focus still returns to the type picker and
            ' FocussedControl is cleared.
            EiadaTypeName.Select()
            FocussedControl = Nothing
        End Try
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim reportFrame As New VelratoReportFrameInfo With {
            .Title = SilaGridPrint.TitleFromCaption(Me.Text),
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        ' A filter line is printed only when both the number and the visible name are present, so
        ' a half-cleared selection adds no line.
        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 AndAlso EiadaTypeName.Text.Trim.Length > 0 Then
            reportFrame.FilterLines.Add("نوع القسم: " & EiadaTypeName.Text.Trim)
        End If
        If OBJ.ToDec(EiadaNo.Text) <> 0 AndAlso EiadaName.Text.Trim.Length > 0 Then
            reportFrame.FilterLines.Add("القسم: " & EiadaName.Text.Trim)
        End If
        ' The preview prints the grid as currently loaded, that is, the selected department's
        ' items, or an empty grid.
        SilaGridPrint.ShowPreview(GridView1.GridControl, reportFrame)
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub
#Region "مجموعات التحكم"
    Private Sub EiadaTypeName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick
        ' A delete button is marked first and then handled as the Delete key. EiadaTypeName_Click
        ' checks the mark through ConsumeDeleteButtonClick and skips opening the search for that
        ' click.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete)) : Exit Sub
        End If
        Dim frm As New FrmSearch
        frm.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType"
        frm.GridView1.Columns.ColumnByName("colName").Caption = "نـوع الـقـسـم"
        frm.ShowDialog()
        If frm.ReturnedNo = 0 Then Exit Sub
        ' Changing EiadaTypeNo fires EiadaTypeNo_TextChanged, which empties the department, the
        ' item fields and the grid before BtnNew_Click runs. BtnNew_Click then takes its
        ' empty-ExamNo branch. If the same type is picked again, the text does not change and that
        ' handler does not fire.
        EiadaTypeNo.Text = frm.ReturnedNo
        EiadaTypeName.Text = frm.ReturnedName
        ItemGroup.Visible = False
        ItemAltasnef.Visible = False
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub EiadaTypeName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EiadaTypeName.KeyDown
        ' VB's And binds tighter than Or, so this reads (Enter with an empty box) or Up or Down.
        ' Enter on a filled box does nothing here.
        If e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaTypeName.Text = "" : EiadaTypeNo.Text = ""
        End If
    End Sub

    Private Sub EiadaTypeName_Click(sender As Object, e As EventArgs) Handles EiadaTypeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        ' EiadaTypeNo holds a type picked from TblEiadaType. Its value is compared with the id
        ' read from that table by name.
        If OBJ.ToDec(EiadaTypeNo.Text) = OBJ.ToDec(OBJ.GetValue("SELECT EiadaTypeNo FROM TblEiadaType WHERE EiadaTypeName=N'المختبر'", "EiadaTypeNo")) Then
            GroupLab.Visible = False
        Else
            GroupLab.Visible = False
        End If
        ' Setting EiadaNo.Text here also fires EiadaNo_TextChanged, which clears the item fields a
        ' second time.
        EiadaNo.Text = ""
        EiadaName.Text = ""
        ItemID.Text = ""
        ExamNo.Text = ""
        ItemName.Text = ""
        ItemSecondName.Text = ""
        ' Prices reset to zero in "n3" form rather than to empty, matching the format that
        ' sar_Leave keeps.
        ItemSar.Text = OBJ.ToDec(0, "n3")
        ItemSarJ.Text = OBJ.ToDec(0, "n3")
        GridControl1.DataSource = Nothing
    End Sub

    Private Sub ItemName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemName.ButtonClick
        Try
            Dim frm As New FrmSearch
            ' ExamNo is returned as the picked number, so LoadHospitalItem is called with item 0
            ' and looks the row up by ExamNo within the department. With no department chosen, the
            ' search runs against EiadaNo 0.
            frm.Query = "SELECT ExamNo AS i, ExamNo AS no, ItemName AS name FROM TblItem WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
            frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـخـدمـة"
            frm.ShowDialog()
            If frm.ReturnedNo = 0 Then Exit Sub
            LoadHospitalItem(0, OBJ.ToDec(EiadaNo.Text), OBJ.ToDec(frm.ReturnedNo))
        Catch ex As Exception
            ' LoadHospitalItem throws unless exactly one row matches; that failure and any
            ' database error end up in this dialog.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر تحميل الخدمة للتعديل.",
                ex,
                $"{NameOf(FrmExam)}.{NameOf(ItemName_ButtonClick)}",
                Me,
                "تعذر تحميل الخدمة للتعديل." & vbCrLf & ex.Message,
                MessageBoxIcon.Exclamation,
                "")
        End Try
    End Sub

    Private Sub ItemName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemName.KeyDown
        If e.KeyCode = Keys.Enter And ItemName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso ItemName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ' Only the name and ExamNo are cleared here; ItemID and the other item fields keep
            ' their values.
            ItemName.Text = "" : ExamNo.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Unlike the department pickers, this handler does not check ConsumeDeleteButtonClick before
    ''' opening the search.
    ''' </summary>
    Private Sub ItemName_Click(sender As Object, e As EventArgs) Handles ItemName.Click
        If ItemName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ItemName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub EiadaName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete)) : Exit Sub
        End If
        ' The department search runs only after a type is chosen, and it lists only departments of
        ' that type.
        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 Then
            Dim frm As New FrmSearch
            frm.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
            frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
            frm.ShowDialog()
            If frm.ReturnedNo = 0 Then Exit Sub
            ' Setting EiadaNo.Text fires EiadaNo_TextChanged, which empties the item fields before
            ' the grid is filled with the new department's items.
            EiadaNo.Text = frm.ReturnedNo
            EiadaName.Text = frm.ReturnedName
            ' Same grid query as BtnNew_Click: prices pre-formatted with 'n3', and the category
            ' path and legacy taxonomy left-joined, so items without them still appear.
            Dim SelectCmd As String = "SELECT FORMAT(a.ItemSar, 'n3') AS ItemSar, FORMAT(a.ItemSarJ, 'n3') AS ItemSarJ, a.*, b.*, p.FullPath AS ItemCategory, l.LegacyGroupName AS ItemGroup, l.LegacyClassificationName AS ItemAltasnef FROM TblItem a JOIN TblEiada b ON a.EiadaNo=b.EiadaNo LEFT JOIN ViewItemCategoryPath p ON p.CategoryID=a.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy l ON l.ItemID=a.ItemID WHERE a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text) & " ORDER BY ExamNo"
            OBJ.FillDataGrid(GridControl1, SelectCmd, False)
        End If
    End Sub

    Private Sub EiadaName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EiadaName.KeyDown
        If e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso EiadaName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaName.Text = "" : EiadaNo.Text = ""
        End If
    End Sub

    Private Sub EiadaName_Click(sender As Object, e As EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged
        ' Any department change invalidates the loaded item, so every item field is reset, with
        ' prices set to zero in "n3" form.
        ItemGroup.Text = "" : ItemAltasnef.Text = ""
        ItemID.Text = "" : ExamNo.Text = ""
        ItemName.Text = ""
        ItemSecondName.Text = ""
        ItemSar.Text = OBJ.ToDec(0, "n3") : ItemSarJ.Text = OBJ.ToDec(0, "n3")
    End Sub

    Private Sub lab_mahlol_name_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles lab_mahlol_name.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            lab_mahlol_name_KeyDown(sender, New KeyEventArgs(Keys.Delete)) : Exit Sub
        End If
        ' Like the department picker, this search opens only when a department type is chosen.
        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 Then
            Dim frm As New FrmSearch
            frm.Query = "SELECT LabMahlolNo AS i, LabMahlolNo AS no, LabMahlolName AS name FROM TblLabMahlol "
            frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
            frm.ShowDialog()
            If frm.ReturnedNo = 0 Then Exit Sub
            lab_mahlol_no.Text = frm.ReturnedNo
            lab_mahlol_name.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub lab_mahlol_name_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lab_mahlol_name.KeyDown
        If e.KeyCode = Keys.Enter And lab_mahlol_name.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            lab_mahlol_name_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso lab_mahlol_name.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            lab_mahlol_name.Text = "" : lab_mahlol_no.Text = ""
        End If
    End Sub

    Private Sub lab_mahlol_name_Click(sender As Object, e As EventArgs) Handles lab_mahlol_name.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If lab_mahlol_name.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            lab_mahlol_name_ButtonClick(Nothing, Nothing)
        End If
    End Sub
#End Region

    Private Sub ItemName_Enter(sender As Object, e As EventArgs) Handles ItemName.Enter
        FocussedControl = sender
        ' The second assignment replaces the first: FocussedControl ends up as the sender only
        ' when it is a ComboBoxEdit, and as Nothing otherwise.
        FocussedControl = TryCast(sender, ComboBoxEdit)
    End Sub

    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Dim mouseDoubleClick As MouseEventArgs = TryCast(e, MouseEventArgs)
        ' Mouse double-clicks outside a row or cell (on headers or empty space) are ignored.
        ' Double-clicks that do not carry mouse arguments go on to use the focused row.
        If mouseDoubleClick IsNot Nothing AndAlso Not GridView1.CalcHitInfo(mouseDoubleClick.Location).InRow AndAlso Not GridView1.CalcHitInfo(mouseDoubleClick.Location).InRowCell Then
            Exit Sub
        End If

        If GridView1.IsDataRow(GridView1.FocusedRowHandle) Then
            Dim selectedItemId As Long = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID))
            Dim clinicId As Long = OBJ.ToDec(EiadaNo.Text)
            ' Both the row's ItemID and the selected department must be positive before anything
            ' is loaded.
            If selectedItemId > 0 AndAlso clinicId > 0 Then
                Try
                    LoadHospitalItem(selectedItemId, clinicId)
                Catch ex As Exception
                    FrmVelratoErrorDetails.ShowFailureWithSeverity(
                        "تعذر تحميل الخدمة للتعديل.",
                        ex,
                        $"{NameOf(FrmExam)}.{NameOf(GridView_DoubleClick)}",
                        Me,
                        "تعذر تحميل الخدمة للتعديل." & vbCrLf & ex.Message,
                        MessageBoxIcon.Exclamation,
                        "")
                End Try
            End If
        End If
    End Sub

    Private Sub LoadHospitalItem(item As Long, clinic As Long, Optional exam As Long = 0)
        Dim sql As String = "SELECT a.*, m.LabMahlolName, l.LegacyGroupName, l.LegacyClassificationName " &
                            "FROM TblItem a LEFT JOIN TblLabMahlol m ON m.LabMahlolNo=a.LabMahlolNo LEFT JOIN TblItemLegacyTaxonomy l ON l.ItemID=a.ItemID " &
                            "WHERE a.EiadaNo=@Clinic AND " & If(item > 0, "a.ItemID=@Item", "a.ExamNo=@Exam")
        Dim rowsData = New DataTable()
        Using connection = New SqlConnection(OBJ.SQLconn.ConnectionString)
            Using command = New SqlCommand(sql, connection)
                command.Parameters.Add("@Clinic", SqlDbType.BigInt).Value = clinic
                command.Parameters.Add("@Item", SqlDbType.BigInt).Value = item
                command.Parameters.Add("@Exam", SqlDbType.BigInt).Value = exam
                Using adapter = New SqlDataAdapter(command)
                    adapter.Fill(rowsData)
                End Using
            End Using
        End Using
        ' Anything other than one row throws. For example, two items sharing ExamNo 5 in the same
        ' department give 2 rows and nothing is loaded. The callers catch the exception and show
        ' the error dialog.
        If rowsData.Rows.Count <> 1 Then
            Throw New InvalidOperationException("لم يتم العثور على خدمة واحدة مطابقة للقسم المحدد.")
        End If
        Dim row = rowsData.Rows(0)
        ItemID.Text = Convert.ToString(row("ItemID"))
        ExamNo.Text = Convert.ToString(row("ExamNo"))
        ItemName.Text = Convert.ToString(row("ItemName"))
        ' A null second name becomes an empty string instead of the text of DBNull.
        ItemSecondName.Text = If(row.IsNull("ItemSecondName"), "", Convert.ToString(row("ItemSecondName")))
        ItemSar.Text = OBJ.ToDec(row("ItemSar"), "n3")
        ItemSarJ.Text = OBJ.ToDec(row("ItemSarJ"), "n3")
        ItemCurrID.Text = Convert.ToString(row("ItemCurrID"))
        ItemType.Text = Convert.ToString(row("ItemType"))
        lab_mahlol_no.Text = Convert.ToString(row("LabMahlolNo"))
        lab_mahlol_name.Text = Convert.ToString(row("LabMahlolName"))
        ItemGroup.Text = Convert.ToString(row("LegacyGroupName"))
        ' The group id is read separately from the item row. Its name is then found among the
        ' groups returned by ReadGroups; if no group matches, the name is left blank while
        ' reportGroupId keeps the id read.
        reportGroupId = LabReportGroupService.ReadItemGroup(OBJ.SQLconn.ConnectionString, CLng(row("ItemID")))
        Dim selectedGroup = LabReportGroupService.ReadGroups(OBJ.SQLconn.ConnectionString, True).Select("IDNumber=" & reportGroupId.ToString(CultureInfo.InvariantCulture))
        ReportGroupName.Text = If(selectedGroup.Length = 0, "", Convert.ToString(selectedGroup(0)("GroupName")))
        ItemAltasnef.Text = Convert.ToString(row("LegacyClassificationName"))
        ' Any non-zero stored flag counts as checked, so both 1 and -1 tick the box.
        is_kashf.Checked = OBJ.ToDec(row("IsKashf")) <> 0
        is_morajaa.Checked = OBJ.ToDec(row("IsMorajaa")) <> 0
    End Sub

    Private Sub sar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ItemSar.KeyPress, ItemSarJ.KeyPress
        Dim Txt = TryCast(sender, TextEdit)
        ' The 3 passed here matches the three decimals of the "n3" display format.
        OBJ.AllowDicemal(Txt, e, 3)
    End Sub

    Private Sub sar_Leave(sender As Object, e As EventArgs) Handles ItemSar.Leave, ItemSarJ.Leave
        Dim Txt = TryCast(sender, TextEdit)
        ' When the box is left, an empty or non-numeric price becomes "0" and is then shown in
        ' "n3" form, the same rule BtnNew_Click applies.
        If OBJ.ToDec(Txt.Text) = 0 Then Txt.Text = "0"
        Txt.Text = OBJ.ToDec(Txt.Text, "n3")
    End Sub
    Private Sub FrmCompany_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' F10 and F11 both save, F12 deletes, F1 starts a new entry and F2 prints. The shortcuts
        ' call the same handlers as the buttons.
        If e.KeyCode = Keys.F10 Then BtnSave_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F11 Then BtnSave_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F12 Then BtnDelete_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F1 Then
            ItemGroup.Visible = False
            ItemAltasnef.Visible = False
            BtnNew_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.F2 Then BtnPrint_Click(Nothing, Nothing)
        ' Escape closes the form only without modifier keys and when VelratoEscClose.ShouldClose
        ' allows it. Setting e.Handled keeps the key from being processed further.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
            Exit Sub
        End If
    End Sub
End Class
