' Builds a two-stage closing journal from the balance-sheet account balances and wires the journal
' form's posting caption, lock menu, confidentiality level and edit-refusal hints. QaidLastMezanya
' reads the nonzero balances, adds the stock value, and writes one TblQaid row per balance under
' the form's QaidID, QaidMalyID and Del values. It then writes a balancing row, repeats the rows
' with their sides swapped, and books the remaining difference to a second balancing account.
' Failures from every insert are collected in ERR and reported through the error dialog. The Load
' handlers attach the lock menu, classification editor and grid edit watcher, and they share the
' QaidID, QaidMalyID, Del and DocumentWait fields and the caption of BtnQaidDon as the document's
' state.
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports Bunifu
Imports System.Drawing.Drawing2D

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub QaidLastMezanya()
        ' Selects every balance-sheet account balance that is not zero, one row per currency and
        ' cost centre. Ordering by the balance descending puts credit (positive) balances before
        ' debit ones.
        Dim SQL = "SELECT a.TreeID, a.TreeType, b.CurrID, b.TreeCostID, b.TreeCurrMelsavel, b.AvgCurrSarf FROM TblTree a JOIN TblTreeMelsavel b ON a.TreeID=b.TreeID " &
              "WHERE TreeCurrMelsavel<>0" &
              " AND a.TreeType=N'ميزانية' ORDER BY b.TreeCurrMelsavel DESC"

        Dim DtMyNumAll As DataTable = OBJ.GetDataTable(SQL)

        ' When there are no balances, a warning is shown and nothing is written to TblQaid.
        If IsNothing(DtMyNumAll) OrElse DtMyNumAll.Rows.Count = 0 Then
            XtraMessageBox.Show("لا يوجد أرصدة لجلبهـا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim MyCurrID, MyTreeCostID, MyTreeID As Long,
            Currma, Currda, Cust As Decimal
        Currma = 0
        Currda = 0
        Cust = 0

        ' Stock value is the sum of ItemMelsavel*ItemCost, rounded to three decimals. For example, 10
        ' units at 2.5 plus 4 at 1.25 gives 30.000.
        Dim Makhzon = OBJ.ToDec(OBJ.GetValue("SELECT FORMAT(SUM(ItemMelsavel*ItemCost),'n3') AS Almakhzon FROM TblItem", "Almakhzon"), "n3")
        'إضافة بيان المخزون إلى جدول القيود
        If Makhzon <> 0 Then
            ' The stock row follows the query's column order: cost centre 0, balance Makhzon, rate
            ' 1. A positive stock value therefore lands on the credit side in the first pass.
            DtMyNumAll.Rows.Add(TreeDr("TreeID_MakhzonLast"), "ميزانية", SysCurrID, 0, Makhzon, 1)
        End If

        For i = 0 To DtMyNumAll.Rows.Count - 1
            MyTreeID = OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeID"))
            MyCurrID = OBJ.ToDec(DtMyNumAll.Rows(i).Item("CurrID"))
            MyTreeCostID = OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeCostID"))
            ' A negative balance becomes a debit (Currma) and a positive one a credit (Currda).
            ' Zero cannot reach this point because the query and the stock row both exclude it, so
            ' both amounts are always set for each row. For example, -200 gives Currma 200 and
            ' Currda 0.
            If OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeCurrMelsavel")) < 0 Then 'مدين
                Currma = Math.Abs(OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeCurrMelsavel")))
                Currda = 0
            ElseIf OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeCurrMelsavel")) > 0 Then 'دائن
                Currma = 0
                Currda = Math.Abs(OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeCurrMelsavel")))
            End If
            ' ma and da are stored in the system currency. A balance of -200 at an AvgCurrSarf of
            ' 3.5 gives ma = 700, while a system-currency row uses rate 1.
            If MyCurrID = SysCurrID Then
                Cust = 1
            Else
                Cust = OBJ.ToDec(DtMyNumAll.Rows(i).Item("AvgCurrSarf"))
            End If

            Dim TreCostRaed As String = ""
            ' For the account held in TreeDr("TreeID_TahtAltashgelCost") only, the text "
            ' GarmetraAmalHarakaType=1, " is added to the TreeCostID entry. The Currma amount is
            ' also carried in that entry's text rather than under a key of its own.
            If MyTreeID = TreeDr("TreeID_TahtAltashgelCost") Then TreCostRaed = " GarmetraAmalHarakaType=1, "

            'إضافة بيان المخزون إلى جدول القيود
            Dim Valuesma As New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                        {"TreeID", MyTreeID},
                        {"TreeCostID", OBJ.ToDec(MyTreeCostID) & ", " & TreCostRaed & " Currma=" & Currma},
                        {"Currda", Currda},
                        {"ma", (Currma * OBJ.ToDec(Cust))},
                        {"da", (Currda * OBJ.ToDec(Cust))},
                        {"DocumentWait", 1},
                        {"Note", QaidNote.Text},
                        {"CurrID", OBJ.ToDec(MyCurrID)},
                        {"CurrSarf", OBJ.ToDec(Cust)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }

            ' Each insert's result is appended, so a failing row does not stop the loop. All
            ' failures are reported together afterwards.
            ERR &= vbCrLf & OBJ.AddFieldRow("TblQaid", Valuesma)
        Next i

        ' The sum covers every stored row with this QaidID and DocumentType_Sheet, not only the
        ' rows written in the loop.
        Dim SQLLaw = "SELECT SUM(Ma-Da) AS AlfarqAlmaly FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text) & " AND DocumentType=" & DocumentType_Sheet & ""
        Dim Law = OBJ.ToDec(OBJ.GetValue(SQLLaw, "AlfarqAlmaly"))
        Currma = 0
        Currda = 0

        ' The balancing row takes the opposite side of the difference. For example, debits of 700
        ' against credits of 500 give Law = 200, which is posted as a credit of 200 so the sum
        ' becomes 0.
        If Law < 0 Then
            Currma = Math.Abs(Law)
            ' The string "0.000" converts to a Decimal zero.
            Currda = "0.000"
        ElseIf Law > 0 Then
            Currda = Math.Abs(Law)
            Currma = "0.000"
        End If

        ' The first-pass difference is posted to the account whose TreeName is ميزانية.
        MyTreeID = OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblTree WHERE TreeName=N'ميزانية'", "TreeID"))
        ' MyTreeCostID still holds the value of the last loop row, which is the
        ' stock row when stock is nonzero. The difference is already in the system currency.
        MyCurrID = SysCurrID
        Cust = 1
        Dim Values As New Dictionary(Of String, Object) From {
            {"QaidID", QaidID.Text},
            {"DocumentType", DocumentType_Sheet},
            {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
            {"TreeID", MyTreeID},
            {"TreeCostID", OBJ.ToDec(MyTreeCostID)},
            {"Currma", Currma},
            {"Currda", Currda},
            {"ma", (Currma * OBJ.ToDec(Cust))},
            {"da", (Currda * OBJ.ToDec(Cust))},
            {"DocumentWait", 1},
            {"Note", QaidNote.Text},
            {"CurrID", OBJ.ToDec(MyCurrID)},
            {"CurrSarf", OBJ.ToDec(Cust)},
            {"Del", OBJ.ToDec(Del.Text)}
        }
        ERR &= vbCrLf & OBJ.AddFieldRow("TblQaid", Values)

        ' When any first-pass insert failed, the error is shown and the mirrored pass is not run.
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), NameOf(FrmQaidMaly) & "." & NameOf(QaidLastMezanya), Me, ERR, "")
            Exit Sub
        End If

        If Makhzon <> 0 Then
            DtMyNumAll.Rows.Add(TreeDr("TreeID_MakhzonLast"), "ميزانية", SysCurrID, Makhzon, 0, 1)
        End If

        ' Second pass: the same rows are written with their sides swapped, so a positive balance
        ' is now a debit and a negative one a credit.
        For i = 0 To DtMyNumAll.Rows.Count - 1
            MyTreeID = OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeID"))
            MyCurrID = OBJ.ToDec(DtMyNumAll.Rows(i).Item("CurrID"))
            MyTreeCostID = OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeCostID"))
            If OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeCurrMelsavel")) > 0 Then 'دائن
                Currma = Math.Abs(OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeCurrMelsavel")))
                Currda = 0
            ElseIf OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeCurrMelsavel")) < 0 Then 'مدين
                Currma = 0
                Currda = Math.Abs(OBJ.ToDec(DtMyNumAll.Rows(i).Item("TreeCurrMelsavel")))
            End If
            If MyCurrID = SysCurrID Then
                Cust = 1
            Else
                Cust = OBJ.ToDec(DtMyNumAll.Rows(i).Item("AvgCurrSarf"))
            End If

            Dim TreCostRaed As String = ""
            If MyTreeID = TreeDr("TreeID_TahtAltashgelCost") Then TreCostRaed = " GarmetraAmalHarakaType=1, "

            'إضافة بيان المخزون إلى جدول القيود
            Dim Valuesma As New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                        {"TreeID", MyTreeID},
                        {"TreeCostID", OBJ.ToDec(MyTreeCostID) & ", " & TreCostRaed & " Currma=" & Currma},
                        {"Currda", Currda},
                        {"ma", (Currma * OBJ.ToDec(Cust))},
                        {"da", (Currda * OBJ.ToDec(Cust))},
                        {"DocumentWait", 1},
                        {"Note", QaidNote.Text},
                        {"CurrID", OBJ.ToDec(MyCurrID)},
                        {"CurrSarf", OBJ.ToDec(Cust)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }
            ERR &= vbCrLf & OBJ.AddFieldRow("TblQaid", Valuesma)
        Next i

        ' The first balancing row was sized to bring the stored sum to zero. This sum therefore
        ' reflects the rows added in the second pass.
        Dim SQLLaw2 = "SELECT SUM(Ma-Da) AS AlfarqAlmaly FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text) & " AND DocumentType=" & DocumentType_Sheet & ""
        Law = OBJ.ToDec(OBJ.GetValue(SQLLaw2, "AlfarqAlmaly"))
        Currma = 0
        Currda = 0
        If Law < 0 Then
            Currma = Math.Abs(Law)
            Currda = "0.000"
        ElseIf Law > 0 Then
            Currda = Math.Abs(Law)
            Currma = "0.000"
        End If

        ' The second-pass difference goes to the account held in TreeDr("TreeID_Alrebah"), using
        ' the cost centre left by the second loop's last row.
        MyTreeID = OBJ.ToDec(TreeDr("TreeID_Alrebah"))
        MyCurrID = SysCurrID
        Cust = 1
        Dim Values2 As New Dictionary(Of String, Object) From {
            {"QaidID", QaidID.Text},
            {"DocumentType", DocumentType_Sheet},
            {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
            {"TreeID", MyTreeID},
            {"TreeCostID", OBJ.ToDec(MyTreeCostID)},
            {"Currma", Currma},
            {"Currda", Currda},
            {"ma", (Currma * OBJ.ToDec(Cust))},
            {"da", (Currda * OBJ.ToDec(Cust))},
            {"DocumentWait", 1},
            {"Note", QaidNote.Text},
            {"CurrID", OBJ.ToDec(MyCurrID)},
            {"CurrSarf", OBJ.ToDec(Cust)},
            {"Del", OBJ.ToDec(Del.Text)}
        }

        ERR &= vbCrLf & OBJ.AddFieldRow("TblQaid", Values2)

        ' This is the last step, so the error dialog is shown without an early exit.
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), NameOf(FrmQaidMaly) & "." & NameOf(QaidLastMezanya), Me, ERR, "")
        End If
    End Sub

    Private Sub BtnFinalQaid_Click(sender As Object, e As EventArgs) Handles BtnFinalQaid.Click
        ' The fiscal year starts at the program's YearStartDate and ends one year later minus one
        ' day, the range used to look up the annual period.
        Dim LastYear As Date = ProgDr("YearStartDate")
        Dim periodID As Long = SilaFinancialStatementsService.FindAnnualPeriod(LastYear.Date, LastYear.Date.AddYears(1).AddDays(-1))
        ' The closing wizard opens modally on that period in same-database mode and is disposed
        ' when closed.
        Using wizard As New FrmFiscalYearClosingWizard() With {.InitialPeriodID = periodID, .InitialMode = SilaFiscalYearClosingMode.SameDatabase}
            wizard.ShowDialog(Me)
        End Using
    End Sub

#Region "Procedures"

    ''' <summary>
    ''' The handler runs on Shown and on every caption change. Replacing an old caption raises
    ''' TextChanged again, and that second call reaches Case Else to set the icon. For example,
    ''' "ترحيل" becomes "اعتماد المستند", and the re-entered call applies the icon for that caption.
    ''' </summary>
    Private Sub PostingActionVisualChanged(sender As Object, e As EventArgs) Handles BtnQaidDon.TextChanged, Me.Shown
        Select Case BtnQaidDon.Text
            Case "ترحيل"
                BtnQaidDon.Text = "اعتماد المستند"
            Case "تعليق"
                BtnQaidDon.Text = "تعليق المستند"
            Case "تـرحيـل القـيد"
                BtnQaidDon.Text = "اعتماد المستند"
            Case "إلغاء تـرحيـل القـيد"
                BtnQaidDon.Text = "تعليق المستند"
            Case Else
                ' The icon flag is true only for the "اعتماد المستند" caption, and the icon size
                ' is 32.
                SilaDocumentActionVisuals.ApplyIcon(BtnQaidDon, BtnQaidDon.Text = "اعتماد المستند", 32)
        End Select
    End Sub

    ' بطاقة قفل شارة «مقفل» بزر الترحيل.
    Private Function JournalCanLock() As Boolean
        ' A document whose lock badge is already visible cannot be locked again.
        If IsDisposed OrElse DonDocumentLable.Visible Then Return False
        ' Locking is offered only for a saved, undeleted document whose button shows the suspend
        ' caption and whose DocumentWait is 0.
        Return BtnQaidDon.Text = "تعليق المستند" AndAlso
            OBJ.ToDec(QaidID.Text) <> 0 AndAlso
            OBJ.ToDec(QaidMalyID.Text) <> 0 AndAlso
            OBJ.ToDec(Del.Text) <> 1 AndAlso
            OBJ.ToDec(DocumentWait.Text) = 0
    End Function

    Private Sub AttachJournalLockMenu(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The lock action reuses the lock badge's click handler, passing no sender or event
        ' arguments.
        SilaDocumentLockMenu.Attach(BtnQaidDon, AddressOf JournalCanLock, Sub() DonDocumentLable_Click(Nothing, Nothing))
    End Sub

    ' تضمين درجة السرية في بطاقة القيد المحاسبي مثل سندات الصرف.
    Private Sub AttachDocumentClassification(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The document is identified as "journal" with QaidID clamped to zero or more. The hint
        ' text appears only for a saved document linked to a source document.
        VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor,
            Function() New VelratoDocumentClassificationIdentity(
                "journal", Math.Max(0L, CLng(OBJ.ToDec(QaidID.Text))), 0),
            Function() If(QaidIsSourceLinkedDocument() AndAlso OBJ.ToDec(QaidID.Text) > 0,
                "الدرجة تتبع المستند الأصلي.", ""),
            AddressOf QaidPatchHeaderSnapshotsLevel,
            QaidID, DocumentWait, DonDocumentLable)
    End Sub

    ''' <summary>
    ''' This callback receives the stored level after a change and writes it into the header
    ''' snapshots.
    ''' </summary>
    Private Sub QaidPatchHeaderSnapshotsLevel(stored As SilaDocumentClassificationLevel)
        For Each snapshot As DataTable In {_qaidStoredHeader, _qaidOpeningControls}
            ' Only snapshots with exactly one row and a DocumentClassification column are patched.
            ' Others are skipped.
            If snapshot IsNot Nothing AndAlso snapshot.Rows.Count = 1 AndAlso
                snapshot.Columns.Contains("DocumentClassification") Then
                Dim column As DataColumn = snapshot.Columns("DocumentClassification")
                Try
                    ' The level's integer value is converted to the column's own type. On a cast,
                    ' format or overflow failure the snapshot keeps its old value.
                    snapshot.Rows(0).Item("DocumentClassification") =
                        Convert.ChangeType(CInt(stored), column.DataType, Globalization.CultureInfo.InvariantCulture)
                Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                End Try
            End If
        Next
    End Sub

    ' تلميح قابل للطي يوضّح لماذا لا يُعدَّل قيد مقفول أو مرحّل.
    Private Sub QaidShowLockedEditHint()
        ' No hint is shown for a disposed form, an unsaved document or a source-linked document.
        If IsDisposed OrElse OBJ.ToDec(QaidID.Text) <= 0 OrElse QaidIsSourceLinkedDocument() Then Return
        Dim reason As String
        ' The checks run in order: deleted, then locked, then posted (DocumentWait not 1). A
        ' suspended, unlocked and undeleted document is editable, so no hint is shown for it.
        If OBJ.ToDec(Del.Text) = 1 Then
            reason = "المستند محذوف ولا يُعدَّل."
        ElseIf DonDocumentLable.Visible Then
            reason = "المستند مقفل؛ افتح قفله من شارة «مقفل» ثم علّقه قبل تعديله."
        ElseIf OBJ.ToDec(DocumentWait.Text) <> 1 Then
            reason = "المستند مرحّل؛ علّقه بزر «تعليق المستند» قبل تعديله."
        Else
            Return
        End If
        VelratoDocumentEditState.ShowRefusal(Me, reason, QaidID.Text)
    End Sub

    Private Sub AttachLockedEditHints(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Edit attempts on GridControl1 trigger the refusal hint.
        VelratoDocumentEditState.WatchGridAttempts(GridControl1, AddressOf QaidShowLockedEditHint)
    End Sub

    Private Sub DocumentDate_FutureGuard(sender As Object, e As EventArgs) Handles DocumentDate.Validated
        ' The warning is checked each time the date editor passes validation.
        SilaDocumentDateGuard.WarnIfFarFuture(Me, DocumentDate)
    End Sub

#End Region

End Class
