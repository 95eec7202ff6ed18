' Saves a receipt on a background worker while the form stays responsive. StartFastSave writes the
' save metadata into the form, gets blank receipt and journal-number rows, and copies every value
' the worker needs into locals and a request object. It then hands Commit to FastSaveGate. When
' Commit finishes, CompleteFastSave writes the new IDs back, logs a user-history entry, reloads
' the header and starts a second gated read for the extra sections. _fastSaveStatusOperation links
' the status operation begun in the first method to the saved report in the second.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Globalization

Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports ZaldaTor.Core

Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    ' Fast-save path: the save runs asynchronously while SilaFastSaveGate keeps
    ' the UI locked and reports errors. UI data is read on the UI thread first.

    ' UI-thread half of the fast save. Returns True when the save has been
    ' dispatched asynchronously.
    Private Function StartFastSave(ByVal hadEvent As Boolean) As Boolean

        ' These writes come before TryNewRows, which is passed the form itself, so the hidden
        ' fields already hold their values when the new rows are requested.
        FatoraID.Text = OBJ.ToDec(TempFatoraID)
        FatoraType.Text = OBJ.ToDec(TempFatoraType)
        FatoraMasrofID.Text = OBJ.ToDec(TempFatoraMasrofID)
        ItemID.Text = OBJ.ToDec(TempItemID)

        SaveUser.Text = User
        ' Now is read separately for date and time; the date follows SysDateFormat while the time
        ' is always 24-hour.
        SaveDate.Text = Format(Now, SysDateFormat)
        SaveTime.Text = Format(Now, "HH:mm:ss")

        DocumentType.Text = DocumentType_Sheet

        Del.Text = 0
        DocumentWait.Text = 0

        Dim esalRow As DataRow = Nothing
        Dim qaidNoRow As DataRow = Nothing
        Try
            ' A False result and a thrown exception both end with False and nothing dispatched.
            ' _fastSaveFallbackReason then holds either the fixed text or the innermost exception
            ' message.
            If Not VelratoReceiptFastSave.TryNewRows(OBJ.SQLconn.ConnectionString, Me, esalRow, qaidNoRow) Then
                _fastSaveFallbackReason = "schema not cached"
                Return False
            End If
        Catch ex As Exception
            _fastSaveFallbackReason = ex.GetBaseException().Message
            Return False
        End Try

        Dim sheetLabel As String = Convert.ToString(DocumentType_Sheet)
        Dim qaidFragment As String = SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)
        Dim debitTreeText As String = TreeID_ma.Text
        Dim creditTreeText As String = TreeID_da.Text
        Dim debitCostID As Object = OBJ.ToDec(TreeCostID_ma.Text)
        Dim amount As Decimal = OBJ.ToDec(EsalAlQema.Text)
        Dim discount As Object = OBJ.ToDec(EsalAlkhasm.Text)
        Dim noteText As String = EsalNote.Text.Trim()

        ' Journal-line builder runs on the worker thread; nothing used by the
        ' closure may be a control or form value, so everything is captured
        ' into locals first.
        Dim esalTitle As String = LblTitel.Text
        Dim currencyID As Object = OBJ.ToDec(SysCurrID)
        Dim delValue As Object = OBJ.ToDec(Del.Text)
        Dim discountTreeID As Object = TreeDr("TreeID_AlKhasmAlMasmoh")
        Dim naqabaTreeID As Long = Sheet_TreeID_NaqabaNisba
        Dim baladyTreeID As Long = Sheet_TreeID_BaladyNisba
        Dim driverTreeID As Long = Sheet_TreeID_DriverNisba
        Dim naqabaAmount As Object = OBJ.ToDec(NaqabaQema.Text)
        Dim baladyAmount As Object = OBJ.ToDec(BaladyQema.Text)
        Dim driverAmount As Object = OBJ.ToDec(DriverQema.Text)
        Dim driverCostOn As Boolean = ChDriverCost.IsOn
        ' Uses the non-short-circuit And, so both selectors are always read. The result is True
        ' only when each selector is at index 1 and the credit account parses to a nonzero value.
        Dim isHajezCredit As Object = (WelvezoHajezType.SelectedIndex = 1 And WelvezoAlsefa.SelectedIndex = 1) And OBJ.ToDec(TreeID_da.Text) <> 0
        Dim creditTreeValue As Object = OBJ.ToDec(TreeID_da.Text)
        Dim request As VelratoReceiptFastSaveRequest = Nothing
        ' When hadEvent is False the builder returns an empty list. Otherwise it returns exactly
        ' one line, with the amount formatted to two decimals, e.g. 150 becomes "150.00".
        Dim journalLines As Func(Of String, String, List(Of String)) =
            Function(creditAccount As String, creditNature As String) As List(Of String)
                Dim lines As New List(Of String)
                If Not hadEvent Then Return lines
                lines.Add(esalTitle & " عدد: [ " & "1" & " ]  - " & creditAccount & ": [ " & creditTreeText & " ]  - العملة: [ " & currencyID & " ]  - القيمة: [ " & amount.ToString("0.00") & " ]  - الخصم: [ " & discount.ToString & " ]  - " & creditNature & ": [ " & noteText & " ] ")
                Return lines
            End Function
        ' Built now because CompleteFastSave runs later and only receives this text. Amounts here
        ' use three decimals, unlike the two-decimal journal line.
        Dim esalInfo As Object = "الحساب المدين: [ " & TreeName_ma.Text & " ]  - الحساب الدائن: [ " & TreeName_da.Text & " ]  - القيمة: [ " & OBJ.ToDec(EsalAlQema.Text, "0.000") & " ]  - الخصم: [ " & OBJ.ToDec(EsalAlkhasm.Text, "0.000") & " ]  - البيان: [ " & EsalNote.Text.Trim() & " ]   "

        Dim creditTreeID As Long = OBJ.ToDec(creditTreeText)
        ' A pending credit party counts only when no credit account was typed; a typed account
        ' always takes precedence.
        Dim hasPendingCredit As Boolean = creditTreeID = 0 AndAlso _pendingPartyDa IsNot Nothing

        ' The cultures are cloned so the worker formats with the UI's settings. CreditTreeID
        ' chooses as follows: a positive typed account is used as is; with a pending party it is
        ' 0; otherwise it falls back to the debit account. For example, credit "0", no pending
        ' party and debit "1201" give 1201.
        request = New VelratoReceiptFastSaveRequest With {
            .ConnectionString = OBJ.SQLconn.ConnectionString,
            .Culture = CType(Globalization.CultureInfo.CurrentCulture.Clone(), Globalization.CultureInfo),
            .UiCulture = CType(Globalization.CultureInfo.CurrentUICulture.Clone(), Globalization.CultureInfo),
            .SheetID = OBJ.ToDec(DocumentType_Sheet),
            .FormType = FormType_Number,
            .NumberTable = Convert.ToString(TblEsalNo),
            .UserNo = OBJ.ToDec(User),
            .TypedDocumentNo = DocumentNo.Text.Trim(),
            .EsalRow = esalRow,
            .QaidNoRow = qaidNoRow,
            .QaidNotePrefix = esalTitle & " رقم: ",
            .DebitTreeID = OBJ.ToDec(debitTreeText),
            .CreditTreeID = If(creditTreeID > 0, creditTreeID, If(hasPendingCredit, 0L, CLng(OBJ.ToDec(debitTreeText)))),
            .CreditTreeText = creditTreeText,
            .ProjectID = ProjectID.Text,
            .ProjectItemID = ProjectItemID.Text,
            .BranchID = BranchID.Text,
            .ProjectsEnabled = SilaDimensionUi.ProjectsEnabled(),
            .BranchSessionActive = SilaBranchSession.Active(),
            .BaseCurrencyID = currencyID,
            .BalanceGridTreeID = OBJ.ToDec(debitTreeText),
            .JournalLines = journalLines
        }
        If hasPendingCredit Then
            request.PendingCreditPartyID = _pendingPartyDa.PartyID
            request.PendingCreditControlTreeID = _pendingPartyDa.ControlTreeID
        End If

        ' The operation must begin before Run, because CompleteFastSave reports against this same
        ' token.
        _fastSaveStatusOperation = SaveStatus.BeginOperation()
        FastSaveGate.Run(Function() VelratoReceiptFastSave.Commit(request),
                         Sub(result) CompleteFastSave(result, esalInfo, hadEvent),
                         Nothing,
                         "لم يتم حفظ السجل")
        ' True means only that the save was dispatched. Success or failure arrives later through
        ' the gate.
        Return True
    End Function

    Private Sub CompleteFastSave(ByVal result As VelratoReceiptFastSaveResult,
                                 ByVal esalInfo As String,
                                 ByVal hadEvent As Boolean)
        ' The loading scope covers only the write-back of the new IDs and the flags. The saved
        ' report follows after the scope is closed.
        Using SaveStatus.BeginLoading()
            _pendingPartyDa = Nothing
            EsalID.Text = result.EsalID
            DocumentNo.Text = result.DocumentNo
            QaidID.Text = result.QaidID
            IsEsalSaved = True
            BtnWaithigEsalMesg.Visible = False
        End Using
        SaveStatus.ReportSaved(_fastSaveStatusOperation, "تم الحفظ")

        Dim MesgSave As String
        MesgSave = "إنشاء [ " & LblTitel.Text & " ] جديد برقم: [ " & result.EsalID & " ] بتاريخ: [ " & DocumentDate.Text & " ] كالتالي:-  " & esalInfo & " عند الساعة: " & Now & "  "
        ' History is written before the header reload, so a failed reload does not skip the log
        ' entry.
        SetUserHistory(DocumentType_Sheet, result.EsalID, "إيصال جديد", MesgSave)

        Using SaveStatus.BeginLoading()
            ' If the header fails to load, the method returns and the extras refresh is never
            ' started.
            If Not LoadEsalHeader() Then Return
        End Using
        ' The extras refresh in a guarded worker, so a failure here is shown as
        ' a message without hiding the header refresh that precedes it.
        Dim extrasSql As List(Of String) = EsalExtrasQueries()
        ' Captured as a local so the worker closure does not touch OBJ from another thread.
        Dim connectionString As String = OBJ.SQLconn.ConnectionString
        FastSaveGate.Run(Function() SilaFastSaveGate.ReadBatch(connectionString, extrasSql),
                         Sub(results As DataSet) ApplyEsalExtras(results, True),
                         Nothing,
                         "تم حفظ الإيصال، وتعذر تحديث عرضه. أعد فتحه للمراجعة.")
    End Sub
End Class
