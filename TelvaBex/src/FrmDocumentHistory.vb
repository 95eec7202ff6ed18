''' <summary>
''' Shows a document's history: given a request, the form reads the history on a background thread
''' once it is first shown, then fills the grid and summary label. Escape closes the form, and
''' without a request nothing loads.
''' </summary>
Public Class FrmDocumentHistory
    Private ReadOnly _request As VelratoDocumentHistoryRequest

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Sub New(request As VelratoDocumentHistoryRequest)
        ' Chaining to the parameterless constructor builds the controls before the header and
        ' window title are set; a Nothing request leaves their default texts.
        Me.New()
        _request = request
        If request IsNot Nothing Then
            HeaderLabel.Text = "سجل حركة " & request.Title
            Text = "سجل حركة المستند | " & request.Title
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Friend Sub Bind(result As VelratoDocumentHistoryResult)
        ' A Nothing result leaves the grid and summary unchanged.
        If result Is Nothing Then Return
        GridControl1.DataSource = result.Rows
        SummaryLabel.Text = result.Summary
        GridView1.MoveFirst()
    End Sub

    Private Async Sub FrmDocumentHistory_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If _request Is Nothing Then Return
        Try
            Dim loadRequest = _request
            ' After the Await, code resumes on the UI thread, but the form may already be closed,
            ' hence the IsDisposed checks.
            Dim result = Await Task.Run(Function() VelratoDocumentHistory.Read(loadRequest))
            If IsDisposed Then Return
            Bind(result)
        Catch ex As Exception
            If IsDisposed Then Return
            ' On any failure the grid stays unbound and only the summary shows the error message.
            SummaryLabel.Text = "تعذرت قراءة حركة المستند. أغلق النافذة ثم أعد المحاولة."
        End Try
    End Sub
End Class
