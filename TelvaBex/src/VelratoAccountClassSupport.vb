Imports System.Data.SqlClient

''' <summary>
''' One account tree node, pairing its stored class and manual flag with a suggested class and its
''' source; the string properties start empty rather than Nothing.
''' </summary>
Public NotInheritable Class VelratoAccountClassSuggestionRow
    Public Property TreeID As Long
    Public Property TreeParentID As Long
    Public Property TreeNum As String = ""
    Public Property TreeName As String = ""
    Public Property TreeLevel As Integer
    Public Property StoredClass As String = ""
    Public Property StoredManual As Boolean
    Public Property SuggestedClass As String = ""
    Public Property Source As SilaAccountClassSource
    ''' <summary>
    ''' Worked out again from SuggestedClass on every read, so it follows later changes to that
    ''' property and nothing is stored.
    ''' </summary>
    Public ReadOnly Property SuggestedCaption As String
        Get
            Return VelratoAccountClassifier.Caption(SuggestedClass)
        End Get
    End Property
    ''' <summary>
    ''' Also worked out from Source on each read.
    ''' </summary>
    Public ReadOnly Property SourceCaption As String
        Get
            Return VelratoAccountClassifier.SourceCaption(Source)
        End Get
    End Property
End Class
''' <summary>
''' Counters and a schema flag for the outcome of one apply run; the counts start at zero and the
''' flag at False.
''' </summary>
Public NotInheritable Class VelratoAccountClassApplyResult
    Public Property SchemaMissing As Boolean
    Public Property Suggested As Integer
    Public Property Updated As Integer
    Public Property SkippedManual As Integer
    Public Property Unclassified As Integer
End Class
