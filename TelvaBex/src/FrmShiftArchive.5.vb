' Handles three actions on the shift archive grid's focused row: closing an open shift through a
' dialog, reopening a closed shift after a confirmation, and printing the grid. Close and unlock
' both check a permission through SilaShiftService first. They then need a nonzero focused shift
' ID, and they rerun BtnSearch_Click to refresh the grid after success. Printing wraps
' GridControl1 in a link with a report frame and shows it modally in FrmReport. It then releases
' the link and its printing system and logs a user-history entry.
Imports DevExpress.XtraEditors

Partial Public Class FrmShiftArchive
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnCloseShift_Click(sender As Object, e As EventArgs)
        If Not SilaShiftService.CanCurrentUserCloseShift(True) Then Return

        Dim shiftId = GetFocusedShiftID()
        ' A focused shift ID of 0 is treated as no selection.
        If shiftId = 0 Then
            XtraMessageBox.Show("الرجاء اختيار وردية من الأرشيف", "إقفال وردية",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim shiftRow = SilaShiftService.GetShiftRow(shiftId)
        If shiftRow Is Nothing Then
            XtraMessageBox.Show("الوردية المحددة غير موجودة", "إقفال وردية",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' A nonzero ShiftStatus counts as already closed. If the column is absent, the check is
        ' skipped and the close dialog opens.
        If shiftRow.Table.Columns.Contains("ShiftStatus") AndAlso
           OBJ.ToDec(shiftRow("ShiftStatus"), Nothing) <> 0 Then
            XtraMessageBox.Show("هذه الوردية مقفلة بالفعل. إذا أردت تعديلها، ألغِ القفل أولاً ثم أقفلها من جديد.",
                                "إقفال وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using frm As New FrmShiftClose
            frm.SelectedShiftID = shiftId
            ' Only an OK result refreshes the archive; cancelling leaves the grid untouched.
            If frm.ShowDialog(Me) = DialogResult.OK Then
                BtnSearch_Click(Nothing, Nothing)
            End If
        End Using
    End Sub

    Private Sub BtnUnlock_Click(sender As Object, e As EventArgs)
        If Not SilaShiftService.CanCurrentUserUnlockShift(True) Then Return

        Dim shiftId = GetFocusedShiftID()
        If shiftId = 0 Then
            XtraMessageBox.Show("الرجاء اختيار وردية من الأرشيف", "إلغاء قفل وردية",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If XtraMessageBox.Show(
            "سيتم إلغاء قفل الوردية وفتح مستنداتها للتعديل، ثم يمكنك إقفالها من جديد." & vbCrLf &
            "هل تريد المتابعة؟",
            "إلغاء قفل وردية", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
            Return
        End If

        Dim msg As String = ""
        ' ReopenShift signals failure by returning False, with the reason in msg. On success, a
        ' non-blank msg replaces the default success text.
        If Not SilaShiftService.ReopenShift(shiftId, msg) Then
            XtraMessageBox.Show(msg, "إلغاء قفل وردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If msg.Trim <> "" Then
            XtraMessageBox.Show(msg, "إلغاء قفل وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            XtraMessageBox.Show(
                "تم إلغاء قفل الوردية بنجاح، ويمكن الدخول إليها وتعديل مستنداتها ثم إقفالها من جديد.",
                "إلغاء قفل وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' The refresh runs after either success message, so the grid shows the reopened state.
        BtnSearch_Click(Nothing, Nothing)
    End Sub

#Region "Print"

    Private Function BuildPrintFrame(company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        EnsureReportShell()
        Dim frame As New VelratoReportFrameInfo() With {
            .Title = "أرشيف الورديات",
            .BranchId = BranchID.Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now,
            .Company = company
        }
        ' AppliedFilterTitle is used when it is not Nothing; otherwise the filters are captured
        ' from the shell at print time. EnsureReportShell runs first so that _shell is available
        ' here.
        frame.AddFilters(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()))
        Return frame
    End Function

    Friend Function BuildPrintLink(Optional company As VelratoReportFrameCompany = Nothing) As DevExpress.XtraPrinting.PrintableComponentLink
        Dim PS As New DevExpress.XtraPrinting.PrintingSystem
        Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(PS)
        PS.Links.Add(link)
        link.Component = GridControl1
        ' The right-to-left and column-plan preparation run before the frame is applied, and
        ' RightToLeftLayout is then set to True.
        SilaGridPrint.PrepareRightToLeft(link)
        ColumnPlan.PreparePrint(link)
        link.RightToLeftLayout = True
        VelratoReportFrame.Apply(link, BuildPrintFrame(company))
        PS.ExportOptions.PrintPreview.DefaultFileName = "أرشيف الورديات"
        Return link
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs)
        Dim link = BuildPrintLink(Nothing)
        link.CreateDocument()
        FrmReport.docViewer.DocumentSource = link
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        ' Clearing the source after the modal preview closes keeps FrmReport from holding the link
        ' that is disposed next.
        FrmReport.docViewer.DocumentSource = Nothing
        ' The printing system is read before the link is disposed, so that it can be disposed
        ' separately afterwards.
        Dim ps = link.PrintingSystem
        link.Dispose()
        If ps IsNot Nothing Then ps.Dispose()
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ] عند الساعة: " & Now())
    End Sub
#End Region
End Class
