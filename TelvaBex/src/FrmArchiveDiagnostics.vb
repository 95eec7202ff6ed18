' Loads the store's unresolved sources into the diagnostic grid when the form opens, and shows a
' customer failure message in the caption if the read throws.
Imports System.Threading.Tasks

Public Class FrmArchiveDiagnostics
    Private ReadOnly store As VelratoArchiveCenterStore
    Public Sub New(source As VelratoArchiveCenterStore)
        InitializeComponent()
        store = source
    End Sub

    Private Async Sub LoadDiagnostics(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim grid = DiagnosticGrid
        Try
            ' Task.Run keeps the read off the UI thread, and Await resumes on the UI thread, so
            ' the grid can be bound safely.
            grid.DataSource = Await Task.Run(AddressOf store.ReadUnresolvedSources)
        Catch ex As Exception
            Caption.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmArchiveDiagnostics.LoadDiagnostics", ex.Message)
        End Try
    End Sub
End Class
