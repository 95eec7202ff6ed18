' Manages lab tube types (name, kind, colour, display order, active flag) in TblLabTubeType and
' builds their label captions. LabelText joins name and colour with " — ", and ReadTypes builds
' the same caption in SQL. SaveType inserts or updates a type in a serializable transaction that
' keeps names unique among non-deleted rows. TemplateTubeType runs on the caller's open connection
' and transaction to find the tube type linked to an item's result template.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class LabTubeTypeService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' An empty name gives "" even when a colour is set. For example, "EDTA" with "Purple" gives
    ''' "EDTA — Purple", and "EDTA" with no colour gives "EDTA".
    ''' </summary>
    Public Shared Function LabelText(tubeName As String, colorName As String) As String
        Dim name = If(tubeName, "").Trim()
        Dim color = If(colorName, "").Trim()
        If name.Length = 0 Then Return ""
        Return If(color.Length > 0, name & " — " & color, name)
    End Function

    ''' <summary>
    ''' Deleted rows are always excluded. Inactive ones appear only when includeInactive is True,
    ''' and NULL kind or colour come back as empty strings.
    ''' </summary>
    Public Shared Function ReadTypes(cs As String, Optional includeInactive As Boolean = False) As DataTable
        Using connection As New SqlConnection(cs),
            command As New SqlCommand("SELECT IDNumber,TubeName,ISNULL(TubeKind,N'') TubeKind,ISNULL(ColorName,N'') ColorName,DisplayOrder,IsActive,CASE WHEN ISNULL(ColorName,N'')=N'' THEN TubeName ELSE TubeName+N' — '+ColorName END LabelText FROM dbo.TblLabTubeType WHERE Del=0 AND (@all=1 OR IsActive=1) ORDER BY DisplayOrder,TubeName,IDNumber", connection)
            command.Parameters.Add("@all", SqlDbType.Bit).Value = includeInactive
            connection.Open()
            Return MedicalServiceExecutionService.Table(command)
        End Using
    End Function

    ''' <summary>
    ''' An id of 0 inserts a new row. Any other id updates that non-deleted row. The returned value
    ''' is the row's IDNumber either way.
    ''' </summary>
    Public Shared Function SaveType(cs As String, id As Long, name As String, kind As String, color As String, order As Integer, active As Boolean, user As Long) As Long
        If user <> MedicalClinicalSql.UserNo() OrElse Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            Throw New UnauthorizedAccessException("تعديل أنواع الأنابيب يتطلب صلاحية إعداد المختبر.")
        End If
        ' Inputs are trimmed before the length checks, so surrounding spaces neither count toward
        ' the limits nor reach the database.
        name = If(name, "").Trim()
        kind = If(kind, "").Trim()
        color = If(color, "").Trim()
        If name.Length = 0 OrElse name.Length > 100 Then Throw New ArgumentException("أدخل اسم الأنبوب بحد أقصى 100 حرف.")
        If kind.Length > 50 OrElse color.Length > 50 Then Throw New ArgumentException("نوع الأنبوب ولونه بحد أقصى 50 حرفًا.")
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                ' The range-locked existence check stops a concurrent save from adding the same
                ' name before this transaction commits. THROW 51000 reaches the caller as a
                ' SqlException, and the row being edited is excluded by IDNumber<>@id.
                Using command As New SqlCommand("IF EXISTS(SELECT 1 FROM dbo.TblLabTubeType WITH(UPDLOCK,HOLDLOCK) WHERE TubeName=@name AND IDNumber<>@id AND Del=0) THROW 51000,'Tube type name already exists.',1; IF @id=0 INSERT dbo.TblLabTubeType(TubeName,TubeKind,ColorName,DisplayOrder,IsActive,SaveUser,SaveDate,SaveTime) OUTPUT INSERTED.IDNumber VALUES(@name,@kind,@color,@sort,@active,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE())); ELSE UPDATE dbo.TblLabTubeType SET TubeName=@name,TubeKind=@kind,ColorName=@color,DisplayOrder=@sort,IsActive=@active,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) OUTPUT INSERTED.IDNumber WHERE IDNumber=@id AND Del=0", connection, tx)
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = id
                    command.Parameters.Add("@name", SqlDbType.NVarChar, 100).Value = name
                    ' An empty kind or colour is stored as NULL.
                    command.Parameters.Add("@kind", SqlDbType.NVarChar, 50).Value = If(kind.Length = 0, DBNull.Value, CObj(kind))
                    command.Parameters.Add("@color", SqlDbType.NVarChar, 50).Value = If(color.Length = 0, DBNull.Value, CObj(color))
                    command.Parameters.Add("@sort", SqlDbType.Int).Value = order
                    command.Parameters.Add("@active", SqlDbType.Bit).Value = active
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                    Dim result = command.ExecuteScalar()
                    ' A null result means the UPDATE matched no row, because the id is missing or
                    ' deleted. The transaction is disposed without a commit.
                    If result Is Nothing Then Throw New DBConcurrencyException("نوع الأنبوب لم يعد متاحًا.")
                    tx.Commit()
                    Return Convert.ToInt64(result, CultureInfo.InvariantCulture)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Looks up the tube type of the active template mapped to itemId. It returns 0 with an empty
    ''' caption when no mapping exists. When the template's tube type is missing, deleted or
    ''' inactive, the LEFT JOIN yields 0 and a blank name, so the caption is also "".
    ''' </summary>
    Friend Shared Function TemplateTubeType(connection As SqlConnection, tx As SqlTransaction, itemId As Long, ByRef caption As String) As Long
        caption = ""
        Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "SELECT ISNULL(tt.IDNumber,0),ISNULL(tt.TubeName,N''),ISNULL(tt.ColorName,N'') FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblLabResultTemplate t ON t.IDNumber=m.TemplateID AND ISNULL(t.Del,0)=0 LEFT JOIN dbo.TblLabTubeType tt ON tt.IDNumber=t.TubeTypeID AND tt.Del=0 AND tt.IsActive=1 WHERE m.ItemID=@item AND m.Del=0")
            MedicalServiceExecutionService.Add(command, "@item", SqlDbType.BigInt, itemId, 0)
            Using reader = command.ExecuteReader()
                ' Only the first row read is used.
                If Not reader.Read() Then Return 0
                caption = LabelText(reader.GetString(1), reader.GetString(2))
                Return reader.GetInt64(0)
            End Using
        End Using
    End Function
End Class
