' Runs a PostgreSQL query bounded by two dates into a DataTable the caller supplies, and checks
' that Npgsql and its support assemblies sit in the application folder. Both modules report
' problems as text rather than exceptions. An empty string means success; any other value is a
' message for display.
Imports System.Data.SqlClient
Imports Npgsql
Imports System.IO

Public Module SilaBioTimePostgreSqlProvider
    Public Function FillDateRangeTable(target As DataTable, sqlText As String, host As String, port As Integer,
                                       databaseName As String, userName As String, password As String,
                                       dateFrom As Date, dateTo As Date) As String
        Try
            ' The connection attempt times out after 15 seconds, and the query may run for up to
            ' 120 seconds.
            Dim builder As New NpgsqlConnectionStringBuilder With {
                .Host = host,
                .Port = port,
                .Database = databaseName,
                .Username = userName,
                .Password = password,
                .Timeout = 15,
                .CommandTimeout = 120
            }

            Using connection As New NpgsqlConnection(builder.ConnectionString)
                Using command As New NpgsqlCommand(sqlText, connection)
                    ' .Date drops the time part, so an afternoon value binds as that day's
                    ' midnight. Whether the end day is included depends on the comparison in
                    ' sqlText.
                    command.Parameters.Add("@DateFrom", NpgsqlTypes.NpgsqlDbType.Date).Value = dateFrom.Date
                    command.Parameters.Add("@DateTo", NpgsqlTypes.NpgsqlDbType.Date).Value = dateTo.Date
                    Using adapter As New NpgsqlDataAdapter(command)
                        ' Fill appends to whatever rows target already holds.
                        adapter.Fill(target)
                    End Using
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Module

Public Module SilaBioTimeRuntimeDependencyService
    Private ReadOnly RequiredPostgreSqlRuntimeFiles() As String = {
        "Npgsql.dll",
        "System.Threading.Channels.dll",
        "System.Runtime.CompilerServices.Unsafe.dll",
        "System.Text.Json.dll",
        "Microsoft.Bcl.AsyncInterfaces.dll",
        "System.Buffers.dll",
        "System.Memory.dll",
        "System.Threading.Tasks.Extensions.dll",
        "System.IO.Pipelines.dll",
        "System.Text.Encodings.Web.dll",
        "System.Numerics.Vectors.dll"
    }

    Public Function RequiredPostgreSqlRuntimeFileNames() As String()
        ' Returns a copy so that callers cannot alter the list the validator reads.
        Return DirectCast(RequiredPostgreSqlRuntimeFiles.Clone(), String())
    End Function

    Public Function IsPostgreSqlRuntimeReady(Optional basePath As String = "") As Boolean
        Return ValidatePostgreSqlRuntime(basePath).Trim = ""
    End Function

    Public Function ValidatePostgreSqlRuntime(Optional basePath As String = "") As String
        ' A blank or whitespace basePath falls back to the executable's folder.
        Dim root As String = If(String.IsNullOrWhiteSpace(basePath), Application.StartupPath, basePath)
        Dim missingFiles As New List(Of String)
        For Each fileName In RequiredPostgreSqlRuntimeFiles
            If Not File.Exists(Path.Combine(root, fileName)) Then
                missingFiles.Add(fileName)
            End If
        Next

        ' IsPostgreSqlRuntimeReady treats this empty result as ready.
        If missingFiles.Count = 0 Then Return ""

        ' The message has fixed explanatory lines, then one "- name" line per missing file, then a
        ' closing instruction. It is trimmed of the final newline.
        Dim builder As New System.Text.StringBuilder()
        builder.AppendLine("ملفات تشغيل ربط البصمة PostgreSQL غير مكتملة.")
        builder.AppendLine("التحديث الموجود في هذا الجهاز ناقص، لذلك لا يمكن الاتصال بقاعدة BioTime PostgreSQL.")
        builder.AppendLine("الملفات الناقصة:")
        For Each missing In missingFiles
            builder.AppendLine("- " & missing)
        Next
        builder.AppendLine("أعد تحميل التحديث الكامل أو انسخ الملفات الناقصة إلى مجلد البرنامج.")
        Return builder.ToString.Trim
    End Function
End Module
