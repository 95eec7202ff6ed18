' Hosts a DevExpress grid that lists medical service records for one clinic, either as that
' clinic's inbox or as the orders for one patient, read in pages from a database. LoadInbox and
' LoadPatientOrders store the context through ConfigureInbox. ReadInboxPage then checks schema
' readiness, reads a page filtered by status, date range and search text, and appends pages after
' the last IDNumber seen. The shared flags busy, binding and loaded decide when reads may run.
' OpenSelected checks the focused row against the current context and raises OpenService with its
' identifier.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Public Class UcMedicalServiceInbox
    ''' <summary>
    ''' Resource manager for the control's own resources; Caption and the designer helpers read
    ''' status texts and SVG icons from it.
    ''' </summary>
    Private Shared ReadOnly SharedResources As New System.ComponentModel.ComponentResourceManager(GetType(UcMedicalServiceInbox))
    Private connectionString As String
    Private clinicNumber As Long
    Private patientNumber As Long
    ''' <summary>
    ''' Stays False until a read succeeds, so VisibleInbox retries the load the next time the
    ''' control is shown or its handle is created.
    ''' </summary>
    Private loaded As Boolean
    ''' <summary>
    ''' Set while ConfigureInbox resets the filter editors, so their change events do not start a
    ''' read halfway through the reset.
    ''' </summary>
    Private binding As Boolean
    ''' <summary>
    ''' Guards ReadInboxPage against re-entry and stops OpenSelected while a read is running.
    ''' </summary>
    Private busy As Boolean
    ''' <summary>
    ''' IDNumber of the last row read; the More command passes it so the next page starts after it.
    ''' </summary>
    Private pagingCursor As Long
    ''' <summary>
    ''' Search text captured at the first page, so appended pages keep the same filter even if the
    ''' box has been edited since.
    ''' </summary>
    Private pagedSearch As String = String.Empty
    Private patientOrdersMode As Boolean
    ''' <summary>
    ''' Copied from the row only when OpenService is raised, so handlers can read
    ''' SelectedServiceEiadaNo and SelectedServiceSickNo during the event.
    ''' </summary>
    Private selectedClinicNumber As Long
    Private selectedPatientNumber As Long
    Private rows As DataTable
    Private lastFailure As MedicalSchemaReadinessResult
    Public Event OpenService(serviceOrderId As Guid)

    Public ReadOnly Property SelectedServiceEiadaNo As Long
        Get
            Return selectedClinicNumber
        End Get
    End Property

    Public ReadOnly Property SelectedServiceSickNo As Long
        Get
            Return selectedPatientNumber
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Function Caption(key As String) As String
        Return SharedResources.GetString(key)
    End Function

    Public Sub LoadInbox(cs As String, eiadaNo As Long, Optional sickNo As Long = 0)
        ConfigureInbox(cs, eiadaNo, sickNo, False)
    End Sub

    Public Sub LoadPatientOrders(cs As String, requestingClinic As Long, sickNo As Long)
        ConfigureInbox(cs, requestingClinic, sickNo, True)
    End Sub

    ''' <summary>
    ''' Negative IDs throw, while zero is accepted and only makes ReadInboxPage show the not-loaded
    ''' state. Filters are reset only when the connection, IDs or mode differ from the last call.
    ''' Cached rows and paging are always cleared. The read runs at once only when the control is
    ''' visible with a handle; otherwise VisibleInbox does it later.
    ''' </summary>
    Private Sub ConfigureInbox(cs As String, eiadaNo As Long, sickNo As Long, requested As Boolean)
        If eiadaNo < 0 OrElse sickNo < 0 Then Throw New ArgumentOutOfRangeException("Patient/clinic IDs must not be negative.")
        Dim context As Boolean = connectionString <> cs OrElse clinicNumber <> eiadaNo OrElse patientNumber <> sickNo OrElse patientOrdersMode <> requested
        patientOrdersMode = requested
        connectionString = cs
        clinicNumber = eiadaNo
        patientNumber = sickNo
        If context Then
            binding = True
            ' Index 4 is "All" in statusValues, so patient orders open unfiltered by status, while
            ' the inbox opens on index 0, "Pending".
            StatusFilter.SelectedIndex = If(requested, 4, 0)
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            SearchText.Text = String.Empty
            binding = False
        End If
        loaded = False
        lastFailure = Nothing
        BtnSchemaDetails.Visible = False
        pagingCursor = 0
        selectedClinicNumber = 0
        selectedPatientNumber = 0
        InboxGrid.DataSource = Nothing
        rows = Nothing
        If Visible AndAlso IsHandleCreated Then RefreshInbox()
    End Sub

    Public Sub RefreshInbox()
        ReadInboxPage(False)
    End Sub

    ''' <summary>
    ''' Null or DBNull means no bound. Any other value keeps only its date part, so a time picked in
    ''' the editor does not narrow the range.
    ''' </summary>
    Private Function OptionalDate(editor As DateEdit) As Date?
        If editor.EditValue Is Nothing OrElse Convert.IsDBNull(editor.EditValue) Then Return Nothing
        Return Convert.ToDateTime(editor.EditValue).Date
    End Function

    ''' <summary>
    ''' With append False it starts a fresh list from the current search text. With append True it
    ''' adds the page after pagingCursor to the existing rows. On a readiness failure or an
    ''' exception, the grid is emptied and the failure is kept for the details button.
    ''' </summary>
    Private Sub ReadInboxPage(append As Boolean)
        If busy OrElse binding Then Return
        ' Without a clinic, without a connection string, or in patient mode without a patient, the
        ' grid is cleared and nothing is read.
        If clinicNumber <= 0 OrElse (patientOrdersMode AndAlso patientNumber <= 0) OrElse String.IsNullOrWhiteSpace(connectionString) Then
            InboxGrid.DataSource = Nothing
            BtnOpen.Enabled = False
            BtnMore.Enabled = False
            StatusLabel.Text = Caption("NotLoaded")
            Return
        End If
        busy = True
        Try
            BtnMore.Enabled = False
            BtnOpen.Enabled = False
            lastFailure = Nothing
            BtnSchemaDetails.Visible = False
            ' Readiness is checked before every read, so a missing schema shows its message and
            ' the details button instead of a query error.
            Dim readiness = MedicalSchemaReadinessService.InspectServiceExecutionCached(connectionString)
            If Not readiness.IsReady Then
                InboxGrid.DataSource = Nothing
                rows = Nothing
                lastFailure = readiness
                StatusLabel.Text = readiness.UserMessage
                BtnSchemaDetails.Visible = True
                loaded = False
                Return
            End If
            If Not append Then
                pagingCursor = 0
                pagedSearch = SearchText.Text.Trim()
                InboxGrid.DataSource = Nothing
                rows = Nothing
            End If
            Dim statusValues = New String() {"Pending", "InProgress", "Completed", "Cancelled", "All"}
            ' SelectedIndex is -1 when nothing is selected; Math.Max maps that to 0, "Pending".
            Dim statusIndex = Math.Max(0, StatusFilter.SelectedIndex)
            Dim page = If(patientOrdersMode,
                MedicalServiceExecutionService.ReadPatientOrders(connectionString, clinicNumber, MedicalClinicalSql.UserNo(), patientNumber,
                                                                 statusValues(statusIndex), OptionalDate(FromDate), OptionalDate(ToDate), pagedSearch,
                                                                 If(append, pagingCursor, 0L)),
                MedicalServiceExecutionService.ReadInbox(connectionString, clinicNumber, MedicalClinicalSql.UserNo(), patientNumber,
                                                         statusValues(statusIndex), OptionalDate(FromDate), OptionalDate(ToDate), pagedSearch,
                                                         If(append, pagingCursor, 0L)))
            If rows Is Nothing Then
                rows = page
            Else
                For Each row As DataRow In page.Rows
                    rows.ImportRow(row)
                Next
            End If
            ' The cursor only advances when the page has rows. For example, if the last row of a
            ' page has IDNumber 5120, the next More call passes 5120.
            If page.Rows.Count > 0 Then pagingCursor = Convert.ToInt64(page.Rows(page.Rows.Count - 1)("IDNumber"))
            ' A page of exactly 200 rows keeps More enabled. A shorter page, such as 137 rows, is
            ' taken as the end and disables it.
            BtnMore.Enabled = page.Rows.Count = 200
            ' On the first page, page and rows are the same table and must stay alive. An appended
            ' page has already been copied by ImportRow, so it is disposed.
            If page IsNot rows Then page.Dispose()
            InboxGrid.DataSource = rows
            BtnOpen.Enabled = rows.Rows.Count > 0
            ' The status label shows the total row count across all loaded pages, not the size of
            ' the last page.
            StatusLabel.Text = If(rows.Rows.Count = 0, Caption("NoRecords"), rows.Rows.Count.ToString())
            loaded = True
        Catch ex As Exception
            InboxGrid.DataSource = Nothing
            rows = Nothing
            lastFailure = MedicalSchemaReadinessService.FromException(ex)
            StatusLabel.Text = lastFailure.UserMessage
            BtnSchemaDetails.Visible = True
            loaded = False
        Finally
            busy = False
        End Try
    End Sub

    Private Sub ShowSchemaDetails(sender As Object, e As EventArgs) Handles BtnSchemaDetails.Click
        FrmMedicalDiagnostics.ShowDetails(Me, lastFailure)
    End Sub

    ''' <summary>
    ''' The row's clinic is checked only in inbox mode. Its patient is checked only when a patient
    ''' is set. A mismatch means the list is stale, so a message is shown and nothing opens. A
    ''' MedicalServiceID that does not parse, or is Guid.Empty, is silently ignored.
    ''' </summary>
    Private Sub OpenSelected()
        Dim row = InboxView.GetFocusedDataRow()
        If row Is Nothing OrElse busy Then Return
        If Not patientOrdersMode AndAlso Convert.ToInt64(row("EiadaNo")) <> clinicNumber Then
            StatusLabel.Text = "الخدمة لا تخص هذا القسم؛ حدّث القائمة."
            Return
        End If
        If patientNumber > 0 AndAlso Convert.ToInt64(row("SickNo")) <> patientNumber Then
            StatusLabel.Text = "الخدمة لا تخص هذا المريض؛ حدّث القائمة."
            Return
        End If
        Dim serviceId As Guid
        If Guid.TryParse(Convert.ToString(row("MedicalServiceID")), serviceId) AndAlso serviceId <> Guid.Empty Then
            selectedClinicNumber = Convert.ToInt64(row("EiadaNo"))
            selectedPatientNumber = Convert.ToInt64(row("SickNo"))
            RaiseEvent OpenService(serviceId)
        End If
    End Sub

    ''' <summary>
    ''' Both events are handled because a handle created while the control is hidden, or shown
    ''' before it has a handle, would otherwise skip the first load.
    ''' </summary>
    Private Sub VisibleInbox(sender As Object, e As EventArgs) Handles Me.VisibleChanged, Me.HandleCreated
        If Visible AndAlso Not loaded AndAlso Not binding Then RefreshInbox()
    End Sub

    Private Sub RefreshClicked(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        RefreshInbox()
    End Sub

    Private Sub MoreClicked(sender As Object, e As EventArgs) Handles BtnMore.Click
        ReadInboxPage(True)
    End Sub

    Private Sub OpenClicked(sender As Object, e As EventArgs) Handles BtnOpen.Click, InboxView.DoubleClick
        OpenSelected()
    End Sub

    Private Sub InboxKey(sender As Object, e As KeyEventArgs) Handles InboxGrid.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        e.Handled = True
        OpenSelected()
    End Sub

    ''' <summary>
    ''' Only the four known status codes are replaced by resource captions; any other value in the
    ''' status column is shown as stored.
    ''' </summary>
    Private Sub StatusDisplay(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles InboxView.CustomColumnDisplayText
        If e.Column IsNot colStatus Then Return
        Dim code = Convert.ToString(e.Value)
        If code = "Pending" OrElse code = "InProgress" OrElse code = "Completed" OrElse code = "Cancelled" Then
            e.DisplayText = Caption(Convert.ToString(e.Value))
        End If
    End Sub

    Private Sub SearchKey(sender As Object, e As KeyEventArgs) Handles SearchText.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        e.Handled = True
        RefreshInbox()
    End Sub

    ''' <summary>
    ''' A change to the status or either date starts a fresh first-page read. Search text only
    ''' applies on Enter or Refresh.
    ''' </summary>
    Private Sub FilterChanged(sender As Object, e As EventArgs) Handles StatusFilter.SelectedIndexChanged, FromDate.EditValueChanged, ToDate.EditValueChanged
        If Not binding AndAlso IsHandleCreated AndAlso Visible Then RefreshInbox()
    End Sub

    Private Sub ClearDate(sender As Object, e As ButtonPressedEventArgs) Handles FromDate.ButtonClick, ToDate.ButtonClick
        ' Clearing sets EditValue to Nothing, which raises EditValueChanged and so refreshes
        ' through FilterChanged.
        If e.Button.Kind = ButtonPredefines.Clear Then DirectCast(sender, DateEdit).EditValue = Nothing
    End Sub

    ''' <summary>
    ''' The resource entry holds SVG markup as text, which is encoded to UTF-8 bytes so SvgImage can
    ''' read it from a stream.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Labels fill their cell with no auto-size and text centred vertically and aligned to the far
    ''' side.
    ''' </summary>
    Private Shared Sub ConfigureLabel(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureEditor(editor As DevExpress.XtraEditors.TextEdit, name As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        editor.Properties.AutoHeight = False
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Every column is made visible at the given position, with a minimum width of 80 pixels
    ''' whatever width is passed.
    ''' </summary>
    Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, name As String, fieldName As String, caption As String, index As Integer, width As Integer)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = 80
    End Sub

    ''' <summary>
    ''' Buttons get a fixed 96 by 41 size and a 20 by 20 icon on the middle left. The caption also
    ''' serves as the accessible name.
    ''' </summary>
    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(96, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    End Sub
End Class
