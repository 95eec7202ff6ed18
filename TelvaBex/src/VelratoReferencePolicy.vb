' Reads a JSON policy and answers lookup questions against it. The policy says which schemas to
' clone and which schemas, tables and columns to exclude, treat as secret, give a binary handling,
' mark late or allow past a guard. Parse fills each list once from the JSON keys. Load parses the
' embedded resource once and keeps the result in a shared field, while LoadFile and Parse build a
' new instance on every call. Each lookup scans its list in file order and returns the first
' matching entry, so entry order in the JSON decides which entry wins.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Public NotInheritable Class VelratoReferencePolicy

    Public Const ResourceName As String = "TelvaBex.VelratoReferencePolicy.json"

    ''' <summary>
    ''' Set only by Load, then handed to every later caller of Load.
    ''' </summary>
    Private Shared _cached As VelratoReferencePolicy

    Public ReadOnly Property Hash As String
    Public ReadOnly Property CloneSchemas As New List(Of String)
    Public ReadOnly Property NeverSchemas As New List(Of VelratoReferencePolicyEntry)
    Public ReadOnly Property NeverTables As New List(Of VelratoReferencePolicyEntry)
    Public ReadOnly Property SecretColumns As New List(Of VelratoReferencePolicyEntry)
    Public ReadOnly Property ReviewedNotSecret As New List(Of VelratoReferencePolicyEntry)
    Public ReadOnly Property BinaryPolicies As New List(Of VelratoReferencePolicyEntry)
    Public ReadOnly Property LateTables As New List(Of VelratoReferencePolicyEntry)
    Public ReadOnly Property GuardAllow As New List(Of VelratoReferencePolicyEntry)
    Public ReadOnly Property SecretPatterns As New List(Of Regex)
    Public ReadOnly Property DefaultBinaryPolicy As String = "attachments"

    Private Sub New(hash As String)
        Me.Hash = hash
    End Sub

    Public Shared Function Load() As VelratoReferencePolicy
        If _cached IsNot Nothing Then Return _cached
        Dim asm = GetType(VelratoReferencePolicy).Assembly
        Dim res = ResourceName
        Dim found = False
        ' Names are compared ignoring case, then the stored spelling is used because
        ' GetManifestResourceStream needs the exact name.
        For Each candidate In asm.GetManifestResourceNames()
            If String.Equals(candidate, res, StringComparison.OrdinalIgnoreCase) Then
                res = candidate
                found = True
                Exit For
            End If
        Next
        If Not found Then Throw New InvalidOperationException("Reference policy resource not found: " & ResourceName)
        Using s = asm.GetManifestResourceStream(res)
            ' If a byte-order mark is present the reader follows it, otherwise it decodes as
            ' UTF-8.
            Using sr = New StreamReader(s, Encoding.UTF8, True)
                _cached = Parse(sr.ReadToEnd())
            End Using
        End Using
        Return _cached
    End Function

    ''' <summary>
    ''' Never reads or fills the shared cache, so each call parses the file again.
    ''' </summary>
    Public Shared Function LoadFile(path As String) As VelratoReferencePolicy
        Return Parse(File.ReadAllText(path, Encoding.UTF8))
    End Function

    ''' <summary>
    ''' Splits at the first dot only, so "sales.order.lines" gives schema "sales" and name
    ''' "order.lines". Text with no dot, or with a leading dot (Pos 0), becomes schema "dbo" with
    ''' the whole text as the name.
    ''' </summary>
    Private Shared Sub SplitName(full As String, ByRef schema As String, ByRef name As String)
        Dim Pos = full.IndexOf("."c)
        If Pos > 0 Then
            schema = full.Substring(0, Pos)
            name = full.Substring(Pos + 1)
        Else
            schema = "dbo"
            name = full
        End If
    End Sub

    ''' <summary>
    ''' An entry with "table" takes its schema and name from it; otherwise it uses "schema" with
    ''' Name "*", and Schema stays Nothing if that key is absent too. Column and Policy are filled,
    ''' with defaults "*" and "attachments", only when the flags ask for them.
    ''' </summary>
    Private Shared Sub ReadEntries(Arr As JToken, target As List(Of VelratoReferencePolicyEntry),
                                   hasColumn As Boolean, hasPolicy As Boolean)
        If Arr Is Nothing Then Return
        For Each jt In Arr
            Dim E As New VelratoReferencePolicyEntry
            Dim Tbl = Txt(jt("table"))
            If Tbl IsNot Nothing Then
                Dim Sch = "dbo", Nm = Tbl
                SplitName(Tbl, Sch, Nm)
                E.Schema = Sch
                E.Name = Nm
            Else
                E.Schema = Txt(jt("schema"))
                E.Name = "*"
            End If
            If hasColumn Then E.Column = If(Txt(jt("column")), "*")
            If hasPolicy Then E.Policy = If(Txt(jt("policy")), "attachments")
            E.Reason = If(Txt(jt("reason")), String.Empty)
            ' A missing, null or blank reason stops the whole parse, so one entry without a reason
            ' prevents the policy from loading.
            If String.IsNullOrWhiteSpace(E.Reason) Then
                Throw New InvalidOperationException(
                    "Policy entry without a reason: " & E.Schema & "." & E.Name)
            End If
            target.Add(E)
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for both an absent key and an explicit JSON null, which lets callers supply
    ''' defaults with If(..., default).
    ''' </summary>
    Private Shared Function Txt(t As JToken) As String
        Return If(t Is Nothing OrElse t.Type = JTokenType.Null, Nothing, t.ToString())
    End Function

    Public Shared Function Parse(json As String) As VelratoReferencePolicy
        Dim R = JObject.Parse(json)
        ' The hash is taken over the exact JSON text, so a whitespace or key-order change alters
        ' it even when the policy means the same.
        Dim P As New VelratoReferencePolicy(VelratoReferenceSql.Sha256Hex(json))

        Dim Clones = R("cloneSchemas")
        If Clones IsNot Nothing Then
            For Each jt In Clones
                P.CloneSchemas.Add(jt.ToString())
            Next
        End If
        ' If cloneSchemas is absent or empty, the policy falls back to cloning only dbo.
        If P.CloneSchemas.Count = 0 Then P.CloneSchemas.Add("dbo")

        ReadEntries(R("neverCopySchemas"), P.NeverSchemas, False, False)
        ReadEntries(R("neverCopyTables"), P.NeverTables, False, False)
        ReadEntries(R("secretColumns"), P.SecretColumns, True, False)
        ReadEntries(R("reviewedNotSecret"), P.ReviewedNotSecret, True, False)
        ReadEntries(R("binaryPolicy"), P.BinaryPolicies, True, True)
        ReadEntries(R("lateTables"), P.LateTables, False, False)
        ReadEntries(R("guardAllowList"), P.GuardAllow, False, False)

        Dim Ptr = R("secretNamePatterns")
        If Ptr IsNot Nothing Then
            For Each jt In Ptr
                ' An invalid pattern throws from the Regex constructor and fails the whole parse.
                P.SecretPatterns.Add(New Regex(jt.ToString(),
                                               RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant))
            Next
        End If

        ' Sets the backing field directly because the property is read-only. Without this key the
        ' default stays "attachments".
        If R("binaryDefaultPolicy") IsNot Nothing Then P._DefaultBinaryPolicy = R("binaryDefaultPolicy").ToString()

        Return P
    End Function

    ''' <summary>
    ''' Whole-schema exclusions are checked before table entries, with an ordinal comparison of the
    ''' schema name that ignores case. A result of Nothing means no rule forbids copying the table.
    ''' </summary>
    Public Function NeverCopyReason(schemaName As String, tableName As String) As String

        For Each E In NeverSchemas
            If String.Equals(E.Schema, schemaName, StringComparison.OrdinalIgnoreCase) Then Return E.Reason
        Next
        For Each E In NeverTables
            If E.Matches(schemaName, tableName) Then Return E.Reason
        Next
        Return Nothing
    End Function

    Public Function SecretReason(schemaName As String, tableName As String, columnName As String) As String
        For Each E In SecretColumns
            If E.Matches(schemaName, tableName, columnName) Then Return E.Reason
        Next
        Return Nothing
    End Function

    Public Function IsReviewedNotSecret(schemaName As String, tableName As String, columnName As String) As Boolean
        For Each E In ReviewedNotSecret
            If E.Matches(schemaName, tableName, columnName) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Tests only the column name against the secretNamePatterns regexes; unlike SecretReason,
    ''' schema and table play no part.
    ''' </summary>
    Public Function LooksSecret(columnName As String) As Boolean
        For Each P In SecretPatterns
            If P.IsMatch(columnName) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Nothing means no explicit entry matched, and the caller can then use DefaultBinaryPolicy.
    ''' </summary>
    Public Function BinaryPolicyOf(schemaName As String, tableName As String, columnName As String) As String
        For Each E In BinaryPolicies
            If E.Matches(schemaName, tableName, columnName) Then Return E.Policy
        Next
        Return Nothing
    End Function

    Public Function IsLate(schemaName As String, tableName As String) As Boolean
        For Each E In LateTables
            If E.Matches(schemaName, tableName) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the reason of the first matching allow entry, or Nothing when the table is not on
    ''' the list.
    ''' </summary>
    Public Function GuardAllowReason(schemaName As String, tableName As String) As String
        For Each E In GuardAllow
            If E.Matches(schemaName, tableName) Then Return E.Reason
        Next
        Return Nothing
    End Function

End Class
