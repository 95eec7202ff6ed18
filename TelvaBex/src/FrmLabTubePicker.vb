' Loads candidate sample tubes for a clinic, an optional request and a typed hint, then lets the
' user pick one sample code. On Shown the grid is filled with suggested rows first, and the code
' box is pre-filled when the hint parses as a sample key. The Pick button, a grid double-click and
' Enter all go through PickClicked, which stores the code and closes with OK. Escape closes with
' Cancel and leaves the code empty.
Imports System.Data
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>Pick the tube whose sample a device message belongs to, showing the patient before linking.</summary>
Public Class FrmLabTubePicker
    Public Property ConnectionString As String = String.Empty
    Public Property ClinicID As Long
    Public Property RequestContext As MedicalServiceContext
    Public Property SampleHint As String = String.Empty

    ''' <summary>
    ''' Stays empty unless PickClicked accepts a code, so SelectedSampleCode is meaningful only
    ''' after an OK result.
    ''' </summary>
    Private selectedCode As String = String.Empty

    ''' <summary>The sample code chosen by the user.</summary>
    Public ReadOnly Property SelectedSampleCode As String
        Get
            Return selectedCode
        End Get
    End Property

    Private Sub PickerShown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Dim table As DataTable = LabDeviceIngestService.ReadLinkCandidates(ConnectionString, MedicalClinicalSql.UserNo(), ClinicID, RequestContext, SampleHint)
            ' Display columns are added to the returned table before binding, and are filled per
            ' row below.
            table.Columns.Add("StatusText", GetType(String))
            table.Columns.Add("SuggestedText", GetType(String))
            Dim suggested As Integer = 0
            For Each row As DataRow In table.Rows
                row("StatusText") = SpecimenStatusText(Convert.ToString(row("SpecimenStatus"), Globalization.CultureInfo.InvariantCulture))
                ' A null Suggested value would make CBool throw, which ends in the catch and its
                ' Danger message.
                If CBool(row("Suggested")) Then
                    row("SuggestedText") = "مقترح"
                    suggested += 1
                End If
            Next

            Dim view As DataView = table.DefaultView
            ' The boolean sort places True rows above False ones, so suggestions head the grid.
            view.Sort = "Suggested DESC"
            Grid.DataSource = view
            If RequestContext IsNot Nothing Then HeaderLabel.Text = "اختيار العينة — أنابيب هذا الطلب"
            ' The suggestion warning takes precedence over the empty-table warning; if rows exist
            ' but none are suggested, the status label is left as it was.
            If suggested > 0 Then
                SilaLabChrome.SetGuidance(StatusLabel, "اقتراح يشبه ما كتبه مشغّل الجهاز «" & SampleHint & "»؛ تحقق من اسم المريض قبل الربط.", LabGuidanceKind.Warning)
            ElseIf table.Rows.Count = 0 Then
                SilaLabChrome.SetGuidance(StatusLabel, "لا أنابيب من اليوم أو الأمس في هذا القسم؛ اكتب رقم العينة إن كانت أقدم.", LabGuidanceKind.Warning)
            End If

            ' A hint that parses as None or Text stays out of the editor, so an empty editor falls
            ' back to the focused row when picking.
            Select Case LabResultService.ParseSampleKey(SampleHint).Kind
                Case LabSampleKeyKind.None, LabSampleKeyKind.Text
                Case Else
                    CodeEditor.Text = SampleHint
            End Select
            CodeEditor.Select()
        Catch ex As Exception
            SilaLabChrome.SetGuidance(StatusLabel, "تعذر قراءة الأنابيب: " & ex.Message, LabGuidanceKind.Danger)
        End Try
    End Sub

    ''' <summary>
    ''' Three statuses share one label; any unlisted status, including an empty string, is shown
    ''' unchanged.
    ''' </summary>
    Friend Shared Function SpecimenStatusText(status As String) As String
        Select Case status
            Case "Collected", "Registered", "Received" : Return "مسجلة"
            Case "Rejected" : Return "مرفوضة"
            Case Else : Return status
        End Select
    End Function

    Private Sub PickClicked(sender As Object, e As EventArgs) Handles BtnPick.Click
        ' Typed text wins over the grid: with "1234" typed and another row focused, "1234" is
        ' returned.
        Dim code As String = CodeEditor.Text.Trim()
        If code.Length = 0 Then
            Dim row As DataRow = View.GetFocusedDataRow()
            If row IsNot Nothing Then code = Convert.ToString(row("SampleCode"), Globalization.CultureInfo.InvariantCulture)
        End If
        If code.Length = 0 Then
            SilaLabChrome.SetGuidance(StatusLabel, "اكتب رقم العينة أو اختر أنبوبًا من الجدول.", LabGuidanceKind.Warning)
            Return
        End If
        selectedCode = code
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub GridDoubleClicked(sender As Object, e As EventArgs) Handles Grid.DoubleClick
        If View.GetFocusedDataRow() Is Nothing Then Return
        ' Clearing the editor makes PickClicked take the double-clicked row instead of any typed
        ' code.
        CodeEditor.Text = ""
        PickClicked(sender, e)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            DialogResult = DialogResult.Cancel
            Close()
            Return True
        ElseIf keyData = Keys.Enter AndAlso (CodeEditor.ContainsFocus OrElse Grid.ContainsFocus) Then
            PickClicked(Me, EventArgs.Empty)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
