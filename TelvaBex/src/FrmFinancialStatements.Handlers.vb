Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

' The statements' zero-line switch and the position and performance views' display text, shown
' as the cash flow view shows its own; the notes' and the review list's display text.
Partial Public Class FrmFinancialStatements

    Private Sub HideZeroLines_CheckedChanged(sender As Object, e As EventArgs) Handles HideZeroLines.CheckedChanged
        ' The loaded package is bound again; binding leaves out the all-zero lines while the switch is on.
        If Not _loading AndAlso _currentPackage IsNot Nothing Then BindPackage()
    End Sub

    Private Sub StatementView_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles ViewPosition.CustomColumnDisplayText, ViewPerformance.CustomColumnDisplayText
        ' Negative indexes are not data rows and keep their default text.
        If e.ListSourceRowIndex < 0 Then Exit Sub
        Dim view As GridView = DirectCast(sender, GridView)
        If e.Column Is PosLine OrElse e.Column Is PerfLine Then
            e.DisplayText = SilaFinancialStatementsPrintService.PlainCaption(Convert.ToString(e.Value))
        ElseIf (e.Column Is PosCurrent OrElse e.Column Is PosComparative OrElse e.Column Is PerfCurrent OrElse e.Column Is PerfComparative) AndAlso Convert.ToString(view.GetListSourceRowCellValue(e.ListSourceRowIndex, "RowKind")) = "Header" Then
            e.DisplayText = ""
        End If
    End Sub

    ''' <summary>
    ''' The printed package shows a not-applicable note's reason after its text; the grid keeps that
    ''' reason in a hidden column, so the text column shows it the same way.
    ''' </summary>
    Private Sub ViewNotes_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles ViewNotes.CustomColumnDisplayText
        If e.ListSourceRowIndex < 0 OrElse e.Column IsNot NoteText Then Exit Sub
        If Not True.Equals(ViewNotes.GetListSourceRowCellValue(e.ListSourceRowIndex, "IsNotApplicable")) Then Exit Sub
        Dim reason As String = "لا ينطبق: " & Convert.ToString(ViewNotes.GetListSourceRowCellValue(e.ListSourceRowIndex, "NotApplicableReason"))
        Dim text As String = Convert.ToString(e.Value).Trim()
        e.DisplayText = If(text = "", reason, text & " - " & reason)
    End Sub

    ''' <summary>
    ''' The review list reads in words: the kind, the statement's tab, what to do (where the help and
    ''' the double click send the user) and an amount only where there is one.
    ''' </summary>
    Private Sub ViewDiagnostics_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles ViewDiagnostics.CustomColumnDisplayText
        If e.ListSourceRowIndex < 0 Then Exit Sub
        Dim kind As String = Convert.ToString(ViewDiagnostics.GetListSourceRowCellValue(e.ListSourceRowIndex, "DiagnosticKind"))
        Dim statement As String = Convert.ToString(ViewDiagnostics.GetListSourceRowCellValue(e.ListSourceRowIndex, "StatementCode"))
        If e.Column Is DiagSeverity Then
            Select Case kind
                Case "TECHNICAL" : e.DisplayText = "خطأ تقني يمنع الإعداد"
                Case "UNBALANCED" : e.DisplayText = "عدم توازن يمنع الإعداد"
                Case "ACCOUNTING" : e.DisplayText = "ملاحظة محاسبية قابلة للتجاوز"
                Case "INFO" : e.DisplayText = "معلومة"
            End Select
        ElseIf e.Column Is DiagStatement Then
            Select Case statement
                Case "POSITION" : e.DisplayText = PagePosition.Text
                Case "PERFORMANCE" : e.DisplayText = PagePerformance.Text
                Case "EQUITY" : e.DisplayText = PageEquity.Text
                Case "CASHFLOW" : e.DisplayText = PageCash.Text
                Case "NOTES" : e.DisplayText = PageNotes.Text
                Case "PACKAGE" : e.DisplayText = "كل القوائم"
            End Select
        ElseIf e.Column Is DiagAction Then
            Dim code As String = Convert.ToString(e.Value)
            If code = "NOTES_INCOMPLETE" OrElse code = "NOTE_NA_REASON" Then
                e.DisplayText = "أكمل الإيضاح أو علّمه «لا ينطبق» مع السبب: الإعدادات ← الإيضاحات"
            ElseIf TelvaBexModule.OBJ.ToDec(ViewDiagnostics.GetListSourceRowCellValue(e.ListSourceRowIndex, "TreeID"), Nothing) <> 0 Then
                e.DisplayText = "صنّف الحساب: الإعدادات ← تصنيف الحسابات"
            ElseIf statement = "CASHFLOW" Then
                e.DisplayText = "راجع حسابات النقد وتصنيفها: زر «تصنيف التدفقات»"
            ElseIf kind = "UNBALANCED" Then
                e.DisplayText = "راجع ميزان القيود وتصنيف الحسابات"
            ElseIf kind = "TECHNICAL" Then
                e.DisplayText = "عالج السبب ثم حدّث المسودة"
            ElseIf kind = "ACCOUNTING" Then
                e.DisplayText = "عالجها أو قرر تجاوزها بسبب موثق"
            Else
                e.DisplayText = "للعلم"
            End If
        ElseIf e.Column Is DiagAmount AndAlso TelvaBexModule.OBJ.ToDec(e.Value, Nothing) = 0 Then
            e.DisplayText = ""
        End If
    End Sub

End Class
