' Reads and writes hospital inpatient options kept as columns of the TblProgSetting row whose
' ProgGroupNo is 0 or null. Reads go through ReadLong, which accepts only five known names and
' returns the caller's fallback when the column or row is absent. The save methods update the
' matching rows, read each value back on the same connection, and return an Arabic message on the
' first mismatch or an empty string on success.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>Branch-level settings for inpatient operation. Every value has a backwards-compatible fallback so a missing ProgSetting row cannot change existing clinic behavior.</summary>
Public NotInheritable Class HospitalInpatientSettings
    Public Const AutoRoomInvoiceColumn As String = "HospitalAutoRoomInvoice"
    Public Const StructuredPrescriptionColumn As String = "HospitalStructuredPrescription"
    Public Const PharmacySheetColumn As String = "HospitalPharmacySheetID"
    Public Const OverdueMinutesColumn As String = "HospitalMedicationOverdueMinutes"
    Public Const AdmissionFileFeeColumn As String = "HospitalAdmissionFileFeeItemID"
    Public Const DefaultOverdueMinutes As Integer = 30

    ''' <summary>
    ''' ReadLong splices the column name into SQL text, so this list limits which names can reach
    ''' it.
    ''' </summary>
    Private Shared ReadOnly KnownColumns() As String = New String() {AutoRoomInvoiceColumn, StructuredPrescriptionColumn, PharmacySheetColumn, OverdueMinutesColumn, AdmissionFileFeeColumn}

    Private Sub New()
    End Sub

    Public Shared Function AutoRoomInvoiceEnabled() As Boolean
        ' Only a stored 1 enables the feature. A 0, any other number, a null value or a missing
        ' column all read as off.
        Return ReadLong(AutoRoomInvoiceColumn, 0) = 1
    End Function

    Public Shared Function StructuredPrescriptionEnabled() As Boolean
        Return ReadLong(StructuredPrescriptionColumn, 0) = 1
    End Function

    ''' <summary>
    ''' Negative stored values are reported as 0, and a missing column also gives 0.
    ''' </summary>
    Public Shared Function PharmacySheetID() As Long
        Return Math.Max(0, ReadLong(PharmacySheetColumn, 0))
    End Function

    Public Shared Function MedicationOverdueMinutes() As Integer
        ' Values outside 5 to 720 revert to 30 rather than being clamped. A stored 2 or 1000 both
        ' read as 30, although Save would clamp 1000 to 720.
        Dim value As Long = ReadLong(OverdueMinutesColumn, DefaultOverdueMinutes)
        If value < 5 OrElse value > 720 Then Return DefaultOverdueMinutes
        Return CInt(value)
    End Function

    Public Shared Function AdmissionFileFeeItemID() As Long
        Return Math.Max(0, ReadLong(AdmissionFileFeeColumn, 0))
    End Function

    Public Shared Function SaveAdmissionFileFeeItemID(itemId As Long) As String
        Try
            Using conn As New SqlConnection(MedicalClinicalSql.ConnectionString())
                conn.Open()
                ' The UPDATE sits inside sp_executesql so the batch still compiles when the column
                ' is missing, and COL_LENGTH then skips the write. Every row with ProgGroupNo 0 or
                ' null is updated.
                Const sql As String = "IF COL_LENGTH(N'dbo.TblProgSetting',N'HospitalAdmissionFileFeeItemID') IS NOT NULL " &
                                       "EXEC sp_executesql N'UPDATE dbo.TblProgSetting SET HospitalAdmissionFileFeeItemID=@v WHERE ISNULL(ProgGroupNo,0)=0', N'@v bigint', @v=@value"
                Using cmd As New SqlCommand(sql, conn)
                    cmd.Parameters.Add("@value", SqlDbType.BigInt).Value = Math.Max(0, itemId)
                    cmd.ExecuteNonQuery()
                End Using
                ' Verification runs only when the column exists. With no matching row, the
                ' read-back gives the -1 fallback and the message is returned. A negative itemId
                ' is stored and compared as 0.
                If ColumnExistsOn(conn, AdmissionFileFeeColumn) AndAlso ReadLong(conn, Nothing, AdmissionFileFeeColumn, -1) <> Math.Max(0, itemId) Then
                    Return "تعذر التحقق من حفظ الإعداد HospitalAdmissionFileFeeItemID"
                End If
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Shared Function ColumnExists(column As String) As Boolean
        ' Names outside the whitelist give False without touching the database, and any connection
        ' or query error also gives False.
        If Array.IndexOf(KnownColumns, column) < 0 Then Return False
        Try
            Using conn As New SqlConnection(MedicalClinicalSql.ConnectionString())
                conn.Open()
                Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',@column) IS NULL THEN 0 ELSE 1 END", conn)
                    cmd.Parameters.Add("@column", SqlDbType.NVarChar, 128).Value = column
                    Return Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens its own connection and swallows every exception, so a database outage reads the same
    ''' as an unset value.
    ''' </summary>
    Public Shared Function ReadLong(column As String, fallback As Long) As Long
        If Array.IndexOf(KnownColumns, column) < 0 Then Return fallback
        Try
            Using conn As New SqlConnection(MedicalClinicalSql.ConnectionString())
                conn.Open()
                Return ReadLong(conn, Nothing, column, fallback)
            End Using
        Catch
            Return fallback
        End Try
    End Function

    Friend Shared Function ReadLong(connection As SqlConnection, transaction As SqlTransaction, column As String, fallback As Long) As Long
        If Array.IndexOf(KnownColumns, column) < 0 Then Return fallback
        ' COL_LENGTH chooses between a literal null and a dynamic EXEC, so an absent column never
        ' fails the batch. Otherwise the first row by IDNumber with ProgGroupNo 0 or null is
        ' converted to bigint. No row or a null cell returns fallback.
        Dim sql As String = "IF COL_LENGTH(N'dbo.TblProgSetting',N'" & column & "') IS NULL SELECT CAST(NULL AS bigint) " &
                            "ELSE EXEC(N'SELECT TOP(1) CONVERT(bigint," & column & ") FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber')"
        Using cmd As New SqlCommand(sql, connection, transaction)
            cmd.CommandTimeout = 15
            Dim value As Object = cmd.ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) Then Return fallback
            Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
        End Using
    End Function

    Public Shared Function Save(autoRoomInvoice As Boolean, structuredPrescription As Boolean, pharmacySheetId As Long, overdueMinutes As Integer) As String
        Try
            Using conn As New SqlConnection(MedicalClinicalSql.ConnectionString())
                conn.Open()
                ' Inputs are normalised before writing: booleans become 1 or 0, a negative sheet
                ' id becomes 0, and overdue minutes are clamped to 5–720, so 3 is stored as 5.
                Dim values As New Dictionary(Of String, Long) From {
                    {AutoRoomInvoiceColumn, If(autoRoomInvoice, 1L, 0L)},
                    {StructuredPrescriptionColumn, If(structuredPrescription, 1L, 0L)},
                    {PharmacySheetColumn, Math.Max(0, pharmacySheetId)},
                    {OverdueMinutesColumn, Math.Min(720, Math.Max(5, CLng(overdueMinutes)))}}
                For Each pair In values
                    Dim sql As String = "IF COL_LENGTH(N'dbo.TblProgSetting',N'" & pair.Key & "') IS NOT NULL " &
                                        "EXEC sp_executesql N'UPDATE dbo.TblProgSetting SET " & pair.Key & "=@v WHERE ISNULL(ProgGroupNo,0)=0', N'@v bigint', @v=@value"
                    Using cmd As New SqlCommand(sql, conn)
                        cmd.Parameters.Add("@value", SqlDbType.BigInt).Value = pair.Value
                        cmd.ExecuteNonQuery()
                    End Using
                    ' The read-back is compared with the normalised value, and a mismatch counts
                    ' only if the column exists, so absent columns are skipped silently. The loop
                    ' returns at the first mismatch, and settings written before it stay written.
                    If ReadLong(conn, Nothing, pair.Key, -1) <> pair.Value AndAlso ColumnExistsOn(conn, pair.Key) Then
                        Return "تعذر التحقق من حفظ الإعداد " & pair.Key
                    End If
                Next
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Private Shared Function ColumnExistsOn(connection As SqlConnection, column As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',@column) IS NULL THEN 0 ELSE 1 END", connection)
            cmd.Parameters.Add("@column", SqlDbType.NVarChar, 128).Value = column
            Return Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function
End Class
