''' <summary>
''' Validates one qaid line draft, saves it through an injected writer, and lets only one save run
''' at a time per coordinator. Save normalizes and validates the draft, sets a busy flag under a
''' lock, and calls the writer. It then maps the writer's outcome to a result, and PublishKnownSave
''' copies the persisted values back into the draft. A draft flagged as needing reconcile is refused
''' until that flag is cleared.
''' </summary>
Friend NotInheritable Class SilaQaidLineSaveCoordinator
    Private ReadOnly _writer As ISilaQaidLineWriter
    Private ReadOnly _syncRoot As New Object()
    Private _saving As Boolean

    Public Sub New(writer As ISilaQaidLineWriter)
        If writer Is Nothing Then
            Throw New ArgumentNullException("writer")
        End If
        _writer = writer
    End Sub

    Public Function Save(draft As VelratoQaidLineDraft,
                         context As VelratoQaidLineValidationContext) As VelratoQaidLineSaveResult
        If draft Is Nothing Then Return VelratoQaidLineSaveResult.EmptyResult()
        ' PublishKnownSave sets this flag when a save committed but could not be applied to the
        ' draft, so the draft is refused here instead of being saved again.
        If draft.RequiresReconcile Then Return VelratoQaidLineSaveResult.Failure("", "", "COMMIT_OUTCOME_UNKNOWN")

        VelratoQaidLineValidator.Normalize(draft, context)
        Dim validation = VelratoQaidLineValidator.Validate(draft, context)
        If validation.State = SilaQaidLineValidationState.Empty Then Return VelratoQaidLineSaveResult.EmptyResult()
        If validation.State <> SilaQaidLineValidationState.Valid Then Return VelratoQaidLineSaveResult.Incomplete(validation)

        ' The flag is tested and set inside the lock, but the writer call runs outside it, so a
        ' concurrent caller gets BUSY at once instead of waiting.
        SyncLock _syncRoot
            If _saving Then
                Return VelratoQaidLineSaveResult.Failure("A save is already in progress.", "", "BUSY")
            End If
            _saving = True
        End SyncLock

        Try
            Dim saved = _writer.SaveLine(draft)
            ' Only a Saved status with a positive ID counts as a known save. Anything else becomes
            ' a failure that carries the writer's message, focus field and code.
            If saved IsNot Nothing AndAlso saved.Status = SilaQaidLineSaveStatus.Saved AndAlso saved.IDNumber > 0 Then
                Return PublishKnownSave(draft, saved)
            End If
            If saved Is Nothing Then
                Return VelratoQaidLineSaveResult.Failure("The writer did not return a result.", "", "SAVE_FAILED")
            End If
            Return VelratoQaidLineSaveResult.Failure(saved.ErrorMessage, saved.FocusField, saved.ErrorCode)
        Catch ex As Exception
            Return VelratoQaidLineSaveResult.Failure(ex.Message, "", "SAVE_FAILED")
        Finally
            SyncLock _syncRoot
                _saving = False
            End SyncLock
        End Try
    End Function

    Friend Shared Function PublishKnownSave(draft As VelratoQaidLineDraft,
                                            saved As VelratoQaidLineSaveResult) As VelratoQaidLineSaveResult
        If draft Is Nothing OrElse saved Is Nothing OrElse saved.Status <> SilaQaidLineSaveStatus.Saved OrElse saved.IDNumber <= 0 Then
            Throw New ArgumentException("Known save required.")
        End If
        Try
            If saved.PersistedLine IsNot Nothing AndAlso Not ReferenceEquals(saved.PersistedLine, draft) Then
                draft.CopyPersistedValues(saved.PersistedLine)
            End If
            draft.IDNumber = saved.IDNumber
            draft.AcceptPersisted()
            Return VelratoQaidLineSaveResult.Success(saved.IDNumber, draft)
        Catch
            draft.RequiresReconcile = True
            Return VelratoQaidLineSaveResult.Success(saved.IDNumber, If(saved.PersistedLine, draft))
        End Try
    End Function
End Class
