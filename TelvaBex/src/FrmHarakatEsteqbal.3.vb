' Loads service records from TblKhedma for a date range, narrowed by user, period, payment method,
' shift and private/company flags, into the grid, and offers two ways to print them. The search
' handler builds the SQL filter, fills the shared table MyDt, sorts it and adds a computed channel
' column before binding it to GridControl1. BtnPrint sends the grid's rows and the summary text
' boxes to a designed report. The custom-print handler prints the grid control itself, framed by
' BuildGridPrintFrame. LiveHaraka.Enabled switches the search between a silent newest-first
' refresh and an interactive oldest-first search with a wait form.
Imports DevExpress.Spreadsheet
Imports DevExpress.Printing
Imports DevExpress.XtraPrinting
Imports Renci.SshNet

Partial Public Class FrmHarakatEsteqbal
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' زر البحث و عند تحميل البيانات يتم تحميل المخزن داخل الكمبوبوكس
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btn_Search_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Search.Click
        ' SkipEvent suppresses the search while it is set, and missing dates abort it before
        ' anything is shown.
        If SkipEvent = True Then Exit Sub
        If FromDate.EditValue = Nothing Or ToDate.EditValue = Nothing Then Exit Sub
        ' The wait form and the column refit only happen when LiveHaraka is disabled, so a live
        ' refresh runs without interrupting the user.
        Dim SplashShown As Boolean = Not LiveHaraka.Enabled
        If SplashShown Then DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
        Try
            Dim Append As String = ""
            If OBJ.ToDec(SaveUserName.Tag) <> 0 Then Append &= " AND a.SaveUser=" & OBJ.ToDec(SaveUserName.Tag) & " "
            If CmbAlfatra.SelectedIndex > 0 Then Append &= " AND a.VisitFatra=@VisitFatra"
            ' Combo index 0 means all methods, so the stored code is the index minus one, e.g.
            ' index 2 filters PayMethod=1.
            If CmbPayMethod.SelectedIndex > 0 Then Append &= " AND a.PayMethod=" & CmbPayMethod.SelectedIndex - 1
            Append &= VelratoHospitalShiftGuard.BuildShiftFilter(CmbShift, "a")
            ' Leaving both boxes unchecked is treated as wanting both, and the boxes are checked
            ' again to show that.
            If (Not ch_private.Checked And Not ch_company.Checked) Then
                ch_private.Checked = True
                ch_company.Checked = True
            End If
            If (ch_private.Checked And ch_company.Checked) Then
                Append &= " AND (ChPrivate=1 OR ChCompany=1)"
            ElseIf ch_private.Checked Then
                Append &= " AND (ChPrivate=1 AND ChCompany=0)"
            ElseIf ch_company.Checked Then
                Append &= " AND (ChPrivate=0 AND ChCompany=1)"
            End If
            ' ORDER BY must stay the last thing appended, after every WHERE condition.
            If LiveHaraka.Enabled Then
                Append = Append & " ORDER BY FatoraID DESC"
            End If
            MyDt.Clear()

            Dim SplitCols As String = ""
            ' The split amount columns are selected only when the database has them, so the query
            ' still runs where they are missing.
            If VelratoHospitalSettlement.SplitColumnsExist(OBJ.SQLconn) Then
                SplitCols = " a.HospitalCashAmount, a.HospitalCardAmount,"
            End If

            ' Amounts are formatted to three decimals as text, and Albaqy is the net minus the
            ' paid amount. PayMethodName reads the first TblKhedma row with the same FatoraID, and
            ' codes 0 and 2 share one label.
            Dim Comm As String = "SELECT IDNumber, QaidID, FatoraID, SaveDate, SaveTime, VisitFatra, EiadaNo, DocNo, FORMAT(Total, 'n3') AS Total, FORMAT(Alkhasm, 'n3') AS Alkhasm, FORMAT(Alsafy, 'n3') AS Alsafy, FORMAT(TotalAlmadfo, 'n3') AS TotalAlmadfo, FORMAT(Alsafy-TotalAlmadfo, 'n3') AS Albaqy, ChPrivate, ChCompany, PayMethod, VisitType, Note," & SplitCols & " (SELECT TOP(1) UserName FROM TblUser WHERE UserNo=a.SaveUser) AS SaveUserName, Del, (SELECT TOP(1) EiadaName FROM TblEiada WHERE EiadaNo=a.EiadaNo) AS EiadaName, (SELECT TOP(1) SickName FROM TblSick WHERE SickNo=a.SickNo) AS SickName, (SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo) AS DocName, (SELECT TOP(1) ComName FROM TblCompany WHERE ComNo=a.ComNo) AS ComName, (SELECT CASE (SELECT TOP(1) PayMethod FROM TblKhedma WHERE FatoraID=a.FatoraID) WHEN 0 THEN N'نقدي' WHEN 1 THEN N'آجل' WHEN 2 THEN N'نقدي' ELSE N'غير محدد' END AS PayMethodName) AS PayMethodName, FatoraNote FROM TblKhedma a WHERE a.SaveDate BETWEEN @FromDate AND @ToDate " & Append & " "

            Dim adapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(Comm, OBJ.SQLconn)
            ' Time parts are stripped and BETWEEN is inclusive, so both end days are fully
            ' included.
            adapter.SelectCommand.Parameters.AddWithValue("@FromDate", CDate(FromDate.EditValue).Date)
            adapter.SelectCommand.Parameters.AddWithValue("@ToDate", CDate(ToDate.EditValue).Date)
            ' The parameter is added under the same condition that appended @VisitFatra, so the
            ' two must change together.
            If CmbAlfatra.SelectedIndex > 0 Then adapter.SelectCommand.Parameters.AddWithValue("@VisitFatra", CmbAlfatra.Text.Trim)
            adapter.Fill(MyDt)
            If IsNothing(MyDt) Then Exit Sub
            If Not LiveHaraka.Enabled Then
                ' A manual search shows rows oldest first by date then time. ToTable gives MyDt a
                ' new sorted table, while live mode keeps the SQL's newest-first order.
                MyDt.DefaultView.Sort = "SaveDate,SaveTime ASC"
                MyDt = MyDt.DefaultView.ToTable
            End If
            If Not MyDt.Columns.Contains("PayChannelName") Then
                MyDt.Columns.Add("PayChannelName", GetType(String))
            End If
            ' Without the split columns, ChannelNameFromRow receives Nothing for both amounts and
            ' works from PayMethod alone.
            Dim HasSplit As Boolean = (MyDt.Columns.Contains("HospitalCashAmount") AndAlso MyDt.Columns.Contains("HospitalCardAmount"))
            For r As Integer = 0 To MyDt.Rows.Count - 1
                ' Missing doctor or company names are shown as "-" instead of blank cells.
                If IsDBNull(MyDt.Rows(r).Item("DocName")) Then MyDt.Rows(r).Item("DocName") = "-"
                If IsDBNull(MyDt.Rows(r).Item("ComName")) Then MyDt.Rows(r).Item("ComName") = "-"
                MyDt.Rows(r).Item("PayChannelName") = VelratoHospitalSettlement.ChannelNameFromRow(
                    MyDt.Rows(r).Item("PayMethod"),
                    If(HasSplit, MyDt.Rows(r).Item("HospitalCashAmount"), Nothing),
                    If(HasSplit, MyDt.Rows(r).Item("HospitalCardAmount"), Nothing))
            Next
            GridControl1.DataSource = MyDt
            If SplashShown Then
                Me.GridView1.BestFitColumns()
            End If
            BtnPrint.Select()
        Finally
            ' The wait form is closed in Finally, so it goes away even if the query fails, and
            ' only when it was opened at the start.
            If SplashShown Then DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
        End Try

    End Sub
    Private Sub BtnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        If FromDate.EditValue = Nothing Or ToDate.EditValue = Nothing Then Exit Sub

        ' The report is fed from the grid view's rows rather than from MyDt.
        Dim dataTable = OBJ.GetDtFromGridView(GridView1)

        If (GridView1.RowCount = 0 Or dataTable.Rows.Count = 0) Then Exit Sub

        Dim Rpt As New Rpt_harakat_esteqbal
        VelratoReportBranding.ApplyFooter(Rpt)
        Rpt.DataSource = dataTable
        Rpt.Parameters("FromDate").Value = FromDate.EditValue
        Rpt.Parameters("ToDate").Value = ToDate.EditValue
        ' The totals are passed as the text already shown in the summary boxes, not recalculated
        ' here.
        Rpt.Parameters("TxtSumNaqdyPrivate").Value = TxtSumNaqdyPrivate.Text
        Rpt.Parameters("TxtSumAjelPrivate").Value = TxtSumAjelPrivate.Text
        Rpt.Parameters("TxtSumNaqdyCompany").Value = TxtSumNaqdyCompany.Text
        Rpt.Parameters("TxtSumAjelCompany").Value = TxtSumAjelCompany.Text
        Rpt.Parameters("SumAll").Value = TxtSumAll.Text
        Dim titel2 As String = ""
        If CmbAlfatra.SelectedIndex > 0 Then titel2 &= " | الفترة : " & CmbAlfatra.Text
        If CmbPayMethod.SelectedIndex > 0 Then titel2 &= " | طريقة الدفع : " & CmbPayMethod.Text
        ' A transaction-type label is added only when exactly one of the two boxes is checked.
        If (ch_private.Checked And ch_company.Checked) <> True Then
            If ch_private.Checked Then
                titel2 &= " | نوع المعاملة : خاص"
            ElseIf ch_company.Checked Then
                titel2 &= " | نوع المعاملة : شركة"
            End If
        End If
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            titel2 &= " | من تاريخ: " & Format(FromDate.EditValue, "yyyy-MM-dd") & " إلي تاريخ: " & Format(ToDate.EditValue, "yyyy-MM-dd")
        End If
        Rpt.Parameters("titel2").Value = titel2
        Rpt.Parameters("name1").Value = OBJ.GetValue("SELECT Titel AS name1 FROM TblInfo", "name1")
        Rpt.Parameters("name2").Value = OBJ.GetValue("SELECT SubTitel AS name2 FROM TblInfo", "name2")
        Rpt.Parameters("address").Value = OBJ.GetValue("SELECT Adress AS address FROM TblInfo", "address")
        Rpt.Parameters("UserName").Value = User
        ' The logo file name stored in TblInfo is resolved under the rsc folder beside the
        ' executable.
        Rpt.PicLogo.ImageUrl = Application.StartupPath & "\rsc\" & OBJ.GetValue("SELECT ImagePath AS image_path FROM TblInfo", "image_path")
        Rpt.CreateDocument()
        FrmReport.docViewer.DocumentSource = Rpt
        FrmReport.docViewer.Refresh()
        FrmReport.ShowDialog()

        ' The history entry is written after the preview dialog closes.
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub
    Private Function BuildGridPrintFrame() As VelratoReportFrameInfo
        ' The shell must exist before its filters are read below.
        EnsureReportShell()
        Dim frame As New VelratoReportFrameInfo With {
            .Title = Me.Text.Trim(),
            .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption),
            .PrintedAt = Now
        }
        ' A stored applied-filter title wins. Otherwise the current filters are captured from the
        ' shell.
        frame.AddFilters(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()))
        Return frame
    End Function
    Private Sub btn_costomiz_print_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_costomiz_print.Click
        Dim Printing As PrintingSystem = New PrintingSystem()
        Dim Link As PrintableComponentLink = New PrintableComponentLink(Printing)

        Printing.Links.Add(Link)
        ' The grid control itself is printed, so the output follows its current layout.
        Link.Component = GridControl1

        ' The right-to-left setup, column plan and report frame are applied to the link before it
        ' is shown in the viewer.
        SilaGridPrint.PrepareRightToLeft(Link)
        ColumnPlan().PreparePrint(Link)
        Link.RightToLeftLayout = True
        VelratoReportFrame.Apply(Link, BuildGridPrintFrame())

        ' Exports from the preview default to the form's title as the file name.
        Printing.ExportOptions.PrintPreview.DefaultFileName = Me.Text.Trim()
        SilaGridPrint.ShowInReportViewer(Link, Me.Text)
        ' ### set history record ### '
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
        ' ### end set history record ### '
    End Sub

End Class
