' Locates or creates prescription header rows in TblMedicalPrescription and reads the lookup lists
' used when prescribing. A MedicalPrescriptionKey names a header either by invoice (FatoraID) or
' by encounter plus patient. FindHeader resolves the key to a PrescriptionID, and EnsureHeader
' inserts a header when none is found; both run on the caller's connection and transaction. The
' lookup and pharmacy-category readers open their own connections.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' When FatoraID is positive the invoice decides the header, and the encounter fields only fill
''' gaps.
''' </summary>
Public NotInheritable Class MedicalPrescriptionKey
    Public Property FatoraID As Long
    Public Property EncounterID As Long
    Public Property EnterNo As Long
    Public Property SickNo As Long
    Public Property DocNo As Long
    Public Property EiadaNo As Long
    Public Property PrescriptionID As Long
    ''' <summary>
    ''' When set, EnsureHeader skips the lookup and always inserts.
    ''' </summary>
    Public Property ForceNew As Boolean

    Public ReadOnly Property IsInvoiceKey As Boolean
        Get
            Return FatoraID > 0
        End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
        Get
            ' Example: FatoraID 0, EncounterID 55 and SickNo 9 is valid and is resolved by
            ' encounter. EncounterID 55 with SickNo 0 is invalid, so FindHeader returns 0.
            Return FatoraID > 0 OrElse (EncounterID > 0 AndAlso SickNo > 0)
        End Get
    End Property
End Class

Public NotInheritable Class MedicalPrescriptionLinePlan
    Public Property LineKey As Guid
    Public Property ItemID As Long
    Public Property MedicationName As String = ""
    Public Property Dose As String = ""
    Public Property Route As String = ""
    Public Property FrequencyText As String = ""
    Public Property TimesPerDay As Integer
    Public Property DurationDays As Integer
    Public Property DefaultTimes As String = ""
    Public Property IsAsNeeded As Boolean
    Public Property IsStat As Boolean
    Public Property StartAt As Date?
End Class

Public NotInheritable Class MedicalChartGenerationResult
    Public Property Inserted As Integer
    Public Property Voided As Integer
    Public Property Kept As Integer
    Public Property IsInpatient As Boolean
    ''' <summary>
    ''' Starts as an empty list, so callers can add to it directly.
    ''' </summary>
    Public Property Unscheduled As New List(Of String)
End Class

