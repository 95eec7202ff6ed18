' A modal dialog that records a nursing note with vital-sign readings for the EnterNo and SickNo
' the caller sets before showing it. Saving passes every field's raw text to
' VelratoNursingNoteService.AddNote. A returned message keeps the window open; otherwise Saved
' becomes True and the dialog closes with OK.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Public Class FrmNursingNote
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property EnterNo As Long
    Public Property SickNo As Long

    Private patientTitleValue As String = ""
    ''' <summary>
    ''' Read only in FormLoaded, so it must be set before the form is shown.
    ''' </summary>
    Public WriteOnly Property PatientTitle As String
        Set(ByVal value As String)
            patientTitleValue = value
        End Set
    End Property

    ' True once the note was recorded
    Public ReadOnly Property Saved As Boolean
        Get
            Return SavedValue
        End Get
    End Property
    Private SavedValue As Boolean

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub FormLoaded(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DescriptionLabel.Text = "اكتب الملاحظة والقياسات التي أخذتها الآن؛ يُسجَّل كل شيء باسمك وبتاريخ اليوم."
        ' A blank or whitespace title leaves the prompt unprefixed.
        If Not String.IsNullOrWhiteSpace(patientTitleValue) Then
            DescriptionLabel.Text = patientTitleValue & " — " & DescriptionLabel.Text
        End If
        NoteTextMemo.Select()
    End Sub

    Private Sub SaveClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        SaveNote()
    End Sub

    Private Sub SaveNote()
        ' A returned issue is shown and stops the save; a clean save closes the window
        Dim Issue As String = VelratoNursingNoteService.AddNote(EnterNo, SickNo, MedicalClinicalSql.UserNo(),
                                                             BloodPressureEdit.Text, PulseEdit.Text,
                                                             TemperatureEdit.Text, RespirationEdit.Text,
                                                             OxygenEdit.Text, NoteTextMemo.Text)
        ' In Visual Basic a Nothing string equals "", so a Nothing return also counts as success.
        If Issue <> "" Then
            StatusLabel.Text = Issue
            Exit Sub
        End If
        SavedValue = True
        ' Assigning DialogResult closes a modal form, and the caller can then read Saved.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CloseClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClose.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Runs before the focused editor sees the key, so Escape cancels and F10 saves from any field;
    ''' returning True consumes the key.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.Escape
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Return True
            Case Keys.F10
                SaveNote()
                Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
