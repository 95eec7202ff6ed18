' Two classes live here: a startup gate and a diagnostic sanitizer. The gate's only runtime check
' accepts any database name that is not blank. The sanitizer turns a raw diagnostic into one line
' for a local log. It keeps only the first line and keeps a recognized MIGRATION or CHECK prefix
' as it stands. The free-form rest becomes an exception type name, an allowed reason code or a
' fixed redaction marker.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions

Public NotInheritable Class VelratoItemMasterStartupCompatibilityGate
    Public Const InventoryItemMasterV1DestructiveMigrationEnabled As Boolean = True
    Public Const TrialBuildEnabled As Boolean = False
    Public Const ProductionDestructiveMigrationEnabled As Boolean = True

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Only the name is checked, and only for being null, empty or whitespace. For example, "  "
    ''' gives False and "X" gives True.
    ''' </summary>
    Public Shared Function IsEnabledForDatabase(databaseName As String) As Boolean
        Dim normalized = (If(databaseName, "")).Trim()
        If normalized = "" Then
            Return False
        End If

        Return True
    End Function

End Class

Public NotInheritable Class VelratoItemMasterDiagnosticSanitizer
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The output is built only from fixed markers, a matched context prefix, allowed exception
    ''' type names and reason codes. No other text from the input survives.
    ''' </summary>
    Public Shared Function ForLocalLog(diagnostic As String) As String
        Dim normalized = (If(diagnostic, "")).Trim()
        If normalized = "" Then Return "STARTUP_MIGRATION_FAILURE: details redacted"

        ' Only the text before the first CR or LF is kept, so stack traces or extra lines after it
        ' are dropped.
        Dim newlineIndex = normalized.IndexOfAny({ControlChars.Cr, ControlChars.Lf})
        If newlineIndex >= 0 Then
            normalized = normalized.Substring(0, newlineIndex)
        End If

        ' MIGRATION and CHECK prefixes keep their fixed stage and SQL ordinal context;
        ' the free-form remainder is reduced to a safe detail.
        Dim migrationMatch = Regex.Match(
            normalized,
            "\A(?<context>MIGRATION Stage=" &
            "(?:Request|Connection|Transaction|Lock|Schema|Inspect|LegacyTaxonomy|Taxonomy|" &
            "NumericCodes|OptionalCategory|FilterDimensions|SheetScopeViews|OrderPrintCategoryViews|" &
            "CategoryPrinterViews|CategoryCodeSeries|MedicalValidation|Validation|Version|Commit|" &
            "PermissionPriorCapture|PermissionSchema|PermissionPriorPersist|" &
            "PermissionActionKeySeed|PermissionLateBridgeKeys|PermissionPriorValidation)" &
            " Rollback=(?:NotStarted|Succeeded|Failed)" &
            " Sql=(?:None|-?[0-9]{1,10}/[0-9]{1,3}/(?:[0-9]{1,3}/)?[0-9]{1,10}(?:,-?[0-9]{1,10}/[0-9]{1,3}/(?:[0-9]{1,3}/)?[0-9]{1,10}){0,15})(?: Fn=[A-Za-z0-9_]{1,64})?) \| (?<detail>.{0,800})\z")
        ' Sql holds None or up to 16 comma-separated entries of three or four slash-separated
        ' numbers, and the detail is capped at 800 characters. For example, "MIGRATION Stage=Lock
        ' Rollback=Succeeded Sql=1205/13/51 | System.TimeoutException: wait" becomes "MIGRATION
        ' Stage=Lock Rollback=Succeeded Sql=1205/13/51 | System.TimeoutException: details
        ' redacted".
        If migrationMatch.Success Then
            Return migrationMatch.Groups("context").Value & " | " & SafeDiagnosticDetail(migrationMatch.Groups("detail").Value)
        End If

        ' Unlike the MIGRATION form, each CHECK Sql entry needs exactly four numbers and no Fn
        ' suffix is allowed.
        Dim message = Regex.Match(
            normalized,
            "\A(?<context>CHECK Stage=(?:Connection|LegacySchema|Engine|Compatibility|Version|NormalSchema|" &
            "PermissionPrior|MedicalSchema|ItemMaster|SheetScopeViews|OrderPrintViews|" &
            "CategoryPrinter|CategoryCodeSeries|SchemaPermissions|" &
            "CompatibilityPermissions|PayrollPermissions|Counts|Runtime) Sql=(?:None|-?[0-9]{1,10}/[0-9]{1,3}/[0-9]{1,3}/[0-9]{1,10}(?:,-?[0-9]{1,10}/[0-9]{1,3}/[0-9]{1,3}/[0-9]{1,10}){0,15})) \| (?<detail>.{0,800})\z")
        If message.Success Then
            Return message.Groups("context").Value & " | " & SafeDiagnosticDetail(message.Groups("detail").Value)
        End If

        ' A line that matches neither prefix, including one whose detail runs past 800 characters,
        ' is treated entirely as detail.
        Return SafeDiagnosticDetail(normalized)
    End Function

    Private Shared Function SafeDiagnosticDetail(raw As String) As String
        Dim colonIndex = raw.IndexOf(":"c)
        ' A colon at index 0 or beyond index 100 is not read as an exception type separator.
        If colonIndex > 0 AndAlso colonIndex <= 100 Then
            Select Case raw.Substring(0, colonIndex).Trim()
                Case "System.InvalidOperationException",
                     "System.IO.FileNotFoundException",
                     "System.UnauthorizedAccessException",
                     "System.FormatException"
                    Dim safeReason = SafeReasonCode(raw.Substring(colonIndex + 1).Trim())
                    ' For example, "System.FormatException: ITEM_SCHEMA_BAD: TblItemX" keeps the
                    ' reason and object and returns "System.FormatException: ITEM_SCHEMA_BAD:
                    ' TblItemX".
                    Return raw.Substring(0, colonIndex).Trim() & ": " & If(safeReason = "", "details redacted", safeReason)
                Case "System.Data.SqlClient.SqlException", "System.Exception",
                     "System.ArgumentException", "System.ArgumentNullException",
                     "System.ArgumentOutOfRangeException", "System.TimeoutException",
                     "System.IO.IOException", "System.IO.FileLoadException",
                     "System.IO.DirectoryNotFoundException", "System.BadImageFormatException",
                     "System.NullReferenceException", "System.InvalidCastException",
                     "System.Data.DataException", "System.Data.ConstraintException",
                     "System.Security.SecurityException", "System.Runtime.Serialization.SerializationException",
                     "System.Xml.XmlException"
                    Return raw.Substring(0, colonIndex).Trim() & ": details redacted"
            End Select
        End If

        ' With an unlisted type or no colon, the whole text must itself start with a reason code,
        ' or the generic marker is returned.
        Dim fallbackReasonCode = SafeReasonCode(raw)
        Return If(fallbackReasonCode <> "", fallbackReasonCode, "STARTUP_MIGRATION_DIAGNOSTIC: details redacted")
    End Function

    ''' <summary>
    ''' A code must start the value, use a listed prefix plus 1 to 160 uppercase letters, digits or
    ''' underscores, and end at a colon or at the end of the string. Otherwise the result is "".
    ''' </summary>
    Private Shared Function SafeReasonCode(value As String) As String
        Dim reason = Regex.Match(
            value,
            "\A(?:STARTUP_|PACKAGE_|MIGRATION_|PERMISSION_PRIOR_|" &
            "ITEM_MASTER_|ITEM_TAXONOMY_|ITEM_CATEGORY_|ITEM_FILTER_|ITEM_SCHEMA_|ITEM_LEGACY_|" &
            "VIEWFATORA_|UNEXPECTED_LEGACY_|LEGACY_COLUMN_)[A-Z0-9_]{1,160}(?=:|\z)")
        If Not reason.Success Then Return ""

        ' For these three families alone, a single object name after the colon is kept. It must
        ' start with TblItem, ViewItem or TblSchemaMigration, may carry a constraint prefix and
        ' may have one dotted part.
        If reason.Value.StartsWith("ITEM_SCHEMA_", StringComparison.Ordinal) OrElse
           reason.Value.StartsWith("ITEM_FILTER_", StringComparison.Ordinal) OrElse
           reason.Value.StartsWith("ITEM_LEGACY_", StringComparison.Ordinal) Then
            Dim object_ = Regex.Match(
                value.Substring(reason.Length),
                "\A:\s*((?:(?:PK_|FK_|CK_|UQ_|UX_|IX_)?TblItem|" &
                "ViewItem|TblSchemaMigration)[A-Za-z0-9_]*(?:\.[A-Za-z_][A-Za-z0-9_]*)?)\z")
            If object_.Success Then Return reason.Value & ": " & object_.Groups(1).Value
        End If

        ' Any other code, or object text that does not fit the pattern, comes back as the bare
        ' code.
        Return reason.Value
    End Function

End Class
