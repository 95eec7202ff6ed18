' Finds group names in TblSecurity that SilaLegacyArabicTextDecoder can recover as Arabic, and
' writes the recovered text back. TryRepair opens one connection and confirms that the table and
' both columns exist. ReadCandidates then turns every non-null name that decodes into a
' RepairCandidate, and TryRepair applies all updates inside one transaction. Each UPDATE matches
' both GroupNo and the exact name that was read, so a row renamed after the read is left alone and
' not counted. Any exception rolls back the work, is logged, and yields zero.
Imports System.Data.SqlClient

''' <summary>
''' يرمّم أسماء المجموعات في TblSecurity التي كُتبت كنص ANSI بترميز خاطئ،
''' ولا يعدل اسمًا إلا إذا طابق قيمته الأصلية للمجموعة نفسها.
''' </summary>
Public NotInheritable Class SilaLegacyArabicMetadataRepair
    ''' <summary>
    ''' Holds one row's key, the text exactly as read, and its decoded replacement. Original is kept
    ''' so the UPDATE can require the stored name to still equal it.
    ''' </summary>
    Private NotInheritable Class RepairCandidate
        Public Property GroupNo As Long
        Public Property Original As String = ""
        Public Property Decoded As String = ""
    End Class

    ''' <summary>
    ''' Private constructor, because the class exposes only shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يطبق الإصلاح على TblSecurity إن وجد. أي خطأ يتراجع عن كل التعديلات
    ''' ويرجع صفرًا.
    ''' </summary>
    Public Shared Function TryRepair(connectionString As String) As Integer
        ' A blank connection string returns 0 without ever connecting.
        If String.IsNullOrWhiteSpace(connectionString) Then Return 0

        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' A missing table or column counts as nothing to repair and returns 0 rather than
                ' throwing.
                If Not SecurityTableExists(connection) Then Return 0

                ' The reader is fully consumed and disposed before the transaction starts, so its
                ' open result set cannot block the updates on this same connection.
                Dim candidates As List(Of RepairCandidate) = ReadCandidates(connection)
                If candidates.Count = 0 Then Return 0

                ' One transaction covers every candidate, so the repair either applies completely
                ' or not at all.
                Using transaction As SqlTransaction = connection.BeginTransaction()
                    Dim changed As Integer
                    Try
                        For Each candidate As RepairCandidate In candidates
                            Using command As New SqlCommand(
                                "UPDATE dbo.TblSecurity SET GroupName=@Decoded WHERE GroupNo=@GroupNo AND GroupName=@Original;",
                                connection, transaction)
                                ' Size -1 maps to nvarchar(max), so neither the new text nor the
                                ' compared original is truncated.
                                command.Parameters.Add("@Decoded", SqlDbType.NVarChar, -1).Value = candidate.Decoded
                                command.Parameters.Add("@GroupNo", SqlDbType.BigInt).Value = candidate.GroupNo
                                command.Parameters.Add("@Original", SqlDbType.NVarChar, -1).Value = candidate.Original

                                ' This adds the affected-row count, which is 0 for a row renamed
                                ' since it was read. For example, three candidates with one
                                ' renamed meanwhile give changed = 2.
                                changed += command.ExecuteNonQuery()
                            End Using
                        Next
                        transaction.Commit()
                        Return changed
                    Catch
                        transaction.Rollback()
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' Only the exception's type name is logged.
            Trace.TraceWarning("SilaLegacyArabicMetadataRepair skipped: " & ex.GetType().FullName)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns true only when dbo.TblSecurity is a user table ('U') that has both GroupNo and
    ''' GroupName.
    ''' </summary>
    Private Shared Function SecurityTableExists(connection As SqlConnection) As Boolean
        Using command As New SqlCommand(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSecurity',N'U') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblSecurity',N'GroupNo') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblSecurity',N'GroupName') IS NOT NULL THEN 1 ELSE 0 END;",
            connection)
            Return Convert.ToInt32(command.ExecuteScalar()) = 1
        End Using
    End Function

    Private Shared Function ReadCandidates(connection As SqlConnection) As List(Of RepairCandidate)
        Dim candidates As New List(Of RepairCandidate)
        ' Null names are filtered out in SQL, so every original passed to the decoder is non-null.
        Using command As New SqlCommand("SELECT GroupNo,GroupName FROM dbo.TblSecurity WHERE GroupName IS NOT NULL;",
                                        connection)
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    Dim original As String = Convert.ToString(reader("GroupName"))
                    Dim decoded As String = Nothing
                    ' Names the decoder rejects need no change and never become candidates.
                    If SilaLegacyArabicTextDecoder.TryDecode(original, decoded) Then
                        candidates.Add(New RepairCandidate() With {
                            .GroupNo = Convert.ToInt64(reader("GroupNo")),
                            .Original = original,
                            .Decoded = decoded
                        })
                    End If
                End While
            End Using
        End Using

        Return candidates
    End Function
End Class
