' Right-click handling, balance matching, archive access, settlement-journal opening, printing and
' invoice-detail loading for the movement grid of FrmTreeHaraka. Each menu action reads the
' focused row of GridView1, so GridView1_PopupMenuShowing focuses the clicked row and refreshes
' the item states before the menu appears. Matching writes SetPoint and SetPointNote to TblQaid
' and then reruns BtnSearch_Click, and RowStyle tints rows whose SetPoint is 1. Invoice details
' start as placeholder key rows; PrefetchFatoraDetailsAsync fetches the real rows for all keys in
' one query, guarded by _allFatoraDetailsLoaded, before ExpandAllFatoraRowsAsync expands the
' master rows.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraSplashScreen
Imports ZaldaTor.Core
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports System.Threading.Tasks
Imports System.Windows.Forms

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

#Region "For Statement"

    ''' <summary>
    ''' Opens FrmQaidMaly in settlement mode for the focused movement's account and journal entry,
    ''' owned by this form but not modal. The document date is passed only when the focused row has
    ''' one.
    ''' </summary>
    Private Sub BarQaidTaswyaFromTreeHaraka_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try

            Dim selectedTreeID As Long = GetFocusedHarakaTreeID()
            Dim selectedQaidID As Long = GetFocusedHarakaQaidID()
            Dim selectedTaswyaType As String = GetFocusedQaidTaswyaType(selectedTreeID)

            ' A zero ID or a blank settlement type means no usable row is focused, so the click is
            ' silently ignored.
            If selectedTreeID = 0 OrElse selectedQaidID = 0 OrElse selectedTaswyaType.Trim() = "" Then
                Exit Try
            End If

            ' Permission depends on both the account and the settlement type, so the same user may
            ' be refused for one type and allowed for another.
            If Not CanOpenQaidTaswyaFromTreeHaraka(selectedTreeID, selectedTaswyaType) Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Try
            End If

            Dim frmTaswya As New FrmQaidMaly() With {
            .BarQaidTaswya = True,
            .BarQaidTaswya_Type = selectedTaswyaType,
            .FormType_Number = 11,
                .SelectedQaidTaswyaTreeID = selectedTreeID
            }

            Dim selectedDocumentDate As Date? = GetFocusedHarakaDocumentDate()
            If selectedDocumentDate.HasValue Then
                frmTaswya.SelectedQaidTaswyaDocumentDate = selectedDocumentDate.Value
            End If

            frmTaswya.SelectedQaidTaswyaSaveTime = GetFocusedHarakaSaveTime(selectedQaidID)
            frmTaswya.SelectedQaidTaswyaUseDateMode = True

            frmTaswya.MinimizeBox = False
            frmTaswya.Show(Me)

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTreeHaraka.BarQaidTaswyaFromTreeHaraka_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub


    Private Sub GridView1_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing

        ' Only clicks on a row open the menu. Data rows have handles of 0 or more and group rows
        ' have negative handles, so focus moves only for data rows; the state updates below read
        ' the focused row, which is why they run after it.
        If e.HitInfo.InRow Then

            If e.HitInfo.RowHandle >= 0 Then
                GridView1.FocusedRowHandle = e.HitInfo.RowHandle
            End If

            UpdateFatoraRowsPopupState()
            UpdateBarSetPointState()
            UpdateQaidTaswyaPopupItemState()

            PopupMenu1.ShowPopup(MousePosition)

        End If

    End Sub

    Private Sub UpdateFatoraRowsPopupState()
        ' The expand and collapse items are enabled only when at least one invoice key was
        ' collected; a Nothing list counts as empty.
        Dim canShowFatoraRows As Boolean = _fatoraDetailKeys IsNot Nothing AndAlso _fatoraDetailKeys.Count > 0

        BarOpenAllRows.Enabled = canShowFatoraRows
        BarCollapseAllRows.Enabled = canShowFatoraRows
    End Sub

    Private Sub UpdateBarSetPointState()
        ' A SetPoint of 0 in the focused row means the row is not yet matched, so the item offers
        ' matching; any other value offers to undo it.
        If CDec(OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(Me.colSetPoint), Nothing)) = 0 Then
            BarSetPoint.Caption = "مطابقة رصيد الحركة"
        Else
            BarSetPoint.Caption = "إلغاء مطابقة رصيد الحركة"
        End If
    End Sub

    ''' <summary>
    ''' Toggles the matched flag of the focused journal row in TblQaid. For an unmatched row the
    ''' user confirms, then edits a proposed note built from the row's balance, the currency name
    ''' and today's date as yyyy-MM-dd. For a matched row the user confirms and both the flag and
    ''' the note are cleared. A successful update is logged in user history, and the grid is
    ''' reloaded after either branch, even when ERR reports a failure.
    ''' </summary>
    Private Sub BarBarSetPoint_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarSetPoint.ItemClick

        Try

            Dim IDNumber = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(Me.colIDNumber), Nothing)
            Dim QaidID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(Me.colQaidID), Nothing)
            Dim Mdin2 = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(Me.colSetPoint), Nothing)
            Dim SetPointNote As String = GridView1.GetFocusedRowCellDisplayText(Me.colSetPointNote)
            Dim Melsavel = OBJ.ToDec(OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(Me.colMelsavel), Nothing), "n3")

            ' A row without a journal ID has nothing to update, so the action does nothing, not
            ' even a reload.
            If Not QaidID = 0 Then
                If Mdin2 = 0 Then
                    If XtraMessageBox.Show("هـل تريد تأكيد مطابقة رصيد الحركة ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
                        Exit Try
                    End If
                    Dim FrmSaveBayan As New FrmMultiLineInputBox
                    FrmSaveBayan.Text = "تغيير بيان المطابقة"
                    FrmSaveBayan.LblText.Text = "الـرجـاء إدخـال بيان المطابقة..."
                    FrmSaveBayan.TempReturnedText = "مطابقة رصيد الحركة بقيمة: [ " & Melsavel & " " & SysCurrName & " ] بتاريخ: [ " & Format(Now.Date, "yyyy-MM-dd") & " ]"
                    FrmSaveBayan.ShowDialog()

                    ' The input box reports cancellation through the text "Cancel"; a Nothing or
                    ' blank note also aborts, so a match is never stored without a note.
                    If FrmSaveBayan.TempReturnedText = "Cancel" Then
                        Exit Try
                    End If

                    If IsNothing(FrmSaveBayan.TempReturnedText) Then Exit Try
                    If FrmSaveBayan.TempReturnedText.ToString.Trim() = "" Then Exit Try

                    Dim BayanTaswya As String = FrmSaveBayan.TempReturnedText

                    ' Single quotes in the note are doubled so it stays one N'...' literal. An
                    ' empty ERR means the command succeeded.
                    ERR = OBJ.SqlCommand("UPDATE TblQaid SET SetPoint=1, SetPointNote=N'" & BayanTaswya.Replace("'", "''") & "' WHERE IDNumber=" & IDNumber & "", False)
                    If Not ERR = "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmTreeHaraka.BarBarSetPoint_ItemClick", Me, MessageBoxIcon.Error)
                    Else
                        SetUserHistory(0, 0, "مطابقة حركة", BayanTaswya & " للحساب: [ " & TreeName.Text.Trim & " ]  عند الساعة: " & Now() & " ")
                    End If
                Else
                    If XtraMessageBox.Show("هـل تريد إلغاء مطابقة رصيد الحركة ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
                        Exit Try
                    End If
                    ERR = OBJ.SqlCommand("UPDATE TblQaid SET SetPoint=0, SetPointNote='' WHERE IDNumber=" & IDNumber & "", False)
                    If Not ERR = "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmTreeHaraka.BarBarSetPoint_ItemClick", Me, MessageBoxIcon.Error)
                    Else
                        SetUserHistory(0, 0, "إلغاء مطابقة حركة", "إلغاء مطابقة الحركة:  " & SetPointNote & "  للحساب: [ " & TreeName.Text.Trim & " ]  عند الساعة: " & Now() & " ")
                    End If
                End If
                ' Reloading rebuilds the grid so the row tint and the menu caption follow the new
                ' SetPoint value.
                BtnSearch_Click(Nothing, Nothing)
            End If

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTreeHaraka.BarBarSetPoint_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try

    End Sub

    ''' <summary>
    ''' Opens the document archive keyed by the focused row's IDNumber, with the account name in the
    ''' window title; rows without an ID do nothing.
    ''' </summary>
    Private Sub BarSetPointArchive_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarSetPointArchive.ItemClick

        Try

            Dim IDNumber = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(Me.colIDNumber), Nothing)
            If IDNumber = 0 Then Exit Try
            Dim SetPointDocumentID = IDNumber
            If SetPointDocumentID = 0 Then Exit Try

            SilaArchiveLauncher.Open(Me, CLng(OBJ.ToDec(999999999, Nothing)), CLng(SetPointDocumentID), "بيانات مطابقة حركة", "", False, "إضـافـة مـسـتند | " & Me.TreeName.Text)

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTreeHaraka.BarSetPointArchive_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try

    End Sub


    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        ' Empty grids and negative handles, such as group rows, are left unstyled.
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        ' Matched rows get a semi-transparent orange (alpha 150) as the second gradient colour;
        ' other rows set BackColor2 equal to BackColor so no gradient shows.
        If OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, Me.colSetPoint), Nothing) = 1 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.Orange)
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If
    End Sub

