' Records and reads nursing notes for a hospital admission in a SQL Server table, and declares a
' result object for a pharmacy order. TableExists checks once per connection string whether the
' table is there and caches only a positive answer. It also sets a per-thread flag when the check
' itself could not run. ListNotes and AddNote call TableExists first and read that flag straight
' after on the same thread, which is how they tell an unreachable database from a missing table.
' AddNote returns an empty string on success and a message otherwise.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>تدوين ملاحظات التمريض على حالة الدخول (TblMedicalNursingNote).</summary>
Public NotInheritable Class VelratoNursingNoteService

    ''' <summary>
    ''' Guards every read and write of the cache below, since the methods are shared and may run on
    ''' several threads.
    ''' </summary>
    Private Shared ReadOnly TableAnswerLock As New Object()
    ''' <summary>
    ''' Keys are trimmed connection strings, compared without regard to case.
    ''' </summary>
    Private Shared ReadOnly TableAnswerCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' ThreadStatic gives each thread its own flag, so one thread's failed check is never seen by
    ''' another thread.
    ''' </summary>
    <System.ThreadStatic> Private Shared lastCheckFailed As Boolean

    Private Sub New()
    End Sub

    Public Shared Function TableExists() As Boolean
        ' Reset first so a failure from an earlier call does not carry over. An empty connection
        ' string returns False with the flag still clear.
        lastCheckFailed = False
        Dim connStr = MedicalClinicalSql.ConnectionString()
        If String.IsNullOrWhiteSpace(connStr) Then
            Return False
        End If
        Dim normalized = connStr.Trim()
        SyncLock TableAnswerLock
            Dim cached As Boolean
            ' The lock covers only the dictionary. Two threads may both run the query, but each
            ' would store the same True.
            If TableAnswerCache.TryGetValue(normalized, cached) Then
                Return cached
            End If
        End SyncLock
        Try
            Using cn As New SqlConnection(connStr)
                cn.Open()
                ' The 'U' type limits the match to user tables, so a view or other object with
                ' that name gives 0.
                Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblMedicalNursingNote', N'U') IS NULL THEN 0 ELSE 1 END", cn)
                    Dim answer = Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
                    ' A missing table is not cached, so a table created later is found on the next
                    ' call without a restart.
                    If answer Then
                        SyncLock TableAnswerLock
                            TableAnswerCache(normalized) = True
                        End SyncLock
                    End If
                    Return answer
                End Using
            End Using
        Catch
            ' A failed open or query sets the flag, so callers can report a retry instead of a
            ' missing table.
            lastCheckFailed = True
            Return False
        End Try
    End Function

    Public Shared Function ListNotes(enterNo As Long) As DataTable
        ' Columns are defined up front so callers get the same schema when the result is empty.
        Dim dt As New DataTable()
        dt.Columns.Add("NoteAt", GetType(DateTime))
        dt.Columns.Add("NurseName", GetType(String))
        dt.Columns.Add("BloodPressure", GetType(String))
        dt.Columns.Add("Pulse", GetType(String))
        dt.Columns.Add("Temperature", GetType(String))
        dt.Columns.Add("Respiration", GetType(String))
        dt.Columns.Add("Oxygen", GetType(String))
        dt.Columns.Add("NoteText", GetType(String))
        ' A non-positive admission number or a missing table gives an empty table, not an error. A
        ' check that failed goes on to the query, so its failure reaches the caller.
        If enterNo <= 0 OrElse (Not TableExists() AndAlso Not lastCheckFailed) Then
            Return dt
        End If
        ' This is read again rather than passed from TableExists, so an empty value here still
        ' yields the empty table.
        Dim connStr = MedicalClinicalSql.ConnectionString()
        If String.IsNullOrWhiteSpace(connStr) Then
            Return dt
        End If
        Try
            Using cn As New SqlConnection(connStr)
                cn.Open()
                ' Newest notes come first. NoteID breaks ties between notes saved with the same
                ' NoteAt.
                Dim sql = "
SELECT n.NoteAt,ISNULL(u.UserName,N'') AS NurseName,
       ISNULL(n.BloodPressure,N'') AS BloodPressure,ISNULL(n.Pulse,N'') AS Pulse,
       ISNULL(n.Temperature,N'') AS Temperature,ISNULL(n.Respiration,N'') AS Respiration,
       ISNULL(n.Oxygen,N'') AS Oxygen,ISNULL(n.NoteText,N'') AS NoteText
FROM dbo.TblMedicalNursingNote n
LEFT JOIN dbo.TblUser u ON u.UserNo=n.NurseUser
WHERE n.EnterNo=@enterNo AND ISNULL(n.Del,0)<>1
ORDER BY n.NoteAt DESC,n.NoteID DESC"
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.Add("@enterNo", SqlDbType.BigInt).Value = enterNo
                    Using adapter As New SqlDataAdapter(cmd)
                        ' Fill adds rows to the predefined columns matched by name, so the schema
                        ' stays the same whether or not rows return.
                        adapter.Fill(dt)
                    End Using
                End Using
            End Using
        Catch
            ' A failure is thrown to the caller, so it is not shown as a patient with no notes.
            Throw
        End Try
        Return dt
    End Function

    ''' <summary>يحفظ ملاحظة جديدة؛ يُرجع سلسلة فارغة عند النجاح وإلا رسالة العطل.</summary>
    Public Shared Function AddNote(enterNo As Long, sickNo As Long, nurseUser As Long,
                            bloodPressure As String, pulse As String, temperature As String,
                            respiration As String, oxygen As String, noteText As String) As String
        If enterNo <= 0 Then
            Return "حدد المريض من قائمة المرضى أولًا."
        End If
        ' The flag must be read right after this call on the same thread, before any other
        ' TableExists call resets it.
        If Not TableExists() Then
            If lastCheckFailed Then
                Return "تعذر حفظ الملاحظة؛ حاول مرة أخرى."
            End If
            Return "جدول ملاحظات التمريض غير جاهز؛ أغلق البرنامج وأعد تسجيل الدخول ليُطبَّق التحديث تلقائيًا."
        End If
        ' The limits match the NVarChar sizes of the parameters below. Values are trimmed first,
        ' so "  120/80 " is stored as "120/80".
        Dim bp = TrimTo(bloodPressure, 30)
        Dim pl = TrimTo(pulse, 30)
        Dim tp = TrimTo(temperature, 30)
        Dim rs = TrimTo(respiration, 30)
        Dim ox = TrimTo(oxygen, 30)
        Dim nt = TrimTo(noteText, 1000)
        ' A note needs at least one non-blank field. Whitespace-only input counts as blank after
        ' trimming.
        If bp = "" AndAlso pl = "" AndAlso tp = "" AndAlso rs = "" AndAlso ox = "" AndAlso nt = "" Then
            Return "اكتب الملاحظة أو واحدًا من القياسات على الأقل."
        End If
        Dim connStr = MedicalClinicalSql.ConnectionString()
        If String.IsNullOrWhiteSpace(connStr) Then
            Return "تعذر حفظ الملاحظة؛ لا يوجد اتصال بقاعدة البيانات."
        End If
        Try
            Using cn As New SqlConnection(connStr)
                cn.Open()
                ' NULLIF stores NULL when sickNo is 0. The nurse is also recorded as SaveUser, and
                ' every timestamp comes from the server clock.
                Dim sql = "INSERT INTO dbo.TblMedicalNursingNote (SickNo,EnterNo,NoteAt,NurseUser,BloodPressure,Pulse,Temperature,Respiration,Oxygen,NoteText,SaveUser,SaveDate,SaveTime,Del) " &
                          "VALUES(NULLIF(@sickNo,0),@enterNo,SYSDATETIME(),@nurseUser,@bp,@pulse,@temp,@resp,@oxygen,@text,@nurseUser,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)"
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.Add("@sickNo", SqlDbType.BigInt).Value = sickNo
                    cmd.Parameters.Add("@enterNo", SqlDbType.BigInt).Value = enterNo
                    cmd.Parameters.Add("@nurseUser", SqlDbType.BigInt).Value = nurseUser
                    ' Blank fields are stored as NULL, which ListNotes turns back into empty
                    ' strings.
                    cmd.Parameters.Add("@bp", SqlDbType.NVarChar, 30).Value = If(bp <> "", CType(bp, Object), DBNull.Value)
                    cmd.Parameters.Add("@pulse", SqlDbType.NVarChar, 30).Value = If(pl <> "", CType(pl, Object), DBNull.Value)
                    cmd.Parameters.Add("@temp", SqlDbType.NVarChar, 30).Value = If(tp <> "", CType(tp, Object), DBNull.Value)
                    cmd.Parameters.Add("@resp", SqlDbType.NVarChar, 30).Value = If(rs <> "", CType(rs, Object), DBNull.Value)
                    cmd.Parameters.Add("@oxygen", SqlDbType.NVarChar, 30).Value = If(ox <> "", CType(ox, Object), DBNull.Value)
                    cmd.Parameters.Add("@text", SqlDbType.NVarChar, 1000).Value = If(nt <> "", CType(nt, Object), DBNull.Value)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch
            ' Any exception gives the same generic message, and its details are not returned.
            Return "تعذر حفظ الملاحظة؛ حاول مرة أخرى."
        End Try
    End Function

    ''' <summary>
    ''' Nothing becomes "", the value is trimmed, then cut to maxLength characters; a 35-character
    ''' value keeps its first 30.
    ''' </summary>
    Private Shared Function TrimTo(value As String, maxLength As Integer) As String
        Dim s = If(value, "").Trim()
        If s.Length <= maxLength Then
            Return s
        End If
        Return s.Substring(0, maxLength)
    End Function

End Class

''' <summary>نتيجة أمر صرف الصيدلية.</summary>
Public NotInheritable Class MedicalPharmacyOrderResult
    Public Property FatoraID As Long
    Public Property DocumentType As Long
    ''' <summary>
    ''' Defaults to an empty string rather than Nothing, as does Message.
    ''' </summary>
    Public Property DocumentNo As String = ""
    Public Property Created As Boolean
    Public Property Replaced As Boolean
    Public Property Message As String = ""
    ''' <summary>
    ''' Each instance starts with its own empty list.
    ''' </summary>
    Public Property SkippedNoPrice As New List(Of String)
End Class
