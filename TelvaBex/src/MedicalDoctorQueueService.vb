' Builds one doctor's visit queue for one clinic as a DataTable. It first probes which optional
' columns exist, then writes a query that puts typed NULLs in place of any missing column, so the
' result has the same columns either way. The query then runs on the same open connection and is
' filtered by day and period. Each row's WorkStatus comes from the latest encounter and a derived
' completion flag.
Imports System.Data.SqlClient

Public NotInheritable Class MedicalDoctorQueueService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A Nothing visitDate returns every day, and a Nothing or empty period returns every period.
    ''' Doctor and clinic numbers always filter.
    ''' </summary>
    Public Shared Function Load(connectionString As String, doctorNo As Long, clinicNo As Long, visitDate As Nullable(Of Date), period As String) As DataTable
        Dim result As New DataTable
        Using cnDoctorQueueColumns As New SqlConnection(connectionString)
            cnDoctorQueueColumns.Open()
            Dim hasCompletionColumn As Boolean
            Dim hasVisitTimeColumn As Boolean
            Dim hasClinicNameColumn As Boolean
            Dim hasDoctorNameColumn As Boolean
            ' COL_LENGTH gives NULL when the table or column is absent, so this single row yields
            ' four presence flags.
            Using cmDoctorQueueColumns As New SqlCommand("SELECT COL_LENGTH(N'dbo.TblDoctorEncounter',N'IsCompleted'),COL_LENGTH(N'dbo.TblKhedma',N'SaveTime'),COL_LENGTH(N'dbo.TblEiada',N'EiadaName'),COL_LENGTH(N'dbo.TblDoctor',N'DocName')", cnDoctorQueueColumns)
                Using drDoctorQueueColumns = cmDoctorQueueColumns.ExecuteReader
                    ' A SELECT without FROM always returns exactly one row, so the result of Read
                    ' needs no check.
                    drDoctorQueueColumns.Read()
                    hasCompletionColumn = Not drDoctorQueueColumns.IsDBNull(0)
                    hasVisitTimeColumn = Not drDoctorQueueColumns.IsDBNull(1)
                    hasClinicNameColumn = Not drDoctorQueueColumns.IsDBNull(2)
                    hasDoctorNameColumn = Not drDoctorQueueColumns.IsDBNull(3)
                End Using
            End Using
        ' Trace: with no encounter, VisitDon is the visit's own flag when it belongs to this
        ' doctor and clinic (Completed if 1), else 0, giving Waiting. An encounter with a NULL
        ' IsCompleted counts as done once a non-deleted field value exists. Without one it is
        ' InProgress. A row is included if a visible exam or follow-up line is assigned to this
        ' doctor and clinic. It is also included if the visit itself names them and no such line
        ' names any doctor and clinic. The day filter uses the half-open range from @day to the
        ' next day.
        Dim sql = "SELECT HajezNo=0,a.FatoraID,a.SickNo,s.SickName," _
            & If(hasClinicNameColumn, "(SELECT EiadaName FROM dbo.TblEiada WHERE EiadaNo=@clinic)", "CAST(NULL AS nvarchar(200))") & " AS Clinic," _
            & If(hasDoctorNameColumn, "(SELECT DocName FROM dbo.TblDoctor WHERE DocNo=@doc)", "CAST(NULL AS nvarchar(200))") & " AS Doctor,COALESCE(NULLIF(d.ItemName,N''),a.VisitType) AS VisitType,completion.VisitDon,a.SaveDate," _
            & If(hasVisitTimeColumn, "a.SaveTime", "CAST(NULL AS time) AS SaveTime") & ",ISNULL(c.IDNumber,0) AS EncounterID,CASE WHEN completion.VisitDon=1 THEN N'Completed' WHEN c.IDNumber IS NOT NULL THEN N'InProgress' ELSE N'Waiting' END AS WorkStatus " _
            & "FROM dbo.TblKhedma a " _
            & "LEFT JOIN dbo.TblSick s ON s.SickNo=a.SickNo AND ISNULL(s.Del,0)<>1 " _
            & "OUTER APPLY (SELECT TOP(1) h.ItemName FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=a.FatoraID AND h.HospitalInfo=N'fat_khedma' AND ISNULL(h.HideRow,0)=0 AND (ISNULL(i.IsKashf,0)=1 OR ISNULL(i.IsMorajaa,0)=1) AND h.DocNo=@doc AND h.EiadaNo=@clinic ORDER BY h.IDNumber) d " _
            & "OUTER APPLY (SELECT TOP(1) e.IDNumber," _
            & If(hasCompletionColumn, "e.IsCompleted", "CAST(NULL AS bit) AS IsCompleted") & " FROM dbo.TblDoctorEncounter e WHERE e.FatoraID=a.FatoraID AND e.SickNo=a.SickNo AND e.DocNo=@doc AND e.EiadaNo=@clinic AND ISNULL(e.Del,0)<>1 ORDER BY e.IDNumber DESC) c " _
            & "CROSS APPLY (SELECT COALESCE(CONVERT(int,c.IsCompleted),CASE WHEN c.IDNumber IS NOT NULL THEN CASE WHEN EXISTS(SELECT 1 FROM dbo.TblDoctorEncounterFieldValue v WHERE v.EncounterID=c.IDNumber AND ISNULL(v.Del,0)<>1) THEN 1 ELSE 0 END " _
            & "WHEN a.DocNo=@doc AND a.EiadaNo=@clinic THEN ISNULL(a.VisitDon,0) ELSE 0 END) AS VisitDon) completion " _
            & "WHERE ISNULL(a.Del,0)<>1 AND (@day IS NULL OR (a.SaveDate>=@day AND a.SaveDate<DATEADD(day,1,@day))) AND (@period=N'' OR a.VisitFatra=@period) " _
            & "AND (d.ItemName IS NOT NULL OR (a.DocNo=@doc AND a.EiadaNo=@clinic AND NOT EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=a.FatoraID AND h.HospitalInfo=N'fat_khedma' AND ISNULL(h.HideRow,0)=0 AND (ISNULL(i.IsKashf,0)=1 OR ISNULL(i.IsMorajaa,0)=1) AND ISNULL(h.DocNo,0)>0 AND ISNULL(h.EiadaNo,0)>0))) " _
            & "ORDER BY a.IDNumber"
            ' Reuses the connection that the probe left open.
            Using cmDoctorQueue As New SqlCommand(sql, cnDoctorQueueColumns)
                cmDoctorQueue.Parameters.Add("@doc", SqlDbType.BigInt).Value = doctorNo
                cmDoctorQueue.Parameters.Add("@clinic", SqlDbType.BigInt).Value = clinicNo
                ' Only the date part is sent, and DBNull makes the @day IS NULL test true.
                cmDoctorQueue.Parameters.Add("@day", SqlDbType.Date).Value = If(visitDate.HasValue, CObj(visitDate.Value.Date), DBNull.Value)
                ' Nothing becomes an empty string, which turns off the period filter.
                cmDoctorQueue.Parameters.Add("@period", SqlDbType.NVarChar, 100).Value = If(period, "")
                Using daDoctorQueue As New SqlDataAdapter(cmDoctorQueue)
                    ' Rows arrive in the visit ID order set by ORDER BY.
                    daDoctorQueue.Fill(result)
                End Using
            End Using
        End Using
        Return result
    End Function
End Class
