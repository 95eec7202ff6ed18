' This partial form class runs the final-settlement actions for the account in TreeID: two buttons
' open a receipt proposal, and a third prints a combined report of the account's invoices. Both
' receipt buttons check a user permission flag and refresh the company balance asynchronously,
' then stop if that balance is unavailable or exactly zero, before showing the FrmEsal built by
' BuildFinalReceiptProposal. Printing reads a scoped branch balance first, then checks after each
' wait that the account and document type have not changed and that the balance is still current.
' A completed print or preview then chains into the receipt flow.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core

Partial Public Class FrmFinalTableFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnEsal_Click(sender As Object, e As EventArgs) Handles BtnEsal.Click
        If GridView1.RowCount = 0 Then Exit Sub
        ' A zero permission flag blocks the action; when UserDr is Nothing the check is skipped
        ' entirely.
        If UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("BarEsalQabd")) = 0 Then Exit Sub
        Dim balanceAvailable = Await RefreshFinalCompanyBalanceAsync()
        If Not balanceAvailable Then Exit Sub
        ' A balance with no value is allowed through; only an exact zero stops the receipt from
        ' opening.
        If _companySettlementBalance.HasValue AndAlso _companySettlementBalance.Value = 0D Then
            Exit Sub
        End If

        Using esal As FrmEsal = BuildFinalReceiptProposal(False)
            esal.ShowDialog(Me)
        End Using
        ' The form closes once the dialog returns, whatever the user did in it.
        Me.Close()
    End Sub

    Private Async Sub BtnResetFatora_Click(sender As Object, e As EventArgs) Handles BtnResetFatora.Click
        ' Unlike the receipt button, this one has no grid-row check, uses a different permission
        ' flag and passes True to the proposal builder.
        If UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("BarQaidTaswya")) = 0 Then Exit Sub
        Dim balanceAvailable = Await RefreshFinalCompanyBalanceAsync()
        If Not balanceAvailable Then Exit Sub
        If _companySettlementBalance.HasValue AndAlso _companySettlementBalance.Value = 0D Then
            Exit Sub
        End If

        Using esal As FrmEsal = BuildFinalReceiptProposal(True)
            esal.ShowDialog(Me)
        End Using
        Me.Close()
    End Sub

    Private Async Sub BtnPrint_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrint.MouseDown
        If GridView1.RowCount = 0 Then Exit Sub

        ' These values are captured before the await so they can be compared afterwards, to detect
        ' a change of account or document type while the balance was being read.
        Dim requestedTreeId As Long = TreeID
        Dim requestedDocumentType As Long = DocumentType_Sheet
        Dim initialCurrencyId As Long = SysCurrID
        Dim initialCurrencyName = SysCurrName
        Dim initialBranchBalance = Await SilaScopedAccountBalance.ReadCurrentAsync(
            OBJ.SQLconn.ConnectionString, requestedTreeId, initialCurrencyId, initialCurrencyId)
        ' The form may have been closed during the await, so IsDisposed is checked before any
        ' controls or report are touched.
        If IsDisposed OrElse
           requestedTreeId <> TreeID OrElse
           requestedDocumentType <> DocumentType_Sheet OrElse
           Not SilaScopedAccountBalance.IsLocallyCurrent(initialBranchBalance) Then
            Exit Sub
        End If

        Dim rpt As New RptFatoraReceipt
        Dim AllFSql As String
        Dim dt_Fatora As New DataTable
        Dim GrDt As New DataTable
        AllFSql = ""
        GrDt = OBJ.GetDataTable(FinalFatroaQuery)
        If Not IsNothing(GrDt) AndAlso GrDt.Rows.Count <> 0 Then
            ' Every DocumentID becomes one OR term in a single group; IDs 5 and 9 give " AND (
            ' a.FatoraID=5 OR a.FatoraID=9 ) ".
            AllFSql &= " AND ( a.FatoraID="
            Dim FatoraID As Integer = 0
            For i = 0 To GrDt.Rows.Count - 1
                FatoraID = GrDt.Rows(i)("DocumentID")
                If i = 0 Then
                    AllFSql &= FatoraID
                Else
                    AllFSql &= " OR a.FatoraID=" & FatoraID
                End If

                If i = GrDt.Rows.Count - 1 Then
                    AllFSql &= " ) "
                End If
            Next
        Else
            ' With no invoices there is nothing to print, so the report is released and the
            ' receipt chain is not reached.
            rpt.Dispose()
            Exit Sub
        End If

        ' The line's own item name is preferred, with the master item name as fallback. Deleted
        ' headers and hidden lines are excluded, and rows follow the line order in IDNumber.
        Dim sql As String = "SELECT ISNULL(b.ItemName, c.ItemName) AS ItemName, *," &
                           " (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName," &
                           " (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName," &
                           " (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.FromTreeCostID) AS FromTreeCostName," &
                           " (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.ToTreeCostID) AS ToTreeCostName " &
                           " FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType )" &
                           " JOIN TblItem c ON b.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID " &
                           " WHERE a.Del<>1 AND a.DocumentType=" & DocumentType_Sheet.ToString(Globalization.CultureInfo.InvariantCulture) &
                           " " & AllFSql & " AND (HideRow=0 OR HideRow IS NULL) ORDER BY b.IDNumber ASC"
        dt_Fatora = OBJ.GetDataTable(sql)
        If Not IsNothing(dt_Fatora) AndAlso dt_Fatora.Rows.Count <> 0 Then
            rpt.DataSource = dt_Fatora
        Else
            rpt.Dispose()
            Exit Sub
        End If

        Dim dt2 As DataTable = OBJ.GetDataTable("SELECT * FROM TblInfo")
        If Not IsNothing(dt2) AndAlso dt2.Rows.Count > 0 Then
            Dim Titel = dt2.Rows(0)("Titel").ToString
            Dim SubTitel = dt2.Rows(0)("SubTitel").ToString
            Dim Adress = dt2.Rows(0)("Adress").ToString
            Dim Titel_2 = dt2.Rows(0)("Titel_2").ToString
            Dim SubTitel_2 = dt2.Rows(0)("SubTitel_2").ToString
            Dim Adress_2 = dt2.Rows(0)("Adress_2").ToString
            Dim Note = dt2.Rows(0)("Note").ToString
            Dim LogoSetting = CStr(OBJ.ToDec(dt2.Rows(0)("LogoSetting")))
        End If
        ' The logo is loaded from the rsc folder under the application's startup path.
        rpt.Logo.ImageUrl = Application.StartupPath & "\rsc\" & OBJ.GetValue("SELECT ImagePath FROM TblInfo", "ImagePath")
        rpt.Parameters("ReportTitel").Value = "فواتير الحساب منذ آخر تصفير — على مستوى الشركة"
        rpt.Parameters("UserName").Value = UserCaption

        rpt.XrFatoraAlsafy.Visible = False
        rpt.XrFinalAlsafy.Visible = True
        ' Null Sum values count as zero; for example, 10.5, null and 2 total 12.5, which is then
        ' passed with the "n3" format.
        rpt.Parameters("FinalAlsafy").Value = OBJ.ToDec(dt_Fatora.AsEnumerable().Sum(Function(x) If(x.IsNull("Sum"), 0D, System.Convert.ToDecimal(x("Sum")))), "n3")
        Dim HesabName As String = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & TreeID, "TreeName")
        rpt.Parameters("TreeName").Value = HesabName
        rpt.Parameters("FatoraNote").Value = ""

        ' The quantity total follows the same null-as-zero rule, using the FatoraKmia column.
        rpt.Parameters("FatoraPCs").Value = OBJ.ToDec(dt_Fatora.AsEnumerable().Sum(Function(x) If(x.IsNull("FatoraKmia"), 0D, System.Convert.ToDecimal(x("FatoraKmia")))), "0.000")

        ApplyFinalBranchBalanceOutputPolicy(rpt, initialBranchBalance, initialCurrencyName)
        rpt.XrFatoraTotal.Visible = False
        rpt.XrFatoraAlKhasm.Visible = False

        ' The print is logged in the user history with the account name and the current time.
        SetUserHistory(0, 0, "طباعة فاتورة  ",
                       "طباعة [ فاتورة مبيعات نهائيـة ] رقم: [ " & HesabName & " ]  عند الساعة: " & Now() & " ")

        ' The same conditions are checked again just before output, and the report is discarded if
        ' any of them no longer holds.
        If requestedTreeId <> TreeID OrElse
           requestedDocumentType <> DocumentType_Sheet OrElse
           Not SilaScopedAccountBalance.IsLocallyCurrent(initialBranchBalance) Then
            rpt.Dispose()
            Exit Sub
        End If

        ' The balance policy is applied again once this second check has passed.
        ApplyFinalBranchBalanceOutputPolicy(rpt, initialBranchBalance, initialCurrencyName)

        ' A new PrinterSettings instance reports the system default printer, which is used as the
        ' fallback.
        Dim printerInst As New System.Drawing.Printing.PrinterSettings()
        Dim DefaultPrinter As String = printerInst.PrinterName

        ' Direct printing applies when the program setting is 1 or when no mouse event is
        ' supplied.
        If ProgDr("PrintFatoraDirect") = 1 OrElse IsNothing(e) Then
            If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                Dim PrinterName = ProgDr("CasherPrinter")
                ' An empty or "0" printer setting falls back to the default printer.
                If PrinterName = "" OrElse PrinterName = "0" Then
                    PrinterName = DefaultPrinter
                End If
                ' The status and margin dialogs are suppressed so that direct printing runs
                ' without prompts.
                rpt.PrintingSystem.ShowPrintStatusDialog = False
                rpt.PrintingSystem.ShowMarginsWarning = False
                Try
                    VelratoNumberDisplayHooks.PrepareBound(rpt)
                    rpt.Print(PrinterName)
                Catch printEx As Exception
                    ' On a print failure the error is shown and the method returns, so the receipt
                    ' flow at the end does not start.
                    FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", printEx, "FrmFinalTableFatora.BtnPrint_MouseDown", Me, printEx.Message, MessageBoxIcon.Exclamation, "")
                    rpt.Dispose()
                    Exit Sub
                End Try
            End If

            ' In direct mode a right click opens a preview instead of printing.
            If e IsNot Nothing AndAlso e.Button = MouseButtons.Right Then
                rpt.DisplayName = rpt.Parameters("ReportTitel").Value
                FrmReport.DocumentTitel = rpt.Parameters("ReportTitel").Value
                FrmReport.DocumentNo = ""
                FrmReport.HesabNum = TreeID
                FrmReport.reciver_number = 0
                ' The document is generated before it is handed to the viewer so that pages exist
                ' for display.
                rpt.CreateDocument()
                FrmReport.docViewer.DocumentSource = rpt
                FrmReport.docViewer.Refresh()
                FrmReport.ShowDialog()
            End If
        Else
            rpt.DisplayName = rpt.Parameters("ReportTitel").Value
            FrmReport.DocumentTitel = rpt.Parameters("ReportTitel").Value
            FrmReport.DocumentNo = ""
            FrmReport.HesabNum = TreeID
            FrmReport.reciver_number = 0
            rpt.CreateDocument()
            FrmReport.docViewer.DocumentSource = rpt
            FrmReport.docViewer.Refresh()
            FrmReport.ShowDialog()
        End If

        rpt.Dispose()
        ' After output, the receipt flow starts with its own row, permission and balance checks.
        BtnEsal_Click(Nothing, Nothing)
    End Sub

End Class
