' Runs one read-only SQL query for a workspace section asynchronously and wraps its first result
' table in a load result. A cancellation requested through the caller's token is rethrown. Any
' other failure becomes an unsuccessful result with an empty table and a trimmed user message, or
' a default message when none is given.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Threading.Tasks

Friend NotInheritable Class SilaWorkspaceSectionLoadResult
    Public Property Succeeded As Boolean
    Public Property Rows As DataTable = New DataTable()
    Public Property ErrorMessage As String = String.Empty
End Class

''' <summary>
''' مسؤول عن جلب بيانات أي قسم من منطقة العمل في الخلفية.
''' </summary>
Friend NotInheritable Class SilaWorkspaceSectionDataLoader
    Private Sub New()
    End Sub

    Public Shared Async Function LoadAsync(
            stageName As String,
            sql As String,
            parameters As IEnumerable(Of SqlParameter),
            userMessage As String,
            cancellationToken As CancellationToken
        ) As Task(Of SilaWorkspaceSectionLoadResult)

        Try
            Dim dataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetAsync(
                {sql},
                parameters,
                45,
                cancellationToken
            ).ConfigureAwait(False)

            ' Checked again after the query, so a cancellation that arrives while data comes back
            ' is raised as cancelled rather than returned as success.
            cancellationToken.ThrowIfCancellationRequested()

            Dim rows As DataTable = New DataTable()
            If dataSet IsNot Nothing AndAlso dataSet.Tables.Count > 0 AndAlso dataSet.Tables(0) IsNot Nothing Then
                rows = dataSet.Tables(0)
            End If

            Return New SilaWorkspaceSectionLoadResult() With {
                .Succeeded = True,
                .Rows = rows
            }

        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            ' The filter rethrows only cancellations requested on this token. Other cancellation
            ' exceptions fall through to the general Catch below.
            Throw
        Catch
            Return New SilaWorkspaceSectionLoadResult() With {
                .Succeeded = False,
                .Rows = New DataTable(),
                .ErrorMessage = If(String.IsNullOrWhiteSpace(userMessage), "تعذر تحميل هذا القسم. أعد المحاولة.", userMessage.Trim())
            }
        End Try
    End Function

End Class
