' Adds lifecycle guards, branch-balance refresh wiring and shift checks to the receipt form. When
' reference mode refuses the screen, the form closes during load and its later lifecycle overrides
' skip base processing. Once the form is loaded it subscribes to work-branch changes and
' unsubscribes on disposal; each change clears cached balances and the grid, then restarts the
' async balance refreshes for the new branch. Before a save, the shift checks decide which shift
' ID the receipt keeps.
Imports DevExpress.Data.Linq
Imports DevExpress.Data.Filtering.Exceptions
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Telegram
Imports Telegram.Bot
Imports Telegram.Bot.Types
Imports Telegram.Bot.Types.ReplyMarkups
Imports ZaldaTor
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Returning before MyBase.OnLoad means Load handlers never run, so
        ' AttachReceiptBalanceScope does not subscribe for a refused form.
        If SilaReferenceMode.Active AndAlso SilaReferenceMode.RefuseScreen(Me) Then
            _referenceRefused = True
            Me.Close()
            Return
        End If
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        ' A refused form has already been closed in OnLoad, so skipping the base call keeps Shown
        ' handlers from running on it; the next three overrides do the same.
        If _referenceRefused Then Return
        MyBase.OnShown(e)
    End Sub

    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        If _referenceRefused Then Return
        MyBase.OnActivated(e)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If _referenceRefused Then Return
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If _referenceRefused Then Return
        MyBase.OnFormClosed(e)
    End Sub

    Private Function ReceiptBranchBalanceText(debit As Boolean) As String
        ' The refresh is started but not awaited, so this always returns an empty string at once.
        RefreshReceiptBranchBalanceAsync(debit)
        Return ""
    End Function

    Private Sub AttachReceiptBalanceScope(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The flag stops a duplicate subscription if Load is raised again, and lets the Disposed
        ' handler remove only what was added.
        If _receiptBalanceHooksAttached Then Return
        AddHandler SilaBranchSession.WorkBranchChanged, AddressOf ReceiptWorkBranchChanged
        _receiptBalanceHooksAttached = True
    End Sub

    Private Sub DetachReceiptBalanceScope(sender As Object, e As EventArgs) Handles Me.Disposed
        If Not _receiptBalanceHooksAttached Then Return
        RemoveHandler SilaBranchSession.WorkBranchChanged, AddressOf ReceiptWorkBranchChanged
        _receiptBalanceHooksAttached = False
    End Sub

    Private Sub ReceiptWorkBranchChanged(sender As Object, e As EventArgs)
        ' Events arriving after disposal or before a window handle exists are dropped, because
        ' BeginInvoke needs a live handle.
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Return
        If InvokeRequired Then
            ' Re-posts the same handler onto the UI thread so the grid and labels are only touched
            ' there.
            BeginInvoke(New Action(Of Object, EventArgs)(AddressOf ReceiptWorkBranchChanged), sender, e)
            Return
        End If
        ' The debit and credit counters and the currency counter are bumped together with the
        ' cached balances cleared, so no old-branch figures remain after the switch.
        _branchDebitBalanceVersion += 1
        _branchCreditBalanceVersion += 1
        _branchDebitBalance = Nothing
        _branchCreditBalance = Nothing
        _receiptCurrenciesVersion += 1
        GridControl1.DataSource = Nothing
        TreeMelsavel_ma.Text = ""
        TreeMelsavel_da.Text = ""
        ReceiptBalanceScopeLabel.Visible = False
        ' With no valid branch the form stays in the cleared state and no refresh is started.
        If CurrentBranchID <= 0 Then Return
        RefreshReceiptBranchBalanceAsync(True)
        RefreshReceiptBranchBalanceAsync(False)
        ' Form type 9 reads its tree from TreeID_ma, others from TreeID_da; for example, type 9
        ' with TreeID_ma "1205" refreshes currencies for tree 1205.
        RefreshReceiptCurrencyBalances(CType(OBJ.ToDec(If(FormType_Number = 9, TreeID_ma.Text, TreeID_da.Text)), Long))
    End Sub

    Private Sub RefreshReceiptCurrencyBalances(tree As Long)
        RefreshReceiptCurrencyBalancesAsync(tree)
    End Sub


    Private Function ReceiptBusinessBalance(debit As Boolean) As Decimal
        ' CType from Decimal to Long rounds to the nearest whole number, so a fractional text such
        ' as "12.5" becomes 12 by banker's rounding.
        Return SilaInventoryAtomicOperations.ReadAccountBalance(OBJ.SQLconn.ConnectionString, CType(OBJ.ToDec(If(debit, TreeID_ma.Text, TreeID_da.Text)), Long), CType(OBJ.ToDec(CurrID.Text), Long), CType(SysCurrID, Long))
    End Function


    Private Sub ReceiptNumberAliasVisibility(sender As Object, e As EventArgs) Handles GridControl1.DataSourceChanged
        ' Runs on every data-source change because a new source can bring the alias column back
        ' into view.
        VelratoNumberOutputOnly.HideAliases(GridView1, "__LegacyCurrMelsavel")
    End Sub

    Private Function PrepareShiftForSave() As Boolean
        If Not SilaShiftService.PrepareFinancialShift(Me, ShiftID) Then Return False
        ' Writes "0" into the box whenever its value reads as zero after shift preparation.
        If OBJ.ToDec(ShiftID.Text) = 0 Then ShiftID.Text = 0
        Return True
    End Function

    Private Function PrepareShiftForExistingReceiptSave() As Boolean
        ' Without the shift module, saving goes ahead with no shift checks.
        If Not SilaShiftService.ShiftModuleAvailable Then Return True
        If Not VelratoHospitalShiftGuard.ShiftColumnExists("TblEsal") Then
            XtraMessageBox.Show("تعذر التحقق من عمود الوردية في جدول الإيصالات. شغّل ترقية قاعدة البيانات ثم أعد المحاولة", "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' A zero ID, or an ID with no matching row for this document type, is treated as a new
        ' receipt and gets a fresh shift.
        If OBJ.ToDec(EsalID.Text) = 0 Then
            Return PrepareShiftForSave()
        End If
        Dim existingEsal As DataTable = OBJ.GetDataTable("SELECT EsalID FROM TblEsal WHERE EsalID=" & OBJ.ToDec(EsalID.Text) & " AND DocumentType=" & OBJ.ToDec(DocumentType_Sheet))
        ' Nothing here means the lookup failed, which blocks saving, unlike an empty result.
        If existingEsal Is Nothing Then
            XtraMessageBox.Show("تعذر التحقق من الإيصال قبل حفظ ورديته. أعد المحاولة بعد فحص الاتصال", "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If existingEsal.Rows.Count = 0 Then
            Return PrepareShiftForSave()
        End If
        Dim shiftReadError As String = ""
        Dim existingShiftID As Long = VelratoHospitalShiftGuard.ReadStoredShiftID("TblEsal", "EsalID", CLng(OBJ.ToDec(EsalID.Text)), shiftReadError)
        If shiftReadError <> "" Then
            XtraMessageBox.Show("تعذر قراءة وردية الإيصال" & vbCrLf & shiftReadError, "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim accessError As String = ""
        If Not VelratoHospitalShiftGuard.EditingAllowedForStoredShift(existingShiftID, "إيصال رقم: " & OBJ.ToDec(EsalID.Text), accessError) Then
            XtraMessageBox.Show(accessError, "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' The stored shift is written back so an edit keeps the receipt in its original shift;
        ' invariant culture keeps the digits free of separators.
        ShiftID.Text = existingShiftID.ToString(Globalization.CultureInfo.InvariantCulture)
        Return True
    End Function

    ''' <summary>
    ''' Plain auto-implemented properties with no validation; none of the methods in this class body
    ''' read or write them.
    ''' </summary>
    Public Property SelectedEsalID As Long
    Public Property SelectedEnterNo As Long
    Public Property TempTreeID As Long
    Public Property TempAlqema As Decimal
    Public Property TempAlkasm As Decimal
    Public Property TempNote As String
    Public Property TempFatoraID As Long
    Public Property TempFatoraMasrofID As Long
    Public Property TempFatoraType As Long
    Public Property TempCurrID As Long
    Public Property TempCurrName As String
    Public Property TempCurrSarf As Decimal
    Public Property SelectedGarmetraAmalID As Long
    Public Property TempGarmetraAmalDocumentType As Long
    Public Property SelectedWelvezoEsalID As Long
    Public Property SelectedWelvezoDocumentType As Long
    Public Property SelectedWelvezoHajezType As Long
    Public Property SelectedDriverQema As Decimal
    Public Property SelectedWelvezoHajezKmia As Decimal
    Public Property SelectedWelvezoNaqlCityID As Long
    Public Property SelectedWelvezoNaqlListPrice As Decimal
    Private Function GetEsalSheetById(sheetId As Long) As DataTable
        ' The cache key includes the sheet ID, so each sheet gets its own entry; rows with Del
        ' equal to 1 are excluded.
        Return VelratoReadOnlyDataLoader.GetCachedDataTable("FrmEsal.Sheet|" & sheetId, "SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & sheetId, 30)
    End Function


End Class
