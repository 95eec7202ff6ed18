' Reads a document-identity block from the top of a sheet's cells and holds it as a fingerprint.
' TryParse checks the marker in the first cell, then feeds each later key/value row through
' ApplyKey, which routes known keys to properties and converts the numeric ones with ParseInteger
' and ParseLong. It then rejects blocks without a usable line sheet and row layout. Parsing never
' sets the 0-based HeaderRowIndex and FirstLineRowIndex. They start at -1, and IsResolved turns
' true only once a caller assigns them consistently.
Option Strict On
Option Explicit On
Imports System.Globalization

''' <summary>Document-identity cells: a sheet whose first cell holds the marker
''' carries its document identity as key/value pairs in the following rows.
''' LineSheet names the data sheet; HeaderRow and FirstLineRow are the 1-based
''' rows of its heading and first line.</summary>
Public NotInheritable Class SilaDocumentFingerprint

    ''' <summary>First meta cell that proves the sheet is a document template.</summary>
    Public Const Marker As String = "SILA_DOCUMENT_V1"

    ''' <summary>
    ''' String fields start as "" so a key missing from the block reads as empty, not Nothing.
    ''' </summary>
    Private _Kind As String = ""
    Private _DocumentType As Long
    Private _SourceDocumentNo As String = ""
    Private _SourceDateText As String = ""
    Private _PartyName As String = ""
    Private _CurrencyName As String = ""
    Private _LineSheet As String = ""
    ''' <summary>
    ''' These hold the 1-based rows as written in the block. They stay 0 when the key is absent or
    ''' unparsable, and TryParse rejects that.
    ''' </summary>
    Private _HeaderRow As Integer
    Private _FirstLineRow As Integer
    ''' <summary>
    ''' LINECOUNT is optional for TryParse and stays 0 when absent; only IsResolved looks at it.
    ''' </summary>
    Private _LineCount As Integer
    Private _ExporterVersion As String = ""
    Private _ExportedAt As String = ""
    ''' <summary>
    ''' -1 marks an unresolved index, and TryParse leaves both at this value.
    ''' </summary>
    Private _HeaderRowIndex As Integer = -1
    Private _FirstLineRowIndex As Integer = -1

    Public Property Kind As String
        Get
            Return _Kind
        End Get
        Set(value As String)
            _Kind = value
        End Set
    End Property

    Public Property DocumentType As Long
        Get
            Return _DocumentType
        End Get
        Set(value As Long)
            _DocumentType = value
        End Set
    End Property

    Public Property SourceDocumentNo As String
        Get
            Return _SourceDocumentNo
        End Get
        Set(value As String)
            _SourceDocumentNo = value
        End Set
    End Property

    Public Property SourceDateText As String
        Get
            Return _SourceDateText
        End Get
        Set(value As String)
            _SourceDateText = value
        End Set
    End Property

    Public Property PartyName As String
        Get
            Return _PartyName
        End Get
        Set(value As String)
            _PartyName = value
        End Set
    End Property

    Public Property CurrencyName As String
        Get
            Return _CurrencyName
        End Get
        Set(value As String)
            _CurrencyName = value
        End Set
    End Property

    Public Property LineSheet As String
        Get
            Return _LineSheet
        End Get
        Set(value As String)
            _LineSheet = value
        End Set
    End Property

    Public Property HeaderRow As Integer
        Get
            Return _HeaderRow
        End Get
        Set(value As Integer)
            _HeaderRow = value
        End Set
    End Property

    Public Property FirstLineRow As Integer
        Get
            Return _FirstLineRow
        End Get
        Set(value As Integer)
            _FirstLineRow = value
        End Set
    End Property

    Public Property LineCount As Integer
        Get
            Return _LineCount
        End Get
        Set(value As Integer)
            _LineCount = value
        End Set
    End Property

    Public Property ExporterVersion As String
        Get
            Return _ExporterVersion
        End Get
        Set(value As String)
            _ExporterVersion = value
        End Set
    End Property

    Public Property ExportedAt As String
        Get
            Return _ExportedAt
        End Get
        Set(value As String)
            _ExportedAt = value
        End Set
    End Property

    ''' <summary>0-based index of the line sheet's heading row; -1 while unresolved.</summary>
    Public Property HeaderRowIndex As Integer
        Get
            Return _HeaderRowIndex
        End Get
        Set(value As Integer)
            _HeaderRowIndex = value
        End Set
    End Property

    ''' <summary>0-based index of the line sheet's first data row; -1 while unresolved.</summary>
    Public Property FirstLineRowIndex As Integer
        Get
            Return _FirstLineRowIndex
        End Get
        Set(value As Integer)
            _FirstLineRowIndex = value
        End Set
    End Property

    ''' <summary>True once the heading and first line indexes are resolved and
    ''' consistent.</summary>
    Public ReadOnly Property IsResolved As Boolean
        Get
            ' Example: HeaderRowIndex 2, FirstLineRowIndex 3 and LineCount 0 is resolved. A
            ' FirstLineRowIndex of 2 (equal to the heading), or a LINECOUNT of -5 that parsing
            ' accepted, makes it false.
            Return HeaderRowIndex >= 0 AndAlso FirstLineRowIndex > HeaderRowIndex AndAlso Not LineCount < 0
        End Get
    End Property

    Public ReadOnly Property KindText As String
        Get
            ' Kind is normalised with the same KeyOf used for meta keys. Any unlisted or empty
            ' kind falls through to the generic label.
            Select Case SilaImportTextNormalizer.KeyOf(Kind)
                Case "INVOICE" : Return "فاتورة"
                Case "JOURNAL" : Return "قيد"
                Case "RECEIPT" : Return "إيصال"
                Case Else : Return "مستند"
            End Select
        End Get
    End Property

    ''' <summary>Tries to read a fingerprint from the first cells of a sheet; no
    ''' marker (or no line sheet name or inconsistent rows) yields Nothing.</summary>
    Public Shared Function TryParse(cells As IList(Of String())) As SilaDocumentFingerprint
        ' A missing or empty cell grid, or an empty first row, is simply not a fingerprint, never
        ' an error.
        If cells Is Nothing OrElse cells.Count = 0 Then Return Nothing
        Dim first = cells(0)
        If first Is Nothing OrElse first.Length = 0 Then Return Nothing
        ' The marker is compared after Clean and ignoring case, so only the first cell of the
        ' first row decides whether the sheet is a template.
        If Not String.Equals(SilaImportTextNormalizer.Clean(first(0)), Marker, StringComparison.OrdinalIgnoreCase) Then
            Return Nothing
        End If
        Dim result As New SilaDocumentFingerprint()
        ' Rows are read in order, so a key repeated later with a non-empty value replaces the
        ' earlier one. Unknown keys are ignored.
        For rowIndex = 1 To cells.Count - 1
            Dim row = cells(rowIndex)
            If row Is Nothing OrElse row.Length = 0 Then Continue For
            Dim key = SilaImportTextNormalizer.KeyOf(row(0))
            If key = "" Then Continue For
            ' A row with only a key cell passes an empty value, which ApplyKey discards.
            ApplyKey(result, key, If(row.Length > 1, SilaImportTextNormalizer.Clean(row(1)), ""))
        Next
        ' The checks run after all rows are read. Example: HEADERROW 3 with FIRSTLINEROW 4 passes,
        ' while FIRSTLINEROW 3, or an unparsable one that became 0, returns Nothing.
        If result.LineSheet = "" Then Return Nothing
        If result.HeaderRow < 1 Then Return Nothing
        If result.FirstLineRow <= result.HeaderRow Then Return Nothing
        Return result
    End Function

    Private Shared Sub ApplyKey(fingerprint As SilaDocumentFingerprint, key As String, value As String)
        ' Empty values never overwrite, which keeps the defaults and any earlier non-empty value
        ' for the same key.
        If value = "" Then Return
        ' Case labels must match the form KeyOf produces; any other key is dropped silently.
        Select Case key
            Case "KIND" : fingerprint.Kind = value
            Case "DOCUMENTTYPE" : fingerprint.DocumentType = ParseLong(value)
            Case "SOURCEDOCUMENTNO" : fingerprint.SourceDocumentNo = value
            Case "DATE" : fingerprint.SourceDateText = value
            Case "PARTYNAME" : fingerprint.PartyName = value
            Case "CURRENCY" : fingerprint.CurrencyName = value
            Case "LINESHEET" : fingerprint.LineSheet = value
            Case "HEADERROW" : fingerprint.HeaderRow = ParseInteger(value)
            Case "FIRSTLINEROW" : fingerprint.FirstLineRow = ParseInteger(value)
            Case "LINECOUNT" : fingerprint.LineCount = ParseInteger(value)
            Case "EXPORTERVERSION" : fingerprint.ExporterVersion = value
            Case "EXPORTEDAT" : fingerprint.ExportedAt = value
        End Select
    End Sub

    Private Shared Function ParseInteger(value As String) As Integer
        Dim result As Integer
        ' The TryParse result is ignored on purpose, because a failed parse leaves 0. Example:
        ' "1,000" (NumberStyles.Integer allows no thousands separator) or a value beyond Integer
        ' range both give 0. Surrounding spaces and a leading sign are accepted.
        Integer.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, result)
        Return result
    End Function

    Private Shared Function ParseLong(value As String) As Long
        Dim result As Long
        ' The same rule applies here: any unparsable or out-of-range DOCUMENTTYPE becomes 0.
        Long.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, result)
        Return result
    End Function

End Class
