''' <summary>
''' Result objects that pair a status enum value with a message for saves and for code-series,
''' selection and item-code validation. Success or validity is decided only by comparing Status with
''' the Success or Valid member; Message plays no part. The shared factory methods turn a Nothing
''' message into "", which lets callers show Message without a null check. Instances built directly
''' through the public setters keep whatever Message they are given. Item-code results also carry
''' the normalized code and, for duplicates, the ID of the clashing item.
''' </summary>
Public NotInheritable Class VelratoItemMasterSaveResult
    Public Property Status As SilaItemMasterSaveStatus
    Public Property EntityID As Long
    Public Property Message As String

    Public ReadOnly Property IsSuccess As Boolean
        Get
            ' An instance never given a status holds the enum's default value, and is successful
            ' only if that default is Success.
            Return Status = SilaItemMasterSaveStatus.Success
        End Get
    End Property

    ''' <summary>
    ''' The entity ID is the key of the saved record; the message is fixed to "".
    ''' </summary>
    Public Shared Function Saved(entityID As Long) As VelratoItemMasterSaveResult
        Return New VelratoItemMasterSaveResult With {
            .Status = SilaItemMasterSaveStatus.Success,
            .EntityID = entityID,
            .Message = ""
        }
    End Function

    ''' <summary>
    ''' IsSuccess reads only the status passed in, so passing Success here still gives a successful
    ''' result. EntityID stays 0 unless it is supplied.
    ''' </summary>
    Public Shared Function Failure(status As SilaItemMasterSaveStatus,
                                    message As String,
                                    Optional entityID As Long = 0) As VelratoItemMasterSaveResult
        Return New VelratoItemMasterSaveResult With {
            .Status = status,
            .EntityID = entityID,
            .Message = If(message, "")
        }
    End Function
End Class

Public NotInheritable Class VelratoItemCodeSeriesValidationResult
    Public Property Status As SilaItemCodeSeriesValidationStatus
    Public Property Message As String

    Public ReadOnly Property IsValid As Boolean
        Get
            ' Valid only when Status equals Valid; the message is not checked.
            Return Status = SilaItemCodeSeriesValidationStatus.Valid
        End Get
    End Property

    Public Shared Function Success() As VelratoItemCodeSeriesValidationResult
        Return New VelratoItemCodeSeriesValidationResult With {
            .Status = SilaItemCodeSeriesValidationStatus.Valid,
            .Message = ""
        }
    End Function

    ''' <summary>
    ''' The message is stored as "" when Nothing is passed.
    ''' </summary>
    Public Shared Function Failure(status As SilaItemCodeSeriesValidationStatus,
                                    message As String) As VelratoItemCodeSeriesValidationResult
        Return New VelratoItemCodeSeriesValidationResult With {
            .Status = status,
            .Message = If(message, "")
        }
    End Function
End Class

Public NotInheritable Class VelratoItemSelectionValidationResult
    Public Property Status As SilaItemSelectionValidationStatus
    Public Property Message As String

    Public ReadOnly Property IsValid As Boolean
        Get
            ' Same rule as the other results: validity comes from Status alone.
            Return Status = SilaItemSelectionValidationStatus.Valid
        End Get
    End Property

    Public Shared Function Success() As VelratoItemSelectionValidationResult
        Return New VelratoItemSelectionValidationResult With {
            .Status = SilaItemSelectionValidationStatus.Valid,
            .Message = ""
        }
    End Function

    Public Shared Function Failure(status As SilaItemSelectionValidationStatus,
                                    message As String) As VelratoItemSelectionValidationResult
        Return New VelratoItemSelectionValidationResult With {
            .Status = status,
            .Message = If(message, "")
        }
    End Function
End Class

Public NotInheritable Class VelratoItemCodeValidationResult
    Public Property Status As SilaItemCodeValidationStatus
    Public Property NormalizedCode As String
    Public Property DuplicateItemID As Long
    Public Property Message As String

    ''' <summary>
    ''' A failed result can still carry a NormalizedCode, so callers can show the code that was
    ''' checked.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return Status = SilaItemCodeValidationStatus.Valid
        End Get
    End Property

    ''' <summary>
    ''' DuplicateItemID is left at 0 on success.
    ''' </summary>
    Public Shared Function Success(normalizedCode As String) As VelratoItemCodeValidationResult
        Return New VelratoItemCodeValidationResult With {
            .Status = SilaItemCodeValidationStatus.Valid,
            .NormalizedCode = If(normalizedCode, ""),
            .Message = ""
        }
    End Function

    ''' <summary>
    ''' duplicateItemID is set only when the caller passes it, and defaults to 0. The normalized
    ''' code and the message are both turned from Nothing into "".
    ''' </summary>
    Public Shared Function Failure(status As SilaItemCodeValidationStatus,
                                    normalizedCode As String,
                                    message As String,
                                    Optional duplicateItemID As Long = 0) As VelratoItemCodeValidationResult
        Return New VelratoItemCodeValidationResult With {
            .Status = status,
            .NormalizedCode = If(normalizedCode, ""),
            .DuplicateItemID = duplicateItemID,
            .Message = If(message, "")
        }
    End Function
End Class
