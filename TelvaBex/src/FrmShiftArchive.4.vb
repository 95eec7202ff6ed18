' Supplies per-field settings for the shift archive grid and opens the analysis view for the
' focused shift. Column widths, minimum widths, captions and the amount and summable flags are
' lookups on the exact field name, with a default for any field not listed. Clicking the analysis
' button and double-clicking the grid take the same path: read the focused row's ShiftID, stop
' with a message if it is 0, check permission through SilaShiftService, then show a new
' FrmShiftAnalysis carrying that id.
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Partial Public Class FrmShiftArchive
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Gives the preferred width, and any unlisted field gets 95. For every name this is at least
    ''' what GetArchiveColumnMinWidth returns: OpenDateTime gets 135 against 125, the notes get 220
    ''' against 140, and unlisted fields get 95 against 90. Keep the two functions in step when
    ''' adding a case.
    ''' </summary>
    Private Function GetArchiveColumnWidth(ByVal fieldName As String) As Integer
        Select Case fieldName
            Case "OpenDateTime", "CloseDateTime" : Return 135
            Case "CloseNote", "OpenNote" : Return 220
            Case "MemberNames" : Return 180
            Case "ShiftNo", "UserName", "KhazenaName", "CardKhazenaName" : Return 120
            Case Else : Return 95
        End Select
    End Function
    ''' <summary>
    ''' Pairs with GetArchiveColumnWidth. MemberNames shares the notes' minimum of 140 although its
    ''' preferred width is 180.
    ''' </summary>
    Private Function GetArchiveColumnMinWidth(ByVal fieldName As String) As Integer
        Select Case fieldName
            Case "OpenDateTime", "CloseDateTime" : Return 125
            Case "CloseNote", "OpenNote", "MemberNames" : Return 140
            Case Else : Return 90
        End Select
    End Function

    ''' <summary>
    ''' Unknown fields fall through to their own name, so a new column still gets a header, though
    ''' an untranslated one. Some fields share one text, such as the three plain difference fields
    ''' and both bank book-balance fields, so a caption does not identify a single field.
    ''' </summary>
    Private Function GetArchiveArabicCaption(ByVal fieldName As String) As String
        Select Case fieldName
            Case "ShiftNo" : Return "رقم الوردية"
            Case "BranchName" : Return "الفرع"
            Case "UserName" : Return "المستخدم"
            Case "KhazenaName" : Return "الخزينة"
            Case "CardKhazenaName" : Return "المصرف"
            Case "MemberCount" : Return "عدد المشاركين"
            Case "MemberNames" : Return "المشاركون"
            Case "OpenDate" : Return "تاريخ الفتح"
            Case "OpenTime" : Return "وقت الفتح"
            Case "CloseDate" : Return "تاريخ الإقفال"
            Case "CloseTime" : Return "وقت الإقفال"
            Case "OpeningCash" : Return "الرصيد الافتتاحي"
            Case "OpeningBank" : Return "الرصيد الافتتاحي للمصرف"
            Case "CashOperatingDebit" : Return "وارد الخزينة"
            Case "CashOperatingCredit" : Return "صادر الخزينة"
            Case "CashBookBalance" : Return "النقدية المتوقعة"
            Case "CashDifference" : Return "الفرق"
            Case "OpenDateTime" : Return "تاريخ ووقت الفتح"
            Case "CloseDateTime" : Return "تاريخ ووقت الإغلاق"
            Case "CashActualBeforeSettlement" : Return "النقدية المعدودة"
            Case "CashRemainingAfterSettlement" : Return "باقي الخزينة"
            Case "CashDifferenceBeforeSettlement" : Return "فرق الخزينة"
            Case "CashAjezAmount" : Return "عجز الخزينة"
            Case "CashFaiedAmount" : Return "زيادة الخزينة"
            Case "BankOperatingDebit" : Return "وارد المصرف"
            Case "BankOperatingCredit" : Return "صادر المصرف"
            Case "BankBookBalance" : Return "رصيد دفتري المصرف"
            Case "BankExpectedBeforeSettlement" : Return "رصيد دفتري المصرف"
            Case "BankActualBeforeSettlement" : Return "فعلي المصرف"
            Case "BankRemainingAfterSettlement" : Return "باقي المصرف"
            Case "BankDifferenceBeforeSettlement" : Return "فرق المصرف"
            Case "BankAjezAmount" : Return "عجز المصرف"
            Case "BankFaiedAmount" : Return "زيادة المصرف"
            Case "ExpectedBeforeSettlement" : Return "الرصيد الدفتري"
            Case "ActualBeforeSettlement" : Return "الفعلي"
            Case "DifferenceBeforeSettlement" : Return "الفرق"
            Case "SettlementDelivered" : Return "مسلّم"
            Case "SettlementReceived" : Return "مرتجع"
            Case "ExpectedCash" : Return "الرصيد الدفتري"
            Case "ActualCash" : Return "الفعلي"
            Case "ShiftDifference" : Return "الفرق"
            Case "ShiftStatusName" : Return "الحالة"
            Case "OpenNote" : Return "ملاحظات الفتح"
            Case "CloseNote" : Return "ملاحظة الإغلاق"
            Case "DocumentNo" : Return "رقم المستند"
            Case Else : Return fieldName
        End Select
    End Function

    ''' <summary>
    ''' Marks the money columns, covering opening balances, expected and actual figures, settlement
    ''' amounts, operating debits and credits, and cash and bank shortages and surpluses. Names are
    ''' compared exactly, so a new amount column must be added here.
    ''' </summary>
    Private Function IsArchiveAmountField(ByVal fieldName As String) As Boolean
        Select Case fieldName
            Case "OpeningCash", "OpeningBank",
                 "ExpectedBeforeSettlement", "ActualBeforeSettlement", "DifferenceBeforeSettlement",
                 "SettlementDelivered", "SettlementReceived",
                 "ExpectedCash", "ActualCash", "ShiftDifference",
                 "CashActualBeforeSettlement", "CashRemainingAfterSettlement", "CashDifferenceBeforeSettlement",
                 "BankExpectedBeforeSettlement", "BankActualBeforeSettlement", "BankRemainingAfterSettlement", "BankDifferenceBeforeSettlement",
                 "CashOperatingDebit", "CashOperatingCredit", "CashBookBalance",
                 "CashAjezAmount", "CashFaiedAmount", "CashDifference",
                 "BankOperatingDebit", "BankOperatingCredit", "BankBookBalance",
                 "BankAjezAmount", "BankFaiedAmount" : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' All 13 names here also appear in IsArchiveAmountField. Opening balances, book balances,
    ''' expected figures and settlement amounts are amounts but are not summed.
    ''' </summary>
    Private Function IsArchiveSummableField(ByVal fieldName As String) As Boolean
        Select Case fieldName
            Case "CashOperatingDebit", "CashOperatingCredit",
                 "CashActualBeforeSettlement", "CashRemainingAfterSettlement",
                 "CashAjezAmount", "CashFaiedAmount", "CashDifference",
                 "BankOperatingDebit", "BankOperatingCredit",
                 "BankActualBeforeSettlement", "BankRemainingAfterSettlement",
                 "BankAjezAmount", "BankFaiedAmount" : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns 0 both when no usable value is found and when reading the cell throws. The Catch
    ''' swallows any exception, and callers treat 0 as no selection.
    ''' </summary>
    Private Function GetFocusedShiftID() As Long
        Try
            Return OBJ.ToDec(GridView1.GetFocusedRowCellValue("ShiftID"), Nothing)
        Catch
            Return 0
        End Try
    End Function

    Private Sub BtnAnalysis_Click(sender As Object, e As EventArgs)
        Dim id = GetFocusedShiftID()
        ' On 0 it shows an information message and exits, so the analysis form never opens without
        ' a valid shift.
        If id = 0 Then XtraMessageBox.Show("الرجاء اختيار وردية من الأرشيف", "تحليل وردية", MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Sub
        ' The form opens only when this returns True. When it returns False the click does nothing
        ' further here.
        If SilaShiftService.CanOpenShiftAnalysis(True) Then
            Dim frm = New FrmShiftAnalysis() With {.SelectedShiftID = id}
            ' Show(Me) opens the form modeless with the archive form as owner. Each click creates
            ' a new instance, so several analysis windows can be open at once.
            frm.Show(Me)
        End If
    End Sub

    ''' <summary>
    ''' Runs the same path as the button. Passing Nothing is harmless because BtnAnalysis_Click
    ''' reads neither sender nor e.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs)
        BtnAnalysis_Click(Nothing, Nothing)
    End Sub

End Class
