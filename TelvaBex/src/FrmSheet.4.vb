' Adds prefix numbering for books to the sheet form, along with listing, cloning and
' required-field checks. NumberingSchemaReady probes the database for the numbering columns, and
' the form-level _numberingReady flag then decides whether numbering controls, grid columns and
' the SQL preview column exist at all. Edits to the numbering fields feed CurrentNumbering and
' RefreshNumberPreview. PrepareNumberingForSave must run before saving because it normalises,
' validates or clears those fields. FillGrid builds one query from NumberingListSelectSql and the
' other SQL helpers, then sets grouping and column visibility.
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors

Partial Public Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    Private Function NumberingSchemaReady() As Boolean
        Try
            ' The result is True only when all three numbering columns exist in dbo.TblSheet. Any
            ' query or conversion error counts as not ready, so numbering stays hidden instead of
            ' failing the form.
            Return TelvaBexModule.OBJ.ToDec(TelvaBexModule.OBJ.GetValue("SELECT CASE WHEN COL_LENGTH(N'dbo.TblSheet', N'NumberPrefix') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet', N'NextNumber') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet', N'NumberYearly') IS NOT NULL THEN 1 ELSE 0 END AS Ready", "Ready"), Nothing) = 1
        Catch
            Return False
        End Try
    End Function

    Private Function NumberingListSelectSql() As String
        ' With the schema missing, nothing is appended to FillGrid's SELECT, so the NextPreview
        ' column is simply absent from the result.
        If Not _numberingReady Then Return ""
        ' Mirrors CurrentNumbering and the preview for each grid row. An empty prefix gives an
        ' empty preview. A yearly book inserts the current year and "-". If its stored NumberYear
        ' is before this year, the number restarts at 1. Padding of 0 or NULL means 5. A number
        ' longer than the padding is shown whole, not cut. For example, prefix INV, not yearly,
        ' NextNumber 42, padding 5 gives INV00042.
        Return ", CASE WHEN LEN(LTRIM(RTRIM(ISNULL(a.NumberPrefix,N''))))=0 THEN N'' " &
               "ELSE LTRIM(RTRIM(a.NumberPrefix)) + CASE WHEN ISNULL(a.NumberYearly,0)=1 THEN CAST(YEAR(GETDATE()) AS nvarchar(4)) + N'-' ELSE N'' END + " &
               "CASE WHEN LEN(CAST(CASE WHEN ISNULL(a.NumberYearly,0)=1 AND ISNULL(a.NumberYear,YEAR(GETDATE()))<YEAR(GETDATE()) THEN 1 ELSE ISNULL(a.NextNumber,1) END AS nvarchar(20)))>=ISNULL(NULLIF(a.NumberPadding,0),5) " &
               "THEN CAST(CASE WHEN ISNULL(a.NumberYearly,0)=1 AND ISNULL(a.NumberYear,YEAR(GETDATE()))<YEAR(GETDATE()) THEN 1 ELSE ISNULL(a.NextNumber,1) END AS nvarchar(20)) " &
               "ELSE RIGHT(REPLICATE(N'0',12) + CAST(CASE WHEN ISNULL(a.NumberYearly,0)=1 AND ISNULL(a.NumberYear,YEAR(GETDATE()))<YEAR(GETDATE()) THEN 1 ELSE ISNULL(a.NextNumber,1) END AS nvarchar(20)), ISNULL(NULLIF(a.NumberPadding,0),5)) END END AS NextPreview "
    End Function

    Private Sub GridView1_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles GridView1.CustomColumnDisplayText
        ' Only the prefix and preview columns are wrapped, with U+200E left-to-right marks. This
        ' keeps a Latin prefix, year and digits in reading order inside a right-to-left layout.
        ' Empty text is left alone so blank cells stay blank.
        If e.Column Is colNumberPrefix OrElse e.Column Is colNextPreview Then
            If Not String.IsNullOrEmpty(e.DisplayText) Then
                e.DisplayText = ChrW(8206) & e.DisplayText & ChrW(8206)
            End If
        End If
    End Sub

    Private Sub ApplyNumberingVisibility()
        ' The numbering group needs three things: the schema, a positive document type, and a type
        ' that supports prefixes. The grid columns and the bulk button depend only on the schema.
        Dim dt As Integer = CInt(TelvaBexModule.OBJ.ToDec(DocumentType.Text, Nothing))
        NumberingGroup.Visible = _numberingReady AndAlso dt > 0 AndAlso VelratoDocumentNumbering.SupportsPrefix(dt)
        colNumberPrefix.Visible = _numberingReady
        colNextPreview.Visible = _numberingReady
        BtnPrefixAll.Visible = _numberingReady
    End Sub

    Private Function CurrentNumbering() As VelratoDocumentNumbering.BookNumbering
        ' A padding of zero, a negative value or text that gives no positive number falls back to
        ' 5. NextNumber is raised to at least 1, so "0" becomes 1. Year is always today's year,
        ' matching the grid SQL's use of GETDATE().
        Dim pad As Integer = CInt(TelvaBexModule.OBJ.ToDec(NumberPadding.Text, Nothing))
        Return New VelratoDocumentNumbering.BookNumbering() With {
            .Prefix = NumberPrefix.Text.Trim(),
            .Padding = If(pad <= 0, 5, pad),
            .Yearly = NumberYearly.Checked,
            .Year = Date.Today.Year,
            .NextNumber = Math.Max(1L, CLng(TelvaBexModule.OBJ.ToDec(NextNumber.Text, Nothing)))
        }
    End Function

    Private Sub RefreshNumberPreview()
        If Not _numberingReady Then Return
        Dim s As VelratoDocumentNumbering.BookNumbering = CurrentNumbering()
        ' When the built settings are not Enabled, a fixed explanatory message replaces the
        ' formatted preview.
        NumberPreview.Text = If(s.Enabled, VelratoDocumentNumbering.Preview(s),
                                "الترقيم القديم (بلا بادئة): رقم المستند يُكتب أو يتسلسل كما كان")
    End Sub

    Private Sub NumberingChanged(sender As Object, e As EventArgs) Handles NumberPrefix.EditValueChanged,
                                                                          NumberPadding.EditValueChanged,
                                                                          NextNumber.EditValueChanged,
                                                                          NumberYearly.CheckedChanged
        ' Each of the four numbering inputs refreshes the preview at once, so it tracks every
        ' keystroke or checkbox change.
        RefreshNumberPreview()
    End Sub

    Private Function BranchCodeForPrefix() As String
        ' A missing or non-positive branch gives no code, so no branch part is offered to
        ' SuggestPrefix.
        If TelvaBexModule.OBJ.ToDec(BranchID.Text, Nothing) <= 0 Then Return ""
        Try
            Dim c As String = Convert.ToString(TelvaBexModule.OBJ.GetValue("SELECT TOP(1) BranchNo FROM TblBranch WHERE BranchID=" & CLng(TelvaBexModule.OBJ.ToDec(BranchID.Text, Nothing)), "BranchNo")).Trim()
            ' The branch number is used only if it is 1 to 8 characters long and ValidatePrefix
            ' returns no warning. Any other value, or a query error, gives an empty code.
            Return If(c.Length > 0 AndAlso c.Length <= 8 AndAlso VelratoDocumentNumbering.ValidatePrefix(c) = "", c, "")
        Catch
            Return ""
        End Try
    End Function

    Private Sub BtnSuggestNumbering_Click(sender As Object, e As EventArgs) Handles BtnSuggestNumbering.Click
        Dim docType As Integer = CInt(TelvaBexModule.OBJ.ToDec(DocumentType.Text, Nothing))
        ' Types that do not support prefixes get no suggestion, and no field is touched.
        If Not VelratoDocumentNumbering.SupportsPrefix(docType) Then Return

        If NumberPrefix.Text.Trim() = "" Then
            Dim order As Integer = 1
            If TelvaBexModule.OBJ.ToDec(SheetID.Text, Nothing) <> docType Then
                ' Here order is one more than the number of other undeleted books of the same
                ' type, so the suggested prefix can tell those books apart.
                order = CInt(TelvaBexModule.OBJ.ToDec(TelvaBexModule.OBJ.GetValue("SELECT COUNT(*) AS N FROM TblSheet WHERE Del<>1 AND DocumentType=" & docType & " AND SheetID<>" & CLng(TelvaBexModule.OBJ.ToDec(SheetID.Text, Nothing)), "N"), Nothing)) + 1
            End If
            NumberPrefix.Text = VelratoDocumentNumbering.SuggestPrefix(docType, BranchCodeForPrefix(), order)
        End If
        ' Padding is filled only when blank, but NextNumber below is always overwritten. An
        ' existing book gets SuggestNextNumber for its ID; a new book starts at 1.
        If NumberPadding.Text.Trim() = "" Then
            NumberPadding.Text = 5.ToString()
        End If
        NextNumber.Text = (If(TelvaBexModule.OBJ.ToDec(SheetID.Text, Nothing) > 0, VelratoDocumentNumbering.SuggestNextNumber(CLng(TelvaBexModule.OBJ.ToDec(SheetID.Text, Nothing)), docType), 1L)).ToString()
        RefreshNumberPreview()
    End Sub

    ''' <summary>
    ''' A False result stops the save after a message or prompt. A True result means the numbering
    ''' fields now hold values that are consistent to store.
    ''' </summary>
    Private Function PrepareNumberingForSave() As Boolean
        If Not _numberingReady Then Return True
        Dim docType As Integer = CInt(TelvaBexModule.OBJ.ToDec(DocumentType.Text, Nothing))
        Dim prefix As String = NumberPrefix.Text.Trim()

        ' With no prefix, or with a type that cannot take one, all three numbering fields are
        ' blanked and the save goes on without prefix numbering.
        If prefix = "" OrElse Not VelratoDocumentNumbering.SupportsPrefix(docType) Then
            NumberPrefix.Text = ""
            NumberPadding.Text = ""
            NextNumber.Text = ""
            Return True
        End If

        Dim prefixWarning As String = VelratoDocumentNumbering.ValidatePrefix(prefix)
        If prefixWarning <> "" Then
            XtraMessageBox.Show(prefixWarning, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            NumberPrefix.Select()
            Return False
        End If

        Dim bookID As Long = CLng(TelvaBexModule.OBJ.ToDec(SheetID.Text, Nothing))

        'A prefix is unique across all books: two books may not share one, even within the same type.
        Dim dup As String = TelvaBexModule.OBJ.GetValue("SELECT TOP(1) SheetName FROM TblSheet WHERE Del<>1 AND SheetID<>" & bookID & " AND LTRIM(RTRIM(NumberPrefix))=N'" & prefix.Replace("'", "''") & "'", "SheetName")
        If Convert.ToString(dup).Trim() <> "" Then
            XtraMessageBox.Show("البادئة «" & prefix & "» مستعملة في الدفتر «" & Convert.ToString(dup).Trim() & "». اختر بادئة مختلفة حتى لا تتشابه أرقام المستندات.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            NumberPrefix.Select()
            Return False
        End If

        ' Padding is clamped to 1..12. For example, 0 becomes 5 and 15 becomes 12. The upper bound
        ' matches the twelve zeros the grid SQL pads with.
        If CInt(TelvaBexModule.OBJ.ToDec(NumberPadding.Text, Nothing)) <= 0 Then NumberPadding.Text = 5.ToString()
        If CInt(TelvaBexModule.OBJ.ToDec(NumberPadding.Text, Nothing)) > 12 Then NumberPadding.Text = "12"

        ' Existing books are checked against SuggestNextNumber as a floor. For example, a blank
        ' field with floor 30 and stored next 25 becomes 30.
        If bookID > 0 Then
            Dim stored As VelratoDocumentNumbering.BookNumbering = VelratoDocumentNumbering.ReadSettings(bookID)
            Dim floorNext As Long = VelratoDocumentNumbering.SuggestNextNumber(bookID, docType)
            If TelvaBexModule.OBJ.ToDec(NextNumber.Text, Nothing) <= 0 Then
                NextNumber.Text = Math.Max(floorNext, If(stored.Enabled, stored.NextNumber, 1L)).ToString()
            End If
            ' If the field still equals _loadedNextNumber while the stored counter has moved
            ' higher, the stored value wins. For example, loaded 40 and stored 45 gives 45, so an
            ' unchanged field does not pull the counter back.
            If stored.Enabled AndAlso CLng(TelvaBexModule.OBJ.ToDec(NextNumber.Text, Nothing)) = _loadedNextNumber AndAlso stored.NextNumber > _loadedNextNumber Then
                NextNumber.Text = stored.NextNumber.ToString()
            End If
            ' The warning appears only when the number is below the floor and the stored book
            ' already uses this same prefix. Answering No cancels the save; Yes keeps the lower
            ' number.
            If CLng(TelvaBexModule.OBJ.ToDec(NextNumber.Text, Nothing)) < floorNext AndAlso stored.Enabled AndAlso stored.Prefix = prefix Then
                If XtraMessageBox.Show("الرقم التالي " & NextNumber.Text & " أقل من أرقام مستخدمة في هذا الدفتر، وقد تتكرر أرقام المستندات. هل تريد المتابعة؟",
                                       "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
                    Return False
                End If
            End If
        Else
            ' New books have no stored counter, so a blank or non-positive value starts at 1.
            If TelvaBexModule.OBJ.ToDec(NextNumber.Text, Nothing) <= 0 Then NextNumber.Text = "1"
        End If
        Return True
    End Function

    Private Sub SuggestPrefixForNewBook()
        ' An automatic suggestion is made only for a new book with an empty prefix, a supported
        ' type and a ready schema.
        If Not _numberingReady OrElse TelvaBexModule.OBJ.ToDec(SheetID.Text, Nothing) > 0 OrElse NumberPrefix.Text.Trim() <> "" Then Return
        If Not VelratoDocumentNumbering.SupportsPrefix(CInt(TelvaBexModule.OBJ.ToDec(DocumentType.Text, Nothing))) Then Return
        ' It also waits until at least one undeleted book already uses a prefix, so databases that
        ' never adopted prefixes keep plain numbering.
        If TelvaBexModule.OBJ.ToDec(TelvaBexModule.OBJ.GetValue("SELECT COUNT(*) AS N FROM TblSheet WHERE Del<>1 AND LEN(LTRIM(RTRIM(ISNULL(NumberPrefix,N''))))>0", "N"), Nothing) = 0 Then Return
        BtnSuggestNumbering_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnPrefixAll_Click(sender As Object, e As EventArgs) Handles BtnPrefixAll.Click
        If Not _numberingReady Then Return
        Dim plan As List(Of VelratoDocumentNumbering.DefaultPrefixPlan)
        Try
            ' The plan is computed first, without changes, so the user can confirm it. A failure
            ' here ends the action before anything is applied.
            plan = VelratoDocumentNumbering.PlanDefaultPrefixes(TelvaBexModule.OBJ.SQLconn.ConnectionString)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ex.Message, "FrmSheet.BtnPrefixAll_Click", Me, MessageBoxIcon.Error)
            Return
        End Try
        If plan Is Nothing OrElse plan.Count = 0 Then
            XtraMessageBox.Show("كل الدفاتر لها بادئة.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim lines As New List(Of String)
        For Each p As VelratoDocumentNumbering.DefaultPrefixPlan In plan
            ' The confirmation lists at most 12 examples. An ellipsis line marks that the plan
            ' holds more books than are shown.
            If lines.Count < 12 Then lines.Add("• " & p.SheetName & " ← " & p.Preview)
        Next
        If XtraMessageBox.Show("سيأخذ " & plan.Count & " دفترًا بادئة، ويكمل كل دفتر من آخر رقم له. أمثلة على المستند التالي:" & vbCrLf & String.Join(vbCrLf, lines.ToArray()) & If(plan.Count > lines.Count, vbCrLf & "…", "") & vbCrLf & vbCrLf & "يمكنك تعديل أي بادئة لاحقًا من الدفتر نفسه. هل تتابع؟",
                               "بوادئ لكل الدفاتر", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return
        Try
            ' Applying is a separate call after confirmation. On failure the message asks the user
            ' to reread before retrying, and no history entry is written.
            VelratoDocumentNumbering.ApplyDefaultPrefixes(TelvaBexModule.OBJ.SQLconn.ConnectionString, CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)))
        Catch ex2 As Exception
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ex2.Message, "FrmSheet.BtnPrefixAll_Click", Me, MessageBoxIcon.Error)
            Return
        End Try
        TelvaBexModule.SetUserHistory(0, 0, "بوادئ الدفاتر", "إعطاء بادئة لـ " & plan.Count & " دفترًا عند الساعة: " & Now() & " ")
        ' The grid is reloaded so the new prefixes and previews appear.
        FillGrid()
    End Sub

    Private Sub BtnCopySheet_Click(sender As Object, e As EventArgs) Handles BtnCopySheet.Click
        Dim sourceID As Long = CLng(TelvaBexModule.OBJ.ToDec(SheetID.Text, Nothing))
        ' Copying needs a saved book loaded. A zero or blank SheetID means there is nothing to
        ' clone.
        If sourceID <= 0 Then
            XtraMessageBox.Show("افتح الدفتر الذي تريد نسخه أولًا.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim suggestedName As String = SheetName.Text.Trim() & " - نسخة"
        Dim newName As String = XtraInputBox.Show("اسم الدفتر الجديد:", "نسخ الدفتر", suggestedName)
        ' A blank or cancelled name stops the copy.
        If String.IsNullOrWhiteSpace(newName) Then Return
        Try
            Dim result As SilaBookService.CloneResult = SilaBookService.CloneBook(TelvaBexModule.OBJ.SQLconn.ConnectionString, sourceID, newName.Trim(), Nothing, CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)))
            TelvaBexModule.SetUserHistory(0, 0, "نسخ دفتر", "نسخ الدفتر [ " & sourceID & " ] إلى [ " & result.SheetID & " - " & newName.Trim() & " ] " & " عند الساعة: " & Now() & " ")
            ' The form is cleared and then reloaded through SheetID_KeyDown with the new ID, so
            ' the editor shows the clone and not the source.
            TelvaBexModule.OBJ.ClearControls(Me, "CLEAR")
            SheetID.Text = result.SheetID
            SheetID_KeyDown(Nothing, Nothing)
            FillGrid()
        Catch ex As InvalidOperationException
            XtraMessageBox.Show(ex.Message, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex2 As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر نسخ الدفتر. تحقق من البيانات ثم أعد المحاولة.", ex2, "FrmSheet.BtnCopySheet_Click", Me, ex2.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    'Method to check validation in control before save data.
    Public Function CheckValidation(ByVal Container As Object) As Boolean
        Try
            ' Children are checked depth-first before the control itself. The first empty control
            ' tagged "*" gets focus and ends the check.
            For Each cnt As Control In Container.Controls
                If (cnt.HasChildren = True) Then
                    If Not CheckValidation(cnt) Then Return False
                End If

                If cnt.Tag = "*" AndAlso cnt.Text.Trim = "" Then
                    cnt.Select()
                    Return False
                End If

            Next
        Catch ex As Exception
            ' Any error during the walk is treated as failed validation.
            Return False
        End Try
        Return True
    End Function

    Public Sub FillGrid(Optional Query As String = "")
        GridView1.ClearGrouping()
        ' A DocumentType of zero lists every type. Otherwise the list is filtered to the selected
        ' type.
        Dim DocumentTypeWhere1 As Object = If(TelvaBexModule.OBJ.ToDec(DocumentType.Text, Nothing) = 0, "", " AND DocumentType=" & TelvaBexModule.OBJ.ToDec(DocumentType.Text, Nothing) & " ")
        ' The caller's Query text is appended as extra WHERE conditions before ORDER BY. Rows sort
        ' by the display rank of their type, then by SheetID.
        Dim SQL As Object = "SELECT *, (SELECT DocumentTypeName FROM TblDocumentType WHERE DocumentType=a.DocumentType) AS DocumentTypeName, " & SilaDocumentTypeNames.DisplayOrderSql("a.DocumentType") & " AS DocumentTypeRank" & NumberingListSelectSql() & BranchNameSelectSql(True) & " FROM TblSheet a WHERE Del<>1" & DocumentTypeWhere1 & Query & " ORDER BY " & SilaDocumentTypeNames.DisplayOrderSql("a.DocumentType") & ", SheetID "
        TelvaBexModule.OBJ.FillDataGrid(GridControl1, SQL, False)
        ' Grouping by type name is added only when all types are listed, since a filtered list has
        ' a single group.
        If DocumentTypeWhere1 = "" Then
            colDocumentTypeName.GroupIndex = 0
            GridView1.ExpandAllGroups()
        End If
        ' The branch column follows LabelBranch's visibility and, when shown, sits right after the
        ' sheet name column.
        colBranchName.Visible = LabelBranch.Visible
        If colBranchName.Visible Then
            colBranchName.VisibleIndex = colSheetName.VisibleIndex + 1
            colBranchName.MinWidth = 110
        End If
        ApplyDocumentTypePages()
    End Sub

End Class
