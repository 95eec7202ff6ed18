''' <summary>
''' Result of header detection for one imported table: which source column
''' holds which target column, which source columns are unmapped, which
''' required target columns are missing, and whether a previously remembered
''' template can be reused without asking the user.
''' </summary>
Public NotInheritable Class VelratoImportHeaderDetection
    ''' <summary>
    ''' -1 means no header row was found, and HasHeader reads this value.
    ''' </summary>
    Public Property HeaderRowIndex As Integer = -1
    Public ReadOnly Property Map As New Dictionary(Of Integer, String)()
    Public ReadOnly Property UnmappedSourceColumns As New List(Of Integer)()
    Public ReadOnly Property MissingRequired As New List(Of String)()
    Public Property SourceColumnCount As Integer
    Public Property SourceHeaders As String() = New String() {}
    Public Property Signature As String = ""
    Public Property IsPositional As Boolean
    Public Property UsedRememberedMapping As Boolean
    Public Property IsSniffed As Boolean

    Public ReadOnly Property HasHeader As Boolean
        Get
            Return HeaderRowIndex >= 0
        End Get
    End Property

    ''' <summary>
    ''' The wizard must show the reviewer when nothing could be mapped, when
    ''' required columns are missing, or when source columns carry headers that
    ''' nothing claimed (they would otherwise be silently dropped).
    ''' </summary>
    Public ReadOnly Property NeedsMapping As Boolean
        Get
            If Map.Count = 0 Then Return True
            If MissingRequired.Count > 0 Then Return True
            ' This comes after the two checks above, so a remembered mapping never hides an empty
            ' map or missing required columns.
            If UsedRememberedMapping Then Return False
            For Each col As Integer In UnmappedSourceColumns
                ' Headerless tables and columns beyond the header array never trigger review. A
                ' blank header likewise counts as nothing to lose.
                If HasHeader AndAlso col < SourceHeaders.Length _
                    AndAlso SilaImportTextNormalizer.Clean(SourceHeaders(col)) <> "" Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
End Class
