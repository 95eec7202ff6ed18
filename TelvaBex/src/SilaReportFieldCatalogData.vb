''' <summary>
''' Holds report field catalog data: each field entry stores its section, order, caption and flags,
''' and derives an expression, a format string and a kind caption from Kind, Name and Format.
''' SilaReportInfo groups per report an alias set, an ordered key list, an unfilled key set and a
''' name map. SilaReportFieldCatalogData gathers sections, fields by key, named key sets and the
''' report list.
''' </summary>
Public NotInheritable Class SilaReportFieldEntry
    Public Property Key As String = ""
    Public Property Kind As SilaReportFieldKind
    Public Property Name As String = ""
    Public Property SectionId As String = ""
    Public Property SectionCaption As String = ""
    Public Property SectionOrder As Integer
    Public Property Order As Integer
    Public Property Caption As String = ""
    Public Property Hint As String = ""
    Public Property Example As String = ""
    Public Property Format As String = ""
    Public Property IsTechnical As Boolean
    Public Property IsSensitive As Boolean
    Public Property IsInsertable As Boolean = True
    Public Property IsFilled As Boolean = True
    Public Property IsExtra As Boolean

    ''' <summary>
    ''' Data gives a bracketed name, e.g. Name "Total" gives "[Total]"; Parameter gives "?Total";
    ''' any other kind gives an empty string.
    ''' </summary>
    Public ReadOnly Property Expression() As String
        Get
            Select Case Kind
                Case SilaReportFieldKind.Data
                    Return "[" & Name & "]"
                Case SilaReportFieldKind.Parameter
                    Return "?" & Name
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property TextFormatString() As String
        Get
            ' Only a data field with a non-empty Format gets a composite format, e.g. Format "N2"
            ' gives "{0:N2}".
            If Kind <> SilaReportFieldKind.Data OrElse String.IsNullOrEmpty(Format) Then
                Return ""
            End If
            Return "{0:" & Format & "}"
        End Get
    End Property

    Public ReadOnly Property KindCaption() As String
        Get
            Select Case Kind
                Case SilaReportFieldKind.Data
                    Return "عمود بيانات"
                Case SilaReportFieldKind.Parameter
                    Return "قيمة جاهزة"
                Case Else
                    Return "عنصر ثابت"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' MemberwiseClone copies shallowly, but every property is a string or value type, so changing
    ''' the copy leaves the source entry as it was.
    ''' </summary>
    Friend Function Clone() As SilaReportFieldEntry
        Return DirectCast(MemberwiseClone(), SilaReportFieldEntry)
    End Function
End Class

Public NotInheritable Class SilaReportInfo
    Public Property Id As String = ""
    Public Property Caption As String = ""
    Public Property QueryKind As String = ""
    ''' <summary>
    ''' Aliases match regardless of case, while Keys, Unfilled and Names compare ordinally, so case
    ''' must match exactly there.
    ''' </summary>
    Friend ReadOnly Aliases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Keys is a list, so it keeps insertion order and allows duplicates.
    ''' </summary>
    Friend ReadOnly Keys As New List(Of String)
    Friend ReadOnly Unfilled As New HashSet(Of String)(StringComparer.Ordinal)
    Friend ReadOnly Names As New Dictionary(Of String, String)(StringComparer.Ordinal)
End Class

Friend NotInheritable Class SilaReportFieldCatalogData
    Public ReadOnly Sections As New List(Of KeyValuePair(Of String, String))
    Public ReadOnly Fields As New Dictionary(Of String, SilaReportFieldEntry)(StringComparer.Ordinal)
    Public ReadOnly Sets As New Dictionary(Of String, List(Of String))(StringComparer.Ordinal)
    Public ReadOnly Reports As New List(Of SilaReportInfo)
End Class
