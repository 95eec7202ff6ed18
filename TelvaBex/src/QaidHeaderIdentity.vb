''' <summary>
''' Holds the identity of one loaded header: its ID, document type and document ID. SetValues clamps
''' each value to zero or above, and zero means unset. IsPersisted needs all three to be positive.
''' MatchesQaid and IsManualFor treat an unset value as a non-match. So a cleared identity matches
''' nothing, even when the argument is 0.
''' </summary>
Friend NotInheritable Class QaidHeaderIdentity
    Private _qaidID As Long
    Private _documentType As Long
    Private _documentID As Long

    Public ReadOnly Property QaidID As Long
        Get
            Return _qaidID
        End Get
    End Property

    Public ReadOnly Property DocumentType As Long
        Get
            Return _documentType
        End Get
    End Property

    Public ReadOnly Property DocumentID As Long
        Get
            Return _documentID
        End Get
    End Property

    Public ReadOnly Property IsPersisted As Boolean
        Get
            Return _qaidID > 0 AndAlso _documentType > 0 AndAlso _documentID > 0
        End Get
    End Property

    Public Sub SetValues(qaidID As Long, documentType As Long, documentID As Long)
        _qaidID = Math.Max(0, qaidID)
        _documentType = Math.Max(0, documentType)
        _documentID = Math.Max(0, documentID)
    End Sub

    Public Sub Clear()
        SetValues(0, 0, 0)
    End Sub

    Public Function MatchesQaid(qaidID As Long) As Boolean
        Return _qaidID > 0 AndAlso _qaidID = qaidID
    End Function

    Public Function IsManualFor(selectedDocumentType As Long) As Boolean
        Return _documentType > 0 AndAlso _documentType = selectedDocumentType
    End Function
End Class
