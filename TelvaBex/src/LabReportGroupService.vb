' Maps lab items to named report groups, seeds the default groups and their item mappings, lets
' users read and edit groups, and copies group details onto lab result reports. DefaultGroup turns
' a packaged item key into one of the DefaultNames, and Seed uses it inside the caller's
' transaction to link template items to those groups. ReadItemGroup and SetItemGroup share a
' convention: group 0 in code means a NULL GroupID in the mapping table. SaveGroup checks
' permissions and then calls SaveGroupCore, which applies name uniqueness and the optional print
' note in one serializable transaction. Snapshot is meant to run in the report's transaction, so
' the report keeps the group name, order and notes in force at that moment.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Holds only shared members; the private constructor stops anyone creating an instance.
''' </summary>
Public NotInheritable Class LabReportGroupService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Seed inserts these names in array order, and each one is both GroupKey and GroupName.
    ''' DefaultGroup must return one of them for every packaged lab item, or seeding fails.
    ''' </summary>
    Public Shared ReadOnly DefaultNames As String() = {
        "Hematology", "Coagulation", "Biochemistry", "Hormones",
        "Immunology & Serology", "Microbiology", "Urinalysis",
        "Stool Examination", "Histopathology & Cytology",
        "Blood Transfusion"}

    ''' <summary>
    ''' Returns the default group name for a packaged item key, or an empty string when the key is
    ''' not recognized.
    ''' </summary>
    Public Shared Function DefaultGroup(sourceKey As String) As String
        Dim number As Integer
        ' Numbered keys take four digits after the five-character prefix: "lab-r0009…" yields
        ' Substring(5,4) = "0009", parses to 9 and returns Hematology. Short keys, non-numeric
        ' digits and numbers outside every Case fall through to the exact-name matches below.
        If sourceKey.StartsWith("lab-r", StringComparison.Ordinal) AndAlso
           sourceKey.Length >= 9 AndAlso Integer.TryParse(sourceKey.Substring(5, 4), number) Then
            Select Case number
                Case 3, 151, 242, 243 : Return "Blood Transfusion"
                Case 9, 26, 30, 58, 153, 155, 156, 181, 247, 248, 249,
                     259, 260, 284, 295, 300, 317, 321
                    Return "Hematology"
                Case 10, 11, 244, 245, 272 To 277, 302, 303, 308
                    Return "Coagulation"
                Case 64, 86, 87, 100, 101, 103, 104, 116 To 120, 125 To 131,
                     133, 134, 136, 142, 143, 145 To 147, 211, 253, 307, 311,
                     315, 320, 332, 337
                    Return "Hormones"
                Case 18, 27 To 29, 44, 49, 51 To 53, 65 To 67, 84, 88, 102,
                     105 To 111, 113 To 115, 123, 124, 132, 135, 137 To 141,
                     144, 157 To 162, 164 To 171, 180, 184 To 217, 220 To 223,
                     261, 280 To 282, 285, 286, 309, 310, 316, 328, 329,
                     334 To 336
                    Return "Immunology & Serology"
                Case 19, 63, 79, 83, 112, 154, 179, 218, 224 To 231,
                     233 To 239, 254 To 256, 268, 269, 278, 287, 292 To 294,
                     297, 298, 304, 306, 314, 319, 322 To 324, 327
                    Return "Microbiology"
                Case 264, 325 : Return "Urinalysis"
                Case 163, 232, 251, 305, 318, 326 : Return "Stool Examination"
                Case 267, 270, 271, 279, 288 To 291, 296
                    Return "Histopathology & Cytology"
                Case 4 To 8, 12 To 17, 20 To 25, 31 To 43, 45 To 48, 50,
                     54 To 57, 59 To 62, 68 To 78, 80 To 82, 85, 89 To 99,
                     121, 122, 148 To 150, 152, 172 To 178, 182, 183, 219,
                     240, 241, 246, 250, 252, 257, 258, 262, 263, 265, 266,
                     283, 299, 301, 312, 313, 330, 331, 333
                    Return "Biochemistry"
            End Select
        End If
        ' Named keys that do not follow the numbered pattern are matched exactly and
        ' case-sensitively.
        Select Case sourceKey
            Case "lab-infectious-mononucleosis", "lab-tpha" : Return "Immunology & Serology"
            Case "lab-chlamydia-trachomatis" : Return "Microbiology"
            Case "lab-ogtt", "lab-urine-calcium-24h", "lab-urine-uric-acid-24h", "lab-urine-urea-24h"
                Return "Biochemistry"
            Case "lab-csf-cytology", "path-fnac", "path-body-fluid-cytology",
                 "path-polypectomy-histopathology", "path-curettage-histopathology",
                 "path-frozen-section", "path-ihc-single-marker", "path-ihc-panel",
                 "path-ihc-profile"
                Return "Histopathology & Cytology"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction, so a failure partway through rolls back with the whole
    ''' bootstrap. Default groups must exist before the item mappings below are inserted, because
    ''' the mapping joins on GroupKey.
    ''' </summary>
    Friend Shared Sub Seed(connection As SqlConnection, tx As SqlTransaction, user As Long,
                           primary As HospitalBootstrapTemplate,
                           supplemental As HospitalBootstrapTemplate)
        For g = 0 To DefaultNames.Length - 1
            ' UPDLOCK,HOLDLOCK keeps the key range locked between the existence check and the
            ' insert, so concurrent seeding cannot create the same group twice. Rerunning the seed
            ' leaves existing groups untouched.
            Using c As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblLabReportGroup WITH(UPDLOCK,HOLDLOCK) WHERE GroupKey=@key) INSERT dbo.TblLabReportGroup(GroupKey,GroupName,DisplayOrder,SaveUser,SaveDate,SaveTime) VALUES(@key,@key,@sort,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()))", connection, tx)
                c.Parameters.Add("@key", SqlDbType.NVarChar, 80).Value = DefaultNames(g)
                ' Orders are spaced by ten, from 10 for index 0 to 100 for index 9, leaving room
                ' to slot custom groups in between.
                c.Parameters.Add("@sort", SqlDbType.Int).Value = (g + 1) * 10
                c.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                c.ExecuteNonQuery()
            End Using
        Next
        Dim packages As HospitalBootstrapTemplate() = {primary, supplemental}
        For templatePackageIndex = 0 To packages.Length - 1
            Dim package = packages(templatePackageIndex)
            For Each item In package.Items
                If item.Kind = "Lab" Then
                    Dim groupName = DefaultGroup(item.Key)
                    ' Every packaged lab item must resolve to a default group; an unmapped key
                    ' aborts the seed, and the caller's transaction with it.
                    If groupName.Length = 0 Then Throw New InvalidOperationException("Missing packaged report group: " & item.Key)
                    ' Links the item created from this template entry to its group as
                    ' non-customized. NOT EXISTS skips items that already have any mapping,
                    ' including ones set by SetItemGroup, so a reseed never overwrites user
                    ' choices. If no live map row or group row matches, the statement inserts
                    ' nothing.
                    Using c As New SqlCommand("INSERT dbo.TblLabServiceReportGroup(ItemID,GroupID,IsCustomized,SaveUser,SaveDate,SaveTime) SELECT m.TargetID,g.IDNumber,0,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()) FROM dbo.TblHospitalTemplateMap m JOIN dbo.TblLabReportGroup g ON g.GroupKey=@group WHERE m.TemplateKey=@package AND m.EntityType=N'Item' AND m.SourceKey=@key AND ISNULL(m.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblLabServiceReportGroup x WITH(UPDLOCK,HOLDLOCK) WHERE x.ItemID=m.TargetID)", connection, tx)
                        c.Parameters.Add("@group", SqlDbType.NVarChar, 80).Value = groupName
                        c.Parameters.Add("@key", SqlDbType.NVarChar, 200).Value = item.Key
                        ' Index 0 is the primary package and index 1 the supplemental one; each
                        ' uses its own TemplateKey in the map table.
                        c.Parameters.Add("@package", SqlDbType.NVarChar, 80).Value = If(templatePackageIndex = 0, "Hospital2026", "HospitalClinicalSupplement2026-09")
                        c.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                        c.ExecuteNonQuery()
                    End Using
                End If
            Next
        Next
    End Sub

    Public Shared Function ReadGroups(cs As String, Optional includeInactive As Boolean = False) As DataTable
        Using connection As New SqlConnection(cs)
            connection.Open()
            ' Checks first whether the PrintNote column exists, so the query works against
            ' databases that lack it.
            Dim hasPrintNote As Boolean
            Using probe As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblLabReportGroup',N'PrintNote') IS NULL THEN 0 ELSE 1 END", connection)
                hasPrintNote = Convert.ToInt32(probe.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            End Using
            ' When the column is missing an empty literal is selected under the same alias, so
            ' callers always get a PrintNote column. Deleted groups are always left out, and
            ' inactive ones appear only when includeInactive is True. IDNumber as the last sort
            ' key makes the order stable when order and name tie.
            Using command As New SqlCommand("SELECT IDNumber,GroupName,DisplayOrder,IsActive," &
                (If(hasPrintNote, "ISNULL(PrintNote,N'')", "N''")) & " PrintNote" &
                " FROM dbo.TblLabReportGroup WHERE Del=0 AND (@all=1 OR IsActive=1)" &
                " ORDER BY DisplayOrder,GroupName,IDNumber", connection)
                command.Parameters.Add("@all", SqlDbType.Bit).Value = includeInactive
                Return MedicalServiceExecutionService.Table(command)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns 0 both when the item has no mapping row and when its mapping stores a NULL group, so
    ''' callers cannot tell these two cases apart.
    ''' </summary>
    Public Shared Function ReadItemGroup(cs As String, itemId As Long) As Long
        Using connection As New SqlConnection(cs)
            Using command As New SqlCommand("SELECT GroupID FROM dbo.TblLabServiceReportGroup WHERE ItemID=@item", connection)
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                connection.Open()
                Dim value = command.ExecuteScalar()
                Return If(value Is Nothing OrElse value Is DBNull.Value, 0L, Convert.ToInt64(value, CultureInfo.InvariantCulture))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Assigns or clears an item's group within the caller's transaction. A groupId of 0 is stored
    ''' as NULL, and the row is still marked customized so Seed will not replace it later.
    ''' </summary>
    Friend Shared Sub SetItemGroup(connection As SqlConnection, tx As SqlTransaction, itemId As Long, groupId As Long, user As Long)
        ' Only deleted groups are rejected; inactive groups can still be assigned. THROW 51000
        ' reaches the caller as a SqlException. The locked existence check makes the
        ' update-or-insert atomic against concurrent calls for the same item.
        Using command As New SqlCommand("IF @group IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblLabReportGroup WHERE IDNumber=@group AND Del=0) THROW 51000,'Report group is unavailable.',1; IF EXISTS(SELECT 1 FROM dbo.TblLabServiceReportGroup WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item) UPDATE dbo.TblLabServiceReportGroup SET GroupID=@group,IsCustomized=1,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE ItemID=@item; ELSE INSERT dbo.TblLabServiceReportGroup(ItemID,GroupID,IsCustomized,SaveUser,SaveDate,SaveTime) VALUES(@item,@group,1,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()))", connection, tx)
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
            command.Parameters.Add("@group", SqlDbType.BigInt).Value = If(groupId = 0, CObj(DBNull.Value), CObj(groupId))
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = user
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function SaveGroup(cs As String, id As Long, name As String, order As Integer,
                                     active As Boolean, user As Long,
                                     Optional printNote As String = Nothing) As Long
        ' The user passed in must be the current user, and that user must hold laboratory
        ' configuration rights. Only then is the unchecked core called.
        If user <> MedicalClinicalSql.UserNo() OrElse Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            Throw New UnauthorizedAccessException("تعديل المجموعات يتطلب صلاحية إعداد المختبر.")
        End If
        Return SaveGroupCore(cs, id, name, order, active, user, printNote)
    End Function

    ''' <summary>
    ''' Validates the input, then inserts the group when id is 0 or updates it otherwise, and
    ''' returns the saved IDNumber. Callers inside the assembly can call it directly and skip the
    ''' permission check.
    ''' </summary>
    Friend Shared Function SaveGroupCore(cs As String, id As Long, name As String, order As Integer,
                                         active As Boolean, user As Long,
                                         printNote As String) As Long
        ' A null name becomes empty after trimming and is rejected. Valid lengths after trimming
        ' are 1 to 150, matching the parameter size.
        name = If(name, "").Trim()
        If name.Length = 0 OrElse name.Length > 150 Then
            Throw New ArgumentException("أدخل اسم مجموعة لا يتجاوز 150 حرفاً.")
        End If
        ' A printNote of Nothing leaves any stored note unchanged. An empty or blank note is
        ' trimmed to empty and later cleared to NULL.
        If printNote IsNot Nothing Then
            printNote = printNote.Trim()
            If printNote.Length > 300 Then
                Throw New ArgumentException("ملاحظة الطباعة بحد أقصى 300 حرف.")
            End If
        End If
        Using connection As New SqlConnection(cs)
            connection.Open()
            ' Serializable isolation together with UPDLOCK,HOLDLOCK stops two saves from both
            ' passing the duplicate-name check. Leaving the Using blocks without Commit rolls
            ' everything back.
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                ' The duplicate check ignores the group itself and deleted groups, so renaming a
                ' group to its own name works. Groups created here get no GroupKey, so Seed's
                ' GroupKey lookup never matches them.
                Using command As New SqlCommand("IF EXISTS(SELECT 1 FROM dbo.TblLabReportGroup WITH(UPDLOCK,HOLDLOCK) WHERE GroupName=@name AND IDNumber<>@id AND Del=0) THROW 51000,'Report group name already exists.',1; IF @id=0 INSERT dbo.TblLabReportGroup(GroupName,DisplayOrder,IsActive,SaveUser,SaveDate,SaveTime) OUTPUT INSERTED.IDNumber VALUES(@name,@sort,@active,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE())); ELSE UPDATE dbo.TblLabReportGroup SET GroupName=@name,DisplayOrder=@sort,IsActive=@active,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) OUTPUT INSERTED.IDNumber WHERE IDNumber=@id AND Del=0", connection, tx)
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = id
                    command.Parameters.Add("@name", SqlDbType.NVarChar, 150).Value = name
                    command.Parameters.Add("@sort", SqlDbType.Int).Value = order
                    command.Parameters.Add("@active", SqlDbType.Bit).Value = active
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                    Dim value = command.ExecuteScalar()
                    ' No OUTPUT row means the update found no live group with that id, for example
                    ' because it was deleted after it was read.
                    If value Is Nothing Then Throw New DBConcurrencyException("المجموعة لم تعد متاحة.")
                    Dim savedId = Convert.ToInt64(value, CultureInfo.InvariantCulture)
                    If printNote IsNot Nothing Then
                        ' The UPDATE runs through sp_executesql so the outer batch never names
                        ' PrintNote directly and can reach the THROW when the column is missing.
                        ' The doubled quotes become N'' inside the inner statement, so an empty
                        ' note is stored as NULL.
                        Using noteCommand As New SqlCommand("IF COL_LENGTH(N'dbo.TblLabReportGroup',N'PrintNote') IS NULL THROW 51000,'Report group print note column is unavailable.',1; EXEC sys.sp_executesql N'UPDATE dbo.TblLabReportGroup SET PrintNote=NULLIF(@note,N'''') WHERE IDNumber=@id AND Del=0',N'@id bigint,@note nvarchar(300)',@id=@id,@note=@note", connection, tx)
                            noteCommand.Parameters.Add("@id", SqlDbType.BigInt).Value = savedId
                            noteCommand.Parameters.Add("@note", SqlDbType.NVarChar, 300).Value = printNote
                            noteCommand.ExecuteNonQuery()
                        End Using
                    End If
                    tx.Commit()
                    Return savedId
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Copies the item's current group and names onto one report row, so later edits to the group
    ''' do not change reports already built.
    ''' </summary>
    Friend Shared Sub Snapshot(connection As SqlConnection, tx As SqlTransaction, reportId As Long, itemId As Long, fallbackName As String)
        ' LEFT JOINs keep the update running when the item, mapping or group is missing, or the
        ' group is deleted. In that case the name is empty and the order is 2147483647, which
        ' sorts ungrouped reports last. The test name uses ItemSecondName, then ItemName, then
        ' fallbackName, skipping empty values.
        Using command As New SqlCommand("UPDATE r SET ReportGroupName=ISNULL(g.GroupName,N''),ReportGroupOrder=ISNULL(g.DisplayOrder,2147483647),TestNameSnapshot=COALESCE(NULLIF(i.ItemSecondName,N''),NULLIF(i.ItemName,N''),@name) FROM dbo.TblLabResultReport r LEFT JOIN dbo.TblItem i ON i.ItemID=@item LEFT JOIN dbo.TblLabServiceReportGroup m ON m.ItemID=@item LEFT JOIN dbo.TblLabReportGroup g ON g.IDNumber=m.GroupID AND g.Del=0 WHERE r.IDNumber=@report", connection, tx)
            command.Parameters.Add("@report", SqlDbType.BigInt).Value = reportId
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
            command.Parameters.Add("@name", SqlDbType.NVarChar, 500).Value = If(fallbackName, "")
            command.ExecuteNonQuery()
        End Using
        ' Note columns are copied only when all four exist. The dynamic SQL keeps the batch valid
        ' on databases without them. Each note is trimmed, and a blank note is stored as NULL. The
        ' template note comes through the report's own TemplateID, not through the item.
        Using noteCommand As New SqlCommand("IF COL_LENGTH(N'dbo.TblLabResultReport',N'ReportGroupNote') IS NOT NULL AND COL_LENGTH(N'dbo.TblLabResultReport',N'TemplatePrintNote') IS NOT NULL AND COL_LENGTH(N'dbo.TblLabReportGroup',N'PrintNote') IS NOT NULL AND COL_LENGTH(N'dbo.TblLabResultTemplate',N'PrintNote') IS NOT NULL EXEC sys.sp_executesql N'UPDATE r SET ReportGroupNote=NULLIF(LTRIM(RTRIM(ISNULL(g.PrintNote,N''''))),N''''),TemplatePrintNote=NULLIF(LTRIM(RTRIM(ISNULL(t.PrintNote,N''''))),N'''') FROM dbo.TblLabResultReport r LEFT JOIN dbo.TblLabServiceReportGroup m ON m.ItemID=@item LEFT JOIN dbo.TblLabReportGroup g ON g.IDNumber=m.GroupID AND g.Del=0 LEFT JOIN dbo.TblLabResultTemplate t ON t.IDNumber=r.TemplateID WHERE r.IDNumber=@report',N'@report bigint,@item bigint',@report=@report,@item=@item", connection, tx)
            noteCommand.Parameters.Add("@report", SqlDbType.BigInt).Value = reportId
            noteCommand.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
            noteCommand.ExecuteNonQuery()
        End Using
    End Sub

End Class
