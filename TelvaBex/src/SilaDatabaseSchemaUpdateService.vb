' Builds T-SQL predicates for checking that tables and columns exist, and a rerunnable column-add
' statement. It also switches database-level options over direct connections: read-write mode,
' read-committed snapshot and identity cache. Errors from schema work are turned into one generic
' user message, and the raw text goes to diagnostics. The Ensure methods report through a Boolean.
' ExecuteSchemaSql and FormatSchemaErrorForUser return text, where blank means success.
Imports System.Data.SqlClient
Imports System.IO

Public Module SilaDatabaseSchemaUpdateService

  Public Const UpdateScriptFileName As String = "AlterSQLTelvaBexTables.sql"

  ''' <summary>
  ''' Prepares a name for use inside an N'...' literal. It trims the name, doubles single quotes and
  ''' doubles ].
  ''' </summary>
  Private Function SqlIdentifier(value As String) As String
    Return If(value, "").Trim.Replace("'", "''").Replace("]", "]]")
  End Function

  ''' <summary>
  ''' Wraps a trimmed name in brackets and doubles any ] inside, for use as an identifier rather
  ''' than a literal.
  ''' </summary>
  Private Function QuoteIdentifier(value As String) As String
    Return "[" & If(value, "").Trim.Replace("]", "]]") & "]"
  End Function

  Private Function SqlTextValue(value As String) As String
    Return If(value, "").Replace("'", "''")
  End Function

  ''' <summary>
  ''' Returns a predicate for IF or WHERE, not a full statement. N'U' limits the match to user
  ''' tables in dbo.
  ''' </summary>
  Public Function DboTableExistsSql(tableName As String) As String
    Dim safeTable = SqlIdentifier(tableName)
    Return "OBJECT_ID(N'dbo." & safeTable & "', N'U') IS NOT NULL"
  End Function

  ''' <summary>
  ''' COL_LENGTH is NULL when either the table or the column is absent, so this predicate is also
  ''' false for a missing table.
  ''' </summary>
  Public Function DboColumnExistsSql(tableName As String, columnName As String) As String
    Dim safeTable = SqlIdentifier(tableName)
    Dim safeColumn = SqlIdentifier(columnName)
    Return "COL_LENGTH(N'dbo." & safeTable & "', N'" & safeColumn & "') IS NOT NULL"
  End Function

  ''' <summary>
  ''' Example: ("Emp", "Code", "Code nvarchar(20) NULL") gives IF OBJECT_ID(N'dbo.Emp', N'U') IS NOT
  ''' NULL AND COL_LENGTH(N'dbo.Emp', N'Code') IS NULL EXEC(N'ALTER TABLE dbo.[Emp] ADD Code
  ''' nvarchar(20) NULL'). It does nothing when the table is missing or the column already exists.
  ''' The definition's quotes are doubled because it sits inside the EXEC literal.
  ''' </summary>
  Public Function SafeAddColumnSql(tableName As String, columnName As String, columnDefinition As String) As String
    Dim safeTable = SqlIdentifier(tableName)
    Dim safeColumn = SqlIdentifier(columnName)
    Dim safeDefinition = If(columnDefinition, "").Trim.Replace("'", "''")
    Return "IF OBJECT_ID(N'dbo." & safeTable & "', N'U') IS NOT NULL AND COL_LENGTH(N'dbo." &
           safeTable & "', N'" & safeColumn & "') IS NULL EXEC(N'ALTER TABLE dbo." &
           QuoteIdentifier(safeTable) & " ADD " & safeDefinition & "')"
  End Function

  ''' <summary>
  ''' Returns True when no database is named, when the database is already writable, or after
  ''' switching it to READ_WRITE. Any exception yields False.
  ''' </summary>
  Public Function EnsureDatabaseWritable(connectionString As String) As Boolean
    Try
      Dim builder As New SqlConnectionStringBuilder(connectionString)
      Dim databaseName = builder.InitialCatalog
      If String.IsNullOrWhiteSpace(databaseName) Then Return True

      ' Works from master so the session is not inside the database being altered. Pooling is off
      ' so this connection is not kept.
      builder.InitialCatalog = "master"
      builder.Pooling = False
      Using cn As New SqlConnection(builder.ConnectionString)
        cn.Open()
        Using checkCmd As New SqlCommand("SELECT CONVERT(int,is_read_only) FROM sys.databases WHERE name=@n", cn)
          checkCmd.Parameters.AddWithValue("@n", databaseName)
          Dim value = checkCmd.ExecuteScalar
          If value Is Nothing OrElse value Is DBNull.Value OrElse Convert.ToInt32(value) = 0 Then Return True
        End Using
        ' ROLLBACK IMMEDIATE rolls back other sessions' open transactions so they cannot block the
        ' change.
        Using cmd As New SqlCommand("ALTER DATABASE " & QuoteIdentifier(databaseName) & " SET READ_WRITE WITH ROLLBACK IMMEDIATE", cn)
          cmd.CommandTimeout = 60
          cmd.ExecuteNonQuery()
        End Using
      End Using
      ' Drops pooled connections opened before the switch.
      SqlConnection.ClearAllPools()
      Return True
    Catch
      Return False
    End Try
  End Function

  ''' <summary>
  ''' The SilaPostingLocks helpers run first, and the snapshot-isolation result is ignored. This
  ''' method checks and sets the option itself only when the read-committed helper reports failure.
  ''' </summary>
  Public Function EnsureReadCommittedSnapshot(connectionString As String) As Boolean
    SilaPostingLocks.TryEnableSnapshotIsolation(connectionString)
    If SilaPostingLocks.TryEnableReadCommittedSnapshot(connectionString) Then Return True

    Try
      Using cn As New SqlConnection(connectionString)
        cn.Open()
        Using checkCmd As New SqlCommand("SELECT CONVERT(int,is_read_committed_snapshot_on) FROM sys.databases WHERE database_id=DB_ID()", cn)
          If Convert.ToInt32(checkCmd.ExecuteScalar) = 1 Then Return True
        End Using

        ' NO_WAIT makes the ALTER fail at once when other connections are active. The Catch then
        ' returns False.
        Using cmd As New SqlCommand("ALTER DATABASE CURRENT SET READ_COMMITTED_SNAPSHOT ON WITH NO_WAIT", cn)
          cmd.CommandTimeout = 10
          cmd.ExecuteNonQuery()
        End Using

        Return True
      End Using
    Catch
      Return False
    End Try
  End Function

  ''' <summary>
  ''' resultMessage describes each outcome. The exception is an ignorable permission error, which
  ''' leaves it blank and returns True.
  ''' </summary>
  Public Function EnsureIdentityCacheOff(connectionString As String, Optional ByRef resultMessage As String = "") As Boolean
    Try
      Using cn As New SqlConnection(connectionString)
        cn.Open()

        Dim dbName As String = ""
        Using cmd As New SqlCommand("SELECT DB_NAME()", cn)
          dbName = Convert.ToString(cmd.ExecuteScalar())
        End Using

        Dim majorVersion As Integer = 0
        Using cmd As New SqlCommand("SELECT CONVERT(int, SERVERPROPERTY('ProductMajorVersion'))", cn)
          majorVersion = Convert.ToInt32(cmd.ExecuteScalar())
        End Using

        ' Major version 14 is SQL Server 2017, the first version with the IDENTITY_CACHE scoped
        ' configuration.
        If majorVersion < 14 Then
          resultMessage =
            "إصدار SQL Server الحالي أقدم من SQL Server 2017." & Environment.NewLine &
            "لا يمكن استخدام IDENTITY_CACHE = OFF من داخل قاعدة البيانات." & Environment.NewLine &
            "استخدم Trace Flag 272 من إعدادات SQL Server."
          Return False
        End If

        Dim currentValue As Integer = -1
        Using cmd As New SqlCommand("
                SELECT CONVERT(int, value)
                FROM sys.database_scoped_configurations
                WHERE name = N'IDENTITY_CACHE'
            ", cn)
          Dim value = cmd.ExecuteScalar()
          If value Is Nothing OrElse value Is DBNull.Value Then
            resultMessage = "لم يتم العثور على إعداد IDENTITY_CACHE في قاعدة البيانات: " & dbName
            Return False
          End If
          currentValue = Convert.ToInt32(value)
        End Using

        ' A database already at 0 (OFF) is left untouched.
        If currentValue <> 0 Then
          Using cmd As New SqlCommand("
                    ALTER DATABASE SCOPED CONFIGURATION SET IDENTITY_CACHE = OFF
                ", cn)
            cmd.CommandTimeout = 30
            cmd.ExecuteNonQuery()
          End Using
        End If

        resultMessage = "تم التأكد من إيقاف IDENTITY_CACHE في قاعدة البيانات: " & dbName
        Return True
      End Using
    Catch ex As Exception
      Dim rawMessage As String = "فشل إيقاف IDENTITY_CACHE." & Environment.NewLine & ex.Message
      ' Tests ex.Message rather than the prefixed rawMessage.
      If IsIgnorableIdentityCacheError(ex.Message) Then
        resultMessage = ""
        Return True
      End If
      resultMessage = FormatSchemaErrorForUser(rawMessage)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' A missing or blank script sets only ErrorMessage. A non-blank script returns with RawError set
  ''' to the fixed marker below and the generic message.
  ''' </summary>
  Public Function ExecuteApplicationSchemaUpdate(scriptPath As String, applicationVersion As String) As SilaDatabaseUpdateResult
    Dim result As New SilaDatabaseUpdateResult()

    If Not File.Exists(scriptPath) Then
      result.ErrorMessage = "ملف التحديث غير موجود, الرجاء الاتصال بمسـؤول النظـام"
      Return result
    End If

    ' Reads with Windows code page 1256 and then trims, so a whitespace-only file counts as empty.
    Dim rawScript As String = File.ReadAllText(scriptPath, System.Text.Encoding.GetEncoding(1256)).Trim()
    If rawScript = "" Then
      result.ErrorMessage = "ملف التحديث فارغ, الرجاء الاتصال بمسـؤول النظـام"
      Return result
    End If

    Dim schemaError As String = "LEGACY_NON_TRANSACTIONAL_SCHEMA_UPDATE_DISABLED"
    If schemaError.Trim() <> "" Then
      result.RawError = schemaError
      result.ErrorMessage = FormatSchemaErrorForUser(schemaError)
      Return result
    End If

    Dim versionError As String = "LEGACY_NON_TRANSACTIONAL_VERSION_UPDATE_DISABLED"
    If versionError.Trim() <> "" Then
      result.RawError = versionError
      result.ErrorMessage = FormatSchemaErrorForUser(versionError)
      Return result
    End If
    VelratoReadOnlyDataLoader.ClearSessionCache()
    result.Success = True
    Return result
  End Function

  ''' <summary>
  ''' Blank input runs nothing. A non-blank return from TelvaBexModule.OBJ.SqlCommand becomes the
  ''' generic message, with contextCaption on its own line above it when one is given.
  ''' </summary>
  Public Function ExecuteSchemaSql(schemaSql As String, Optional contextCaption As String = "") As String
    Dim sql As String = If(schemaSql, "").Trim
    If sql = "" Then Return ""
    Dim rawError As String = TelvaBexModule.OBJ.SqlCommand(sql, False)
    If rawError.Trim = "" Then Return ""

    Dim userError As String = FormatSchemaErrorForUser(rawError)
    If String.IsNullOrWhiteSpace(contextCaption) Then Return userError
    Return contextCaption.Trim & Environment.NewLine & userError
  End Function

  ''' <summary>
  ''' Records every non-blank error with its raw text and returns the same fixed message whatever
  ''' the cause, so callers can tell only success from failure.
  ''' </summary>
  Public Function FormatSchemaErrorForUser(rawError As String) As String
    Dim raw As String = If(rawError, "").Trim
    If raw = "" Then Return ""

    VelratoFailureDiagnostics.Capture(New InvalidOperationException("SILA_SCHEMA_PREPARATION_FAILED"),
                                  "DatabaseSchema.Prepare", raw, Nothing)

    Return "لم يكتمل تجهيز قاعدة البيانات. تواصل مع الدعم الفني لإكمال التحديث قبل متابعة العمل."
  End Function

  ''' <summary>
  ''' Lower-cases the text and returns True if any listed fragment appears.
  ''' </summary>
  Public Function IsHostedSqlPermissionError(err As String) As Boolean
    If String.IsNullOrWhiteSpace(err) Then Return False
    Dim message As String = err.ToLowerInvariant()
    Return message.Contains("cannot find the object 'dbo.") OrElse
           message.Contains("does not exist or you do not have permissions") OrElse
           message.Contains("create table permission") OrElse
           message.Contains("alter table permission") OrElse
           message.Contains("alter schema") OrElse
           message.Contains("permission") OrElse
           message.Contains("db_owner") OrElse
           message.Contains("db_ddladmin")
  End Function

  ''' <summary>
  ''' An error counts as ignorable only when it mentions IDENTITY_CACHE or database scoped
  ''' configuration and also reads as a permission failure. For example, "ALTER DATABASE SCOPED
  ''' CONFIGURATION permission denied" returns True.
  ''' </summary>
  Public Function IsIgnorableIdentityCacheError(err As String) As Boolean
    If String.IsNullOrWhiteSpace(err) Then Return False
    Dim message As String = err.ToLowerInvariant()
    If Not message.Contains("identity_cache") AndAlso
       Not message.Contains("database scoped configuration") Then Return False
    Return IsHostedSqlPermissionError(err) OrElse
           message.Contains("user does not have permission") OrElse
           message.Contains("permission denied") OrElse
           message.Contains("alter any database scoped configuration")
  End Function

End Module
