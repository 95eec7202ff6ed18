' Edits one journal header row inside a single serializable transaction and reports the outcome as
' a result code rather than an exception. An authority captured per call is passed in as a
' delegate. It is consulted by an editability check that runs both before and after the update.
' The update repeats the editability conditions in its own filter, and a follow-up query confirms
' the stored values. The transaction commits only when every step passes and the row's identity is
' unchanged between the two checks.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient

'Transactional guarded data-access implementation for a single Qaid header
'Owns exact-row editability validation and bound header persistence in one unit of work
'Consumers provide a valid non-empty connection string and positive expected sheet
Friend NotInheritable Class SilaQaidHeaderEditService
    Private ReadOnly _connectionString As String
    Private ReadOnly _expectedDocumentType As Long

    ''' <summary>
    ''' Rejects a blank connection string or a non-positive document type here, so the shared worker
    ''' never sees them invalid.
    ''' </summary>
    Public Sub New(ByVal connectionString As String, ByVal expectedDocumentType As Long)
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New ArgumentException("A database connection string is required.", NameOf(connectionString))
        End If
        If expectedDocumentType <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(expectedDocumentType))
        _connectionString = connectionString : _expectedDocumentType = expectedDocumentType
    End Sub

    Public Function TryUpdateEditableHeader(ByVal request As SilaQaidHeaderEditRequest) As SilaQaidHeaderEditResult
        ' The authority is captured once per call, and its Allows method is handed down as the
        ' authorize delegate for both editability checks.
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing Then Return SilaQaidHeaderEditResult.Failure("AUTHORITY_NOT_AVAILABLE")
        Return ExecuteHeaderUpdate(_connectionString, _expectedDocumentType, request,
            AddressOf authority.Allows)
    End Function

    ''' <summary>
    ''' Receives all state as arguments and maps every failure to a code string, so callers never
    ''' handle raised errors.
    ''' </summary>
    Private Shared Function ExecuteHeaderUpdate(ByVal source As String, ByVal expectedSheet As Long,
                                                ByVal request As SilaQaidHeaderEditRequest,
                                                ByVal authorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String,
                                                                        Boolean)) As SilaQaidHeaderEditResult
        ' Identity and note problems are caught before any connection is opened.
        If request Is Nothing OrElse request.QaidID <= 0 OrElse request.DocumentID <= 0 Then
            Return SilaQaidHeaderEditResult.Failure("INVALID_IDENTITY")
        End If
        If String.IsNullOrWhiteSpace(request.QaidNote) Then
            Return SilaQaidHeaderEditResult.Failure("MISSING_NOTE")
        End If
        Try
            Using connection As New SqlConnection(source)
                connection.Open()
                ' Serializable isolation holds locks on what the first check reads until commit,
                ' so the check, the update and the re-check see one consistent row state.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Dim identity As VelratoJournalCommandRecordContext = Nothing
                    ' The identity filled in here is kept for comparison with the one captured
                    ' after the update.
                    Dim failure = SilaQaidDocumentCommandService.CheckEditableManual(connection, transaction,
                        request.QaidID, expectedSheet, request.DocumentID, authorize, identity)
                    If failure <> "" Then Return SilaQaidHeaderEditResult.Failure(failure)
                    ' The filter repeats the editability rules: not deleted, QaidDon zero, and
                    ' DocumentWait null or 1. The OUTPUT into a table variable then SELECT returns
                    ' one row per actually changed record.
                    Using command As New SqlCommand(
                        "DECLARE @saved TABLE(QaidID bigint);" &
                        " UPDATE TblQaidNo WITH (UPDLOCK,HOLDLOCK) SET DocumentDate=@DocumentDate,QaidNote=@QaidNote," &
                        "DocumentNo=@DocumentNo,IsQaidFirst=@IsQaidFirst,IsQaidLast=@IsQaidLast," &
                        "ShiftID=@ShiftID,ReminderDate=@ReminderDate,ReminderNote=@ReminderNote" &
                        " OUTPUT INSERTED.QaidID INTO @saved WHERE QaidID=@QaidID AND DocumentType=@DocumentType AND" &
                        " DocumentID=@DocumentID AND ISNULL(DocumentWait,1)=1 AND ISNULL(Del,0)<>1 AND" &
                        " ISNULL(QaidDon,0)=0; SELECT QaidID AS __SilaJournalChanged FROM @saved;", connection, transaction)
                        command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = request.QaidID
                        command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = expectedSheet
                        command.Parameters.Add("@DocumentID", SqlDbType.BigInt).Value = request.DocumentID
                        ' Only the date part is stored, so a time of day in the request is
                        ' dropped.
                        command.Parameters.Add("@DocumentDate", SqlDbType.[Date]).Value = request.DocumentDate.Date
                        command.Parameters.Add("@QaidNote", SqlDbType.NVarChar, -1).Value = request.QaidNote.Trim()
                        ' A null DocumentNo is sent as an empty string, which keeps the equality
                        ' test in the verification query meaningful.
                        command.Parameters.Add("@DocumentNo", SqlDbType.NVarChar, -1).Value = If(request.DocumentNo, "").Trim()
                        command.Parameters.Add("@IsQaidFirst", SqlDbType.BigInt).Value = request.IsQaidFirst
                        command.Parameters.Add("@IsQaidLast", SqlDbType.BigInt).Value = request.IsQaidLast
                        command.Parameters.Add("@ShiftID", SqlDbType.BigInt).Value = request.ShiftID
                        ' No reminder becomes DBNull. The verification query therefore tests the
                        ' null case explicitly, because NULL = NULL is not true in SQL.
                        command.Parameters.Add("@ReminderDate", SqlDbType.[Date]).Value =
                            If(request.ReminderDate.HasValue, DirectCast(request.ReminderDate.Value.Date, Object), DBNull.Value)
                        command.Parameters.Add("@ReminderNote", SqlDbType.NVarChar, -1).Value = If(request.ReminderNote, "")
                        ' Anything other than exactly one changed row for this QaidID means the
                        ' row was not editable under the filter, so the work is rolled back.
                        If Not SilaQaidDocumentCommandService.HeaderChangedExactlyOnce(command, request.QaidID) Then
                            transaction.Rollback()
                            Return SilaQaidHeaderEditResult.Failure("HEADER_NOT_EDITABLE")
                        End If
                        ' Reuses the same bound parameters to re-read the row. A count other than
                        ' 1 means the stored values do not equal what was submitted.
                        command.CommandText =
                            "SELECT COUNT(1) FROM dbo.TblQaidNo WHERE QaidID=@QaidID AND DocumentType=@DocumentType AND" &
                            " DocumentID=@DocumentID AND DocumentDate=@DocumentDate AND" &
                            " QaidNote=@QaidNote AND DocumentNo=@DocumentNo AND IsQaidFirst=@IsQaidFirst AND" &
                            " IsQaidLast=@IsQaidLast AND ShiftID=@ShiftID AND" &
                            " ((@ReminderDate IS NULL AND ReminderDate IS NULL) OR ReminderDate=@ReminderDate)" &
                            " AND ReminderNote=@ReminderNote;"
                        If Convert.ToInt32(command.ExecuteScalar()) <> 1 Then Return SilaQaidHeaderEditResult.Failure("HEADER_VERIFY")
                    End Using
                    ' A second check runs inside the same transaction after the write, with the
                    ' same authorization delegate.
                    Dim afterIdentity As VelratoJournalCommandRecordContext = Nothing
                    failure = SilaQaidDocumentCommandService.CheckEditableManual(connection, transaction,
                        request.QaidID, expectedSheet, request.DocumentID, authorize, afterIdentity)
                    If failure <> "" Then Return SilaQaidHeaderEditResult.Failure(failure)
                    ' A differing identity between the two checks means the row no longer matches
                    ' what was validated, so the edit is refused.
                    If Not identity.SameIdentity(afterIdentity) Then
                        Return SilaQaidHeaderEditResult.Failure("HEADER_CHANGED_DURING_COMMAND")
                    End If
                    ' Early returns never reach Commit, so disposing the uncommitted transaction
                    ' rolls it back.
                    transaction.Commit()
                    Return SilaQaidHeaderEditResult.SuccessResult()
                End Using
            End Using
        Catch ex As Exception
            ' Connection, SQL and other exceptions are translated into a failure code instead of
            ' being rethrown.
            Return SilaQaidHeaderEditResult.Failure(SilaQaidSqlFailureCode.FromException(ex))
        End Try
    End Function

End Class
