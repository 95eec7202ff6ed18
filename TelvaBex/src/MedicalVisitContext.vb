''' <summary>Persistent identifiers and status state for one medical document.</summary>
Public Class MedicalVisitContext
    ''' <summary>Patient number.</summary>
    Public Property SickNo As Long
    ''' <summary>Owning doctor number.</summary>
    Public Property DocNo As Long
    ''' <summary>Clinic type number.</summary>
    Public Property EiadaNo As Long
    ''' <summary>Clinic category number.</summary>
    Public Property EiadaTypeNo As Long
    ''' <summary>Billing reference number.</summary>
    Public Property FatoraID As Long
    ''' <summary>Related enter number.</summary>
    Public Property EnterNo As Long
    ''' <summary>The parent patient chart encounter number.</summary>
    Public Property EncounterID As Long
    ''' <summary>Current document version.</summary>
    Public Property VersionNo As Long
    ''' <summary>SQL Server row-version token.</summary>
    Public Property RowVersion As Byte()
    ''' <summary>Workflow status.</summary>
    Public Property Status As String = "Draft"
    ''' <summary>Completion flag.</summary>
    Public Property IsCompleted As Boolean?
    Public Property CompletedUser As Long?
    Public Property CompletedDate As Date?
    Public Property CompletedTime As TimeSpan?
    Private signedRecord As Boolean

    ''' <summary>Returns the immutable-document state.</summary>
    Public ReadOnly Property IsReadOnly As Boolean
        Get
            ' Case and surrounding spaces are ignored, and a Nothing status is treated as empty.
            Select Case If(Status, "").Trim.ToUpperInvariant
                Case "DRAFT", "AMENDED", "INPROGRESS", "IN PROGRESS", "SIGNED"
                    Return False
                ' Any status not listed, including an empty one, makes the document read-only.
                Case Else
                    Return True
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Friend, so only code in this assembly can set the signed flag.
    ''' </summary>
    Friend Sub SetSigned(value As Boolean)
        signedRecord = value
    End Sub
End Class
