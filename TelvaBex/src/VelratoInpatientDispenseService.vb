' Tracks which admission prescription lines have been dispensed on internal invoices, through the
' TblMedicalPrescriptionDispense table. Every method except ReadAdmission first checks through
' TableExists that this table is present. Every method returns an empty table, False or 0 when its
' input ids are not positive, the connection string is blank, or the database call fails.
' Exceptions never propagate. ListUndispensed and ReadAdmission supply the data for an invoice,
' RecordDispense marks each line against the invoice, FindInvoiceEnterNo maps an invoice back to
' its admission, and ReleaseForInvoice removes an invoice's marks.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' إثبات صرف أصناف روشتات الدخول على الفواتير الداخلية.
''' </summary>
Public NotInheritable Class VelratoInpatientDispenseService
    Private Sub New()
    End Sub

    Private Shared ReadOnly TableAnswerLock As New Object
    ''' <summary>
    ''' Keyed by the trimmed connection string, ignoring case; only positive answers are stored, so
    ''' a missing table is checked again on every call until it appears.
    ''' </summary>
    Private Shared ReadOnly TableAnswerCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Public Shared Function TableExists() As Boolean
        Dim connectionString As String = MedicalClinicalSql.ConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return False
        End If
        Dim cacheKey As String = connectionString.Trim()
        ' The lock is released before the query, so concurrent first calls may each query the
        ' server; they all store the same True value.
        SyncLock TableAnswerLock
            If TableAnswerCache.ContainsKey(cacheKey) Then
                Return TableAnswerCache(cacheKey)
            End If
        End SyncLock
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblMedicalPrescriptionDispense', N'U') IS NULL THEN 0 ELSE 1 END", connection)
                    Dim exists As Boolean = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
                    If exists Then
                        SyncLock TableAnswerLock
                            TableAnswerCache(cacheKey) = True
                        End SyncLock
                    End If
                    Return exists
                End Using
            End Using
        Catch
            ' A failure is not cached, so the next call retries.
            Return False
        End Try
    End Function

    ''' <summary>أصناف روشتات الدخول التي لم تُصرف بعد على فاتورة غير ملغاة.</summary>
    Public Shared Function ListUndispensed(enterNo As Long) As DataTable
        ' When the admission number is not positive or the table is absent, the result has no
        ' columns as well as no rows.
        Dim table As New DataTable()
        If enterNo <= 0 OrElse Not TableExists() Then
            Return table
        End If
        Dim connectionString As String = MedicalClinicalSql.ConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return table
        End If
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' Keeps lines of non-deleted prescriptions that have an item and a line key and
                ' have no non-deleted dispense record on a non-deleted invoice matched by both
                ' FatoraID and DocumentType. If that invoice is later deleted, the line is listed
                ' again. The item name falls back to the medication name, and the dose text joins
                ' Dose and Frquency, so "5mg" and "BID" become "5mg BID". Rows come newest
                ' prescription first.
                Using command As New SqlCommand("SELECT v.PrescriptionID, v.PresLineKey, v.PresItemID, " & _
                    "ISNULL(it.ItemName, ISNULL(v.MedicationName, N'')) AS ItemName, " & _
                    "ISNULL(v.PresQuantity, 0) AS PresQuantity, " & _
                    "LTRIM(RTRIM(ISNULL(v.Dose, N'') + N' ' + ISNULL(v.Frquency, N''))) AS DoseText, " & _
                    "v.PrescriptionID AS PrescriptionNo, " & _
                    "CONVERT(nvarchar(10), p.SaveDate, 23) AS PrescriptionDateText " & _
                    "FROM dbo.TblMedicalPrescription p " & _
                    "JOIN dbo.TblPresVisit v ON v.PrescriptionID = p.PrescriptionID " & _
                    "LEFT JOIN dbo.TblItem it ON it.ItemID = v.PresItemID " & _
                    "WHERE p.EnterNo = @enterNo " & _
                    "AND ISNULL(p.Del, 0) <> 1 AND ISNULL(v.Del, 0) = 0 " & _
                    "AND ISNULL(v.PresItemID, 0) > 0 " & _
                    "AND v.PresLineKey IS NOT NULL " & _
                    "AND NOT EXISTS (SELECT 1 FROM dbo.TblMedicalPrescriptionDispense d " & _
                    "JOIN dbo.TblFatora f ON f.FatoraID = d.FatoraID AND f.DocumentType = d.DocumentType " & _
                    "WHERE d.PrescriptionID = v.PrescriptionID " & _
                    "AND d.PresLineKey = v.PresLineKey AND ISNULL(d.Del, 0) <> 1 AND ISNULL(f.Del, 0) <> 1) " & _
                    "ORDER BY p.PrescriptionID DESC, v.IDNumber", connection)
                    command.Parameters.Add("@enterNo", SqlDbType.BigInt).Value = enterNo
                    Using adapter As New SqlDataAdapter(command)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
        Catch
            ' Leaves columns that Fill may already have created, but no rows.
            table.Rows.Clear()
        End Try
        Return table
    End Function

    ''' <summary>بيانات الدخول وقسمه لتسجيل الفاتورة الداخلية بنفس قسمه.</summary>
    Public Shared Function ReadAdmission(enterNo As Long) As DataTable
        ' Does not depend on the dispense table, so it still works when that table is absent.
        Dim table As New DataTable()
        If enterNo <= 0 Then
            Return table
        End If
        Dim connectionString As String = MedicalClinicalSql.ConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return table
        End If
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' TreeNameText joins the tree number and name, so number 12 gives "12-" followed
                ' by the name; it is empty when the patient has no matching tree row.
                Using command As New SqlCommand("SELECT TOP (1) e.EnterNo, s.SickNo, s.TreeID, " & _
                    "ISNULL((SELECT CONVERT(nvarchar(20), t.TreeNum) + N'-' + t.TreeName " & _
                    "FROM dbo.TblTree t WHERE t.TreeID = s.TreeID), N'') AS TreeNameText " & _
                    "FROM dbo.TblEwa e " & _
                    "JOIN dbo.TblSick s ON s.SickNo = e.SickNo " & _
                    "WHERE e.EnterNo = @enterNo AND ISNULL(e.Del, 0) <> 1 " & _
                    "ORDER BY e.EnterNo DESC", connection)
                    command.Parameters.Add("@enterNo", SqlDbType.BigInt).Value = enterNo
                    Using adapter As New SqlDataAdapter(command)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
        Catch
            table.Rows.Clear()
        End Try
        Return table
    End Function

    ''' <summary>تسجيل صرف سطر روشتة على فاتورة داخلية (مرة واحدة لكل سطر في الفاتورة).</summary>
    Public Shared Function RecordDispense(prescriptionId As Long, lineKey As Guid, fatoraId As Long, documentType As Long, qty As Decimal, userNo As Long) As Boolean
        ' Returns True only when a new row was inserted; a repeat call for the same prescription,
        ' line key, invoice and document type returns False.
        If prescriptionId <= 0 OrElse fatoraId <= 0 OrElse documentType <= 0 OrElse Not TableExists() Then
            Return False
        End If
        Dim connectionString As String = MedicalClinicalSql.ConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return False
        End If
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlCommand("INSERT INTO dbo.TblMedicalPrescriptionDispense " & _
                    "(PrescriptionID, PresLineKey, FatoraID, DocumentType, Qty, SaveUser, SaveDate, SaveTime, Del) " & _
                    "SELECT @pres, @lineKey, @fatora, @doctype, @qty, @user, CONVERT(date, GETDATE()), " & _
                    "CONVERT(time(7), GETDATE()), 0 " & _
                    "WHERE NOT EXISTS (SELECT 1 FROM dbo.TblMedicalPrescriptionDispense x " & _
                    "WHERE x.PrescriptionID = @pres AND x.PresLineKey = @lineKey " & _
                    "AND x.FatoraID = @fatora AND x.DocumentType = @doctype)", connection)
                    command.Parameters.Add("@pres", SqlDbType.BigInt).Value = prescriptionId
                    command.Parameters.Add("@lineKey", SqlDbType.UniqueIdentifier).Value = lineKey
                    command.Parameters.Add("@fatora", SqlDbType.BigInt).Value = fatoraId
                    command.Parameters.Add("@doctype", SqlDbType.BigInt).Value = documentType
                    command.Parameters.Add("@qty", SqlDbType.Decimal).Value = qty
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                    Return command.ExecuteNonQuery() > 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>يجد رقم الدخول الذي تخصه فاتورة داخلية من سجل الصرف.</summary>
    Public Shared Function FindInvoiceEnterNo(fatoraId As Long, documentType As Long) As Long
        ' Returns 0 when no non-deleted dispense row links the invoice to a prescription that has
        ' an admission number.
        If fatoraId <= 0 OrElse documentType <= 0 OrElse Not TableExists() Then
            Return 0
        End If
        Dim connectionString As String = MedicalClinicalSql.ConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return 0
        End If
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlCommand("SELECT TOP (1) p.EnterNo " & _
                    "FROM dbo.TblMedicalPrescriptionDispense d " & _
                    "JOIN dbo.TblMedicalPrescription p ON p.PrescriptionID = d.PrescriptionID " & _
                    "WHERE d.FatoraID = @fatora AND d.DocumentType = @doctype " & _
                    "AND ISNULL(d.Del, 0) <> 1 AND ISNULL(p.EnterNo, 0) > 0 " & _
                    "ORDER BY d.DispenseID DESC", connection)
                    command.Parameters.Add("@fatora", SqlDbType.BigInt).Value = fatoraId
                    command.Parameters.Add("@doctype", SqlDbType.BigInt).Value = documentType

                    Dim value = command.ExecuteScalar()
                    If value Is Nothing OrElse value Is DBNull.Value Then
                        Return 0
                    End If
                    Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
                End Using
            End Using
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>حذف سجلات الصرف المرتبطة بفاتورة داخلية.</summary>
    Public Shared Function ReleaseForInvoice(fatoraId As Long, documentType As Long) As Boolean
        ' Returns True whenever the delete runs, even if it removes no rows; False means bad
        ' input, a missing table or an error.
        If fatoraId <= 0 OrElse documentType <= 0 OrElse Not TableExists() Then
            Return False
        End If
        Dim connectionString As String = MedicalClinicalSql.ConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return False
        End If
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' Removes the rows outright, including those already flagged as deleted, so the
                ' invoice's lines show again in ListUndispensed and can be recorded anew.
                Using command As New SqlCommand("DELETE FROM dbo.TblMedicalPrescriptionDispense " & _
                    "WHERE FatoraID = @fatora AND DocumentType = @doctype", connection)
                    command.Parameters.Add("@fatora", SqlDbType.BigInt).Value = fatoraId
                    command.Parameters.Add("@doctype", SqlDbType.BigInt).Value = documentType
                    command.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
