''' <summary>
''' Carries the inputs and outcomes of committing journal lines. A request bundles header fields, a
''' numbering table name, a reserved document ID, a validation context and one line draft. Two
''' result types report either the assigned identifiers or an error code, message and focus field.
''' Their Success and Failure factories set Succeeded and turn null strings into empty ones. The
''' batch result also stores data tables, a SQL connection and transaction, and delegate callbacks.
''' </summary>
Friend Class SilaQaidFirstLineCommitRequest
    Public Property NumberTableName As String = ""
    Public Property ReservedDocumentID As Long
    Public Property BranchID As Long
    Public Property DocumentType As Long
    Public Property DocumentDate As Date
    Public Property QaidNote As String = ""
    Public Property DocumentNo As String = ""
    Public Property SaveUser As Long
    Public Property SaveDate As Date
    Public Property SaveTime As TimeSpan
    Public Property ShiftID As Long
    Public Property IsQaidFirst As Long
    Public Property IsQaidLast As Long
    ''' <summary>
    ''' Reminder date and time are nullable, unlike the other dates and times here, so a request can
    ''' leave them unset; ReminderNote still defaults to an empty string.
    ''' </summary>
    Public Property ReminderDate As Date?
    Public Property ReminderNote As String = ""
    Public Property ReminderTime As TimeSpan?
    Public Property RolloverID As Long
    Public Property DocumentClassification As Integer
    ''' <summary>
    ''' ValidationContext and Line have no initializer, so they stay Nothing until a caller assigns
    ''' them.
    ''' </summary>
    Public Property ValidationContext As VelratoQaidLineValidationContext
    Public Property Line As VelratoQaidLineDraft
End Class

Friend Class SilaQaidFirstLineCommitResult
    Public Property Succeeded As Boolean
    Public Property QaidMalyID As Long
    Public Property QaidID As Long
    Public Property IDNumber As Long
    Public Property DocumentNo As String = ""
    Public Property PersistedLine As VelratoQaidLineDraft
    Public Property ErrorCode As String = ""
    Public Property ErrorMessage As String = ""
    Public Property FocusField As String = ""

    ''' <summary>
    ''' Sets Succeeded to True and copies the identifiers as given; a null documentNo becomes an
    ''' empty string, and persistedLine is stored as passed, Nothing included.
    ''' </summary>
    Public Shared Function Success(qaidMalyID As Long, qaidID As Long, idNumber As Long, documentNo As String, persistedLine As VelratoQaidLineDraft) As SilaQaidFirstLineCommitResult
        Return New SilaQaidFirstLineCommitResult With {
            .Succeeded = True,
            .QaidMalyID = qaidMalyID,
            .QaidID = qaidID,
            .IDNumber = idNumber,
            .DocumentNo = If(documentNo, ""),
            .PersistedLine = persistedLine
        }
    End Function

    ''' <summary>
    ''' Builds a failed result whose identifier fields stay zero and PersistedLine Nothing; each
    ''' null argument is stored as an empty string, so Failure(Nothing) gives ErrorCode "".
    ''' </summary>
    Public Shared Function Failure(code As String, Optional message As String = "", Optional focusField As String = "") As SilaQaidFirstLineCommitResult
        Return New SilaQaidFirstLineCommitResult With {
            .Succeeded = False,
            .ErrorCode = If(code, ""),
            .ErrorMessage = If(message, ""),
            .FocusField = If(focusField, "")
        }
    End Function
End Class

Friend Class SilaQaidBatchCommitResult
    Public Property Succeeded As Boolean
    Public Property QaidMalyID As Long
    Public Property QaidID As Long
    Public Property DocumentNo As String = ""
    ''' <summary>
    ''' Friend members are visible only within this assembly; the Public ones mirror the outcome
    ''' fields of SilaQaidFirstLineCommitResult.
    ''' </summary>
    Friend Property PostedSheet As Long
    Friend Property PublicationWait As Integer
    Friend Property PublicationNote As String = ""
    Public Property LineCount As Integer
    Friend Property RowsWitness As DataTable
    Friend Property HeaderWitness As DataTable
    Friend Property WitnessConnection As Data.SqlClient.SqlConnection
    Friend Property WitnessTransaction As Data.SqlClient.SqlTransaction
    Friend Property BranchLineWitness As VelratoQaidLineDraft
    Friend Property HeaderBranchWitness As Dictionary(Of String, Long)
    ''' <summary>
    ''' These delegates take a connection, a transaction and record or line inputs and return a
    ''' Boolean; this class only stores them and never invokes them.
    ''' </summary>
    Friend Property CopyCreateAuthorize As Func(Of Data.SqlClient.SqlConnection, Data.SqlClient.SqlTransaction, Long, Long, Boolean)
    Friend Property CopyStoredAuthorize As Func(Of Data.SqlClient.SqlConnection, Data.SqlClient.SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean)
    Friend Property CopyLineAuthorize As Func(Of Data.SqlClient.SqlConnection, Data.SqlClient.SqlTransaction, VelratoQaidLineDraft, Boolean)
    Friend Property CopyActor As Long
    Friend Property CopySheet As Long
    Friend Property CopyTargetBranch As Long
    Friend Property NumberTableName As String = ""
    Friend Property NumberRowWitness As DataTable
    Friend Property CopySourceNumberTable As String = ""
    Friend Property CopySourceNumberRow As DataTable
    Friend Property ReceiptCopyBaseType As Long
    Friend Property ReceiptCopyStock As DataTable
    Friend Property ReceiptCopyMemo As DataSet
    Friend Property ReceiptCopyQaid As Long
    Friend Property ReceiptCopySheet As Long
    Friend Property ReceiptCopyDocument As Long
    Friend Property ReceiptCopyNumberTable As String
    Friend Property ReceiptCopyNumber As DataTable
    Friend Property ReceiptCopyReceipt As DataTable
    Friend Property ReceiptCopyHeader As DataTable
    Friend Property ReceiptCopyRows As DataTable
    Friend Property ReceiptCopyView As Func(Of DataTable, DataTable, Boolean)
    Friend Property ReceiptCopyLine As Func(Of VelratoQaidLineDraft, Boolean)
    Friend Property CopySourceRecord As VelratoJournalCommandRecordContext
    Friend Property CopySourceHeader As DataTable
    Friend Property CopySourceRows As DataTable
    Friend Property CopySourceAuthorize As Func(Of Data.SqlClient.SqlConnection, Data.SqlClient.SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean)
    ''' <summary>
    ''' Starts at -1, so a result built with New keeps -1 until an index is assigned; Failure stores
    ''' whatever index the caller passes.
    ''' </summary>
    Public Property FailedLineIndex As Integer = -1
    Public Property ErrorCode As String = ""
    Public Property ErrorMessage As String = ""
    Public Property FocusField As String = ""
    Friend Property CapturedReference As String = ""

    ''' <summary>
    ''' Like the single-line Failure, this turns null strings into empty ones and leaves every other
    ''' property, such as QaidID and LineCount, at its default.
    ''' </summary>
    Public Shared Function Failure(lineIndex As Integer,
                                   code As String,
                                   Optional message As String = "",
                                   Optional focusField As String = "") As SilaQaidBatchCommitResult
        Return New SilaQaidBatchCommitResult With {
            .Succeeded = False,
            .FailedLineIndex = lineIndex,
            .ErrorCode = If(code, ""),
            .ErrorMessage = If(message, ""),
            .FocusField = If(focusField, "")
        }
    End Function
End Class
