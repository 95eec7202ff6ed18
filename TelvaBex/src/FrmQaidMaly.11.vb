' Saves an edited journal line and then brings the grid up to date, either by reloading it or by
' merging just the saved row into the bound DataTable. UpdateQaidRow saves the line, records user
' history, and then takes one of two paths: during a grid commit it goes to
' QaidGridRefreshSavedRow, otherwise it goes to FillGrid. The publish path fetches one row through
' QaidGridBuildRowsSql. It compares the load version counters before and after the query, and
' drops the result if a newer request has started or the form state has changed.
' QaidGridInternalUpdate, QaidGridBoundQaidID and the last-save fields are shared with the rest of
' the form.
Imports System.Threading
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' The branch-database refusal and a disabled GroupQaidRow both end the call without saving
    ''' anything.
    ''' </summary>
    Public Sub UpdateQaidRow(Optional SelectedIDNumber As Long = 0)
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Journal, CLng(OBJ.ToDec(QaidID.Text)), 0) Then Exit Sub
        If GroupQaidRow.Enabled Then

            ' This is cleared before saving so that any early exit leaves it False.
            QaidGridLastSaveSucceeded = False

            ' For example, with SelectedIDNumber 0 and IDNumber text "57", the line with ID 57 is
            ' saved.
            Dim Id As Long = If(SelectedIDNumber > 0, SelectedIDNumber, CLng(OBJ.ToDec(IDNumber.Text)))
            Dim saveResult = QaidSaveLegacyExistingRow(Id)
            ' Any status other than Saved shows the feedback message and stops, so no history
            ' entry is written and the grid is not refreshed.
            If saveResult.Status <> SilaQaidLineSaveStatus.Saved Then
                XtraMessageBox.Show(SilaQaidSaveFeedback.MessageFor(saveResult), "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            QaidGridLastSaveSucceeded = True
            QaidGridLastSavedIDNumber = saveResult.IDNumber

            ' History is written only when BarQaidTaswya is False, with both amounts formatted to
            ' three decimals.
            If Not BarQaidTaswya Then
                Dim Mseg = ""
                Mseg = "تعديل البند: مدين: [ " & Format(OBJ.ToDec(Currma.Text), "0.000") & " ] - دائن: [ " & Format(OBJ.ToDec(Currda.Text), "0.000") & " ] - اسم الحساب: [ " & TreeID.Text & " - " & TreeName.Text & " ] - البيان: [ " & Note.Text.Trim & " ]  في [ " & "القيد المالي" & " ] رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text) & " ]  عند الساعة:  " & Now & "  "

                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), "إضافة بند قيد", Mseg)
            End If

            QaidGridLastSaveSucceeded = True
            QaidGridLastSavedIDNumber = Id
            ' During a commit, QaidGridRefreshSavedRow sees QaidGridCommitInProgress still True,
            ' so it only stores the refresh as pending under QaidGridSavingDraftKey.
            If QaidGridCommitInProgress Then
                QaidGridRefreshSavedRow(Id, QaidGridSavingDraftKey)
            Else
                FillGrid(OBJ.ToDec(IDNumber.Text), True)
            End If


        End If
    End Sub

    ''' <summary>
    ''' LocateByValue returns a negative handle when no row has this IDNumber, and in that case
    ''' selection and focus stay unchanged.
    ''' </summary>
    Private Sub FocusRowByID(idNumber As Long)
        Dim rh As Integer = GridView1.LocateByValue("IDNumber", idNumber)
        If rh >= 0 Then
            GridView1.ClearSelection()
            GridView1.FocusedRowHandle = rh
            GridView1.SelectRow(rh)
            GridView1.MakeRowVisible(rh)
        End If
    End Sub

    ''' <summary>
    ''' Each lookup name comes from a correlated TOP(1) subquery. GridIndex is numbered with the
    ''' same order expression as the final ORDER BY, so it matches the display order.
    ''' ProjectItemName is present only when ProjectItemsReady is True.
    ''' </summary>
    Private Function QaidGridBuildRowsSql(qaidIDValue As Long, Optional idNumberValue As Long = 0) As String
        Dim orderSql As String = VelratoDocumentLineOrder.ReadOrderSql(OBJ.SQLconn.ConnectionString, False, "a")
        Dim sql As String = "SELECT ROW_NUMBER() OVER (order by " & orderSql & ") AS GridIndex, " &
                            "(SELECT TOP(1) TreeNum + '-' + TreeName FROM TblTree WITH (NOLOCK) WHERE TreeID=a.TreeID) AS TreeName, " &
                            "(SELECT TOP(1) CONVERT(nvarchar, TreeCostID) + '-' + TreeCostName FROM TblTreeCost WITH (NOLOCK) WHERE TreeCostID=a.TreeCostID) AS TreeCostName, " &
                            "(SELECT TOP(1) ProjectName FROM TblProject WITH (NOLOCK) WHERE ProjectID=a.ProjectID) AS ProjectName" &
                            If(SilaDimensionUi.ProjectItemsReady(), ", (SELECT TOP(1) ItemName FROM TblProjectItem WITH (NOLOCK) WHERE ProjectItemID=a.ProjectItemID) AS ProjectItemName", "") &
                            ", (SELECT TOP(1) CONVERT(nvarchar,GarmetraAmalID) + ' - ' + GarmetraAmalName FROM TblGarmetraAmal WITH (NOLOCK) WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalName, " &
                            "(SELECT TOP(1) GarmetraAmalState FROM TblGarmetraAmal WITH (NOLOCK) WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalState, " &
                            SilaSubLedgerDisplay.ParentNameSql("a.TreeID", "(SELECT TOP(1) TreeNum + '-' + TreeName FROM TblTree WITH (NOLOCK) WHERE TreeID=(SELECT TOP(1) TreeID_3 FROM ViewTree WITH (NOLOCK) WHERE TreeID=a.TreeID))") &
                            " AS TreeParentName, (SELECT TOP(1) CurrName FROM TblCurrency WITH (NOLOCK) WHERE CurrID=a.CurrID) AS CurrName, " &
                            "* FROM TblQaid a WITH (NOLOCK) WHERE a.QaidID=" & qaidIDValue
        ' A positive value narrows the result to one line, which the publish path uses. A value of
        ' 0 returns every line of the journal.
        If idNumberValue > 0 Then
            sql &= " AND a.IDNumber=" & idNumberValue
        End If
        sql &= " ORDER BY " & orderSql
        Return sql
    End Function

    ''' <summary>
    ''' The two wrappers differ only in the firstSavedHeader flag they pass on.
    ''' </summary>
    Private Function QaidGridPublishLegacySavedRowCore(savedIDNumber As Long, draftKey As String) As Boolean
        Return QaidGridPublishSavedRowCore(savedIDNumber, draftKey, False)
    End Function

    Private Function QaidGridPublishFirstSavedRowCore(savedIDNumber As Long, draftKey As String) As Boolean
        Return QaidGridPublishSavedRowCore(savedIDNumber, draftKey, True)
    End Function

    ''' <summary>
    ''' Returns True only when exactly the saved row was fetched and merged into the current grid
    ''' table.
    ''' </summary>
    Private Function QaidGridPublishSavedRowCore(savedIDNumber As Long, draftKey As String, firstSavedHeader As Boolean) As Boolean
        ' While QaidGridInternalUpdate is True, a re-entrant call returns False instead of merging
        ' twice.
        If savedIDNumber <= 0 OrElse IsDisposed OrElse Disposing OrElse QaidGridInternalUpdate Then Return False

        Dim qaidIDValue As Long = OBJ.ToDec(QaidID.Text)
        Dim connectionString As String = OBJ.SQLconn.ConnectionString
        ' The live connection must be the one the header was loaded from.
        If qaidIDValue <= 0 OrElse Not String.Equals(connectionString, _qaidHeaderSource, StringComparison.Ordinal) Then Return False

        Dim table As DataTable = TryCast(GridControl1.DataSource, DataTable)
        If table Is Nothing Then Return False

        Dim expectedQaidID As Long = QaidGridBoundQaidID
        ' A grid bound to a different QaidID is accepted only for a header saved for the first
        ' time. In that case the grid must be bound to 0, and the header identity must match this
        ' QaidID, the sheet document type and QaidMalyID.
        If expectedQaidID <> qaidIDValue Then
            If Not firstSavedHeader _
               OrElse expectedQaidID <> 0 _
               OrElse _qaidHeaderIdentity Is Nothing _
               OrElse _qaidHeaderIdentity.QaidID <> qaidIDValue _
               OrElse _qaidHeaderIdentity.DocumentType <> DocumentType_Sheet _
               OrElse _qaidHeaderIdentity.DocumentID <> CLng(OBJ.ToDec(QaidMalyID.Text)) Then
                Return False
            End If

            ' Any readable row that already has a positive IDNumber means the table belongs to
            ' lines already saved, so the merge is refused.
            For Each existingRow As DataRow In table.Rows
                If QaidGridRowCanRead(existingRow) AndAlso QaidGridLong(existingRow, "IDNumber") > 0 Then
                    Return False
                End If
            Next
        End If

        ' Incrementing both counters marks older pending refreshes and loads as outdated.
        ' requestVersion identifies this load, so a newer load started during the query makes this
        ' result stale.
        Interlocked.Increment(QaidGridSavedRowRefreshRequestVersion)
        Dim requestVersion As Integer = Interlocked.Increment(QaidGridLoadVersion)
        Dim dataSet As DataSet = VelratoReadOnlyDataLoader.ExecuteDataSetBatchWithConnection(
            {QaidGridBuildRowsSql(qaidIDValue, savedIDNumber)},
            15,
            connectionString,
            Nothing)

        ' Every precondition is checked again after the query, since the form may have changed
        ' while it ran. The result must be exactly one table holding exactly one row with
        ' savedIDNumber.
        If IsDisposed OrElse Disposing OrElse requestVersion <> QaidGridLoadVersion _
           OrElse qaidIDValue <> CLng(OBJ.ToDec(QaidID.Text)) _
           OrElse Not String.Equals(connectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) _
           OrElse QaidGridBoundQaidID <> expectedQaidID _
           OrElse Not Object.ReferenceEquals(table, GridControl1.DataSource) _
           OrElse
           dataSet Is Nothing OrElse dataSet.Tables.Count <> 1 OrElse dataSet.Tables(0).Rows.Count <> 1 _
           OrElse Not QaidGridTableContainsIDNumber(dataSet.Tables(0), savedIDNumber) Then
            Return False
        End If

        ' Finally resets the flag even when the check below returns early.
        QaidGridInternalUpdate = True
        Try
            QaidGridEnsureDraftKeyColumn(table)
            QaidRememberLegacyLoadedRows(dataSet.Tables(0), False)
            Dim addedRow As DataRow = QaidGridApplySingleRowToTable(table, dataSet.Tables(0).Rows(0), savedIDNumber, draftKey)
            ' If the apply step returns Nothing or a row with another IDNumber, the result is
            ' False and the table stays bound to its previous QaidID.
            If addedRow Is Nothing OrElse QaidGridLong(addedRow, "IDNumber") <> savedIDNumber Then Return False
            QaidGridEnsureSavedRowGridIndex(addedRow, table)
            ' AcceptChanges makes the merged row count as unchanged rather than as a pending edit.
            addedRow.AcceptChanges()
            ' For a first-saved header, this moves the binding from 0 to the new QaidID.
            QaidGridBoundQaidID = qaidIDValue
            QaidGridHideDraftKeyColumn()
        Finally
            QaidGridInternalUpdate = False
        End Try

        QaidGridRefreshTotalsFromRows()
        GridView1.RefreshData()
        ' Records this request as the last completed load.
        QaidGridCompletedLoadVersion = requestVersion
        Return True
    End Function

    Private Sub QaidGridRefreshSavedRow(savedIDNumber As Long, draftKey As String)
        If savedIDNumber <= 0 OrElse IsDisposed OrElse Disposing Then Return
        ' While a commit or a lookup is opening, only the latest request is kept, and each new
        ' call overwrites the pending ID and key. A null draft key becomes an empty string.
        If QaidGridCommitInProgress OrElse QaidGridLookupOpening Then
            QaidGridSavedRowRefreshPending = True
            QaidGridSavedRowRefreshPendingIDNumber = savedIDNumber
            QaidGridSavedRowRefreshPendingDraftKey = If(draftKey, "").Trim()
            Return
        End If
        QaidGridStartSavedRowRefresh(savedIDNumber, If(draftKey, "").Trim())
    End Sub

    Private Function QaidGridTableContainsIDNumber(table As DataTable, idNumber As Long) As Boolean
        ' Returns False for a null table, a non-positive ID or a table without an IDNumber column.
        If IsNothing(table) OrElse idNumber <= 0 OrElse Not table.Columns.Contains("IDNumber") Then Return False
        Return table.Select("IDNumber=" & idNumber).Length > 0
    End Function

    Private Function TreeCostNameCached(treeCostId As Long) As String
        Dim name As String = VelratoInvoiceStartupCache.GetTreeCostName(treeCostId)
        ' An empty cached name counts as a miss and falls back to a direct query.
        ' CurrencyNameCached follows the same pattern.
        If name <> "" Then Return name
        Return OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & treeCostId, "TreeCostName")
    End Function

    Private Function CurrencyNameCached(currId As Long) As String
        Dim name As String = VelratoInvoiceStartupCache.GetCurrencyName(currId)
        If name <> "" Then Return name
        Return OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & currId, "CurrName")
    End Function

End Class
