' Lets the user list, add, edit and delete percentage-or-value rows attached to one invoice,
' through a SilaInvoicePercentageSession that holds the editable state. Load either opens an
' editable session, using the snapshot the owner expects, or falls back to ShowInvoice, which
' reads the rows for review only. SetReviewMode disables the editor group whenever there is no
' session. Every save or delete rebinds the grid through FillTreeFromGroupGrid, which recomputes
' the total against the invoice net amount. Moving between invoices asks the owning FrmFatora for
' the neighbouring id and then reloads through ShowInvoice.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors

Public Class FrmFatoraNisba
    Public Property TempFormType_Number As Long
    Public Property TempDocumentType As Long
    Public Property TempFatoraID As Long
    Public Property TempLblTitel As String
    Public Property TempCurrFatoraAlsafy As Decimal
    Public Property IsDocumentDon As Boolean = False
    Public Property OpenedForReview As Boolean
    ''' <summary>
    ''' Set only by SetReviewMode; it decides whether BindRatios moves focus to TreeName and whether
    ''' the title gets the review suffix.
    ''' </summary>
    Private _reviewOnly As Boolean
    Dim TempFrmSearchTree As New FrmSearchTree
    ''' <summary>
    ''' Set True while a double-clicked row is copied into the editor and reset to False at the end
    ''' of BindRatios.
    ''' </summary>
    Private SkipEvent As Object = False

    ''' <summary>
    ''' Passed to SilaInvoicePercentageSession.Open only on the first load; ShowInvoice opens later
    ''' invoices with Nothing instead.
    ''' </summary>
    Public Property ExpectedPercentageSnapshot As String
    Private _percentageSession As SilaInvoicePercentageSession

    ''' <summary>
    ''' False in review mode, because no session exists then.
    ''' </summary>
    Public ReadOnly Property HasPercentageChanges As Boolean
        Get
            Return _percentageSession IsNot Nothing AndAlso _percentageSession.HasChanges
        End Get
    End Property

    Public ReadOnly Property SavedPercentageSnapshot As String
        Get
            If _percentageSession IsNot Nothing Then
                Return _percentageSession.Snapshot
            End If

            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Rereads the rows from the live session; in review mode it does nothing, so the grid keeps
    ''' the rows ShowInvoice bound.
    ''' </summary>
    Public Sub FillTreeFromGroupGrid()
        If _percentageSession IsNot Nothing Then
            BindRatios(_percentageSession.ReadRatios())
        End If
    End Sub

    ''' <summary>
    ''' Sums grid display text: a cell ending in "%" is that share of TempCurrFatoraAlsafy, anything
    ''' else is a fixed amount. With a net of 1000, "5 %" gives 1000 × 5 / 100 = 50 and "20" gives
    ''' 20, so the total shows 70.000.
    ''' </summary>
    Private Sub BindRatios(rows As System.Data.DataTable)
        GridView1.ClearGrouping()
        GridControl1.DataSource = rows
        Dim SumQema As Double = 0

        For RowNum As Integer = 0 To GridView1.RowCount - 1
            Dim TempQema As Double = 0
            ' Uses the formatted display text, so the "%" suffix must survive the column's display
            ' formatting for the row to count as a percentage.
            Dim fieldValue As String = GridView1.GetRowCellDisplayText(RowNum, colNisbaQema.FieldName)

            If fieldValue.Contains("%") Then
                TempQema = OBJ.ToDec(TempCurrFatoraAlsafy) * (OBJ.ToDec(fieldValue.Split("%"c)(0)) / 100)
            Else
                TempQema = OBJ.ToDec(fieldValue)
            End If

            SumQema += TempQema
        Next

        TotalQema.Text = OBJ.ToDec(SumQema, "n3")
        ' Empties the editor after every rebind so a stale IDNumber cannot turn the next save into
        ' an edit.
        OBJ.ClearControls(GroupNisba, "CLEAR")
        If Not _reviewOnly Then TreeName.Select()
        SkipEvent = False
    End Sub

    ''' <summary>
    ''' Reads the rows in read-only form first, which also returns the current total and whether the
    ''' invoice may be edited. It then tries to open an editable session only when the invoice is
    ''' editable and the form was not opened for review.
    ''' </summary>
    Private Sub ShowInvoice(invoice As Long)
        Dim currentTotal As Decimal
        Dim editable As Boolean
        Dim rows = SilaInvoicePercentageSession.ReadForReview(OBJ.SQLconn.ConnectionString, invoice, TempDocumentType, currentTotal, editable)
        TempFatoraID = invoice
        TempCurrFatoraAlsafy = currentTotal
        FatoraID.Text = invoice.ToString()
        DocumentType.Text = TempDocumentType.ToString()
        ' Cleared before the attempt so that any failure below leaves the form in review mode
        ' rather than keeping the previous invoice's session.
        _percentageSession = Nothing
        Dim openFailure As Exception = Nothing
        If editable AndAlso Not OpenedForReview Then
            Try
                _percentageSession = SilaInvoicePercentageSession.Open(OBJ.SQLconn.ConnectionString, invoice, TempDocumentType, CInt(TempFormType_Number), Nothing)
                ' The session's net amount replaces the total from the review read, so percentages
                ' are computed against the editable figure.
                TempCurrFatoraAlsafy = _percentageSession.NetAmount
            Catch ex As UnauthorizedAccessException
                _percentageSession = Nothing
            Catch ex As Exception
                ' Any other failure shows the invoice read-only first, then reports the error.
                _percentageSession = Nothing
                openFailure = ex
            End Try
        End If
        SetReviewMode(_percentageSession Is Nothing)
        If _percentageSession IsNot Nothing Then FillTreeFromGroupGrid() Else BindRatios(rows)
        Text = "نسـب على الفاتورة رقم " & invoice.ToString() & If(_reviewOnly, " — للعرض والمراجعة", "")
        ' Rethrown only after the invoice is shown read-only; ExceptionDispatchInfo keeps the
        ' original stack trace for the caller's error dialog.
        If openFailure IsNot Nothing Then System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(openFailure).Throw()
    End Sub

    Private Sub SetReviewMode(review As Boolean)
        _reviewOnly = review
        GroupNisba.Enabled = Not review
        GroupControl4.Text = If(review, "بيانات الحسـاب — للعرض والمراجعة فقط (المستند معتمد أو مقفل)", "بيانات الحسـاب")
    End Sub

    ''' <summary>
    ''' The owner returns a negative id to stop silently and zero when there is no neighbouring
    ''' invoice. OpenedForReview is reset so the next invoice is tried as editable again.
    ''' </summary>
    Private Sub MoveInvoice(moveNext As Boolean)
        Dim form = TryCast(Owner, FrmFatora)
        If form Is Nothing Then Exit Sub
        Try
            Dim nextId = form.MoveForPercentageReview(moveNext)
            If nextId < 0 Then Exit Sub
            If nextId = 0 Then
                XtraMessageBox.Show(Me, If(moveNext, "لا توجد فاتورة بعد هذه.", "لا توجد فاتورة قبل هذه."), "نسب الفاتورة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            OpenedForReview = False
            ShowInvoice(nextId)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر الانتقال إلى الفاتورة.", ex, "FrmFatoraNisba.MoveInvoice", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub BtnPrevInvoice_Click(sender As Object, e As EventArgs) Handles BtnPrevInvoice.Click
        MoveInvoice(False)
    End Sub

    Private Sub BtnNextInvoice_Click(sender As Object, e As EventArgs) Handles BtnNextInvoice.Click
        MoveInvoice(True)
    End Sub


    Private Sub FrmFatoraNisba_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A failed access check closes the form before any database work.
        If Not GlobalVariables.FormAccess(Tag, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Close()
            Exit Sub
        End If
        Try
            ' Navigation and the session both depend on the owner being a FrmFatora, so any other
            ' owner is refused.
            If Owner Is Nothing OrElse Not (TypeOf Owner Is FrmFatora) Then Throw New InvalidOperationException("افتح النسب من المستند المطلوب.")
            If OpenedForReview Then
                ShowInvoice(TempFatoraID)
            Else
                _percentageSession = SilaInvoicePercentageSession.Open(OBJ.SQLconn.ConnectionString, TempFatoraID, TempDocumentType, CInt(TempFormType_Number), ExpectedPercentageSnapshot)
                DocumentType.Text = _percentageSession.Sheet.ToString()
                FatoraID.Text = _percentageSession.Invoice.ToString()
                TempCurrFatoraAlsafy = _percentageSession.NetAmount
                SetReviewMode(False)
                FillTreeFromGroupGrid()
            End If
        Catch ex As UnauthorizedAccessException
            OpenedForReview = True
            ShowInvoice(TempFatoraID)
        Catch ex As Exception
            ' Any other failure closes the form after the message.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر فتح النسب. يجب أن يكون المستند محفوظًا ومعلقًا وغير مقفل، مع صلاحية التعديل.", ex, "FrmFatoraNisba.Load", Me, ex.Message, MessageBoxIcon.Warning, "")
            Close()
        End Try
    End Sub


    Private Sub BtnAddCost_Click(sender As Object, e As EventArgs) Handles BtnAddNisba.Click
        ' Saving needs a live session, so in review mode the button does nothing.
        If _percentageSession Is Nothing Then Exit Sub
        Try
            If OBJ.ToDec(FatoraID.Text) = 0 Then XtraMessageBox.Show("يجب إختيار الفـاتـورة أولاً", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
            ' With no account chosen, the click opens the account picker and saves nothing.
            If OBJ.ToDec(TreeID.Text) = 0 Then TreeName_ButtonClick(Nothing, Nothing) : Exit Sub
            '____________________________________________________________________
            If NisbaNote.Text.Trim = "" Then
                If NisbaQema.Text.Contains("%") Then '% نسبة
                    If TempFormType_Number = 1 Then
                        NisbaNote.Text = "نسبة [ " & NisbaQema.Text & " ] من [ " & TempLblTitel & " ] رقم: [ " & TempFatoraID & " ]"
                    ElseIf TempFormType_Number = 3 Then
                        NisbaNote.Text = "ترجيع نسبة [ " & NisbaQema.Text & " ] من [ " & TempLblTitel & " ] رقم: [ " & TempFatoraID & " ]"
                    End If
                Else                                            'قيمة ؟
                    If TempFormType_Number = 1 Then
                        NisbaNote.Text = "قيمة عن [ " & TempLblTitel & " ] رقم: [ " & TempFatoraID & " ]"
                    ElseIf TempFormType_Number = 3 Then
                        NisbaNote.Text = "ترجيع قيمة عن [ " & TempLblTitel & " ] رقم: [ " & TempFatoraID & " ]"
                    End If
                End If
            End If
            ' An IDNumber of 0 means a new row. Save returns the row id, which is written back so
            ' a second click edits the same row.
            Dim SavedID As Long = CLng(OBJ.ToDec(IDNumber.Text)), SavedTree = TreeID.Text.Trim, SavedValue = NisbaQema.Text
            IDNumber.Text = _percentageSession.Save(SavedID, CLng(OBJ.ToDec(TreeID.Text)), SavedValue, NisbaNote.Text.Trim).ToString()
            ' The history text is chosen from the id captured before the save, so a new row is
            ' logged as an add and not as an edit.
            SetUserHistory(_percentageSession.Sheet, _percentageSession.Invoice, If(SavedID = 0, "إضافة نسبة حساب", "تعديل نسبة حساب"), "نسبة الحساب [ " & SavedTree & " بقيمة/بنسبة " & SavedValue & " ] من [ " & TempLblTitel & " ] رقم: [ " & _percentageSession.Invoice & " ]")
            FillTreeFromGroupGrid()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatoraNisba.BtnAddCost_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try

    End Sub

    Private Sub BtnRemoveCost_Click(sender As Object, e As EventArgs) Handles BtnRemoveNisba.Click
        Try
            ' With no row loaded, the button only empties the editor.
            If OBJ.ToDec(IDNumber.Text) = 0 Then OBJ.ClearControls(GroupNisba, "CLEAR") : TreeName.Select() : Exit Sub
            If OBJ.ToDec(FatoraID.Text) = 0 Then XtraMessageBox.Show("يجب إختيار الفـاتـورة أولاً", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
            ' The account name in the confirmation and the history comes from the grid's focused
            ' row, not from the editor fields.
            Dim SelectedAccount As String = GridView1.GetFocusedRowCellDisplayText(colTreeName)
            '_________________________
            If XtraMessageBox.Show("هل تريد تأكـيـد حذف الحسـاب [ " & SelectedAccount & " ] من قيد نسـب الفـاتورة ؟",
                                   "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
            ' Checked after the confirmation, so in review mode the user can answer the prompt but
            ' nothing is deleted.
            If _percentageSession Is Nothing Then Exit Sub
            _percentageSession.Delete(CLng(OBJ.ToDec(IDNumber.Text)))
            SetUserHistory(_percentageSession.Sheet, _percentageSession.Invoice, "حذف نسبة حساب", "حذف نسبة الحساب [ " & SelectedAccount & " ] من [ " & TempLblTitel & " ] رقم: [ " & _percentageSession.Invoice & " ]")
            FillTreeFromGroupGrid()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatoraNisba.BtnRemoveCost_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub TreeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeName.ButtonClick
        ' The clear button is turned into a Delete key press so both paths clear the account the
        ' same way.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Return
        End If
        ' Limits the picker to accounts whose parent is TreeDr's TreeID_Mandob; the same picker
        ' instance is reused and remembers its state under the given key.
        TempFrmSearchTree.SQLConditional = "WHERE TreeParentID=" & OBJ.ToDec(TreeDr("TreeID_Mandob"))
        TempFrmSearchTree.ChildOnly = False
        If ProgDr("TreeType") = 1 Then TempFrmSearchTree.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        TempFrmSearchTree.RememberStateKey = "FrmFatoraNisba|Tree"
        TempFrmSearchTree.ShowDialog(Me)
        ' A TreeID of 0 after the dialog means nothing was picked, so the current account is kept.
        If TempFrmSearchTree.TreeID = 0 Then TreeName.Select() : Exit Sub
        TreeID.Text = TempFrmSearchTree.TreeID
        TreeName.Text = TempFrmSearchTree.TreeName
    End Sub

    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName.KeyDown
        ' And binds tighter than Or, so Enter opens the picker only when the name is empty, while
        ' Up and Down always open it.
        If e.KeyCode = Keys.Enter And TreeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' In Standard text style the keys edit the text normally and do not clear the stored
            ' TreeID.
            If TreeName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
            TreeName.Text = "" : TreeID.Text = ""
        End If
    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles TreeName.Click
        ' Swallows the click that follows a clear-button press, so clearing does not reopen the
        ' picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        TreeName_ButtonClick(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Normalises the entered value when the field loses focus: the number without "%" is evaluated
    ''' by CalcQema. Percentages are shown with two decimals plus " %", and plain amounts with
    ''' three, so "2.5%" becomes "2.50 %".
    ''' </summary>
    Private Sub Qema_Leave(sender As Object, e As EventArgs) Handles NisbaQema.Leave
        Dim TempDec As String = NisbaQema.Text : Dim DecString As String = ""
        DecString = NisbaQema.Text

        If Not IsNothing(DecString) Then
            If DecString = "" Then NisbaQema.Text = "" : Exit Sub
        End If
        If IsNothing(DecString) Then DecString = ""
        TempDec = CalcQema(DecString.Replace("%", "")).ToString
        If Not IsNothing(TempDec) Then
            If DecString.Contains("%") Then
                TempDec = TempDec & " %"
                NisbaQema.Text = OBJ.ToDec(TempDec.Split("%")(0), "0.00") & " %"
            Else
                NisbaQema.Text = OBJ.ToDec(TempDec, "0.000")
            End If
        End If
    End Sub

    Private Sub GridView2_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' Rows can be loaded for editing only while a session exists.
        If _percentageSession Is Nothing Then Exit Sub
        Try
            Dim args = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
            Dim view = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            ' Only real mouse double-clicks on a grid row load a row; clicks on headers or empty
            ' space are ignored.
            If args Is Nothing OrElse view Is Nothing Then Exit Sub
            Dim info = view.CalcHitInfo(args.Location)

            If info.InRow OrElse info.InRowCell Then
                If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber)) <> 0 Then
                    Dim IDNumberValue = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber))
                    SkipEvent = True
                    OBJ.ClearControls(GroupNisba, "CLEAR")
                    ' The row is reread from the session and not copied from the grid. Invariant
                    ' culture keeps the id free of group separators in the filter.
                    Dim rows = _percentageSession.ReadRatios().Select("IDNumber=" & CLng(IDNumberValue).ToString(Globalization.CultureInfo.InvariantCulture))
                    ' Anything other than exactly one match leaves the editor empty.
                    If rows.Length <> 1 Then Exit Sub
                    Dim ratio = rows(0)
                    IDNumber.Text = Convert.ToString(ratio("IDNumber"))
                    TreeID.Text = Convert.ToString(ratio("TreeID"))
                    ' Shown as number-dash-name; the id itself is kept separately in TreeID.
                    TreeName.Text = Convert.ToString(ratio("TreeNum")) & "-" & Convert.ToString(ratio("TreeName"))
                    NisbaQema.Text = Convert.ToString(ratio("NisbaQema"))
                    NisbaNote.Text = Convert.ToString(ratio("NisbaNote"))
                End If
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تغير المستند أو صلاحية عرضه؛ أغلق النسب وأعد فتحها.", ex, "FrmFatoraNisba.SelectRatio", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub FrmFatoraNisba_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Close()
        ElseIf e.KeyCode = Keys.PageUp Then
            ' PageUp and PageDown step to the previous and next invoice, and Handled stops the
            ' focused control from also scrolling.
            e.Handled = True
            MoveInvoice(False)
        ElseIf e.KeyCode = Keys.PageDown Then
            e.Handled = True
            MoveInvoice(True)
        End If
    End Sub
End Class
