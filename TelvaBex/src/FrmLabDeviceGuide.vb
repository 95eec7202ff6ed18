''' <summary>
''' Displays a titled guide text, copies it to the clipboard with a status message, and closes on
''' Escape.
''' </summary>
Public Class FrmLabDeviceGuide

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(title As String, guide As String)
        ' Chains to New() so InitializeComponent creates the controls before their text is set.
        Me.New()
        HeaderLabel.Text = title
        GuideMemo.Text = guide
    End Sub

    Private Sub GuideShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Clears any selection in the guide text, then moves focus to the copy button.
        GuideMemo.SelectionStart = 0
        GuideMemo.SelectionLength = 0
        BtnCopy.Select()
    End Sub

    Private Sub CopyClicked(sender As Object, e As EventArgs) Handles BtnCopy.Click
        ' Skips empty text, which Clipboard.SetText rejects, and leaves the status unchanged.
        If Not String.IsNullOrEmpty(GuideMemo.Text) Then
            Try
                Clipboard.SetText(GuideMemo.Text)
                SilaLabChrome.SetGuidance(StatusLabel, "نُسخ النص؛ الصقه في رسالة لفني الجهاز أو اطبعه.", LabGuidanceKind.Success)
            Catch ex As Exception
                SilaLabChrome.SetGuidance(StatusLabel, "تعذر النسخ: " & ex.Message, LabGuidanceKind.Danger)
            End Try
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Windows.Forms.Message, keyData As Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            ' Returning True consumes Escape before any focused control handles it.
            Me.Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
