''' <summary>
''' Holds one medical service row's identifiers, display names, status, notes, lab result and row
''' version, and derives two read-only flags from Status and IsLab.
''' </summary>
Public Class MedicalServiceContext

    Public Sub New()
    End Sub

    Friend Property ConnectionString As String

    Public Property MedicalServiceID As Guid
    Public Property IDNumber As Long
    Public Property FatoraID As Long
    Public Property DocumentType As Long
    Public Property SickNo As Long
    Public Property SourceEncounterID As Long
    Public Property ItemID As Long
    Public Property EiadaNo As Long
    Public Property EiadaTypeNo As Long

    Public Property DocNo As Long

    Public Property Quantity As Decimal
    Public Property ItemName As String
    Public Property SickName As String
    Public Property EiadaName As String
    Public Property DocName As String
    Public Property RequestedDate As Date

    Public Property Status As String
    Public Property Documentation As String

    Public Property LabResult As String
    Public Property LabMahlolNo As Long

    Public Property RowVersion As Byte()

    Public Property IsLab As Boolean

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            ' Matches only the exact, case-sensitive texts "Completed" and "Cancelled", so any
            ' other status, or Nothing, leaves the row editable.
            Return Status = "Completed" OrElse Status = "Cancelled"
        End Get
    End Property

    Public ReadOnly Property IsArchiveReadOnly As Boolean
        Get
            ' A completed lab service is read-only here but not archive read-only, while a
            ' cancelled lab service or any completed or cancelled non-lab service is both.
            Return IsReadOnly AndAlso (Not IsLab OrElse Status <> "Completed")
        End Get
    End Property

End Class
