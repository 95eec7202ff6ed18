' A search dialog that lists rows in a grid and lets the user pick one by double-click or Enter,
' returning that row's SickNo, FatType and FatNo through public properties before closing. Escape
' closes with the properties reset. On load the grid's rows are snapshotted into WaitdDt. The two
' toggle switches rebuild the grid from copies of that snapshot, deleting rows by the visit-done
' column. Row colouring and the print frame read the same columns and switches, so the printed
' filter lines describe what is shown.
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmSearchSick
    Public Property SickNo As Long = 0
    Public Property FatType As String = ""
    Public Property FatNo As Long = 0
    ''' <summary>
    ''' Holds the snapshot taken at load. Each toggle binds a copy of it, so deleting rows from the
    ''' view never shrinks the snapshot.
    ''' </summary>
    Dim WaitdDt As New DataTable

    Private Sub FrmSearchSick_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The snapshot must be taken before the switch is set, because if setting IsOn changes the
        ' switch, its Toggled handler runs and rebinds the grid from WaitdDt.
        WaitdDt = OBJ.GetDtFromGridView(GridView1)
        ch_show_wait_list.IsOn = True
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            ' A focused row with no HajezNo value is ignored, leaving the three properties as they
            ' were.
            If GridView1.GetFocusedRowCellValue("HajezNo") = Nothing Then
                Exit Sub
            End If
            SickNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colSickNo), Nothing)
            FatType = GridView1.GetFocusedRowCellValue(G_visit_type)
            FatNo = GridView1.GetFocusedRowCellValue(colFatoraID)
            ' The three properties are the only result this form exposes, so they are set before
            ' closing.
            Me.Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSearchSick.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning, "")
            Exit Sub
        End Try
    End Sub
    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        ' Whenever the row count changes, each row whose HajezNo shows 0 is numbered by its
        ' position. For example, the row at index 2 gets 3. Rows with empty text are skipped
        ' before the numeric comparison.
        For i As Integer = 0 To GridView1.RowCount - 1
            If Not IsDBNull(GridView1.GetRowCellDisplayText(i, G_hajez_no)) AndAlso GridView1.GetRowCellDisplayText(i, G_hajez_no) <> "" Then
                If GridView1.GetRowCellDisplayText(i, G_hajez_no) = 0 Then
                    GridView1.SetRowCellValue(i, G_hajez_no, i + 1)
                End If
            End If
        Next
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        ' A call with e set to Nothing is handled like Enter. This path checks the SickNo column,
        ' not HajezNo as double-click does.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If Not GridView1.RowCount = 0 Then
                If Not GridView1.GetFocusedRowCellValue(colSickNo) = Nothing Then
                    SickNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colSickNo), Nothing)
                    FatType = GridView1.GetFocusedRowCellValue(G_visit_type)
                    FatNo = GridView1.GetFocusedRowCellValue(colFatoraID)
                    Me.Close()
                End If
            End If
        End If
    End Sub

    Private Sub FrmSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Up or Down pressed anywhere on the form moves focus into the grid, so the arrows then
        ' move between rows.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape zeroes all three results, so a cancelled search returns SickNo = 0.
            SickNo = 0
            FatType = ""
            FatNo = 0
            Me.Close()
        End If
    End Sub

    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle

        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then
            Exit Sub
        End If
        Dim F_SickStatus As String = GridView1.GetRowCellDisplayText(e.RowHandle, G_visit_type)
        Dim F_visit_don As String = GridView1.GetRowCellDisplayText(e.RowHandle, G_visit_don)
        Dim F_Status_Hajez As String = GridView1.GetRowCellDisplayText(e.RowHandle, G_hajez_no)
        ' Visit-done "1" is checked first, so such a row is green even if its visit type is the
        ' preliminary booking. Setting BackColor2 equal to BackColor removes any gradient from
        ' uncoloured rows.
        If Not IsDBNull(GridView1.GetRowCellDisplayText(e.RowHandle, G_visit_don)) AndAlso GridView1.GetRowCellDisplayText(e.RowHandle, G_visit_don) = "1" Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightGreen)
        ElseIf Not IsDBNull(GridView1.GetRowCellDisplayText(e.RowHandle, G_visit_type)) AndAlso GridView1.GetRowCellDisplayText(e.RowHandle, G_visit_type) = "حجز مبدئي" Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.Orange)
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If
    End Sub

    Private Function BuildWaitListPrintFrame() As VelratoReportFrameInfo
        Dim Frame As New VelratoReportFrameInfo() With {
            .Title = "قائمة الانتظار",
            .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption),
            .PrintedAt = Now
        }

        ' Removes the Arabic tatweel character and takes the trimmed text after the first colon as
        ' the doctor name. A title with no colon, or nothing after it, adds no line.
        Dim Cleared As String = Me.Text.Replace("ـ"c.ToString, "")
        Dim ColonIdx As Integer = Cleared.IndexOf(":"c)
        If ColonIdx >= 0 AndAlso Cleared.Substring(ColonIdx + 1).Trim.Length > 0 Then
            Frame.FilterLines.Add("الطبيب: " & Cleared.Substring(ColonIdx + 1).Trim)
        End If

        ' A view line is added only when exactly one switch is on. Both on or both off add none.
        If ch_show_wait_list.IsOn AndAlso Not ch_show_kashf_don_list.IsOn() Then
            Frame.FilterLines.Add("العرض: حالات الانتظار")
        ElseIf ch_show_kashf_don_list.IsOn AndAlso Not ch_show_wait_list.IsOn() Then
            Frame.FilterLines.Add("العرض: الحالات المكشوف عليها")
        End If

        Return Frame
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim PS As New DevExpress.XtraPrinting.PrintingSystem()
        Dim PL As New DevExpress.XtraPrinting.PrintableComponentLink(PS)
        PS.Links.Add(PL)
        PL.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(PL)
        ' The link is set right-to-left after PrepareRightToLeft, and the frame is applied before
        ' the preview is shown.
        PL.RightToLeftLayout = True

        VelratoReportFrame.Apply(PL, BuildWaitListPrintFrame())
        PS.ExportOptions.PrintPreview.DefaultFileName = "قائمة الانتظار"
        SilaGridPrint.ShowInReportViewer(PL, "قائمة الانتظار")

        ' Logs the print in the user history with the form title and the current time.
        SetUserHistory(0, 0, "طباعة قائمة مرضى", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now() & " ")
    End Sub

    Private Sub ch_show_wait_list_Toggled(sender As Object, e As EventArgs) Handles ch_show_wait_list.Toggled, ch_show_kashf_don_list.Toggled
        ' Rebinding a fresh copy first brings back rows deleted by the previous choice before this
        ' one filters again.
        GridControl1.DataSource = WaitdDt.Copy
        If ch_show_wait_list.IsOn And ch_show_kashf_don_list.IsOn = True Then
            GridControl1.DataSource = WaitdDt.Copy
        ElseIf ch_show_wait_list.IsOn Then
            ' Rows are deleted from the last index backwards, so each deletion leaves the indexes
            ' still to visit unchanged.
            For i As Integer = GridView1.RowCount - 1 To 0 Step -1
                If Not IsDBNull(GridView1.GetRowCellDisplayText(i, G_visit_don)) Then
                    If GridView1.GetRowCellDisplayText(i, G_visit_don) = "1" Then
                        GridView1.DeleteRow(i)
                    End If
                End If
            Next
        ElseIf ch_show_kashf_don_list.IsOn Then
            For i As Integer = GridView1.RowCount - 1 To 0 Step -1
                ' Rows whose VisitDon is not "1" are dropped, while the waiting view drops only "1",
                ' so both lists are built from the same snapshot.
                If IsDBNull(GridView1.GetRowCellDisplayText(i, G_visit_don)) OrElse GridView1.GetRowCellDisplayText(i, G_visit_don) <> "1" Then
                    GridView1.DeleteRow(i)
                End If
            Next
        Else
            ' With both switches off the grid is left with no data source.
            GridControl1.DataSource = Nothing
        End If
    End Sub

End Class
