''' <summary>
''' One traceability edge between a SOURCE document line and a TARGET
''' document line, with the linked quantity.
''' </summary>
Public NotInheritable Class SilaDocumentLink
    ''' <summary>0 = create, else update.</summary>
    Public Property LinkID As Long
    ''' <summary>
    ''' The source and the target are each given by three fields, so one link joins one source line
    ''' to one target line.
    ''' </summary>
    Public Property SourceDocType As Long
    Public Property SourceFatoraID As Long
    Public Property SourceLineID As Long
    Public Property TargetDocType As Long
    Public Property TargetFatoraID As Long
    Public Property TargetLineID As Long
    Public Property Qty As Decimal
    Public Property Kind As SilaDocumentLinkKind
    Public Property Deleted As Boolean
End Class

''' <summary>Write result for the link services: the outcome, the rows
''' actually written, the recalculation's non-fatal problems, the
''' affected sources, and a single summary message.</summary>
Public NotInheritable Class SilaDocumentLinkResult
    Public Property Outcome As SilaDocumentLinkOutcome
    Public Property Written As Integer

    ''' <summary>Recalculation's non-fatal problems; empty when clean.</summary>
    Public ReadOnly Property Problems As New List(Of String)

    ''' <summary>The sources affected by the write.</summary>
    Public ReadOnly Property AffectedSources As New List(Of SilaDocumentKey)

    ''' <summary>One summary message — the problems joined.</summary>
    Public ReadOnly Property Message As String
        Get
            ' Rebuilt on every read, so problems added after the write still show. No problems
            ' gives an empty string, and a single problem gives its text alone.
            Return String.Join(Environment.NewLine, Problems)
        End Get
    End Property
End Class
