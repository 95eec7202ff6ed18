' Saves and deletes the lines of a financial journal entry (TblQaid rows under a TblQaidNo
' header), reading every value from the form's editor controls. SaveTblQaid validates the editors
' and then takes one of two paths. When the header already exists outside BarQaidTaswya mode, it
' hands the line to the legacy insert and publish helpers. Otherwise it creates or updates the
' header itself and inserts the line with OBJ.AddFieldRowWithIdentityCached. Both paths write a
' user-history entry and refresh the grid. DeleteQaidRow removes one line through
' SilaQaidDocumentCommandService, then logs the removal and reloads the grid, and both methods
' stop first when SilaBranchMode.RefuseSeededDocument refuses the journal on a branch database.
Imports System.Data.SqlClient
Imports PrivaFen
Imports System.Management
Imports System.Security.Cryptography
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Docking2010.Customization
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports System.Web.Script.Serialization
Imports System.Web
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.DataAccess.Sql
Imports DevExpress.XtraReports.UI
Imports System.Drawing.Printing
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports System.Text.Json
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraSplashScreen
Imports System.Data.OleDb

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub SaveTblQaid()
        ' Both outcome fields are cleared first, so any early exit leaves grid-commit callers
        ' seeing a failed save with no row ID.
        QaidGridLastSaveSucceeded = False
        QaidGridLastSavedIDNumber = 0
        If SilaBranchMode.IsBranchDatabase AndAlso
               SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Journal, OBJ.ToDec(QaidID.Text, Nothing), 0) Then
            Return
        End If

        ' A non-empty code means an earlier save left this document needing a reload, so saving is
        ' blocked and the code is turned into the user message by SilaQaidSaveFeedback.
        Dim pendingSaveReloadCode = QaidPendingSaveReloadCode()
        If pendingSaveReloadCode <> "" Then
            XtraMessageBox.Show(SilaQaidSaveFeedback.MessageFor(VelratoQaidLineSaveResult.Failure("",
                "",
                pendingSaveReloadCode)), "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Exit Sub
        End If
        'التأكد عن قيمة ما
        Dim tmaF As Boolean
        Dim Fda1 As Boolean
        Dim Fma1 As Boolean
        Dim Fda As Boolean
        ' Outside BarQaidTaswya mode with no header yet, the first line is committed by
        ' QaidCommitLegacyFirstLineFromEditors and the method always exits here. A warning appears
        ' only when that call fails with non-empty text, so a failure with an empty message exits
        ' silently.
        If Not BarQaidTaswya AndAlso OBJ.ToDec(QaidID.Text, Nothing) = 0 Then
            Dim legacyFirstLineError As String = ""
            If Not QaidCommitLegacyFirstLineFromEditors(legacyFirstLineError) _
                    AndAlso legacyFirstLineError <> "" Then
                XtraMessageBox.Show(legacyFirstLineError, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Exit Sub
        Else
        ' The checks below run in BarQaidTaswya mode or when QaidID is non-zero. A missing journal
        ' sequence stops the save as an error instead of writing a line under sequence zero.
        If OBJ.ToDec(QaidMalyID.Text, Nothing) <= 0 Then
            XtraMessageBox.Show("رقم تسلسل القيد غير مثبت. تم إيقاف الحفظ لحماية البيانات.",
                                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' A line is rejected when base debit and credit are both zero. It is also rejected when
        ' both are non-zero and the currency pair is likewise both zero or both non-zero. Example:
        ' ma=100, da=0 passes; ma=0, da=0 is rejected whatever Currma/Currda hold; ma=100, da=50
        ' with Currma=100, Currda=50 is rejected.
        tmaF = OBJ.ToDec(ma.Text, Nothing) = 0 And OBJ.ToDec(da.Text, Nothing) = 0
        Fda1 = OBJ.ToDec(ma.Text, Nothing) <> 0 And OBJ.ToDec(da.Text, Nothing) <> 0
        Fma1 = OBJ.ToDec(Currma.Text, Nothing) = 0 And OBJ.ToDec(Currda.Text, Nothing) = 0
        Dim Currad As Boolean = OBJ.ToDec(Currma.Text, Nothing) <> 0 And OBJ.ToDec(Currda.Text, Nothing) <> 0
        Fda = Fma1 Or Currad
        If tmaF Or (Fda1 And Fda) Then
            XtraMessageBox.Show("الرجـاء التأكد من القيمـة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If OBJ.ToDec(TreeID.Text, Nothing) = 0 Then
            XtraMessageBox.Show("الرجـاء التأكد من إختيار اسم الحسـاب أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        End If

        ' PrepareShiftForSave can veto the save before anything is written.
        If Not PrepareShiftForSave() Then Exit Sub
        ' This branch covers an existing header outside BarQaidTaswya mode; the line is inserted
        ' and published by the legacy helpers, and the method exits after it.
        If Not BarQaidTaswya AndAlso OBJ.ToDec(QaidID.Text, Nothing) > 0 Then
            Dim insertResult = QaidSaveLegacyInsertedRow()
            ' Any status other than Saved shows the mapped feedback and leaves both outcome fields
            ' at their reset values.
            If insertResult.Status <> SilaQaidLineSaveStatus.Saved Then
                XtraMessageBox.Show(SilaQaidSaveFeedback.MessageFor(insertResult),
                    "رسـالة",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' The row ID is recorded as soon as the insert is saved, before history and
            ' publication, so callers get it even if the steps below fail.
            QaidGridLastSavedIDNumber = insertResult.IDNumber
            Try
                ' Once a reload is pending, later legacy inserts still commit their row but skip
                ' history and publication, going straight to the reload warning.
                If _qaidKnownSaveNeedsReload Then
                    Throw New InvalidOperationException("KNOWN_COMMIT_RELOAD")
                End If

                Dim History As String = "إضافة البند: مدين: [ " &
                    Format(OBJ.ToDec(Currma.Text, Nothing), "0.000") &
                    " ] - دائن: [ " &
                    Format(OBJ.ToDec(Currda.Text, Nothing), "0.000") &
                    " ] - اسم الحساب: [ " &
                    TreeID.Text & " - " & TreeName.Text &
                    " ] - البيان: [ " & Note.Text.Trim &
                    " ] إلى [ القيد المالي ] رقم تسلسل: [ " &
                    OBJ.ToDec(QaidMalyID.Text, Nothing) &
                    " ] عند الساعة: " & Now
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text, Nothing), "إضافة بند قيد", History)
                ' A draft key is passed only during a grid commit, tying the published row to the
                ' draft being saved; otherwise it is empty.
                Dim insertedDraftKey = If(QaidGridCommitInProgress, QaidGridSavingDraftKey, "")
                If Not QaidPublishLegacyInsertedResult(
                        insertResult,
                        AddressOf QaidGridPublishLegacySavedRowCore,
                        insertedDraftKey) Then
                    Throw New InvalidOperationException("KNOWN_COMMIT_RELOAD")
                End If
            Catch
                ' An exception from history writing or publication, not only the two thrown above,
                ' marks the document as needing a reload, logs LEGACY_INSERT_PUBLICATION and shows
                ' the KNOWN_COMMIT_RELOAD message. The inserted row is left as committed.
                _qaidKnownSaveNeedsReload = True
                VelratoQaidWorkflowDiagnostics.Write(
                    "LEGACY_INSERT_PUBLICATION",
                    OBJ.ToDec(QaidID.Text, Nothing),
                    "KNOWN_COMMIT_RELOAD")
                XtraMessageBox.Show(
                    SilaQaidSaveFeedback.MessageFor(
                        VelratoQaidLineSaveResult.Failure("", "", "KNOWN_COMMIT_RELOAD")),
                    "رسـالة",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning)
            End Try

            Exit Sub
        Else
            ' This path is reached in BarQaidTaswya mode, or outside it only when QaidID is
            ' negative. The line is tied to the journal sequence, marked waiting and not deleted,
            ' and blank or non-numeric IsQaidLast and ShiftID are normalised to 0.
            DocumentID.Text = OBJ.ToDec(QaidMalyID.Text, Nothing)
            DocumentWait.Text = "1"
            Del.Text = 0
            If OBJ.ToDec(IsQaidLast.Text, Nothing) = 0 Then
                IsQaidLast.Text = 0
            End If
            If OBJ.ToDec(ShiftID.Text, Nothing) = 0 Then
                ShiftID.Text = 0
            End If
            If DocumentNo.Text.Trim = "" Then

                ' The previous number is the DocumentNo of the highest other QaidID of this
                ' document type. It is passed through GetNextSerial and
                ' VelratoDocumentNumbering.NextOrClassic, and this runs only when no number was
                ' typed.
                Dim sQry As String = "SELECT TOP(1) DocumentNo FROM TblQaidNo a WHERE QaidID<>" & OBJ.ToDec(QaidID.Text, Nothing) &
                    "  AND DocumentType=" & DocumentType_Sheet & " ORDER BY QaidID DESC"
                DocumentNo.Text = VelratoDocumentNumbering.NextOrClassic(
                    OBJ.ToDec(DocumentType_Sheet, Nothing),
                    GetNextSerial(OBJ.GetValue(sQry, "DocumentNo")),
                    Nothing)
            End If
            ' A linked work order is updated only when its row has DocumentType 7777. A failure
            ' stops the save before the header is written.
            If OBJ.ToDec(GarmetraAmalID.Text, Nothing) <> 0 Then

                'تحديث حالة الامر العملية
                ERR = OBJ.SqlCommand("UPDATE TblGarmetraAmal SET GarmetraAmalState=1 WHERE GarmetraAmalID=" &
                        OBJ.ToDec(GarmetraAmalID.Text, Nothing) & " AND DocumentType=7777", False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                        New InvalidOperationException(ERR),
                        "FrmQaidMaly.SaveTblQaid",
                        Me,
                        ERR,
                        "")
                    Exit Sub
                End If
            End If

            If OBJ.ToDec(QaidID.Text, Nothing) = 0 Then
                ERR = AddNewTblQaidNoByForm()
                ' The new header's ID is read back as the largest QaidID saved by the current
                ' user, so it relies on that row being this user's latest.
                QaidID.Text = OBJ.GetMaxID("TblQaidNo", "QaidID", "WHERE SaveUser=" & User)
                ' The command snapshot is refreshed only when the header add reported no error and
                ' produced a positive ID.
                If String.IsNullOrWhiteSpace(ERR) AndAlso OBJ.ToDec(QaidID.Text, Nothing) > 0 Then
                    QaidRefreshCommandSnapshotAfterKnownSave()
                End If
                If DocumentNo.Text.Trim = "" Then
                    ' DocumentNo falls back to the header ID when numbering left it blank.
                    DocumentNo.Text = QaidID.Text.Trim
                End If
                If ERR <> "" OrElse OBJ.ToDec(QaidID.Text, Nothing) = 0 Then

                    FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                        New InvalidOperationException(ERR),
                        "FrmQaidMaly.SaveTblQaid",
                        Me,
                        ERR,
                        "")
                    Exit Sub
                End If

                ' Header-creation history is skipped in BarQaidTaswya mode, as is the line history
                ' further down.
                If Not BarQaidTaswya Then
                    Dim History As String = "إنشاء القيد المالي [ " & QaidNote.Text.Trim & " ] "
                    History = History & " رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text, Nothing) & " ] " &
                            " عند الساعة:  " & Now & "  "
                    SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text, Nothing), "إنشاء قيد", History)
                End If
            Else
                If DocumentNo.Text.Trim = "" Then
                    DocumentNo.Text = QaidID.Text.Trim
                End If
                ' ERR is trimmed, so whitespace-only text from the header update counts as
                ' success.
                ERR = UpdateTblQaidNoByForm("")
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                        New InvalidOperationException(ERR),
                        "FrmQaidMaly.SaveTblQaid",
                        Me,
                        ERR,
                        "")
                    Exit Sub
                End If
            End If

            ' Tarhel(1, True) is called after the header is written and before the line insert.
            Tarhel(1, True)

            ' DocumentWait is always stored as 1 here, whatever the label holds. GarmetraAmalHarakaType
            ' stores the selected index, so it is -1 when nothing is selected.
            Dim fragmentValues = SilaDataAccess.WithNumericDimensionFields(
                New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                    {"TreeID", OBJ.ToDec(TreeID.Text, Nothing)},
                    {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                    {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                    {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                    {"Currma", OBJ.ToDec(Currma.Text, Nothing)},
                    {"Currda", OBJ.ToDec(Currda.Text, Nothing)},
                    {"ma", OBJ.ToDec(ma.Text, Nothing)},
                    {"da", OBJ.ToDec(da.Text, Nothing)},
                    {"DocumentWait", 1},
                    {"Note", Note.Text.Trim},
                    {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                    {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                    {"Del", OBJ.ToDec(Del.Text, Nothing)}
                },
                SilaDimensionTags.QaidFragment(QaidProjectID.Text, BranchID.Text, QaidProjectItemID.Text))

            ' The line values include the dimension tags merged from project, branch and project
            ' item. Most editor text goes through ToDec, while QaidID is passed as raw text, and
            ' the new IDNumber comes back as insertResult.Identity.
            Dim insertResult = OBJ.AddFieldRowWithIdentityCached(
                "TblQaid", "IDNumber", OBJ.ToDec(User, Nothing), fragmentValues)
            ERR = insertResult.ErrorMessage
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowFailure(
                    "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                    New InvalidOperationException(ERR),
                    "FrmQaidMaly.SaveTblQaid",
                    Me,
                    ERR,
                    "")
                Exit Sub
            End If

            If Not BarQaidTaswya Then
                Dim History1 As String = "إضافة البند: مدين: [ " &
                    Format(OBJ.ToDec(Currma.Text, Nothing), "0.000") &
                    " ] - دائن: [ " &
                    Format(OBJ.ToDec(Currda.Text, Nothing), "0.000") &
                    " ] - اسم الحساب: [ " &
                    TreeID.Text & " - " & TreeName.Text &
                    " ] - البيان: [ " & Note.Text.Trim &
                    " ]  إلى [ القيد المالي ] رقم تسلسل: [ " &
                    OBJ.ToDec(QaidMalyID.Text, Nothing) & " ]  " &
                    "عند الساعة:  " & Now & "  "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text, Nothing), "إضافة بند قيد", History1)
            End If
            ' The outcome fields are set only after a successful insert, so every earlier exit on
            ' this path reports failure.
            Dim committedIDNumber As Long = insertResult.Identity
            QaidGridLastSaveSucceeded = True
            QaidGridLastSavedIDNumber = OBJ.ToDec(committedIDNumber, Nothing)
            ' During a grid commit only the saved row is refreshed against its draft key;
            ' otherwise the whole grid reloads focused on the new row.
            If QaidGridCommitInProgress Then
                QaidGridRefreshSavedRow(OBJ.ToDec(committedIDNumber, Nothing), QaidGridSavingDraftKey)
            Else
                FillGrid(committedIDNumber, True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' With SelectedIDNumber at 0 the focused grid row is deleted after confirmation, and the
    ''' editor row is cleared. A non-zero ID deletes that line without prompting and leaves the
    ''' editors untouched.
    ''' </summary>
    Public Sub DeleteQaidRow(Optional ByVal SelectedIDNumber As Long = 0)
        If SilaBranchMode.IsBranchDatabase AndAlso
               SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Journal, OBJ.ToDec(QaidID.Text, Nothing), 0) Then
            Return
        End If

        ' Nothing is deleted while the line editing group is disabled.
        If GroupQaidRow.Enabled = False Then Exit Sub
        Dim RowIDNumber As Long = 0
        Dim Treedata As String = ""
        If SelectedIDNumber = 0 Then
            RowIDNumber = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber), Nothing)
            ' This Treedata value is replaced after the delete by one built from the account
            ' returned through TreeID.
            Treedata = CLng(OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colTreeID), Nothing)) & " - " & GridView1.GetFocusedRowCellDisplayText(colTreeName)
        Else
            RowIDNumber = SelectedIDNumber
        End If
        ' With no focused line ID and no explicit ID, there is nothing to delete.
        If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber), Nothing) = 0 And SelectedIDNumber = 0 Then
            Exit Sub
        End If
        ' Only an interactive delete asks for confirmation, naming the line by its grid index
        ' rather than its IDNumber.
        If SelectedIDNumber = 0 AndAlso XtraMessageBox.Show("هـل تريد تأكيد حذف  البند رقم : [ " & GridView1.GetFocusedRowCellDisplayText(colGridIndex) & " ] من القيـد ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
            Exit Sub
        End If

        Dim TreeID As Long = 0
        Dim deleteFeedback = ""
        Dim deleteAccepted As Boolean = False
        Try
            ' TreeID starts at zero and is passed to TryDeleteEditableLine. Whatever value it
            ' holds afterwards is used for the history text and SetTreeMelsavel.
            Dim QaidEditor = New SilaQaidDocumentCommandService(VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing))
            deleteAccepted = QaidEditor.TryDeleteEditableLine(
                OBJ.ToDec(QaidID.Text, Nothing),
                OBJ.ToDec(DocumentType_Sheet, Nothing),
                RowIDNumber,
                TreeID,
                deleteFeedback)
        Catch
            ' An exception is turned into a failure code, so it is logged and shown the same way
            ' as a refused delete.
            deleteFeedback = "LINE_DELETE_SERVICE_FAILED"
        End Try
        If Not deleteAccepted Then
            VelratoQaidWorkflowDiagnostics.Write("LINE_DELETE_FAILED", OBJ.ToDec(QaidID.Text, Nothing), deleteFeedback)
            ' COMMIT_OUTCOME_UNKNOWN gets its own message because the line may already be gone; it
            ' asks for a reload rather than a retry.
            XtraMessageBox.Show(If(
                deleteFeedback = "COMMIT_OUTCOME_UNKNOWN",
                "لم يصل تأكيد حذف البند. أعد تحميل القيد للتحقق قبل المحاولة مجدداً.",
                "تعذر حذف البند؛ تحقق من صلاحية تعديل هذا القيد وحالته ثم أعد تحميله."),
                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If
        Dim LegacyMelsavel As Long = TreeID

        ' The account label is rebuilt from TreeID and its TblTree name, so the history records
        ' the account the delete reported.
        Treedata = TreeID & " - " & OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & TreeID, "TreeName")
        SetTreeMelsavel(LegacyMelsavel)
        Dim History As String = "إزالة الحساب رقم: [ " & Treedata & " ] " & " من القيد المالي [ " & QaidNote.Text.Trim & " ] "
        History = History & " رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text, Nothing) & " ]  " &
                    "عند الساعة:  " & Now & "  "

        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text, Nothing), "إزالة بند قيد", History)
        ' Only an interactive delete clears the line editors before the grid reloads.
        If SelectedIDNumber = 0 Then BtnClearQaidRow_Click(Nothing, Nothing)
        ' The grid is refilled with the IDNumber editor value passed as the row to focus.
        FillGrid(OBJ.ToDec(IDNumber.Text, Nothing), False)

    End Sub

End Class
