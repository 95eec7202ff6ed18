' Runs a form's save work on a thread-pool task while showing the form as busy, and holds back
' closing or other follow-up actions until that task ends. Run stores the task in Task, which
' makes Pending true; Defer and the FormClosing handler queue actions meanwhile, and Complete
' restores the form and replays the queue only after a successful result. Shared helpers read
' several queries in one batch into a DataSet and take the first row's value from a table. Two
' further classes hold the fields of an invoice approval entry and a leftover record.
Option Strict On

Imports System.Data.SqlClient
Imports System.Text
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Public NotInheritable Class SilaFastSaveGate
    Private ReadOnly _form As Form
    Private ReadOnly _saveButton As Control
    Private ReadOnly _queued As New List(Of Action)()
    Private _formText As String
    Private _failureMessage As String = "لم يتم حفظ السجل"

    Public Sub New(form As Form, saveButton As Control)
        If form Is Nothing Then
            Throw New ArgumentNullException(NameOf(form))
        End If

        _form = form
        _saveButton = saveButton
        ' The handler stays attached for the form's lifetime, so any close attempted during a
        ' pending save is cancelled and queued.
        AddHandler form.FormClosing, AddressOf DeferClosing
    End Sub

    Public ReadOnly Property Pending As Boolean
        Get
            ' Stays true from Run until the task finishes, whether it succeeded or faulted.
            Return Task IsNot Nothing AndAlso Not Task.IsCompleted
        End Get
    End Property

    Public Property Task As Task

    ''' <summary>
    ''' False tells the caller to act now because nothing is pending; queued actions run only after
    ''' a successful save and are dropped on failure.
    ''' </summary>
    Public Function Defer(action As Action) As Boolean
        If Not Pending Then
            Return False
        End If

        _queued.Add(action)
        Return True
    End Function

    Public Sub Run(Of T)(work As Func(Of T), onSuccess As Action(Of T), Optional onFailure As Action(Of String) = Nothing, Optional failureMessage As String = "لم يتم حفظ السجل")
        _failureMessage = failureMessage
        ' The title is saved before the suffix is added so Complete can restore it exactly.
        _formText = _form.Text
        _form.Text = _formText & " - قيد الحفظ..."

        If _saveButton IsNot Nothing Then
            _saveButton.Enabled = False
        End If

        _form.Cursor = Cursors.AppStarting
        Dim saveTask = System.Threading.Tasks.Task.Run(work)
        Task = saveTask
        ' Complete is not awaited, so Run returns once Complete reaches its Await; the rest
        ' continues on the caller's synchronization context when the task ends.
        Complete(saveTask, onSuccess, onFailure)
    End Sub

    Public Shared Function ReadBatch(connectionString As String, queries As IList(Of String)) As DataSet
        Dim script As New StringBuilder()
        For Each query In queries
            ' Single quotes are doubled so each query survives inside the N'...' literal; a
            ' failing query is caught and returns an empty result set instead of none.
            script.Append("BEGIN TRY EXEC sys.sp_executesql N'").Append(query.Replace("'", "''")).Append("' END TRY ")
            script.Append("BEGIN CATCH SELECT CONVERT(nvarchar(1),NULL) AS SilaReloadReadFailed WHERE 1=0 END CATCH; ")
        Next

        Dim result As New DataSet()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(script.ToString(), connection)
                command.CommandTimeout = 60
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(result)
                End Using
            End Using
        End Using

        ' Expects one table per query: three queries yielding three tables pass, while a query
        ' returning two result sets makes four and throws.
        If result.Tables.Count <> queries.Count Then
            Throw New InvalidOperationException("تعذر قراءة بيانات الإيصال.")
        End If

        Return result
    End Function

    Public Shared Function FirstValue(table As DataTable, column As String) As Object
        ' A missing table, no rows, a missing column or DBNull all give an empty string, never
        ' Nothing.
        If table Is Nothing OrElse table.Rows.Count = 0 OrElse Not table.Columns.Contains(column) Then
            Return ""
        End If

        Dim value = table.Rows(0)(column)
        Return If(IsDBNull(value), "", value)
    End Function

    Public Shared Function FirstText(table As DataTable, column As String) As String
        Return Convert.ToString(FirstValue(table, column), System.Globalization.CultureInfo.CurrentCulture)
    End Function

    Private Sub DeferClosing(sender As Object, e As FormClosingEventArgs)
        If Not Pending Then
            Return
        End If

        ' The close is replayed only if the save succeeds; on failure the form stays open.
        e.Cancel = True
        _queued.Add(Sub() _form.Close())
    End Sub

    Private Async Sub Complete(Of T)(saveTask As Task(Of T), onSuccess As Action(Of T), onFailure As Action(Of String))
        Dim failure As String = Nothing
        Dim result As T = Nothing

        Try
            result = Await saveTask
        Catch ex As Exception
            ' GetBaseException unwraps wrapper exceptions so the message shown is the innermost
            ' cause.
            failure = ex.GetBaseException().Message
        End Try

        ' If the form was disposed meanwhile, nothing is restored and no callback runs.
        If _form.IsDisposed Then
            Return
        End If

        _form.Text = _formText
        _form.Cursor = Cursors.Default
        If _saveButton IsNot Nothing Then
            _saveButton.Enabled = True
        End If

        ' Copying then clearing leaves the queue empty for the next Run, including on failure,
        ' where the copied actions are simply discarded.
        Dim deferredActions = _queued.ToArray()
        _queued.Clear()

        If failure IsNot Nothing Then
            If onFailure IsNot Nothing Then
                onFailure(failure)
            End If

            XtraMessageBox.Show(_failureMessage & vbCrLf & failure, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' onSuccess runs before the deferred actions, so a queued close happens after the result
        ' is applied.
        onSuccess(result)
        For Each action In deferredActions
            action()
        Next
    End Sub
End Class

Public NotInheritable Class SilaInvoiceApprovalEntry
    ''' <summary>
    ''' Each instance gets a new Id and a creation-time UTC start stamp.
    ''' </summary>
    Public Property Id As Guid = Guid.NewGuid()
    Public Property ConnectionString As String = ""
    Public Property ServerName As String = ""
    Public Property DatabaseName As String = ""
    Public Property FatoraID As Long
    Public Property Sheet As Long
    Public Property BookType As Long
    Public Property DocumentNo As String = ""
    Public Property ScreenTitle As String = ""
    Public Property UserNo As Long
    Public Property StartedUtc As Date = Date.UtcNow
    Public Property QueuedStamp As Long
    Public Property PostingTask As Task(Of String)
    Public Property State As SilaInvoiceApprovalState = SilaInvoiceApprovalState.Pending
    Public Property FailureText As String = ""
    Public Property PrintRequested As Boolean
    Public Property Acknowledged As Boolean
    Public Property TracePath As String = ""
End Class

Public NotInheritable Class SilaInvoiceApprovalLeftover
    Public Property TracePath As String = ""
    Public Property ServerName As String = ""
    Public Property DatabaseName As String = ""
    Public Property FatoraID As Long
    Public Property Sheet As Long
    Public Property BookType As Long
    Public Property DocumentNo As String = ""
    Public Property ScreenTitle As String = ""
    Public Property UserNo As Long
    Public Property StartedUtc As Date
End Class
