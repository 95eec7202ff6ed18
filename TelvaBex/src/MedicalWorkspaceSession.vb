' Builds the user's medical working identity: Load reads the user's linked doctor, then fills
' Workplaces with doctor–clinic pairs that are not marked deleted. When the user has a linked
' doctor and only one pair is found, Load selects that pair. Otherwise the caller must call
' Choose, which only accepts a pair found in Workplaces. IsReady and Owns both depend on that
' selection.
Imports System.Data.SqlClient
''' <summary>The single authoritative medical identity and workplace-selected session.</summary>
Public NotInheritable Class MedicalWorkspaceSession
    Public Property UserNo As Long
    Public Property LinkedDoctorNo As Long
    Public Property DoctorNo As Long
    Public Property ClinicNo As Long
    Public Property ClinicTypeNo As Long
    Public Property DoctorName As String = ""
    Public Property ClinicName As String = ""
    Public Property Workplaces As DataTable
    Public ReadOnly Property IsReady As Boolean
        Get
            Return DoctorNo > 0 AndAlso ClinicNo > 0
        End Get
    End Property
    Public Shared Function Load(connectionString As String, userNo As Long) As MedicalWorkspaceSession
        ' Workplaces starts as an empty table, so the row checks and Choose still work when the
        ' query returns nothing.
        Dim session As New MedicalWorkspaceSession With {.UserNo = userNo, .Workplaces = New DataTable}
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using identityCommand As New SqlCommand("SELECT DocNo FROM dbo.TblUser WHERE UserNo=@user", connection)
                identityCommand.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                Dim link = identityCommand.ExecuteScalar()
                ' A missing user row is rejected unless userNo is 0. A NULL DocNo leaves
                ' LinkedDoctorNo at 0, and that unfilters the workplace query.
                If link Is Nothing AndAlso userNo <> 0 Then Throw New UnauthorizedAccessException("المستخدم الحالي غير موجود؛ أعد تسجيل الدخول.")
                If link IsNot Nothing AndAlso Not IsDBNull(link) Then session.LinkedDoctorNo = Convert.ToInt64(link)
            End Using
            ' With @doctor at 0 the query returns pairs for every doctor. Rows whose Del is 1 on
            ' the doctor, the link or the clinic are dropped, and a NULL Del counts as 0.
            Using workplaceCommand As New SqlCommand("SELECT DISTINCT d.DocNo,d.DocName,e.EiadaNo,e.EiadaName,e.EiadaTypeNo FROM dbo.TblDocEiada l JOIN dbo.TblDoctor d ON d.DocNo=l.DocNo JOIN dbo.TblEiada e ON e.EiadaNo=l.EiadaNo WHERE ISNULL(d.Del,0)<>1 AND ISNULL(l.Del,0)<>1 AND ISNULL(e.Del,0)<>1 AND (@doctor=0 OR d.DocNo=@doctor) ORDER BY d.DocName,e.EiadaName", connection)
                workplaceCommand.Parameters.Add("@doctor", SqlDbType.BigInt).Value = session.LinkedDoctorNo
                Using adapter As New SqlDataAdapter(workplaceCommand)
                    adapter.Fill(session.Workplaces)
                End Using
            End Using
        End Using
        If session.LinkedDoctorNo > 0 Then
            session.DoctorNo = session.LinkedDoctorNo
            If session.Workplaces.Rows.Count > 0 Then session.DoctorName = Convert.ToString(session.Workplaces.Rows(0)("DocName"))
            ' With several pairs, nothing is chosen and IsReady stays false until Choose is
            ' called.
            If session.Workplaces.Rows.Count = 1 Then session.Choose(session.LinkedDoctorNo, Convert.ToInt64(session.Workplaces.Rows(0)("EiadaNo")))
        End If
        Return session
    End Function
    Public Sub Choose(doctorNo As Long, clinicNo As Long)
        ' The invariant culture keeps the filter parseable; for example, Choose(12, 5) filters on
        ' "DocNo=12 AND EiadaNo=5".
        Dim rows = Workplaces.Select($"DocNo={doctorNo.ToString(Globalization.CultureInfo.InvariantCulture)} AND EiadaNo={clinicNo.ToString(Globalization.CultureInfo.InvariantCulture)}")
        ' The check runs before any assignment, so a rejected pair leaves the current selection
        ' unchanged.
        If rows.Length <> 1 Then Throw New InvalidOperationException("الطبيب غير مرتبط بالقسم المحدد ضمن أماكن عمل المستخدم.")
        Dim row = rows(0)
        Me.DoctorNo = doctorNo
        Me.ClinicNo = clinicNo
        DoctorName = Convert.ToString(row("DocName"))
        ClinicName = Convert.ToString(row("EiadaName"))
        ' A NULL clinic type is stored as 0.
        ClinicTypeNo = If(IsDBNull(row("EiadaTypeNo")), 0, Convert.ToInt64(row("EiadaTypeNo")))
    End Sub
    Public Function Owns(context As MedicalVisitContext) As Boolean
        ' A context with DocNo 12 and EiadaNo 5 matches only when DoctorNo is 12 and ClinicNo is
        ' 5.
        Return IsReady AndAlso context IsNot Nothing AndAlso context.DocNo = DoctorNo AndAlso context.EiadaNo = ClinicNo
    End Function
End Class
