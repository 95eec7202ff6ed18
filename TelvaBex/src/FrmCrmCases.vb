' Lists CRM service cases from SilaCrmService in a grid, filters them by status, changes a case's
' status, opens the case or customer editors, and exports the shown rows. LoadCases fetches the
' whole case list into allCases, and ApplyFilter sets a row filter on its DefaultView and binds
' that view to the grid. Every save, editor close or refresh calls LoadCases again, so the grid
' always shows reloaded data. Event handlers run their work through SafeRun, which turns any
' exception into a status-bar message and an error dialog.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmCrmCases

    Private ReadOnly service As SilaCrmService
    ''' <summary>
    ''' The full unfiltered list; filtering only changes its DefaultView, so Rows.Count still gives
    ''' the total for the status line.
    ''' </summary>
    Private allCases As DataTable
    ''' <summary>
    ''' Re-entry guard: a LoadCases call made while another is running returns at once.
    ''' </summary>
    Private loading As Boolean
    Private formatted As Boolean

    Public Sub New(s As SilaCrmService)
        InitializeComponent()
        service = s
        ' The first load waits for Shown, so any load error is reported over a visible form.
        AddHandler Me.Shown, Sub() SafeRun(AddressOf LoadCases)
    End Sub

    ''' <summary>
    ''' Every exception raised by action is caught here, including the validation exceptions thrown
    ''' by FocusedRow and SetStatus.
    ''' </summary>
    Private Sub SafeRun(action As Action)
        Try
            action()
        Catch ex As Exception
            StatusLabel.Text = ex.Message
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmCrmCases", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

    Private Sub LoadCases()
        If loading Then Return
        loading = True
        Try
            allCases = service.List("Case", 0L, False, "")
            If Not formatted Then
                formatted = True
                FrmCrmEditor.FormatGrid(CasesView, service)
                ' Field name and caption pairs: index 0 sets "Name" to its caption, index 2 sets
                ' "DueDate" to its caption, and a missing column is skipped.
                Dim captions = New String() {"Name", "الموضوع", "DueDate", "موعد الاستحقاق"}
                For index = 0 To captions.Length - 2 Step 2
                    Dim column = CasesView.Columns.ColumnByFieldName(captions(index))
                    If column IsNot Nothing Then column.Caption = captions(index + 1)
                Next
            End If
            ApplyFilter()
        Finally
            ' The flag is reset even when List throws; otherwise every later load would return
            ' without doing anything.
            loading = False
        End Try
    End Sub

    Private Sub ApplyFilter()
        Dim filter = ""
        ' Index 0 shows open cases, meaning any status except Solved and Closed. Any other index,
        ' including -1, leaves the filter empty and shows every row.
        Select Case StatusFilter.SelectedIndex
            Case 0 : filter = "Status NOT IN ('Solved','Closed')"
            Case 1 : filter = "Status='New'"
            Case 2 : filter = "Status='Working'"
            Case 3 : filter = "Status='Waiting'"
            Case 4 : filter = "Status='Solved'"
            Case 5 : filter = "Status='Closed'"
        End Select
        allCases.DefaultView.RowFilter = filter
        CasesGrid.DataSource = allCases.DefaultView
        ' The focused row may have changed or vanished after rebinding, so the button states are
        ' recomputed here.
        UpdateActions()
        StatusLabel.Text = "الطلبات المعروضة " & allCases.DefaultView.Count.ToString("n0") &
            " من " & allCases.Rows.Count.ToString("n0") & " — التوقيت محلي. تغيير الحالة يُوثق في سجل العميل."
    End Sub

    Private Function FocusedRow() As DataRow
        Dim row As DataRow = CasesView.GetFocusedDataRow()
        ' The message reaches the user through SafeRun.
        If row Is Nothing Then Throw New InvalidOperationException("اختر طلب خدمة أولًا")
        Return row
    End Function

    Private Sub UpdateActions()
        Dim hasRow = CasesView.GetFocusedDataRow() IsNot Nothing
        BtnOpen.Enabled = hasRow
        BtnWorking.Enabled = hasRow
        BtnWaiting.Enabled = hasRow
        BtnSolved.Enabled = hasRow
        BtnFile.Enabled = hasRow
    End Sub

    ''' <summary>
    ''' Saves only the Status field for the focused case, plus extra text that some transitions
    ''' require.
    ''' </summary>
    Private Sub SetStatus(code As String, caption As String)
        Dim row = FocusedRow()
        Dim old = CStr(row("Status"))
        Dim payload As New Dictionary(Of String, Object) From {{"Status", code}}
        ' The Solved check comes first, so re-solving an already solved case asks for a
        ' resolution, not a reopen reason.
        If code = "Solved" Then
            Dim resolution = XtraInputBox.Show("نص الحل المنفذ — مطلوب لإغلاق الطلب", "حل طلب الخدمة", "")
            If String.IsNullOrWhiteSpace(resolution) Then Throw New ArgumentException("الحل المنفذ مطلوب لحل الطلب")
            payload("Solution") = resolution.Trim()
        ElseIf old = "Solved" OrElse old = "Closed" Then
            Dim reason = XtraInputBox.Show("سبب إعادة فتح الطلب — مطلوب", "إعادة فتح طلب خدمة", "")
            If String.IsNullOrWhiteSpace(reason) Then Throw New ArgumentException("سبب إعادة الفتح مطلوب")
            payload("ClosureReason") = reason.Trim()
        End If
        ' The ID and RowVersion bytes are passed exactly as they were loaded into the grid row.
        service.Save("Case", CLng(row("ID")), CType(row("RowVersion"), Byte()), payload, Nothing)
        ' The reload comes before the confirmation text because ApplyFilter overwrites
        ' StatusLabel.
        LoadCases()
        StatusLabel.Text = "حُدّثت حالة الطلب إلى «" & caption & "» ووُثّق التغيير."
    End Sub

    Private Sub StatusFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StatusFilter.SelectedIndexChanged
        ' allCases is Nothing until the first load, and the combo can raise this event before
        ' then.
        If allCases IsNot Nothing Then SafeRun(AddressOf ApplyFilter)
    End Sub

    Private Sub CasesView_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles CasesView.FocusedRowChanged
        UpdateActions()
    End Sub

    Private Sub CasesView_DoubleClick(sender As Object, e As EventArgs) Handles CasesView.DoubleClick
        SafeRun(Sub() OpenEditor("Case", CLng(FocusedRow()("ID"))))
    End Sub

    Private Sub OpenEditor(kind As String, id As Long)
        Using editor As New FrmCrmEditor(service, kind, id, 0L, 0L, 0L, 0L)
            editor.ShowDialog(Me)
        End Using
        ' The list is reloaded however the dialog was closed.
        LoadCases()
    End Sub

    Private Sub OpenCustomerFile()
        Dim row = FocusedRow()
        Dim partyRecord = service.Read("Party", CLng(row("PartyId")))
        ' A DBNull PartyID becomes 0, so the Party editor opens instead of the customer file.
        Dim partyId As Long = If(IsDBNull(partyRecord("PartyID")), 0, CLng(partyRecord("PartyID")))
        If partyId > 0 Then
            FrmCrmCustomerFile.OpenForParty(Me, partyId)
        Else
            Using editor As New FrmCrmEditor(service, "Party", CLng(row("PartyId")), 0L, 0L, 0L, 0L)
                editor.ShowDialog(Me)
            End Using
        End If
        LoadCases()
    End Sub

    Private Sub BtnNewCase_Click(sender As Object, e As EventArgs) Handles BtnNewCase.Click
        SafeRun(Sub()
                    ' A new case needs at least one party. If none exists, the Party editor opens
                    ' first, and the case editor is skipped when there is still no party
                    ' afterwards.
                    If service.List("Party", 0L, False, "").Rows.Count = 0 Then
                        Using editor As New FrmCrmEditor(service, "Party", 0L, 0L, 0L, 0L, 0L)
                            editor.ShowDialog(Me)
                        End Using
                        If service.List("Party", 0L, False, "").Rows.Count = 0 Then Return
                    End If
                    OpenEditor("Case", 0)
                End Sub)
    End Sub

    Private Sub BtnOpen_Click(sender As Object, e As EventArgs) Handles BtnOpen.Click
        SafeRun(Sub() OpenEditor("Case", CLng(FocusedRow()("ID"))))
    End Sub

    Private Sub BtnWorking_Click(sender As Object, e As EventArgs) Handles BtnWorking.Click
        SafeRun(Sub() SetStatus("Working", "قيد المعالجة"))
    End Sub

    Private Sub BtnWaiting_Click(sender As Object, e As EventArgs) Handles BtnWaiting.Click
        SafeRun(Sub() SetStatus("Waiting", "بانتظار العميل"))
    End Sub

    Private Sub BtnSolved_Click(sender As Object, e As EventArgs) Handles BtnSolved.Click
        SafeRun(Sub() SetStatus("Solved", "تم الحل"))
    End Sub

    Private Sub BtnFile_Click(sender As Object, e As EventArgs) Handles BtnFile.Click
        SafeRun(AddressOf OpenCustomerFile)
    End Sub

    Private Sub BtnExport_Click(sender As Object, e As EventArgs) Handles BtnExport.Click
        SafeRun(Sub()
                    ' The export permission is demanded before the dialog appears and again before
                    ' the file is written. ExportToXlsx writes the grid as shown, so only the
                    ' filtered rows are exported.
                    service.DemandExport()
                    Using dialog As New SaveFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx", .FileName = "CRM.xlsx"}
                        If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                        service.DemandExport()
                        CasesGrid.ExportToXlsx(dialog.FileName)
                        StatusLabel.Text = "صُدّرت القائمة المعروضة إلى " & System.IO.Path.GetFileName(dialog.FileName) & "."
                    End Using
                End Sub)
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        SafeRun(AddressOf LoadCases)
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' Escape closes the form and F5 reloads through SafeRun; both report the key as handled, and
    ''' all other keys go to the base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Close()
            Return True
        ElseIf keyData = Keys.F5 Then
            SafeRun(AddressOf LoadCases)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
