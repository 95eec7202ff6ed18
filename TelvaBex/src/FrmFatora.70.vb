' Handles several invoice-form actions: picking a save time, opening a return invoice from the
' current one, choosing type, group and classification values from values already stored, opening
' a linked receipt after permission checks, and widening a slab selection to its sub-pack
' siblings. The time pick and the editing state share one lock rule: an invoice with an ID above
' zero is editable only while DocumentWait is 1 and the done label is hidden. The three combo
' editors cascade, since the group search is filtered by the type text and the classification
' search by the group text. SlabIdsOf, CompleteSlabSubPacks and InvoiceGridHasSlabLines share the
' invoice grid's DataTable and its CysarexBarcodeID column.
Imports TelvaBex.TelvaBexModule
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Sub SaveTime_DoubleClick(sender As Object, e As EventArgs) Handles SaveTime.DoubleClick
        ' An invoice with an ID of zero or an empty ID skips this check. A saved invoice is locked
        ' when DocumentWait is not 1 or when the done or deleted label is showing.
        If OBJ.ToDec(FatoraID.Text) > 0 AndAlso (OBJ.ToDec(DocumentWait.Text) <> 1 OrElse DonDocumentLable.Visible OrElse DeletedDocumentLable.Visible) Then
            NotifyLockedEditAttempt()
            Exit Sub
        End If
        Dim f As New XtraInputBoxArgs
        f.Caption = "اختيار الساعة"
        f.Prompt = "الرجاء اختيار الساعة المطلوبة:"
        f.DefaultButtonIndex = 0
        ' The editor uses an HH:mm mask and starts at the current time, so pressing OK without
        ' changing it stores the current time.
        Dim timeEditor As New TimeEdit
        timeEditor.Properties.EditMask = "HH:mm"
        timeEditor.Properties.Mask.UseMaskAsDisplayFormat = True
        timeEditor.EditValue = Date.Now
        f.Editor = timeEditor
        Dim result = XtraInputBox.Show(f)
        ' A Nothing result leaves SaveTime as it was.
        If result IsNot Nothing Then
            Dim selectedDateAndTime = Convert.ToDateTime(result)
            ' Only hours and minutes are kept and the date part is dropped; a pick of 14:05 writes
            ' "14:05".
            Dim dto As New DateTimeOffset(selectedDateAndTime)
            SaveTime.Text = dto.ToString("HH:mm")
        End If
    End Sub

    Private Sub BtnMardodPayShra_Click(sender As Object, e As EventArgs) Handles BtnMardodPayShra.Click
        ' The child form is created before the permission checks and is simply never shown if a
        ' check fails.
        Dim FrmFatoraChild As New FrmFatora
        ' Form type 1 opens the child as type 3 and form type 2 opens it as type 4, each behind
        ' its own user permission column. With no UserDr the check is skipped, and any other form
        ' type leaves the child's type at its default.
        If FormType_Number = 1 Then
            If Not IsNothing(UserDr) Then
                If UserDr("BarFatoraReturnPay") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
            FrmFatoraChild.FormType_Number = 3 'مردود مشتريات
        ElseIf FormType_Number = 2 Then
            If Not IsNothing(UserDr) Then
                If UserDr("BarFatoraReturnShra") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
            FrmFatoraChild.FormType_Number = 4 ' مردود مبيعات
        End If
        ' The source reference joins the sheet and the invoice ID; sheet 7 and invoice 125 give
        ' "7-125".
        FrmFatoraChild.SelectedMardodFatoraID = DocumentType_Sheet & "-" & OBJ.ToDec(FatoraID.Text)
        FrmFatoraChild.Show(Me)
    End Sub

    ''' <summary>
    ''' One handler serves three combos. Editor.Name is used as the SQL column name, so each
    ''' control's name must match a TblFatora column.
    ''' </summary>
    Private Sub TypeFatora_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TypeFatora.ButtonClick, GroupFatora.ButtonClick, AltasnefFatora.ButtonClick
        Dim Editor As ComboBoxEdit = TryCast(sender, ComboBoxEdit)
        If Not IsNothing(Editor) Then
            ' The group list is limited to the current type, the classification list to the
            ' current group, and the type list is unfiltered.
            Dim WHERE As String = ""
            If Editor.Name = GroupFatora.Name Then
                ' Single quotes in the typed value are doubled before being placed in the N''
                ' literal.
                WHERE = " AND TypeFatora=N'" & TypeFatora.Text.Trim.Replace("'", "''") & "' "
            ElseIf Editor.Name = AltasnefFatora.Name Then
                WHERE = " AND GroupFatora=N'" & GroupFatora.Text.Trim.Replace("'", "''") & "' "
            End If
            Dim FrmSearch As New FrmSearch
            FrmSearch.Query = "SELECT DISTINCT i=0, no=0, " & Editor.Name & " AS name FROM TblFatora WHERE DocumentType=" & DocumentType_Sheet & " AND " & Editor.Name & " IS NOT NULL AND " & Editor.Name & "<>'' " & WHERE
            FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = Editor.Tag
            Using FrmSearch
                FrmSearch.ShowDialog()
                ' An empty ReturnedName means nothing was chosen, so the editor text is kept and
                ' focus is not moved.
                If FrmSearch.ReturnedName = "" Then Exit Sub
                Editor.Text = FrmSearch.ReturnedName
            End Using
            Editor.Select()
        End If
    End Sub

    Private Sub TypeFatora_KeyDown(sender As Object, e As KeyEventArgs) Handles TypeFatora.KeyDown, GroupFatora.KeyDown, AltasnefFatora.KeyDown
        Dim Editor As ComboBoxEdit = TryCast(sender, ComboBoxEdit)
        If Not IsNothing(Editor) Then
            ' Up and Down always open the search. Enter opens it only when StopAutoSelectUnity is
            ' 1 and the box is empty, because And binds tighter than Or here.
            If (ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And Editor.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                TypeFatora_ButtonClick(Editor, Nothing)
            ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso Editor.Properties.TextEditStyle <> TextEditStyles.Standard Then
                Editor.Text = ""
            End If
        End If
    End Sub

    Private Sub TypeFatora_Click(sender As Object, e As EventArgs) Handles TypeFatora.Click, GroupFatora.Click, AltasnefFatora.Click
        Dim Editor As ComboBoxEdit = TryCast(sender, ComboBoxEdit)
        If Not IsNothing(Editor) Then
            ' Clicking opens the search only when the editor does not accept typed text.
            If Editor.Properties.TextEditStyle <> TextEditStyles.Standard Then TypeFatora_ButtonClick(Editor, Nothing)
        End If
    End Sub

    Private Sub BtnShowEsalList_Click(sender As Object, e As EventArgs) Handles BtnShowEsalList.Click
        Dim FrmEsalList As New FrmSearchEsal
        ' Input-type forms list receipts of sheet type 8 and issue-type forms list type 9. Any
        ' other form type leaves the list's type at its default.
        If FormType_Number = 1 Or FormType_Number = 4 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 14 Or FormType_Number = 15 Then ' جميع فواتير المشتريات و مردود مبيعات و مردود مشتريات تعتبر ادخال
            FrmEsalList.DocumentType_Sheet = 8
        ElseIf FormType_Number = 2 Or FormType_Number = 3 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 16 Then ' جميع فواتير المبيعات و الاوامر التشغيلية و اشعار التسليم و عرض الاسعار تعتبر صرف
            FrmEsalList.DocumentType_Sheet = 9
        End If
        FrmEsalList.TempFatoraID = OBJ.ToDec(FatoraID.Text)
        FrmEsalList.TempFatoraDocumentType = DocumentType_Sheet
        Using FrmEsalList
            FrmEsalList.ShowDialog()
            ' EsalID 0 means the user closed the list without choosing.
            If FrmEsalList.EsalID = 0 Then Exit Sub
            Try
                Dim EsalDocumentType, EsalID As Long
                EsalDocumentType = FrmEsalList.DocumentType
                EsalID = FrmEsalList.EsalID
                ' The chosen sheet's base document type decides which user permission column
                ' applies below.
                Dim DocumentType = OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & EsalDocumentType, "DocumentType"))
                ' Permission defaults to 1, so with no UserDr the receipt opens unchecked. Types
                ' other than 8, 9, 12 and 21 keep 1 and go straight to the group check.
                Dim Permission As Integer = 1
                If Not IsNothing(UserDr) Then
                    If DocumentType = 8 Then 'ادخال
                        Permission = UserDr("BarEsalQabd")
                    ElseIf DocumentType = 9 Then 'صرف
                        Permission = UserDr("BarEsalSarf")
                    ElseIf DocumentType = 12 Then 'تحويل
                        Permission = UserDr("BarEsalTahweel")
                    ElseIf DocumentType = 21 Then 'حجز
                        Permission = UserDr("BarWelvezoEsalHajez")
                    End If
                    ' Even with the column permission, the sheet must not be deleted and must be
                    ' linked to the user's group through TblGroupAndSheet, otherwise access is
                    ' refused.
                    If Permission = 1 Then
                        Dim ChechQuery = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & DocumentType & " AND SheetID=" & EsalDocumentType & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet " & "WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                        If Not OBJ.CheckRecordExsist(ChechQuery) Then
                            Permission = 0
                        End If
                    End If
                End If
                If Permission = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    If EsalID = 0 Or EsalDocumentType = 0 Then Exit Sub
                    ' Type 21 opens the hold form and every other type opens FrmEsal. Both are
                    ' shown owned by this form without a minimize box.
                    If DocumentType = 21 Then 'حجز
                        Dim FrmEsalHajez As New FrmEsalHajez
                        FrmEsalHajez.DocumentType_Sheet = EsalDocumentType
                        FrmEsalHajez.SelectedEsalID = EsalID
                        FrmEsalHajez.MinimizeBox = False
                        FrmEsalHajez.Show(Me)
                    Else
                        Dim FrmEsal As New FrmEsal
                        FrmEsal.DocumentType_Sheet = EsalDocumentType
                        FrmEsal.SelectedEsalID = EsalID
                        FrmEsal.MinimizeBox = False
                        FrmEsal.Show(Me)
                    End If
                End If
            Catch ex As Exception
                ' Any failure while checking or opening is shown through FrmVelratoErrorDetails,
                ' tagged with this method's name.
                FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex, "FrmFatora.BtnShowEsalList_Click", Me, "", "")
            End Try
        End Using
    End Sub

    ''' <summary>هل تحتوي شبكة بنود الفاتورة الحالية على سطر لوح (CysarexBarcodeID &lt;&gt; 0)؟</summary>
    Private Function InvoiceGridHasSlabLines() As Boolean
        ' A data source that is not a DataTable, or one lacking CysarexBarcodeID, counts as having
        ' no slab lines.
        Dim gridSource As DataTable = TryCast(GridControl1.DataSource, DataTable)
        If gridSource Is Nothing OrElse Not gridSource.Columns.Contains("CysarexBarcodeID") Then Return False
        For Each row As DataRow In gridSource.Rows
            ' Deleted rows are skipped because reading their current values throws.
            If row.RowState = DataRowState.Deleted Then Continue For
            If OBJ.ToDec(row("CysarexBarcodeID"), Nothing) <> 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>قائمة معرّفات الألواح (BarcodeID) داخل جدول لوحات.</summary>
    Private Shared Function SlabIdsOf(rows As DataTable) As HashSet(Of Long)
        ' Duplicates collapse in the set, and a table without BarcodeID yields an empty set.
        Dim ids As New HashSet(Of Long)
        If rows Is Nothing OrElse Not rows.Columns.Contains("BarcodeID") Then Return ids
        For Each row As DataRow In rows.Rows
            ids.Add(OBJ.ToDec(row("BarcodeID"), Nothing))
        Next
        Return ids
    End Function

    ''' <summary>
    ''' بعد اختيار الألواح، تعرض اللوح الواحد يُباع فقط مع أشقّائه داخل الحزمة الفرعية — بوابة منفصلة عن
    ''' سؤال الحزمة الرئيسية. تعيد جدول `source` المُكمَّل (أو Nothing إذا ألغى المستخدم).
    ''' </summary>
    Private Function CompleteSlabSubPacks(source As DataTable, chosenIds As HashSet(Of Long)) As DataTable
        If source Is Nothing Then Return Nothing
        ' Clone copies only the schema; rows are added later through ImportRow.
        Dim result As DataTable = source.Clone()

        ' Without all three columns no sibling keys are built, and the result holds just the
        ' chosen rows.
        Dim hasSubPacks As Boolean =
            source.Columns.Contains("SubPackCode") AndAlso
            source.Columns.Contains("BarcodeID") AndAlso
            source.Columns.Contains("ItemID")

        ' The key joins item ID and trimmed code, so item 42 with code "A" gives "42|A". The same
        ' code under two items is treated as two separate packs.
        Dim siblingKeys As New HashSet(Of String)(StringComparer.Ordinal)
        If hasSubPacks Then
            For Each row As DataRow In source.Rows
                If Not chosenIds.Contains(OBJ.ToDec(row("BarcodeID"), Nothing)) Then Continue For
                If IsDBNull(row("SubPackCode")) OrElse CStr(row("SubPackCode")).Trim = "" Then Continue For
                siblingKeys.Add(CLng(OBJ.ToDec(row("ItemID"), Nothing)).ToString(Globalization.CultureInfo.InvariantCulture) & "|" & CStr(row("SubPackCode")).Trim)
            Next
        End If

        ' Slabs already on the invoice grid, deleted rows excepted, are kept out of pending so
        ' they are not added twice.
        Dim alreadyBilled As New HashSet(Of Long)
        Dim gridSource As DataTable = TryCast(GridControl1.DataSource, DataTable)
        If gridSource IsNot Nothing AndAlso gridSource.Columns.Contains("CysarexBarcodeID") Then
            For Each R As DataRow In gridSource.Rows
                If R.RowState = DataRowState.Deleted Then Continue For
                alreadyBilled.Add(OBJ.ToDec(R("CysarexBarcodeID"), Nothing))
            Next
        End If

        ' siblingCount counts every row in each touched pack, including chosen and sold rows,
        ' while pending keeps only rows that are unchosen, unsold and not yet billed. For a pack
        ' of 4 with 1 chosen and 1 sold, the count is 4 and pending is 2.
        Dim pending As New List(Of DataRow)
        Dim siblingCount As Integer = 0
        For Each row As DataRow In source.Rows
            Dim id As Long = OBJ.ToDec(row("BarcodeID"), Nothing)
            ' OrElse stops evaluation before SubPackCode is read when there are no keys, which
            ' also covers a table lacking that column.
            If siblingKeys.Count = 0 OrElse IsDBNull(row("SubPackCode")) Then Continue For
            Dim key As String = CLng(OBJ.ToDec(row("ItemID"), Nothing)).ToString(Globalization.CultureInfo.InvariantCulture) & "|" & CStr(row("SubPackCode")).Trim
            If Not siblingKeys.Contains(key) Then Continue For
            siblingCount += 1
            If chosenIds.Contains(id) OrElse FrmSlabSelection.IsSold(row) Then Continue For
            If alreadyBilled.Contains(id) Then Continue For
            pending.Add(row)
        Next

        Dim includeAll As Boolean = pending.Count > 0
        If includeAll Then
            Dim msg As String = "هذا اللوح ضمن حزمة فرعية من " & siblingCount.ToString(Globalization.CultureInfo.InvariantCulture) & " ألواح تُباع معًا"
            ' When splitting is allowed, Yes adds the pending siblings, No keeps only the chosen
            ' slabs, and Cancel returns Nothing so the caller can abort. Otherwise the user is
            ' only told, and the whole pack is added.
            If VelratoSlabSubPacks.CanSplit() Then
                Dim answer As DialogResult = XtraMessageBox.Show(Me, msg & "." & Environment.NewLine & "إدراج الحزمة الفرعية كاملة؟ (لا = المختار فقط)", "الحزم الفرعية", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If answer = DialogResult.Cancel Then Return Nothing
                includeAll = (answer = DialogResult.Yes)
            Else
                XtraMessageBox.Show(Me, msg & "؛ أُدرجت كلها.", "الحزم الفرعية", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

        For Each row As DataRow In source.Rows
            Dim id As Long = OBJ.ToDec(row("BarcodeID"), Nothing)
            ' Output follows the source order. Chosen rows are always kept, and pending rows only
            ' when includeAll is set.
            If chosenIds.Contains(id) OrElse (includeAll AndAlso pending.Contains(row)) Then result.ImportRow(row)
        Next
        Return result
    End Function

    Private Sub SyncClassificationFromStore()
        Dim documentID As Long = OBJ.ToDec(FatoraID.Text)
        ' An unsaved invoice has no stored classification to read.
        If documentID <= 0 Then Exit Sub
        ' Pending editor changes are flushed before Level is replaced with the stored value for
        ' this invoice's identity.
        ClassificationEditor.FlushPending()
        ClassificationEditor.Level = SilaDocumentClassificationChange.ReadStoredLevel(New VelratoDocumentClassificationIdentity("invoice", documentID, OBJ.ToDec(DocumentType_Sheet)))
    End Sub

    Private Sub AttachDocumentEditingState(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The identity is built through a lambda, so the current FatoraID is read each time. The
        ' store callback copies the level as a byte into _invoiceOriginalHeader when that row has
        ' the column.
        VelratoDocumentClassificationBinding.Attach(
            Me,
            ClassificationEditor,
            Function() New VelratoDocumentClassificationIdentity("invoice", OBJ.ToDec(FatoraID.Text), OBJ.ToDec(DocumentType_Sheet)),
            Function() "",
            Sub(stored)
                Dim row As DataRow = _invoiceOriginalHeader
                If row IsNot Nothing AndAlso row.Table.Columns.Contains("DocumentClassification") Then
                    row("DocumentClassification") = CByte(stored)
                End If
            End Sub,
            FatoraID, DocumentWait, DonDocumentLable)
        SilaDocumentActionVisuals.ApplyIcon(BtnFatoraDon, True, 22)
        SilaDocumentActionVisuals.ApplyIcon(BtnDocumentWait, False, 22)
        ' This editing lock uses the same rule as the time pick, except it does not check the
        ' deleted label.
        VelratoDocumentEditState.Attach(
            Me,
            Function() OBJ.ToDec(FatoraID.Text) > 0 AndAlso (OBJ.ToDec(DocumentWait.Text) <> 1 OrElse DonDocumentLable.Visible),
            FatoraID, DocumentWait, DonDocumentLable)
    End Sub

    ''' <summary>مرحلة دخول مُوحَّدة: تربط خانة «دخول من حجز» بوحدة المستشفيات وتُبقيها إضافية.</summary>
    Private Sub ApplyInvoiceAdmissionPicker()
        ' The link needs a form type of 1, 3 or 5, a sheet, the Hospital scope, the access
        ' permission and an existing link table. Short-circuiting leaves the database check for
        ' last.
        Dim available As Boolean = (FormType_Number = 1 OrElse FormType_Number = 3 OrElse FormType_Number = 5) _
            AndAlso DocumentType_Sheet > 0 _
            AndAlso VelratoModuleAccessService.ScopeAvailable("Hospital") _
            AndAlso SilaPermissionEvaluator.Evaluate("hospital.admission.access", False).ExecuteAllowed _
            AndAlso InvoiceAdmissionLinkTableExists(MedicalClinicalSql.ConnectionString())
        ' The readiness flag is kept for other code and always matches the field's visibility.
        _admLinkTableReady = available
        InvoiceAdmissionNo.Visible = available
        If available Then
            ' The current link is loaded only when the field is shown.
            ShowInvoiceAdmissionLink(Nothing, EventArgs.Empty)
        End If
    End Sub

    Private Shared Function InvoiceAdmissionLinkTableExists(connectionString As String) As Boolean
        ' With no connection string the table is reported missing without trying to connect.
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return False
        End If
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(connectionString)
                connection.Open()
                ' OBJECT_ID with type U returns NULL unless the user table exists, so the query
                ' yields 0 or 1.
                Using command As New System.Data.SqlClient.SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblInvoiceAdmissionLink', N'U') IS NULL THEN 0 ELSE 1 END", connection)
                    Return Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function
End Class
