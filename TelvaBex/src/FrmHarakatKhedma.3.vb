' Prints the form's filtered grid in one of two ways. The first feeds the grid's rows to a
' designed report, adds computed totals, and builds a title from whichever filter controls are
' set. It shows that report in a modal viewer and then records the print in user history. The
' second prints the grid control directly through a printing link. That link gets right-to-left
' handling, the column plan and a shared frame carrying the title, user and filters.
Imports DevExpress.XtraEditors

Partial Public Class FrmHarakatKhedma
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' An empty grid produces no report and no history entry.
        If GridView1.RowCount = 0 Then Return
        Dim dt As DataTable = OBJ.GetDtFromGridView(GridView1)
        Dim reportz As New Rpt_harakat_khedma()
        VelratoReportBranding.ApplyFooter(reportz)
        reportz.DataSource = dt
        ' Totals are summed from the copied rows, so they cover only what the grid currently
        ' shows.
        reportz.Parameters("SumTotal").Value = OBJ.ToDec(dt.AsEnumerable().Sum(Function(x) Convert.ToDecimal(x("Sum"))), "n3")
        reportz.Parameters("SumKmia").Value = OBJ.ToDec(dt.AsEnumerable().Sum(Function(x) Convert.ToDecimal(x("Kmia"))), "n3")

        ' The discount repeats on every row of its invoice, so only distinct invoice and discount
        ' pairs are summed. For example, an invoice with three rows and a discount of 5 adds 5,
        ' not 15. Working on a copy leaves dt, the report's data source, unchanged.
        Dim dtq As DataTable = dt.Copy()
        dtq.DefaultView.Sort = "FatoraID DESC"

        dtq = dtq.DefaultView.ToTable(True, "FatoraID", "Alkhasm")
        reportz.Parameters("SumAlkhasm").Value = OBJ.ToDec(dtq.AsEnumerable().Sum(Function(x) Convert.ToDecimal(x("Alkhasm"))), "n3")
        reportz.Parameters("UserName").Value = User
        Dim Titel As String = ""
        If OBJ.ToDec(SaveUserName.Tag) <> 0 Then
            Titel = Titel & " | اسم المستخدم: " & SaveUserName.Text
        End If
        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 Then
            Titel = Titel & " | نوع القسم : " & EiadaTypeName.Text
        End If
        If OBJ.ToDec(EiadaNo.Text) <> 0 Then
            Titel = Titel & " | اسم القسم : " & EiadaName.Text
        End If
        If OBJ.ToDec(DocNo.Text) <> 0 Then
            Titel = Titel & " | اسم الدكتور : " & DocName.Text
        End If
        If CmbAlfatra.SelectedIndex > 0 Then
            Titel = Titel & " | الفترة : " & CmbAlfatra.Text
        End If
        If CmbPayMethod.SelectedIndex > 0 Then
            Titel = Titel & " | طريقة الدفع : " & CmbPayMethod.Text
        End If

        ' If both boxes or neither box is checked, no transaction type is added to the title.
        If Not (ch_private.Checked And ch_company.Checked) Then
            If ch_private.Checked Then
                Titel &= " | نوع المعاملة : خاص"
            ElseIf ch_company.Checked Then
                Titel &= " | نوع المعاملة : شركة"
            End If
        End If

        If OBJ.ToDec(ItemID.Text) <> 0 Then
            Titel = Titel & " | اسم الخدمة : " & ItemName.Text
        End If

        If OBJ.ToDec(from_fat.Text) <> 0 And OBJ.ToDec(to_fat.Text) <> 0 Then
            Titel = Titel & " | من فاتورة: " & OBJ.ToDec(from_fat.Text) & " إلي فاتورة: " & OBJ.ToDec(to_fat.Text)
        ElseIf OBJ.ToDec(from_fat.Text) <> 0 Then
            Titel = Titel & " | من فاتورة: " & OBJ.ToDec(from_fat.Text)
        ElseIf OBJ.ToDec(to_fat.Text) <> 0 Then
            ' When only the upper invoice bound is set, the date pickers on the form are cleared.
            ' The date check below then leaves the date range out of the title.
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            Titel = Titel & " | إلي فاتورة: " & OBJ.ToDec(to_fat.Text)
        End If
        ' The date range appears only when both ends are set.
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            Titel = Titel & " | من تاريخ: " & Format(FromDate.EditValue, "yyyy-MM-dd") & " إلي تاريخ: " & Format(ToDate.EditValue, "yyyy-MM-dd")
        End If
        If OBJ.ToDec(TreeCostID.Text) <> 0 Then
            Titel = Titel & " | مركز التكلفة : " & TreeCostName.Text
        End If
        If OBJ.ToDec(SickNo.Text) <> 0 Then
            Titel = Titel & " | اسم المريض : " & SickName.Text
        End If
        If FatoraNote.Text.Trim <> "" Then
            Titel = Titel & " | ملاحظة الفاتورة : " & FatoraNote.Text.Trim
        End If
        reportz.Parameters("titel").Value = Titel
        reportz.CreateDocument()
        FrmReport.docViewer.DocumentSource = reportz
        FrmReport.docViewer.Refresh()
        FrmReport.ShowDialog()
        ' ShowDialog blocks, so the history entry is written after the viewer closes.
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now() & " ")
    End Sub

    Private Function BuildGridPrintFrame() As VelratoReportFrameInfo
        EnsureReportShell()
        Dim frame As New VelratoReportFrameInfo() With {.Title = Me.Text.Trim(), .PrintedBy = Convert.ToString(UserCaption), .PrintedAt = Now()}
        ' Prefers the shell's already applied filter title, and captures the current filters only
        ' when that is Nothing. EnsureReportShell must run first so that _shell exists.
        frame.AddFilters(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()))
        Return frame
    End Function

    Private Sub btn_costomiz_print_Click(sender As Object, e As EventArgs) Handles btn_costomiz_print.Click
        Dim ps As New DevExpress.XtraPrinting.PrintingSystem()
        Dim compositeLink As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        ps.Links.Add(compositeLink)
        compositeLink.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(compositeLink)
        ColumnPlan().PreparePrint(compositeLink)
        compositeLink.RightToLeftLayout = True
        VelratoReportFrame.Apply(compositeLink, BuildGridPrintFrame())
        ' Exports started from the preview default to the form's caption as file name.
        ps.ExportOptions.PrintPreview.DefaultFileName = Me.Text.Trim()
        SilaGridPrint.ShowInReportViewer(compositeLink, Me.Text)
    End Sub

End Class
