''' <summary>
''' The authoring actions of a document and their denial messages.
''' </summary>
Public NotInheritable Class VelratoDocumentStateAction
    Public Const CreateAction As String = "Create"
    Public Const EditDraftAction As String = "EditDraft"
    Public Const EditApprovedAction As String = "EditApproved"
    Public Const LockAction As String = "Lock"
    Public Const UnlockAction As String = "Unlock"

    Private Sub New()
    End Sub

    ''' <summary>Chooses the authoring action of a document from its category wait flag.</summary>
    ''' <param name="isNew">A fresh document creates instead of editing.</param>
    ''' <param name="documentWait">The category wait flag; 1 is a draft.</param>
    Public Shared Function EditActionFor(isNew As Boolean, documentWait As Long) As String
        If isNew Then
            Return CreateAction
        End If
        ' Only a wait flag of exactly 1 counts as a draft. Every other value, 0 included, is
        ' treated as approved.
        Return If(documentWait = 1, EditDraftAction, EditApprovedAction)
    End Function

    ''' <summary>Chooses whether saving locks or releases a posted document.</summary>
    Public Shared Function LockActionFor(qaidDon As Long) As String
        ' Zero locks on save; any nonzero value, negatives included, unlocks.
        Return If(qaidDon = 0, LockAction, UnlockAction)
    End Function

    ''' <summary>Chooses the authoring action of a work order from its saved state.</summary>
    Public Shared Function WorkOrderEditActionFor(savedState As Decimal) As String
        ' A state of 2 or more counts as approved; anything lower, negatives included, is a draft.
        Return If(savedState >= 2D, EditApprovedAction, EditDraftAction)
    End Function

    Public Shared Function DocumentLockKey(documentType As Long, lockAction As String) As String
        Return SilaPermissionCatalog.DocumentPermissionKey(documentType, lockAction)
    End Function

    Public Shared Function ReceiptLockKey(documentType As Long, lockAction As String) As String
        Return SilaPermissionCatalog.ReceiptPermissionKey(documentType, lockAction)
    End Function

    ''' <summary>The denial message matching the action that was attempted on a document.</summary>
    Public Shared Function EditDeniedMessage(action As String) As String
        Select Case action
            Case CreateAction
                Return "عذرًا... ليست لديك صلاحية إنشاء هذا المستند."
            Case EditDraftAction
                Return "عذرًا... ليست لديك صلاحية تعديل مسودة هذا المستند."
            Case EditApprovedAction
                Return "المستند مرحّل. علّقه وفك قفله قبل التعديل."
            ' "Approve" has no constant in this class but still gets its own message.
            Case "Approve"
                Return "عذرًا... ليست لديك صلاحية ترحيل هذا المستند."
            ' Lock, Unlock and unknown actions fall back to the generic edit message.
            Case Else
                Return "عذرًا... ليست لديك صلاحية تعديل هذا المستند."
        End Select
    End Function
End Class
