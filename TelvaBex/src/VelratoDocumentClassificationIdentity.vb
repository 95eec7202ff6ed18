Imports System.Globalization

''' <summary>
''' Who a picked level belongs to. Family is the trimmed lowercase key of the document
''' family, DocumentId the header id of the selected document, Sheet the material id (0 when
''' there is none). A DocumentId of 0 means a new document that is not saved yet.
''' </summary>
Public NotInheritable Class VelratoDocumentClassificationIdentity

    Public Sub New(ByVal family As String, ByVal documentId As Long, Optional ByVal sheet As Long = 0)
        ' Trimming and lowercasing let the ordinal comparison treat " Sales" and "sales" as the
        ' same family.
        Me.Family = If(family, "").Trim().ToLowerInvariant()
        ' Negative ids clamp to 0, so any negative id counts as a new document.
        Me.DocumentId = Math.Max(0L, documentId)
        Me.Sheet = Math.Max(0L, sheet)
    End Sub

    ''' <summary>Lowercase key string of the family.</summary>
    Public ReadOnly Property Family As String

    Public ReadOnly Property DocumentId As Long

    Public ReadOnly Property Sheet As Long

    Public ReadOnly Property IsNew As Boolean
        Get
            Return DocumentId <= 0
        End Get
    End Property

    Public Function SameDocument(ByVal other As VelratoDocumentClassificationIdentity) As Boolean
        ' Family, id and sheet must all match, so two unsaved documents of the same family and
        ' sheet compare as the same.
        Return other IsNot Nothing AndAlso String.Equals(Family, other.Family, StringComparison.Ordinal) AndAlso
               DocumentId = other.DocumentId AndAlso Sheet = other.Sheet
    End Function

    Public Overrides Function ToString() As String
        ' Example: family "sales", id 15, no sheet gives "sales#15/0".
        Return Family & "#" & DocumentId.ToString(CultureInfo.InvariantCulture) & "/" & Sheet.ToString(CultureInfo.InvariantCulture)
    End Function

End Class

''' <summary>What a change returned, to make visible what has happened.</summary>
Public NotInheritable Class VelratoDocumentClassificationChangeResult

    Public Property Ok As Boolean
    Public Property OldLevel As SilaDocumentClassificationLevel
    Public Property StoredLevel As SilaDocumentClassificationLevel
    Public Property FollowersChanged As Integer

    ''' <summary>The text to show the user about the change or its failure.</summary>
    Public Property Message As String = ""
    Public Property Code As String = ""
End Class
