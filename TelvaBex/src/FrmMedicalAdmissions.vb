' A dialog that lists open admission files, newest first, and hands the chosen patient and entry
' numbers back to its caller. ReadAdmissions fetches one page from MedicalPatientFileService,
' filtered by SelectedEiadaNo and the search text, and swaps it into the grid. When a page comes
' back full, the last row's IDNumber becomes the cursor for the Older button. The loading flag
' stops reads from overlapping and blocks selection while a read runs. After the dialog closes
' with OK, the caller reads ReturnedSickNo and ReturnedEnterNo; Escape closes it with Cancel.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Public Class FrmMedicalAdmissions

#Region "Variables"

    ''' <summary>
    ''' Paging cursor for the next older page: the IDNumber of the last row of a full 200-row page,
    ''' or 0 when no further page is expected.
    ''' </summary>
    Private nextId As Long
    ''' <summary>
    ''' Re-entry guard; set for the whole read and cleared in Finally.
    ''' </summary>
    Private loading As Boolean

#End Region

#Region "Properties"

    Public Property ConnectionString As String = String.Empty
    Public Property SelectedEiadaNo As Long
    ''' <summary>
    ''' Stays 0 unless a row is chosen, because every read resets both returned numbers.
    ''' </summary>
    Public Property ReturnedSickNo As Long
    Public Property ReturnedEnterNo As Long

#End Region

#Region "Methods"

    Public Sub RefreshAdmissions()
        ReadAdmissions(0)
    End Sub

    ''' <summary>
    ''' A beforeId of 0 reads the newest page; any other value is passed to the service as the
    ''' paging cursor.
    ''' </summary>
    Private Sub ReadAdmissions(beforeId As Long)
        If loading OrElse DesignMode Then Exit Sub

        loading = True
        UseWaitCursor = True
        ' Both buttons stay disabled if the read fails, since only the success path enables them
        ' again.
        BtnOpen.Enabled = False
        BtnOlder.Enabled = False
        ReturnedSickNo = Nothing
        ReturnedEnterNo = Nothing
        Try
            Dim dt As DataTable = MedicalPatientFileService.ReadOpenAdmissions(
                ConnectionString,
                SelectedEiadaNo,
                SearchText.Text,
                beforeId
            )
            Dim oldDt As DataTable = TryCast(AdmissionsGrid.DataSource, DataTable)
            AdmissionsGrid.DataSource = dt
            ' The old table is disposed only after the grid is rebound, so the grid is never bound
            ' to a disposed table.
            If oldDt IsNot Nothing Then oldDt.Dispose()
            ' Example: 200 rows whose last IDNumber is 5310 give nextId 5310 and enable Older; 137
            ' rows give 0. A last page of exactly 200 rows still enables Older, and that read then
            ' returns no rows.
            nextId = If(dt.Rows.Count = 200,
                Convert.ToInt64(dt.Rows(dt.Rows.Count - 1)("IDNumber"), CultureInfo.InvariantCulture),
                0L
            )
            StatusLabel.Text = "ملفات الدخول المفتوحة: " &
                dt.Rows.Count.ToString(CultureInfo.CurrentCulture) &
                " (الأحدث أولًا)"
            BtnOpen.Enabled = dt.Rows.Count > 0
            BtnOlder.Enabled = nextId > 0

        Catch ex As Exception
            ' On failure the grid is emptied and paging stops, and the status line shows the
            ' diagnostic message.
            Dim oldDt As DataTable = TryCast(AdmissionsGrid.DataSource, DataTable)
            AdmissionsGrid.DataSource = Nothing
            If oldDt IsNot Nothing Then oldDt.Dispose()
            nextId = Nothing
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                ex,
                NameOf(FrmMedicalAdmissions) & "." & NameOf(ReadAdmissions),
                ex.Message
            )

        Finally
            ' Clearing this in Finally keeps one failed read from blocking all later reads.
            loading = False
            UseWaitCursor = False
        End Try
    End Sub

    Private Sub SelectAdmission()
        If loading Then Exit Sub
        Dim row As DataRow = AdmissionsView.GetFocusedDataRow
        ' Rows with either key missing are ignored, and the dialog stays open.
        If row Is Nothing OrElse row.IsNull("SickNo") OrElse row.IsNull("EnterNo") Then Exit Sub

        Dim selectedSickNo As Long = Convert.ToInt64(row("SickNo"), CultureInfo.InvariantCulture)
        Dim selectedEnterNo As Long = Convert.ToInt64(row("EnterNo"), CultureInfo.InvariantCulture)
        ' Non-positive numbers are rejected in the same way, so OK is returned only with two
        ' positive numbers.
        If selectedSickNo <= 0 OrElse selectedEnterNo <= 0 Then Exit Sub

        ReturnedSickNo = selectedSickNo
        ReturnedEnterNo = selectedEnterNo
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Shared Function LoadSvg(resources As ComponentResourceManager, key As String) As SvgImage
        ' The resource holds SVG markup as a string, which is encoded to UTF-8 bytes for the
        ' parser.
        Return SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(CStr(resources.GetObject(key)))))
    End Function

    Private Shared Sub ConfigureColumn(column As GridColumn, name As String, fieldName As String, caption As String, index As Integer, width As Integer)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = 70
    End Sub

    Private Shared Sub ConfigureCommand(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As ComponentResourceManager)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(96, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = ImageLocation.MiddleRight
        button.TabStop = False
    End Sub

#End Region

#Region "Events"

    Private Sub FormLoaded(sender As Object, e As EventArgs) Handles MyBase.Load
        ' An empty connection string falls back to the clinical default before the first read.
        If String.IsNullOrWhiteSpace(ConnectionString) Then
            ConnectionString = MedicalClinicalSql.ConnectionString()
        End If
        RefreshAdmissions()
    End Sub

    ''' <summary>
    ''' BtnFirst shares this handler and returns to the newest page by reading with cursor 0.
    ''' </summary>
    Private Sub RefreshClick(sender As Object, e As EventArgs) Handles BtnRefresh.Click, BtnFirst.Click
        RefreshAdmissions()
    End Sub

    Private Sub OlderClick(sender As Object, e As EventArgs) Handles BtnOlder.Click
        If nextId > 0 Then ReadAdmissions(nextId)
    End Sub

    Private Sub OpenClick(sender As Object, e As EventArgs) Handles BtnOpen.Click
        SelectAdmission()
    End Sub

    Private Sub SearchKeyDown(sender As Object, e As KeyEventArgs) Handles SearchText.KeyDown
        If e.KeyCode = Keys.Enter Then
            RefreshAdmissions()
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub GridDoubleClick(sender As Object, e As EventArgs) Handles AdmissionsView.DoubleClick
        ' Only double-clicks on a row or cell select; clicks on headers or empty grid space do
        ' nothing.
        Dim hitInfo As GridHitInfo = AdmissionsView.CalcHitInfo(AdmissionsGrid.PointToClient(MousePosition))
        If hitInfo.InRow OrElse hitInfo.InRowCell Then SelectAdmission()
    End Sub

    Private Sub GridKeyDown(sender As Object, e As KeyEventArgs) Handles AdmissionsView.KeyDown
        If e.KeyCode = Keys.Enter Then
            SelectAdmission()
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Handled at form level so Escape cancels whether the focus is in the grid or in the
        ' search box.
        If keyData = Keys.Escape Then
            DialogResult = DialogResult.Cancel
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

#End Region

End Class