Public NotInheritable Class MedicalPrescriptionService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a live header's ID for the key, or 0 for a missing or invalid key. UPDLOCK with
    ''' HOLDLOCK holds the key range until the transaction ends, so two transactions ensuring the
    ''' same key cannot both see no header and both insert.
    ''' </summary>
    Public Shared Function FindHeader(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal key As MedicalPrescriptionKey) As Long
        If key Is Nothing OrElse Not key.IsValid Then Return 0
        ' An explicit PrescriptionID is only confirmed against the key's invoice or encounter. A
        ' mismatch yields 0, with no fallback to the latest header.
        If key.PrescriptionID > 0 Then
            Dim chosenSql As String
            If key.IsInvoiceKey Then
                chosenSql = "SELECT COUNT(*) FROM dbo.TblMedicalPrescription WITH (UPDLOCK,HOLDLOCK) WHERE PrescriptionID=@chosen AND FatoraID=@fatora AND Del=0"
            Else
                chosenSql = "SELECT COUNT(*) FROM dbo.TblMedicalPrescription WITH (UPDLOCK,HOLDLOCK) WHERE PrescriptionID=@chosen AND EncounterID=@encounter AND FatoraID IS NULL AND Del=0"
            End If
            Using command As New SqlCommand(chosenSql, connection, transaction)
                command.Parameters.Add("@chosen", SqlDbType.BigInt).Value = key.PrescriptionID
                ' Both @fatora and @encounter are always supplied, and the chosen query text
                ' decides which one is used.
                command.Parameters.Add("@fatora", SqlDbType.BigInt).Value = key.FatoraID
                command.Parameters.Add("@encounter", SqlDbType.BigInt).Value = key.EncounterID
                Return If(AdmissionRoomChargeService.ToLong(command.ExecuteScalar()) > 0, key.PrescriptionID, 0L)
            End Using
        End If
        Dim sql As String
        If key.IsInvoiceKey Then
            sql = "SELECT TOP(1) PrescriptionID FROM dbo.TblMedicalPrescription WITH (UPDLOCK,HOLDLOCK) WHERE FatoraID=@fatora AND Del=0 ORDER BY PrescriptionID DESC"
        Else
            ' Encounter headers must have a NULL FatoraID, so an invoice's header is never
            ' returned for an encounter key. When several headers match, the newest ID wins.
            sql = "SELECT TOP(1) PrescriptionID FROM dbo.TblMedicalPrescription WITH (UPDLOCK,HOLDLOCK) WHERE EncounterID=@encounter AND FatoraID IS NULL AND Del=0 ORDER BY PrescriptionID DESC"
        End If

        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@fatora", SqlDbType.BigInt).Value = key.FatoraID
            command.Parameters.Add("@encounter", SqlDbType.BigInt).Value = key.EncounterID
            Return AdmissionRoomChargeService.ToLong(command.ExecuteScalar())
        End Using
    End Function

    Friend Shared Function EnsureHeader(ByVal connection As SqlConnection,
                                        ByVal transaction As SqlTransaction,
                                        ByVal key As MedicalPrescriptionKey,
                                        ByVal userNo As Long) As Long
        ' An existing header is returned unchanged, so repeated calls with one key yield the same
        ' ID.
        Dim existing As Long = If(key.ForceNew, 0L, FindHeader(connection, transaction, key))
        If existing > 0 Then Return existing
        Dim sickNo As Long = key.SickNo, enterNo As Long = key.EnterNo, doc As Long = key.DocNo, eiada As Long = key.EiadaNo
        ' For invoice keys the patient always comes from the invoice's TblKhedma row. EnterNo,
        ' DocNo and EiadaNo from the key are kept when positive and are otherwise read from that
        ' row.
        If key.IsInvoiceKey Then
            Using command As New SqlCommand("SELECT TOP(1) SickNo,ISNULL(EnterNo,0),ISNULL(DocNo,0),ISNULL(EiadaNo,0) FROM dbo.TblKhedma WHERE FatoraID=@fatora AND ISNULL(Del,0)<>1", connection, transaction)
                command.Parameters.Add("@fatora", SqlDbType.BigInt).Value = key.FatoraID
                Using reader As SqlDataReader = command.ExecuteReader()
                    If Not reader.Read() Then Throw New InvalidOperationException("فاتورة الزيارة غير موجودة؛ أعد فتح الوصفة.")
                    sickNo = AdmissionRoomChargeService.ToLong(reader(0))
                    If enterNo <= 0 Then enterNo = AdmissionRoomChargeService.ToLong(reader(1))
                    If doc <= 0 Then doc = AdmissionRoomChargeService.ToLong(reader(2))
                    If eiada <= 0 Then eiada = AdmissionRoomChargeService.ToLong(reader(3))
                End Using
            End Using
        End If
        ' Reached with no patient when an encounter key carries SickNo 0 or the invoice row has
        ' none. Nothing is inserted in that case.
        If sickNo <= 0 Then Throw New InvalidOperationException("لم يتم تحديد المريض للوصفة.")
        ' NULLIF stores zero IDs as NULL, which FindHeader's FatoraID IS NULL test relies on for
        ' encounter headers. OUTPUT goes into a table variable that is then selected, so
        ' ExecuteScalar returns the new PrescriptionID.
        Using command As New SqlCommand("DECLARE @ids TABLE(ID bigint); INSERT dbo.TblMedicalPrescription(SickNo,EnterNo,EncounterID,FatoraID,DocNo,EiadaNo,Status,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.PrescriptionID INTO @ids VALUES(@sick,NULLIF(@enter,0),NULLIF(@encounter,0),NULLIF(@fatora,0),NULLIF(@doc,0),NULLIF(@eiada,0),N'Active',@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); SELECT ID FROM @ids;", connection, transaction)
            command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
            command.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
            command.Parameters.Add("@encounter", SqlDbType.BigInt).Value = key.EncounterID
            command.Parameters.Add("@fatora", SqlDbType.BigInt).Value = key.FatoraID
            command.Parameters.Add("@doc", SqlDbType.BigInt).Value = doc
            command.Parameters.Add("@eiada", SqlDbType.BigInt).Value = eiada
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            Return AdmissionRoomChargeService.ToLong(command.ExecuteScalar())
        End Using
    End Function

    Public Shared Function ReadFrequencies(ByVal connectionString As String) As DataTable
        ' Rows with a FrequencyCode come first, then rows ordered by TimesPerDay with missing
        ' counts sorted as 99, then by name. ISNULL keeps DBNull out of the returned columns.
        Return ReadLookup(connectionString, "SELECT IDNumber,ISNULL(Frquency,N'') AS Frquency,ISNULL(FrequencyCode,N'') AS FrequencyCode,ISNULL(TimesPerDay,0) AS TimesPerDay,ISNULL(DefaultTimes,N'') AS DefaultTimes,ISNULL(CONVERT(int,IsAsNeeded),0) AS IsAsNeeded,ISNULL(CONVERT(int,IsStat),0) AS IsStat FROM dbo.TblPresFrquency WHERE ISNULL(Del,0)=0 ORDER BY CASE WHEN FrequencyCode IS NULL THEN 1 ELSE 0 END,ISNULL(TimesPerDay,99),Frquency")
    End Function

    Public Shared Function ReadDurations(ByVal connectionString As String) As DataTable
        ' Durations with a day count come first in ascending order and the rest follow, with ties
        ' ordered by name.
        Return ReadLookup(connectionString, "SELECT IDNumber,ISNULL(Duration,N'') AS Duration,ISNULL(DurationDays,0) AS DurationDays FROM dbo.TblPresDuration WHERE ISNULL(Del,0)=0 ORDER BY CASE WHEN DurationDays IS NULL THEN 1 ELSE 0 END,DurationDays,Duration")
    End Function

    Public Shared Function PharmacyRootCategoryID(ByVal connectionString As String) As Long
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim hasMap As Boolean
            ' The mapped query is only used when TblHospitalTemplateMap exists; otherwise only the
            ' name match is tried.
            Using check As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblHospitalTemplateMap',N'U') IS NULL THEN 0 ELSE 1 END", connection)
                hasMap = AdmissionRoomChargeService.ToLong(check.ExecuteScalar()) > 0
            End Using
            ' Among active top-level categories, mapped Pharmacy categories sort before name-only
            ' matches, and then the lowest CategoryID wins. A mapped category that also carries
            ' the name sorts with the name matches.
            Dim sql As String = If(hasMap, "SELECT TOP(1) c.CategoryID FROM dbo.TblItemCategory c WHERE ISNULL(c.Del,0)=0 AND c.IsActive=1 AND c.ParentCategoryID IS NULL AND ( c.CategoryID IN (SELECT m.TargetID FROM dbo.TblHospitalTemplateMap m WHERE OBJECT_ID(N'dbo.TblHospitalTemplateMap',N'U') IS NOT NULL AND m.EntityType=N'Category' AND m.SourceKey=N'Pharmacy' AND ISNULL(m.Del,0)=0) OR c.CategoryName=@name) ORDER BY CASE WHEN c.CategoryName=@name THEN 1 ELSE 0 END, c.CategoryID", "SELECT TOP(1) c.CategoryID FROM dbo.TblItemCategory c WHERE ISNULL(c.Del,0)=0 AND c.IsActive=1 AND c.ParentCategoryID IS NULL AND c.CategoryName=@name ORDER BY c.CategoryID")
            Using command As New SqlCommand(sql, connection)
                command.Parameters.Add("@name", SqlDbType.NVarChar, 200).Value = "الصيدلية"
                Return AdmissionRoomChargeService.ToLong(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' SqlDataAdapter.Fill opens the closed connection itself and closes it again, so no explicit
    ''' Open is needed.
    ''' </summary>
    Private Shared Function ReadLookup(ByVal connectionString As String, ByVal sql As String) As DataTable
        Using connection As New SqlConnection(connectionString)
            Using command As New SqlCommand(sql, connection)
                Using adapter As New SqlDataAdapter(command)
                    Dim table As New DataTable()
                    adapter.Fill(table)
                    Return table
                End Using
            End Using
        End Using
    End Function

End Class
