' A window that shows one patient's clinical activity log in a DevExpress grid, read in pages
' through MedicalPatientFileService.ReadActivityAuthorized. Form load, Refresh, F5 and Older all
' call LoadActivity, which replaces the grid's DataTable, remembers the cursor for the next older
' page, and updates the status text, buttons and detail panel. Changing the focused row refills
' the detail panel from the row's DetailText or EventText. CustomColumnDisplayText turns stored
' English section and action codes into Arabic labels, cuts detail text to one line and joins the
' date with the audit time. The loading flag keeps loads from overlapping.
Imports System.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Public Class FrmPatientClinicalActivity

    Private ReadOnly connectionString As String
    Private ReadOnly patientNo As Long
    Private ReadOnly patientTitle As String
    Private ReadOnly userNo As Long
    ''' <summary>
    ''' Holds at most one ID, the IDNumber of the last row of a full page; it is cleared on every
    ''' load, so Older can only step back from the page now shown.
    ''' </summary>
    Private ReadOnly nextIds As New List(Of Long)
    ''' <summary>
    ''' Set only while LoadActivity runs, so a click or F5 during a load is ignored.
    ''' </summary>
    Private loading As Boolean
    Private Const DetailPanelLimit As Integer = 4000

    Public Sub New(cs As String, sickNo As Long, title As String, Optional currentUserNo As Long = 0)
        InitializeComponent()
        connectionString = cs
        patientNo = sickNo
        ' A null title becomes "", so the Length test below cannot throw.
        patientTitle = If(title, "")
        userNo = currentUserNo
        Text = If(patientTitle.Length > 0,
               "النشاط الطبي للحالة - " & patientTitle,
               "النشاط الطبي للحالة")
        Tag = "النشاط الطبي للحالة"
    End Sub

    Private Sub FrmPatientClinicalActivity_Load(sender As Object, e As EventArgs) Handles Me.Load
        LoadActivity(0)
    End Sub

    ''' <summary>
    ''' Pass 0 for the first page; any other value is handed to the service as the cursor for an
    ''' older page, and that page replaces the grid rather than being appended to it.
    ''' </summary>
    Private Sub LoadActivity(beforeId As Long)
        If loading OrElse DesignMode Then
            Exit Sub
        End If
        loading = True
        UseWaitCursor = True
        BtnRefresh.Enabled = False
        BtnOlder.Enabled = False
        Try
            Dim table = MedicalPatientFileService.ReadActivityAuthorized(connectionString, patientNo, userNo, beforeId)
            ' The old table is disposed only after the grid is bound to the new one, so the grid
            ' never shows a disposed table.
            Dim previous As DataTable = TryCast(ActivityGrid.DataSource, DataTable)
            ActivityGrid.DataSource = table
            previous?.Dispose()
            nextIds.Clear()
            ' Exactly 200 rows is treated as a full page that may have older events. For example,
            ' if the last row's IDNumber is 5012, Older calls LoadActivity(5012). If the log holds
            ' exactly 200 events, that call returns an empty page.
            If table.Rows.Count = 200 Then
                nextIds.Add(Convert.ToInt64(table.Rows(table.Rows.Count - 1)("IDNumber"), Globalization.CultureInfo.InvariantCulture))
            End If
            StatusLabel.Text = If(table.Rows.Count = 0,
                   "لا توجد أحداث نشاط مسجلة لهذه الحالة",
                   table.Rows.Count.ToString(Globalization.CultureInfo.CurrentCulture) & " حدث" & If(nextIds.Count > 0, " - توجد أحداث أقدم", ""))
            ActivityView.BestFitColumns()
            ' Older is enabled only here, so after any failure it stays disabled until a later
            ' load succeeds; Refresh is re-enabled in Finally.
            BtnOlder.Enabled = nextIds.Count > 0
            UpdateDetailPanel()
        Catch ex As UnauthorizedAccessException
            ' On an access failure the grid is cleared, the error is shown and the form closes;
            ' Finally still runs after Close.
            Dim previous As DataTable = TryCast(ActivityGrid.DataSource, DataTable)
            ActivityGrid.DataSource = Nothing
            previous?.Dispose()
            nextIds.Clear()
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmPatientClinicalActivity.LoadActivity", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Close()
        Catch ex As Exception
            Dim previous As DataTable = TryCast(ActivityGrid.DataSource, DataTable)
            ActivityGrid.DataSource = Nothing
            previous?.Dispose()
            nextIds.Clear()
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmPatientClinicalActivity.LoadActivity", ex.Message)
        Finally
            loading = False
            UseWaitCursor = False
            BtnRefresh.Enabled = True
        End Try
    End Sub

    Private Sub RefreshClick(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        LoadActivity(0)
    End Sub

    Private Sub OlderClick(sender As Object, e As EventArgs) Handles BtnOlder.Click
        If nextIds.Count = 0 Then
            Exit Sub
        End If
        LoadActivity(nextIds(nextIds.Count - 1))
    End Sub

    Private Sub ActivityFocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles ActivityView.FocusedRowChanged
        UpdateDetailPanel()
    End Sub

    Private Sub UpdateDetailPanel()
        ' Skips the update when the detail box does not exist yet.
        If DetailText Is Nothing Then Exit Sub
        Dim dr = If(ActivityView IsNot Nothing, ActivityView.GetFocusedDataRow(), Nothing)
        If dr Is Nothing Then
            DetailText.Text = ""
            Exit Sub
        End If
        ' The column checks keep this working when the service's table lacks either column.
        Dim detailStr = If(dr.Table.Columns.Contains("DetailText") AndAlso Not dr.IsNull("DetailText"),
                   Convert.ToString(dr("DetailText"), Globalization.CultureInfo.CurrentCulture), "")
        Dim eventStr = If(dr.Table.Columns.Contains("EventText") AndAlso Not dr.IsNull("EventText"),
                   Convert.ToString(dr("EventText"), Globalization.CultureInfo.CurrentCulture), "")
        ' DetailText is shown when it is present and non-empty; otherwise EventText is used.
        Dim combined = If(detailStr.Length > 0, detailStr, eventStr)
        ' For example, a 5000-character text shows its first 4000 characters followed by an
        ' ellipsis.
        If combined.Length > DetailPanelLimit Then
            combined = combined.Substring(0, DetailPanelLimit) & "…"
        End If
        DetailText.Text = combined
    End Sub

    ' === Localized mapping (stored as Section / ActionKind English codes; presented Arabic) ===
    Friend Shared Function ActivitySectionText(value As String) As String
        ' Codes are compared trimmed and case-sensitively. An unknown code is shown as its trimmed
        ' text, and a null or blank one gets the generic medical-record label.
        Select Case (If(value, "")).Trim()
            Case "VisitRecord" : Return "سجل الزيارة"
            Case "DischargeSheet" : Return "ورقة الخروج"
            Case "MdtTumorBoard" : Return "لجنة الأورام MDT"
            Case "CancerRegistry" : Return "سجل الأورام"
            Case Else : Return If((value Is Nothing OrElse value.Trim().Length = 0), "سجل طبي", value.Trim())
        End Select
    End Function

    Friend Shared Function ActivityActionText(value As String, eventType As String) As String
        ' Codes are compared without regard to case. An unknown or empty code falls back to the
        ' trimmed event type, or to the generic action label.
        Select Case (If(value, "")).Trim().ToUpperInvariant()
            Case "ADD" : Return "إضافة"
            Case "EDIT" : Return "تعديل"
            Case "SIGN" : Return "توقيع"
            Case "INVALIDATE_APPROVALS" : Return "إبطال اعتمادات"
            Case "ACTION" : Return "إجراء"
            Case Else
                Return If((eventType Is Nothing OrElse eventType.Trim().Length = 0), "إجراء", eventType.Trim())
        End Select
    End Function

    Private Sub ActivityDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles ActivityView.CustomColumnDisplayText
        ' A negative index has no data row behind it, so the default text is kept.
        If e.ListSourceRowIndex < 0 Then Exit Sub
        Dim dr As DataRow = ActivityView.GetDataRow(ActivityView.GetRowHandle(e.ListSourceRowIndex))
        If dr Is Nothing Then Exit Sub
        If e.Column Is colSection Then
            If Convert.IsDBNull(dr("Section")) Then
                e.DisplayText = "سجل طبي"
            Else
                e.DisplayText = ActivitySectionText(Convert.ToString(dr("Section"), Globalization.CultureInfo.CurrentCulture))
            End If
        ElseIf e.Column Is colActionKind Then
            ' ActionKind is used first. When it is null, "" is passed as the code so that the Case
            ' Else branch shows the EventType text; when both are null, the generic action label
            ' is shown.
            e.DisplayText = If(Convert.IsDBNull(dr("ActionKind")),
                If(Convert.IsDBNull(dr("EventType")), "إجراء", ActivityActionText("", Convert.ToString(dr("EventType"), Globalization.CultureInfo.CurrentCulture))),
                ActivityActionText(Convert.ToString(dr("ActionKind"), Globalization.CultureInfo.CurrentCulture), ""))
        ElseIf e.Column Is colDetail Then
            If Not Convert.IsDBNull(e.Value) Then
                Dim full = Convert.ToString(e.Value, Globalization.CultureInfo.CurrentCulture)
                ' Only the first line is kept, so "Dose changed" followed by a line break and
                ' "Old: 5mg" shows as "Dose changed …". A single line over 120 characters is cut
                ' to 120; shorter values keep the default text.
                Dim cut = full.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf})
                If cut >= 0 Then
                    e.DisplayText = full.Substring(0, cut) & " …"
                ElseIf full.Length > 120 Then
                    e.DisplayText = full.Substring(0, 120) & "…"
                End If
            End If
        ElseIf e.Column Is colDate Then
            ' Combine the calendar Date with the audit Time for a precise timestamp.
            If Not Convert.IsDBNull(e.Value) Then
                ' The date is shown as yyyy-MM-dd, whatever the current culture is.
                Dim d As DateTime = Convert.ToDateTime(e.Value, Globalization.CultureInfo.InvariantCulture)
                e.DisplayText = d.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                If Not dr.IsNull("Time") Then
                    Dim ts As TimeSpan
                    If TypeOf dr("Time") Is TimeSpan Then
                        ts = DirectCast(dr("Time"), TimeSpan)
                    ElseIf Not TimeSpan.TryParse(Convert.ToString(dr("Time")), Globalization.CultureInfo.InvariantCulture, ts) Then
                        Exit Sub
                    End If
                    ' The hh format gives the hours part of the TimeSpan (0–23), so 14:07:33 shows
                    ' as "14:07" and the seconds are dropped.
                    e.DisplayText &= " " & ts.ToString("hh\:mm", Globalization.CultureInfo.InvariantCulture)
                End If
            End If
        End If
    End Sub

    ' Keyboard: F5 تحديث، Esc إغلاق.
    Private Sub ActivityKeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' F5 reloads the first page, the same as the Refresh button.
        If e.KeyCode = Keys.F5 Then
            LoadActivity(0)
            e.Handled = True
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub

End Class
