' Refreshes two balance displays on this form at the same time: a branch-scoped balance and a
' company settlement balance shown as a difference from the grid total. Each refresh bumps its own
' version counter and clears its display before awaiting a database read. After the read, it drops
' the result if the form is gone or if anything it captured beforehand has changed, such as the
' version, tree, document type, connection or user. RefreshFinalBalancesAsync starts both
' refreshes and sends any exception to diagnostics.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core

Partial Public Class FrmFinalTableFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True only when the fetched amount was applied, and False whenever the result was
    ''' judged stale.
    ''' </summary>
    Private Async Function RefreshFinalCompanyBalanceAsync() As Task(Of Boolean)
        ' A newer call raises the counter, so an older call still awaiting sees a mismatch and
        ' discards its result.
        _finalCompanyVersion += 1
        Dim version = _finalCompanyVersion
        Dim treeId = Me.TreeID
        Dim documentType = DocumentType_Sheet
        Dim connectionString = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Dim userNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        ' The value and its controls are cleared before the await, so an old figure is not shown
        ' while the read runs.
        _companySettlementBalance = Nothing
        TextAlmadfoo.Text = ""
        TextAlmadfoo.Visible = False
        LabelControl1.Visible = False

        Dim result = Await ReadCompanySettlementAsync(connectionString, treeId, CLng(SysCurrID))
        If IsDisposed OrElse Disposing OrElse
           version <> _finalCompanyVersion OrElse
           treeId <> Me.TreeID OrElse
           documentType <> DocumentType_Sheet OrElse
           connectionString <> TelvaBexModule.OBJ.SQLconn.ConnectionString OrElse
           userNo <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then
            Return False
        End If
        If result.Context IsNot Nothing Then
            ' This check runs on the thread pool; the context is then checked again because a
            ' second await has passed.
            If Not Await Task.Run(Function() SilaScopedAccountBalance.IsCurrentRequest(result.Context)) Then Return False
            If IsDisposed OrElse version <> _finalCompanyVersion OrElse
               treeId <> Me.TreeID OrElse
               documentType <> DocumentType_Sheet OrElse
               connectionString <> TelvaBexModule.OBJ.SQLconn.ConnectionString OrElse
               userNo <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then Return False
        End If

        _companySettlementBalance = result.Amount
        If result.Amount.HasValue Then
            Dim dt As DataTable = TryCast(GridControl1.DataSource, DataTable)
            ' Null Sum cells count as zero; with rows 100.5, null and 50, gridSum is 150.5.
            Dim gridSum As Decimal = If(dt Is Nothing,
                                        Decimal.Zero,
                                        dt.AsEnumerable().Sum(Function(row) If(row.IsNull("Sum"), Decimal.Zero, CDec(row("Sum")))))
            ' With gridSum 150.5 and Amount 120, this shows 30.500 in culture number format with
            ' three decimals.
            TextAlmadfoo.Text = (gridSum - result.Amount.Value).ToString("n3")
            TextAlmadfoo.Visible = True
            LabelControl1.Visible = True
        End If
        Return True
    End Function


    Private Async Function RefreshFinalBranchBalanceAsync() As Task
        _finalDisplayVersion += 1
        Dim version = _finalDisplayVersion
        Dim treeId = Me.TreeID
        Dim documentType = DocumentType_Sheet
        _finalBranchBalance = Nothing
        TreeMelsavel.Text = ""
        TreeMelsavel.Properties.NullValuePrompt = "جاري قراءة الرصيد"
        FinalBalanceScopeLabel.Text = "رصيد فرع العمل — جاري القراءة"

        Dim result = Await SilaScopedAccountBalance.ReadCurrentAsync(
            TelvaBexModule.OBJ.SQLconn.ConnectionString,
            treeId, CLng(SysCurrID), CLng(SysCurrID))
        ' IsLocallyCurrent adds the service's own staleness test to the form's captured-state
        ' checks.
        If IsDisposed OrElse Disposing OrElse
           version <> _finalDisplayVersion OrElse
           treeId <> Me.TreeID OrElse
           documentType <> DocumentType_Sheet OrElse
           Not SilaScopedAccountBalance.IsLocallyCurrent(result) Then Return

        _finalBranchBalance = result
        ' When the result is incomplete, the text is left blank so the null-value prompt is shown
        ' instead.
        TreeMelsavel.Text = If(result.IsComplete, result.Amount.Value.ToString("n3"), "")
        TreeMelsavel.Properties.NullValuePrompt = If(result.IsComplete, "", "الرصيد غير متاح")
        FinalBalanceScopeLabel.Text = CStr(result.ScopeLabel & " — " & SysCurrName & " | السداد والتسوية على مستوى الشركة")
        TreeMelsavel.ToolTip = FinalBalanceScopeLabel.Text
    End Function

    Private Async Function RefreshFinalBalancesAsync() As Task
        Try
            ' Both refreshes run concurrently, and Await rethrows only the first failure from
            ' WhenAll.
            Await Task.WhenAll(RefreshFinalBranchBalanceAsync(), RefreshFinalCompanyBalanceAsync())
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FinalInvoice.BalanceDisplay", "", Nothing)
        End Try
    End Function

End Class
