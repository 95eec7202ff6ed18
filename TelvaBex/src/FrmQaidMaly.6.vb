' Manages the line grid of a journal-style entry. Each row holds an account (TreeID), debit and
' credit amounts in a foreign currency (Currma, Currda) and in local terms (ma, da), an exchange
' rate (CurrSarf), a cost center and a project. Rows move between the grid and the form's detail
' editors through QaidGridLoadEditorsFromRow and QaidGridCopyEditorsToRow, and
' QaidGridNormalizeRow reconciles the two amount pairs after an edit. Validation has two tiers: a
' light check before a row is accepted and a full check before saving. The shared
' QaidGridInternalUpdate flag keeps row writes done here from being normalized or totalled while
' they are in progress.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports System.Security.Cryptography
Imports CalbeRo
Imports ZaldaTor
Imports System.Management
Imports Newtonsoft.Json
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.DocumentView
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils
Imports System.Reflection.Emit
Imports DevExpress.Data.Linq

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Chooses where the cursor lands in an unfinished row. With no row, or with all four amounts
    ''' zero, it returns the first entry column. With amounts but TreeID = 0 it returns the account
    ''' name column, and otherwise the line note. For example, a row with ma = 50 and TreeID = 0
    ''' returns colTreeName.
    ''' </summary>
    Private Function QaidGridDraftFocusColumn(row As DataRow) As DevExpress.XtraGrid.Columns.GridColumn
        If IsNothing(row) Then
            Return QaidGridFirstEntryColumn()
        ElseIf QaidGridDec(row, "Currma") = 0 AndAlso QaidGridDec(row, "Currda") = 0 AndAlso QaidGridDec(row, "ma") = 0 AndAlso QaidGridDec(row, "da") = 0 Then
            Return QaidGridFirstEntryColumn()
        ElseIf QaidGridLong(row, "TreeID") = 0 Then
            Return colTreeName
        Else
            Return colNote
        End If
    End Function

    ''' <summary>
    ''' Looks for a row the user has started but not saved, meaning IDNumber is 0 and
    ''' QaidGridRowHasStarted accepts it. It checks the new-item row first, then the focused row,
    ''' then every row in grid order, and the first match wins. On success the ByRef outputs give
    ''' the row, its handle and the column from QaidGridDraftFocusColumn. On failure they stay
    ''' Nothing, -1 and the first entry column.
    ''' </summary>
    Private Function QaidGridFindStartedDraft(ByRef draftRow As DataRow, ByRef draftRowHandle As Integer, ByRef draftColumn As DevExpress.XtraGrid.Columns.GridColumn) As Boolean
        draftRow = Nothing
        draftRowHandle = -1
        draftColumn = QaidGridFirstEntryColumn()
        ' The flag is held while the pending editor value is posted. It is cleared in Finally, so
        ' it resets on every exit path, including the early Returns and any exception.
        QaidGridDraftNavigationPosting = True
        Try
            QaidGridPostEditorValue()
            ' For the new-item row only a snapshot is examined and draftRow stays Nothing, so
            ' callers get NewItemRowHandle as the handle and must not use draftRow in that case.
            If GridView1.FocusedRowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle Then
                Dim newItemRow As DataRow = QaidGridCreateNewItemDraftSnapshot()
                If Not IsNothing(newItemRow) Then
                    draftRowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle
                    draftColumn = QaidGridDraftFocusColumn(newItemRow)
                    Return True
                End If
            End If
            Dim focusedRow As DataRow = QaidGridGetDataRow(GridView1.FocusedRowHandle)
            If Not IsNothing(focusedRow) AndAlso QaidGridLong(focusedRow, "IDNumber") = 0 AndAlso QaidGridRowHasStarted(focusedRow) Then
                draftRow = focusedRow
                draftRowHandle = GridView1.FocusedRowHandle
                draftColumn = QaidGridDraftFocusColumn(focusedRow)
                Return True
            End If
            ' The full scan runs only after the focused row, so a started draft under the cursor
            ' is preferred over an earlier one in the list.
            For rowIndex As Integer = 0 To GridView1.RowCount - 1
                Dim candidateRow As DataRow = QaidGridGetDataRow(rowIndex)
                If Not IsNothing(candidateRow) AndAlso QaidGridLong(candidateRow, "IDNumber") = 0 AndAlso QaidGridRowHasStarted(candidateRow) Then
                    draftRow = candidateRow
                    draftRowHandle = rowIndex
                    draftColumn = QaidGridDraftFocusColumn(candidateRow)
                    Return True
                End If
            Next
        Finally
            QaidGridDraftNavigationPosting = False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Light check before a row is accepted: the row needs an account and a value on exactly one
    ''' side. The debit side counts if ma or Currma is nonzero, and the credit side likewise with da
    ''' or Currda. A null row fails with an empty errorText. Example: Currma = 10 and da = 5 fills
    ''' both sides and fails with the value message.
    ''' </summary>
    Private Function QaidGridRowHasCommitMinimum(row As DataRow, ByRef errorText As String) As Boolean
        errorText = ""
        If IsNothing(row) Then
            Return False
        Else
            Dim hasAccount As Boolean = QaidGridLong(row, "TreeID") <> 0
            Dim hasDebit As Boolean = QaidGridDec(row, "ma") <> 0 OrElse QaidGridDec(row, "Currma") <> 0
            Dim hasCredit As Boolean = QaidGridDec(row, "da") <> 0 OrElse QaidGridDec(row, "Currda") <> 0
            Dim hasValue As Boolean = hasDebit OrElse hasCredit
            If Not hasAccount AndAlso Not hasValue Then
                errorText = "الصف لا يضاف إلا بعد اختيار الحساب وإدخال قيمة مدينة أو دائنة"
                Return False
            ElseIf Not hasAccount Then
                errorText = "الرجـاء التأكد من إختيار اسم الحسـاب أولاً"
                Return False
            ElseIf Not hasValue Then
                errorText = "الرجـاء التأكد من القيمـة أولاً"
                Return False
            ElseIf hasDebit AndAlso hasCredit Then
                errorText = "الرجـاء التأكد من القيمـة أولاً"
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Full check before saving, in a fixed order so the user sees the first missing item: entry
    ''' note, line note, account and value, currency, exchange rate, project, then cost center. A
    ''' null row fails with an empty errorText.
    ''' </summary>
    Private Function QaidGridRowHasSaveMinimum(row As DataRow, ByRef errorText As String) As Boolean
        errorText = ""
        If IsNothing(row) Then
            Return False
        ElseIf QaidNote.Text.Trim() = "" Then
            errorText = "الرجـاء التأكد من شرح القيد أولاً"
            Return False
        ElseIf QaidGridText(row, "Note") = "" Then
            errorText = "الرجـاء التأكد من البيـان أولاً"
            Return False
        Else
            ' The value is invalid when both local amounts are zero, or when both are nonzero and
            ' the currency pair lacks exactly one nonzero side. Example: ma = 100, da = 40 with
            ' Currma = 10 and Currda = 0 passes, but the same local values with Currda = 5 fail.
            Dim localBothEmpty As Boolean = QaidGridDec(row, "ma") = 0 AndAlso QaidGridDec(row, "da") = 0
            Dim localBothFilled As Boolean = QaidGridDec(row, "ma") <> 0 AndAlso QaidGridDec(row, "da") <> 0
            Dim currBothEmpty As Boolean = QaidGridDec(row, "Currma") = 0 AndAlso QaidGridDec(row, "Currda") = 0
            Dim currBothFilled As Boolean = QaidGridDec(row, "Currma") <> 0 AndAlso QaidGridDec(row, "Currda") <> 0
            Dim currInvalid As Boolean = currBothEmpty OrElse currBothFilled
            Dim invalidValue As Boolean = localBothEmpty OrElse (localBothFilled AndAlso currInvalid)
            ' A missing account together with a bad value gets the combined message, matching
            ' QaidGridRowHasCommitMinimum.
            If QaidGridLong(row, "TreeID") = 0 AndAlso invalidValue Then
                errorText = "الصف لا يضاف إلا بعد اختيار الحساب وإدخال قيمة مدينة أو دائنة"
                Return False
            ElseIf QaidGridLong(row, "TreeID") = 0 Then
                errorText = "الرجـاء التأكد من إختيار اسم الحسـاب أولاً"
                Return False
            ElseIf invalidValue Then
                errorText = "الرجـاء التأكد من القيمـة أولاً"
                Return False
            ElseIf QaidGridLong(row, "CurrID") = 0 OrElse QaidGridText(row, "CurrName") = "" Then
                errorText = "الرجـاء التأكد من إختيار العملة أولاً"
                Return False
            ElseIf QaidGridDec(row, "CurrSarf") = 0 Then
                errorText = "الرجـاء التأكد من سعر الصرف أولاً"
                Return False
            ElseIf QaidGridLong(row, "ProjectID") = 0 AndAlso SilaDimensionUi.ProjectRequiredFor(QaidGridLong(row, "TreeID")) Then
                errorText = "الرجـاء إختـيار المشروع أولاً"
                Return False
            Else
                ' The cost-center rule applies only when the program settings row has
                ' EnterTreeCost = 1 and the line has no TreeCostID. AndAlso binds tighter than
                ' OrElse, so the check fails when the user lacks access to the cost-center form,
                ' or when a user row exists with ChangeTreeCost = 0. With access and no user row
                ' it passes.
                If Not IsNothing(TelvaBexModule.ProgDr) AndAlso TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("EnterTreeCost"), Nothing) = 1 AndAlso QaidGridLong(row, "TreeCostID") = 0 Then
                    If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse Not IsNothing(TelvaBexModule.UserDr) AndAlso TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("ChangeTreeCost"), Nothing) = 0 Then
                        errorText = "الرجـاء إختـيار مركز التكلفة أولاً"
                        Return False
                    End If
                End If
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Reconciles currency and local amounts for one row, using the edited column to decide which
    ''' values are inputs. All amounts are taken as absolute values and only one side is kept.
    ''' Unless keepLocal is set, local amounts become currency amount times rate, except a local
    ''' column the user just typed into. The method does nothing while QaidGridInternalUpdate is
    ''' set, sets the flag during its own writes and clears it in Finally.
    ''' </summary>
    Private Sub QaidGridNormalizeRow(rowHandle As Integer, Optional changedColumnName As String = "", Optional eventRow As Object = Nothing)
        If Not QaidGridInternalUpdate Then
            Dim row As DataRow = QaidGridGetDataRow(rowHandle, eventRow)
            If Not IsNothing(row) Then
                QaidGridInternalUpdate = True
                Try
                    ' Runs before CurrSarf is read, so the rate used below reflects whatever
                    ' QaidGridEnsureDefaultCurrency put on the row.
                    QaidGridEnsureDefaultCurrency(row)
                    Dim rate As Decimal = QaidGridDec(row, "CurrSarf")
                    Dim curDebit As Decimal = Math.Abs(QaidGridDec(row, "Currma"))
                    Dim curCredit As Decimal = Math.Abs(QaidGridDec(row, "Currda"))
                    Dim localDebit As Decimal = Math.Abs(QaidGridDec(row, "ma"))
                    Dim localCredit As Decimal = Math.Abs(QaidGridDec(row, "da"))
                    Dim keepLocal As Boolean = False
                    ' A nonzero currency debit clears the credit side in both currencies, and the
                    ' local debit is then recomputed below as Currma times the rate.
                    If changedColumnName = colCurrma.Name Then
                        If curDebit <> 0 Then
                            curCredit = 0
                            localCredit = 0
                        End If
                    ElseIf changedColumnName = colCurrda.Name Then
                        If curCredit <> 0 Then
                            curDebit = 0
                            localDebit = 0
                        End If
                    ElseIf changedColumnName = colma.Name Then
                        ' A typed local debit clears the credit side, and with no rate the typed
                        ' value is kept as is. Otherwise a missing currency debit is derived from
                        ' the rate, and the rate is then recomputed from the two amounts. Example:
                        ' ma = 150 with Currma = 10 and rate 12 keeps Currma at 10 and changes the
                        ' rate to 15. With Currma = 0, ma = 120 at rate 4 sets Currma to 30 and
                        ' leaves the rate at 4.
                        If localDebit <> 0 Then
                            curCredit = 0
                            localCredit = 0
                            If rate = 0 Then
                                keepLocal = True
                            Else
                                If curDebit = 0 Then
                                    curDebit = localDebit / rate
                                End If
                                If curDebit <> 0 Then
                                    rate = localDebit / curDebit
                                End If
                            End If
                        End If
                    ElseIf changedColumnName = colda.Name Then
                        ' Mirrors the local debit case for a typed local credit.
                        If localCredit <> 0 Then
                            curDebit = 0
                            localDebit = 0
                            If rate = 0 Then
                                keepLocal = True
                            Else
                                If curCredit = 0 Then
                                    curCredit = localCredit / rate
                                End If
                                If curCredit <> 0 Then
                                    rate = localCredit / curCredit
                                End If
                            End If
                        End If
                    Else
                        ' With no recognised edited column, a row holding both currency sides
                        ' keeps only the debit.
                        If curDebit <> 0 AndAlso curCredit <> 0 Then
                            curCredit = 0
                            localCredit = 0
                        End If
                        ' When neither currency amount is set, the currency side is derived from a
                        ' single local amount: ma = 35 at rate 3.5 gives Currma = 10. With no
                        ' rate, or with both local sides filled, the local amounts stay as they
                        ' are.
                        If curDebit = 0 AndAlso curCredit = 0 Then
                            If rate = 0 Then
                                If localDebit <> 0 OrElse localCredit <> 0 Then
                                    keepLocal = True
                                End If
                            ElseIf localDebit <> 0 AndAlso localCredit = 0 Then
                                curDebit = localDebit / rate
                            ElseIf localCredit <> 0 AndAlso localDebit = 0 Then
                                curCredit = localCredit / rate
                            ElseIf localDebit <> 0 AndAlso localCredit <> 0 Then
                                keepLocal = True
                            End If
                        ElseIf curDebit <> 0 Then
                            localCredit = 0
                        ElseIf curCredit <> 0 Then
                            localDebit = 0
                        End If
                    End If
                    ' Recomputes local amounts as currency times rate, leaving alone a local
                    ' column the user just edited. Example: Currma = 10 at rate 3.5 gives ma = 35,
                    ' and the zeroed credit side gives da = 0.
                    If Not keepLocal Then
                        If changedColumnName <> colma.Name Then
                            localDebit = curDebit * rate
                        End If
                        If changedColumnName <> colda.Name Then
                            localCredit = curCredit * rate
                        End If
                    End If
                    ' The rate is written back because a local edit may have changed it, and
                    ' CurrName is rebuilt from that rate through QaidGridCurrencyDisplay.
                    QaidGridSetField(row, "CurrSarf", TelvaBexModule.OBJ.ToDec(rate, Nothing))
                    QaidGridSetField(row, "Currma", TelvaBexModule.OBJ.ToDec(curDebit, Nothing))
                    QaidGridSetField(row, "Currda", TelvaBexModule.OBJ.ToDec(curCredit, Nothing))
                    QaidGridSetField(row, "ma", TelvaBexModule.OBJ.ToDec(localDebit, Nothing))
                    QaidGridSetField(row, "da", TelvaBexModule.OBJ.ToDec(localCredit, Nothing))
                    QaidGridSetField(row, "CurrName", QaidGridCurrencyDisplay(QaidGridText(row, "CurrName"), rate))
                    GridView1.RefreshRow(rowHandle)
                Finally
                    QaidGridInternalUpdate = False
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sums the local debit and credit columns over the grid's data rows, passes the totals to
    ''' CaptureQaidOutputTotals and shows them with three decimals. It is skipped while
    ''' QaidGridInternalUpdate is set, so code doing row writes must call it again afterwards.
    ''' </summary>
    Private Sub QaidGridRefreshTotalsFromRows()
        If Not QaidGridInternalUpdate Then
            Dim totalDebit As Decimal = 0
            Dim totalCredit As Decimal = 0
            For rowIndex As Integer = 0 To GridView1.RowCount - 1
                ' Only handles that IsDataRow accepts are added to the totals.
                If GridView1.IsDataRow(rowIndex) Then
                    totalDebit = CDec(totalDebit + TelvaBexModule.OBJ.ToDec(GridView1.GetRowCellValue(rowIndex, colma), Nothing))
                    totalCredit = CDec(totalCredit + TelvaBexModule.OBJ.ToDec(GridView1.GetRowCellValue(rowIndex, colda), Nothing))
                End If
            Next
            CaptureQaidOutputTotals(totalDebit, totalCredit)
            SumMa.Text = CStr(TelvaBexModule.OBJ.ToDec(totalDebit, "n3"))
            SumDa.Text = CStr(TelvaBexModule.OBJ.ToDec(totalCredit, "n3"))
        End If
    End Sub

    ''' <summary>
    ''' Fills the detail editors from a grid row, the reverse of QaidGridCopyEditorsToRow.
    ''' SkipSetIsDirty is raised while the editors are written and reset in Finally even if a
    ''' conversion throws.
    ''' </summary>
    Private Sub QaidGridLoadEditorsFromRow(rowHandle As Integer, Optional eventRow As Object = Nothing)
        Dim row As DataRow = QaidGridGetDataRow(rowHandle, eventRow)
        If Not IsNothing(row) Then
            ' Runs outside both the SkipSetIsDirty and QaidGridInternalUpdate guards, before any
            ' field is read, so the editors show the row after the default currency is applied.
            QaidGridEnsureDefaultCurrency(row)
            SkipSetIsDirty = True
            Try
                IDNumber.Text = CStr(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "IDNumber"), Nothing))
                TreeID.Text = CStr(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "TreeID"), Nothing))
                TreeName.Text = QaidGridText(row, "TreeName")
                TreeCostID.Text = CStr(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "TreeCostID"), Nothing))
                TreeCostName.Text = QaidGridText(row, "TreeCostName")
                ' Project boxes are left blank rather than showing 0, and the item ID is shown
                ' only when a project is set.
                QaidProjectID.Text = If(QaidGridLong(row, "ProjectID") > 0, QaidGridLong(row, "ProjectID").ToString(), "")
                QaidProjectItemID.Text = If(QaidGridLong(row, "ProjectID") > 0 AndAlso QaidGridLong(row, "ProjectItemID") > 0, QaidGridLong(row, "ProjectItemID").ToString(), "")
                QaidProjectName.Text = QaidGridText(row, "ProjectName")
                CurrID.Text = CStr(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "CurrID"), Nothing))
                CurrSarf.Text = CStr(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "CurrSarf"), "n4"))
                ' The currency display uses the rate read back from the CurrSarf editor text, the
                ' four-decimal value just shown, not the raw row value.
                CurrName.Text = QaidGridCurrencyDisplay(QaidGridText(row, "CurrName"), CDec(TelvaBexModule.OBJ.ToDec(CurrSarf.Text, Nothing)))
                Currma.Text = CStr(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "Currma"), "n3"))
                Currda.Text = CStr(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "Currda"), "n3"))
                ma.Text = CStr(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "ma"), "n3"))
                da.Text = CStr(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "da"), "n3"))
                Note.Text = QaidGridText(row, "Note")
                Dim garmetraAmalIdValue As Long = CLng(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "GarmetraAmalID"), Nothing))
                GarmetraAmalID.Text = CStr(garmetraAmalIdValue)
                GarmetraAmalName.Text = QaidGridText(row, "GarmetraAmalName")
                GarmetraAmalState.Text = CStr(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "GarmetraAmalState"), Nothing))
                ' With no GarmetraAmalID, the movement type is cleared rather than read from the row.
                If garmetraAmalIdValue = 0 Then
                    GarmetraAmalHarakaType.SelectedIndex = -1
                Else
                    GarmetraAmalHarakaType.SelectedIndex = CInt(TelvaBexModule.OBJ.ToDec(QaidGridGetField(row, "GarmetraAmalHarakaType"), Nothing))
                End If
            Finally
                SkipSetIsDirty = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the detail editors back to a grid row, including entry-level values (QaidID,
    ''' QaidMalyID, DocumentWait, Del) so each line carries its entry's identity.
    ''' QaidGridInternalUpdate stays set for the whole copy, so QaidGridNormalizeRow and
    ''' QaidGridRefreshTotalsFromRows do nothing if reached midway. The flag is cleared in Finally.
    ''' </summary>
    Private Sub QaidGridCopyEditorsToRow(rowHandle As Integer, Optional eventRow As Object = Nothing)
        Dim row As DataRow = QaidGridGetDataRow(rowHandle, eventRow)
        If Not IsNothing(row) Then
            QaidGridInternalUpdate = True
            Try
                QaidGridSetField(row, "IDNumber", TelvaBexModule.OBJ.ToDec(IDNumber.Text, Nothing))
                QaidGridSetField(row, "QaidID", TelvaBexModule.OBJ.ToDec(QaidID.Text, Nothing))
                QaidGridSetField(row, "QaidMalyID", TelvaBexModule.OBJ.ToDec(QaidMalyID.Text, Nothing))
                ' DocumentID reuses the QaidMalyID value, and DocumentType tags the line with this
                ' form's document type.
                QaidGridSetField(row, "DocumentType", DocumentType_Sheet)
                QaidGridSetField(row, "DocumentID", TelvaBexModule.OBJ.ToDec(QaidMalyID.Text, Nothing))
                QaidGridSetField(row, "DocumentWait", TelvaBexModule.OBJ.ToDec(DocumentWait.Text, Nothing))
                QaidGridSetField(row, "Del", TelvaBexModule.OBJ.ToDec(Del.Text, Nothing))
                QaidGridSetField(row, "TreeID", TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing))
                QaidGridSetField(row, "TreeName", TreeName.Text.Trim())
                ' Runs after TreeID and TreeName are written, so the display fields come from the
                ' new account.
                QaidGridSetTreeDisplayFields(row)
                QaidGridSetField(row, "TreeCostID", TelvaBexModule.OBJ.ToDec(TreeCostID.Text, Nothing))
                QaidGridSetField(row, "TreeCostName", TreeCostName.Text.Trim())
                QaidGridSetField(row, "ProjectID", SilaDimensionTags.ToId(QaidProjectID.Text))
                QaidGridSetField(row, "ProjectName", SilaDimensionUi.ProjectPart(QaidProjectName.Text))
                ' Project item ID and name are stored only when a project ID is present; otherwise
                ' they are reset to 0 and an empty string.
                QaidGridSetField(row, "ProjectItemID", If(SilaDimensionTags.ToId(QaidProjectID.Text) > 0, SilaDimensionTags.ToId(QaidProjectItemID.Text), 0L))
                QaidGridSetField(row, "ProjectItemName", If(SilaDimensionTags.ToId(QaidProjectID.Text) > 0, SilaDimensionUi.ItemPart(QaidProjectName.Text), ""))
                QaidGridSetField(row, "CurrID", TelvaBexModule.OBJ.ToDec(CurrID.Text, Nothing))
                QaidGridSetField(row, "CurrSarf", TelvaBexModule.OBJ.ToDec(CurrSarf.Text, Nothing))
                QaidGridSetField(row, "CurrName", QaidGridCurrencyDisplay(CurrName.Text, CDec(TelvaBexModule.OBJ.ToDec(CurrSarf.Text, Nothing))))
                ' Runs after the typed currency and rate are written, so it works on the user's
                ' values. The amounts are then copied as typed, without passing through
                ' QaidGridNormalizeRow.
                QaidGridEnsureDefaultCurrency(row)
                QaidGridSetField(row, "Currma", TelvaBexModule.OBJ.ToDec(Currma.Text, Nothing))
                QaidGridSetField(row, "Currda", TelvaBexModule.OBJ.ToDec(Currda.Text, Nothing))
                QaidGridSetField(row, "ma", TelvaBexModule.OBJ.ToDec(ma.Text, Nothing))
                QaidGridSetField(row, "da", TelvaBexModule.OBJ.ToDec(da.Text, Nothing))
                QaidGridSetField(row, "Note", Note.Text.Trim())
                QaidGridSetField(row, "GarmetraAmalID", TelvaBexModule.OBJ.ToDec(GarmetraAmalID.Text, Nothing))
                QaidGridSetField(row, "GarmetraAmalName", GarmetraAmalName.Text.Trim())
                QaidGridSetField(row, "GarmetraAmalState", TelvaBexModule.OBJ.ToDec(GarmetraAmalState.Text, Nothing))
                If TelvaBexModule.OBJ.ToDec(GarmetraAmalID.Text, Nothing) = 0 Then
                    ' With no GarmetraAmalID, the movement type is stored as DBNull instead of the
                    ' combo index.
                    QaidGridSetField(row, "GarmetraAmalHarakaType", DBNull.Value)
                Else
                    QaidGridSetField(row, "GarmetraAmalHarakaType", GarmetraAmalHarakaType.SelectedIndex)
                End If
                ' The row is redrawn while QaidGridInternalUpdate is still set.
                GridView1.RefreshRow(rowHandle)
            Finally
                QaidGridInternalUpdate = False
            End Try
        End If
    End Sub
End Class