#End Region

#Region "Print"

    Private Sub BarPrint_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        ' The work goes to a pool thread only to be marshalled back with Invoke, so the preview is
        ' built on the UI thread after the click handler returns; the task is not awaited.
        Dim executor = Task.Run(Sub()
                                                        Invoke(Sub() ShowStatementPreview())
                                                    End Sub)
    End Sub

    ''' <summary>
    ''' Builds the printable link from BuildPrintFrame(Nothing) and attaches it to the viewer before
    ''' CreateDocument so the viewer shows the generated pages, then fills the report's title,
    ''' account number and receiver phone from the form's fields.
    ''' </summary>
    Private Sub ShowStatementPreview()
        Dim FrmRe As New FrmReport
        Dim link As DevExpress.XtraPrinting.PrintableComponentLink = BuildPrintLink(BuildPrintFrame(Nothing))
        FrmRe.docViewer.DocumentSource = link
        FrmRe.docViewer.Refresh()
        link.CreateDocument()
        FrmRe.docViewer.Refresh()
        FrmRe.DocumentTitel = Me.Text
        FrmRe.DocumentNo = ""
        FrmRe.HesabNum = Me.TreeID.Text

        FrmRe.reciver_number = Me.MobileNo.Text
        Try
            ' Any wait form still open is closed first; an exception from closing is ignored so
            ' the preview opens either way.
            SplashScreenManager.CloseDefaultWaitForm()
        Catch
        End Try
        FrmRe.ShowDialog()
    End Sub


#End Region

#Region "Prefetch All Fatora Details"

    ''' <summary>
    ''' Builds placeholder detail rows, one per distinct invoice ID and document type referenced by
    ''' the statement, in a table shaped by CreateFatoraDetailsTable; hidden invoice rows are
    ''' excluded. If the statement yields no predicate the empty table is returned. On a query
    ''' failure the error is captured, the summary label shows a message and the rows gathered so
    ''' far are returned instead of throwing.
    ''' </summary>
    Private Async Function ReadFatoraDetailKeysAsync(statement As DataTable) As Task(Of DataTable)
        Dim result As DataTable = CreateFatoraDetailsTable(statement)
        Dim predicate = BuildFatoraKeyPredicate(statement, "h")
        If predicate = "" Then Return result
        Try
            Dim keyTable = Await OBJ.GetDataTableAsync("SELECT DISTINCT h.FatoraID AS __ParentDocumentID,h.DocumentType AS __ParentDocumentType FROM TblFatoraHaraka h WHERE ISNULL(h.HideRow,0)=0 AND (" & predicate & ")")
            If keyTable IsNot Nothing Then
                For Each scannedRow As DataRow In keyTable.Rows
                    Dim prefetchedRow = result.NewRow()
                    ' Key values are converted to the result column types under the invariant
                    ' culture, so a database type that differs from the table schema still fits.
                    prefetchedRow("__ParentDocumentID") = Convert.ChangeType(scannedRow("__ParentDocumentID"), result.Columns("__ParentDocumentID").DataType, Globalization.CultureInfo.InvariantCulture)
                    prefetchedRow("__ParentDocumentType") = Convert.ChangeType(scannedRow("__ParentDocumentType"), result.Columns("__ParentDocumentType").DataType, Globalization.CultureInfo.InvariantCulture)
                    ' Placeholder rows get empty text and zero amounts so that no column is left
                    ' null. __VelratoPlaceholder marks them as not yet loaded.
                    prefetchedRow("ItemName") = ""
                    prefetchedRow("UnitName") = ""
                    prefetchedRow("CarIDNo") = ""
                    prefetchedRow("FatoraGridNote") = ""
                    prefetchedRow("Altol") = 0D
                    prefetchedRow("Alard") = 0D
                    prefetchedRow("Aladad") = 0D
                    prefetchedRow("FatoraKmia") = 0D
                    prefetchedRow("Sar") = 0D
                    prefetchedRow("Sum") = 0D
                    prefetchedRow("__VelratoPlaceholder") = True
                    result.Rows.Add(prefetchedRow)
                Next
            End If
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmTreeHaraka.FatoraDetailKeys", "", Nothing)
            ReportAdvancedSummary.Text = "تعذر تجهيز أصناف الفواتير؛ أعد المحاولة"
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Loads the real item rows for every invoice key in one query and records all keys as loaded.
    ''' Returns True at once when this has already happened, and False when there is no statement,
    ''' no key or no predicate, or when the query fails; a failure leaves _allFatoraDetailsLoaded
    ''' False so a later call tries again.
    ''' </summary>
    Private Async Function PrefetchFatoraDetailsAsync() As Task(Of Boolean)
        If _allFatoraDetailsLoaded Then Return True
        If _statementDetailsDataSet Is Nothing OrElse _fatoraDetailKeys.Count = 0 Then Return False

        Dim statement = _statementDetailsDataSet.Tables("Statement")
        Dim predicate = BuildFatoraKeyPredicate(statement, "b")
        If predicate = "" Then Return False

        Try
            Using busy = SilaBusyIndicator.Begin(Me, "جارٍ عرض أصناف الفواتير…", 400)
                ' Counts every detail query this form issues, including this batch query.
                _fatoraDetailsQueryCount += 1
                Dim detailsTable = Await OBJ.GetDataTableAsync(BuildFatoraDetailsSql(predicate))
                AddDetailRows(detailsTable, 0, 0)
                ' The loaded set is a fresh copy of all keys with ordinal comparison, so every key
                ' now counts as loaded.
                _loadedFatoraDetailKeys = New HashSet(Of String)(_fatoraDetailKeys, StringComparer.Ordinal)
                _allFatoraDetailsLoaded = True
            End Using

            Return True
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmTreeHaraka.InvoiceDetails.All", "", Nothing)
            ReportAdvancedSummary.Text = "تعذر عرض أصناف الفواتير؛ أعد المحاولة"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Expands every data row that has invoice details, but only once the details are loaded; if
    ''' prefetching fails nothing expands.
    ''' </summary>
    Private Async Function ExpandAllFatoraRowsAsync() As Task
        Dim detailsLoaded = Await PrefetchFatoraDetailsAsync()
        If Not detailsLoaded Then Return

        ' BeginUpdate batches the expansions into one repaint; Finally guarantees EndUpdate even
        ' if an expansion throws, otherwise the grid would stay frozen.
        GridView1.BeginUpdate()
        Try
            Dim dataRowCount = GridView1.DataRowCount
            ' Handles 0 to DataRowCount-1 cover only the data rows, not group rows.
            For rowHandle = 0 To dataRowCount - 1
                If RowCanShowFatoraDetails(rowHandle) Then GridView1.ExpandMasterRow(rowHandle)
            Next
        Finally
            GridView1.EndUpdate()
        End Try
    End Function

#End Region

End Class
