' Adds, edits and deletes serial numbers for the focused invoice line of FrmFatora, and tunes grid
' behaviour when a fast grid-move mode is on. Saves and deletes from the buttons go through an
' invoice draft tool: open it, check the document is still editable, confirm with
' ContinueInvoiceDraftTool, make the change, then accept the snapshot. Each change is written to
' user history. Afterwards the serial cache is invalidated and GridView1_SelectionChanged is
' called again so the serial grid GridView6 reloads. Double-clicking a serial row loads it into
' the edit fields, and pressing Enter saves it.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnSaveSerialNumber_Click(sender As System.Object, e As System.EventArgs) Handles BtnSaveSerialNumber.Click
        ' On a branch database, RefuseSeededDocument can block editing of this invoice, and the
        ' handler stops before any draft tool is opened.
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Invoice, OBJ.ToDec(FatoraID.Text, Nothing), DocumentType_Sheet) Then
            Exit Sub
        End If
        ' If no draft tool can be opened, nothing is changed.
        Dim DraftTool = OpenInvoiceDraftTool()
        If DraftTool Is Nothing Then Exit Sub

        If DonDocumentLable.Visible = True Then Exit Sub
        ' A document that is already saved and marked DocumentWait = 1 is read-only here. An
        ' unsaved document (FatoraID 0) skips this check.
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
            If OBJ.ToDec(DocumentWait.Text, Nothing) = 1 Then Exit Sub
        End If
        ' An empty serial box opens a picker unless DocumentType_Sheet is 2. With an empty box and
        ' sheet type 2, the handler does nothing. Picking a serial only fills the text box, so the
        ' user must save again, for example by pressing Enter.
        If SerialNumber.Text.Trim = "" AndAlso DocumentType_Sheet <> 2 Then
            Dim X = OBJ.ToDec(SerialItemID.Text, Nothing)
            Dim FrmSearch As New FrmSearch
            ' Lists each distinct serial of item X once. Col5 is its balance: the sum of
            ' SerialKmiaShra minus the sum of SerialKmiaPay over document lines, leaving out the
            ' listed sheet types, stopped sheets, waiting documents and deleted documents.
            Dim Query = "SELECT ROW_NUMBER() OVER (order by SerialNumber) AS i, SerialNumber AS no, SerialNumber AS name, " & _
             "(SELECT (SUM(sn.SerialKmiaShra)-SUM(sn.SerialKmiaPay)) AS ItemMelsavel FROM TblSerialNumber sn JOIN TblFatoraHaraka y ON (sn.FatoraID=y.FatoraID AND sn.DocumentType=y.DocumentType) " & _
             "JOIN TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType) JOIN TblSheet s ON y.DocumentType=s.SheetID WHERE SerialNumber=a.SerialNumber AND y.ItemID=" & X & " AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 AND s.DocumentType<>18" & _
             " AND s.StopFatoraHaraka<>1 AND z.DocumentWait<>1 AND z.Del<>1 ) AS Col5" & _
             " FROM TblSerialNumber a " & _
             " WHERE a.SerialItemID=" & X & " GROUP BY a.SerialNumber "
            FrmSearch.Query = Query
            FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "الرقم التسلسلي"
            FrmSearch.GridView1.Columns.ColumnByName("colCol5").Visible = True
            FrmSearch.GridView1.Columns.ColumnByName("colCol5").Caption = "الرصيـد"
            FrmSearch.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            Try
                FrmSearch.ShowDialog()
                ' An empty ReturnedName means the picker was closed without a choice.
                If FrmSearch.ReturnedName.Trim = "" Then Exit Sub
                SerialNumber.Text = FrmSearch.ReturnedName.Trim
            Finally
                FrmSearch.Dispose()
            End Try
        ElseIf SerialNumber.Text.Trim <> "" Then
            If OBJ.ToDec(ItemIDNumber.Text, Nothing) = 0 Then Exit Sub
            If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemHasSerialNumber), Nothing) = 0 Then Exit Sub

            ' Form types in Proceeds record the serial as one unit paid out, and types in Cost as
            ' one unit bought in. For any other type, both quantity boxes keep their current text.
            Dim Proceeds = (FormType_Number = 1 OrElse FormType_Number = 4 OrElse _
            FormType_Number = 5 OrElse FormType_Number = 17 OrElse FormType_Number = 14 OrElse FormType_Number = 15)
            Dim Cost = (FormType_Number = 2 OrElse FormType_Number = 3 OrElse _
            FormType_Number = 6 OrElse FormType_Number = 13 OrElse FormType_Number = 18 OrElse FormType_Number = 16)

            If Proceeds = True Then
                SerialKmiaPay.Text = 1
                SerialKmiaShra.Text = 0
            ElseIf Cost = True Then
                SerialKmiaPay.Text = 0
                SerialKmiaShra.Text = 1
            End If

            ' A SerialID of 0 means a new serial. New serials are capped at the line quantity:
            ' with colKmia = 3 and three rows in GridView6 that already have a SerialID, a fourth
            ' serial is refused.
            If OBJ.ToDec(SerialID.Text, Nothing) = 0 Then
                Dim X = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colKmia), Nothing)
                Dim Y As Integer = 0
                For s As Integer = 0 To GridView6.RowCount - 1
                    If SilaGridCellValue.Number(GridView6, s, colSerialID) = 0 Then
                    Else
                        Y += 1
                    End If
                Next
                If X = Y Then
                    ' The view is refreshed before and after the warning, so the fields are reset
                    ' around the modal message.
                    GridView1_SelectionChanged(Nothing, Nothing)
                    XtraMessageBox.Show("تم الوصول للحد الأقصى من الأرقام التسلسلية في هذه الفاتورة, الرجاء التأكد", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    GridView1_SelectionChanged(Nothing, Nothing)

                    Exit Sub
                End If
                ' ContinueInvoiceDraftTool returning False cancels the save before anything is
                ' written.
                If ContinueInvoiceDraftTool(DraftTool, -1) = False Then Exit Sub
                Try
                    ' SaveSerial returns the serial's id, which is stored in invariant culture so
                    ' later ToDec calls read it back. The snapshot is accepted only once the save
                    ' succeeds.
                    SerialID.Text = DraftTool.SaveSerial(OBJ.ToDec(SerialID.Text, Nothing), OBJ.ToDec(ItemIDNumber.Text, Nothing), SerialNumber.Text, OBJ.ToDec(SerialKmiaShra.Text, Nothing), OBJ.ToDec(SerialKmiaPay.Text, Nothing)).ToString(Globalization.CultureInfo.InvariantCulture)
                    AcceptInvoiceDraftToolSnapshot(DraftTool)
                Catch ex As Exception
                    FrmVelratoErrorDetails.ShowFailure("تعذر حفظ الرقم التسلسلي؛ أعد قراءة المستند.", ex, "Invoice.Serial.Save", Me, "", "")
                    Exit Sub
                End Try
                Dim X1 As String = "إضافة الرقم التسلسلي: [ " & SerialNumber.Text & " ]  إلى [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  عند الساعة:  " & Now & "  "
                Call SetUserHistory(0, 0, "إضافة رقم تسلسلي", X1)
            Else
                ' For an existing SerialID, the same SaveSerial call updates the serial instead of
                ' inserting one, and the history entry records an edit.
                If ContinueInvoiceDraftTool(DraftTool, -1) = False Then Exit Sub
                Try
                    SerialID.Text = DraftTool.SaveSerial(OBJ.ToDec(SerialID.Text, Nothing), OBJ.ToDec(ItemIDNumber.Text, Nothing), SerialNumber.Text, OBJ.ToDec(SerialKmiaShra.Text, Nothing), OBJ.ToDec(SerialKmiaPay.Text, Nothing)).ToString(Globalization.CultureInfo.InvariantCulture)
                    AcceptInvoiceDraftToolSnapshot(DraftTool)
                Catch ex As Exception
                    FrmVelratoErrorDetails.ShowFailure("تعذر حفظ الرقم التسلسلي؛ أعد قراءة المستند.", ex, "Invoice.Serial.Save", Me, "", "")
                    Exit Sub
                End Try
                Dim X1 As String = "تعديل بيانات الرقم التسلسلي: [ " & SerialNumber.Text & " ]  من [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  عند الساعة:  " & Now & "  "
                Call SetUserHistory(0, 0, "تعديل رقم تسلسلي", X1)
            End If
            ' Clearing the serial cache before reselecting makes GridView6 show the change that
            ' was just saved.
            InvalidateSerialSelectionCache(False)
            GridView1_SelectionChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same guards as saving. Nothing happens until a serial has been loaded into
    ''' SerialID, normally by double-clicking it.
    ''' </summary>
    Private Sub BtnDeleteSerialNumber_Click(sender As System.Object, e As System.EventArgs) Handles BtnDeleteSerialNumber.Click
        Dim DraftTool = OpenInvoiceDraftTool()
        If DraftTool Is Nothing Then Exit Sub

        If DonDocumentLable.Visible = True Then Exit Sub
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
            If OBJ.ToDec(DocumentWait.Text, Nothing) = 1 Then Exit Sub
        End If
        ' Only a serial loaded into the edit fields can be deleted.
        If OBJ.ToDec(SerialID.Text, Nothing) = 0 Then Exit Sub
        If ContinueInvoiceDraftTool(DraftTool, -1) = False Then Exit Sub

        Dim X1 As String
        Try
            DraftTool.DeleteSerial(OBJ.ToDec(SerialID.Text, Nothing), OBJ.ToDec(ItemIDNumber.Text, Nothing))
            AcceptInvoiceDraftToolSnapshot(DraftTool)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر حذف الرقم التسلسلي؛ أعد قراءة المستند.", ex, "Invoice.Serial.Delete", Me, "", "")
            Exit Sub
        End Try

        X1 = "حذف الرقم التسلسلي: [ " & SerialNumber.Text & " ]   من [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  عند الساعة:  " & Now & "  "
        Call SetUserHistory(0, 0, "حذف رقم تسلسلي", X1)
        InvalidateSerialSelectionCache(False)
        GridView1_SelectionChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Delete key on the serial grid. After confirmation, the focused row is deleted with a direct
    ''' SQL command rather than through the draft tool, and the result is stored in ERR.
    ''' </summary>
    Private Sub GridControl6_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles GridControl6.KeyDown
        If DonDocumentLable.Visible = True Then Exit Sub
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
            If OBJ.ToDec(DocumentWait.Text, Nothing) = 1 Then Exit Sub
        End If
        ' This compares (e.KeyCode = Keys.Delete) with True, so it is just a Delete-key test.
        If e.KeyCode = Keys.Delete = True Then
            If XtraMessageBox.Show("هـل تريد تأكيد حذف الرقم التسلسلي [ " & GridView6.GetFocusedRowCellDisplayText(colSerialNumber) & " ] ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
            Dim X = OBJ.ToDec(GridView6.GetFocusedRowCellDisplayText(colSerialID), Nothing)
            ERR = OBJ.SqlCommand("DELETE FROM TblSerialNumber WHERE SerialID=" & X, False)
            InvalidateSerialSelectionCache(False)
            GridView1_SelectionChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' In fast mode, the tab is assigned only when it differs, which avoids repeated selection work
    ''' while moving rows. Otherwise it is always assigned.
    ''' </summary>
    Private Sub SelectDetailsTabIfDifferent(page As DevExpress.XtraTab.XtraTabPage)
        If (Not _gridMoveFastPath) OrElse XtraTabControlDetails.SelectedTabPage IsNot page Then XtraTabControlDetails.SelectedTabPage = page
    End Sub

    ''' <summary>
    ''' Auto row height is always wanted outside fast mode. In fast mode it is wanted only up to
    ''' GridMoveAutoRowHeightMaxRows rows.
    ''' </summary>
    Private Function GridMoveRowAutoHeightWanted(rowCount As Integer) As Boolean
        If Not _gridMoveFastPath Then Return True
        Return rowCount <= GridMoveAutoRowHeightMaxRows
    End Function

    ''' <summary>
    ''' Recomputes auto height whenever GridView1's row count changes. The option is written only
    ''' when its value differs, so an unchanged setting causes no relayout.
    ''' </summary>
    Private Sub GridView1_RowCountChangedAutoHeight(sender As Object, e As System.EventArgs) Handles GridView1.RowCountChanged
        If Not _gridMoveFastPath Then Exit Sub
        Dim want = GridMoveRowAutoHeightWanted(GridView1.RowCount)
        If GridView1.OptionsView.RowAutoHeight <> want Then GridView1.OptionsView.RowAutoHeight = want
    End Sub

    ''' <summary>
    ''' Outside fast mode, the access check runs on every call. In fast mode, the first result is
    ''' kept in _gridMoveSerialAccess and reused.
    ''' </summary>
    Private Function SerialNumbersAccessCached() As Boolean
        If Not _gridMoveFastPath Then Return FormAccess("الأرقام التسلسلية", False)
        If _gridMoveSerialAccess Is Nothing Then _gridMoveSerialAccess = FormAccess("الأرقام التسلسلية", False)
        Return _gridMoveSerialAccess.Value
    End Function

    Private Sub TxtSerialNumber_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles SerialNumber.KeyDown
        ' Enter in the serial box runs the full save handler, including the picker when the box is
        ' empty.
        If e.KeyCode = Keys.Enter Then BtnSaveSerialNumber_Click(Nothing, Nothing)
    End Sub

    Private Sub SerialNumber_Enter(sender As Object, e As System.EventArgs) Handles SerialNumber.Enter
        ' Records the active keyboard layout's two-letter language code each time the serial box
        ' gets focus.
        UserDefultLanguage = InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName
    End Sub

    ''' <summary>
    ''' Handles a double-click on a serial row by loading that row into the edit fields for editing
    ''' or deletion.
    ''' </summary>
    Private Sub GridView6_DoubleClick(sender As Object, e As System.EventArgs) Handles GridView6.DoubleClick
        Dim hit = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim element = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView).CalcHitInfo(hit.Location)
        ' Clicks on headers or empty space are ignored. Only a row or a row cell counts.
        If element.InRow OrElse element.InRowCell Then
            If OBJ.ToDec(GridView6.GetFocusedRowCellDisplayText(colSerialID), Nothing) <> 0 Then
                Dim X = OBJ.ToDec(GridView6.GetFocusedRowCellDisplayText(colSerialID), Nothing)
                ' The fields are cleared first so that a failed load does not leave the previous
                ' serial's id in place, where a later save or delete would act on it.
                SerialID.Text = ""
                SerialNumber.Text = ""
                ' GetDataRowByQuery fills the controls on the serial tab page from the selected
                ' row. A non-empty ERR is shown as a failure, but focus is still moved below.
                ERR = OBJ.GetDataRowByQuery("SELECT * FROM TblSerialNumber WHERE SerialID=" & X, XtraTabPageSerialNumber)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmFatora.GridView6_DoubleClick", Me, ERR, "")
                End If
                Dim ItemHaveSerialNumbers = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemHasSerialNumber), Nothing)
                ' For the form types listed in ProceedsX, and only when the line's item has serial
                ' numbers, focus goes to the serial box for editing. In every other case it
                ' returns to the barcode box.
                Dim ProceedsX = (FormType_Number = 1 OrElse FormType_Number = 2 OrElse FormType_Number = 3 OrElse FormType_Number = 4 OrElse FormType_Number = 6 OrElse FormType_Number = 10 OrElse FormType_Number = 15 OrElse FormType_Number = 16)
                If ItemHaveSerialNumbers = 1 Then
                    If ProceedsX = True Then
                        SerialNumber.Select()
                        SerialNumber.SelectAll()
                    Else
                        ItemBarcode.Select()
                        ItemBarcode.SelectAll()
                    End If
                Else
                    ItemBarcode.Select()
                    ItemBarcode.SelectAll()
                End If

            End If
        End If
    End Sub
End Class
