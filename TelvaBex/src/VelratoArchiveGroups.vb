' Keeps a registry of named file groups for each document, document type and medical service, and
' keeps the FileGroup column of dbo.TblScanner in step with it. EnsureSchema creates or extends
' the registry table under a database-wide application lock. Read lists the groups of one scope.
' Change carries out create, child-create, move, rename and delete inside the caller's
' transaction, after first taking an exclusive application lock for that scope. A rename of a
' parent calls Change again, once for each folder in the subtree, with the "RenameSingle" action.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Partial Public NotInheritable Class VelratoArchiveGroups
    Private Const GroupScope As String = "DocumentID=@doc AND DocumentType=@kind AND MedicalServiceID=@service"
    ''' <summary>
    ''' Treats null, whitespace and one fixed literal marker all as the empty string, so every form
    ''' of "no group" compares equal; groupExpr applies the same mapping on the SQL side.
    ''' </summary>
    Public Shared Function Normalize(value As String) As String
        Return If(String.IsNullOrWhiteSpace(value) OrElse value = "بدون", "", value)
    End Function
    ''' <summary>
    ''' Runs in its own transaction so the application lock is released at commit. Both DDL steps
    ''' are guarded by existence checks, so concurrent or repeated calls leave the table unchanged
    ''' once it exists.
    ''' </summary>
    Public Shared Sub EnsureSchema(c As SqlConnection)
        Using tx = c.BeginTransaction() : Using cmd = New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'Velrato:ArchiveGroups:Schema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51000,N'تعذر تجهيز المجموعات الآن.',1; IF OBJECT_ID('dbo.TblArchiveGroup','U') IS NULL CREATE TABLE dbo.TblArchiveGroup(GroupID bigint IDENTITY PRIMARY KEY,DocumentID bigint NOT NULL,DocumentType bigint NOT NULL,MedicalServiceID uniqueidentifier NOT NULL,GroupName nvarchar(255) NOT NULL,SaveUser bigint NOT NULL,SaveDate datetime2 NOT NULL DEFAULT SYSUTCDATETIME(),EditUser bigint NULL,EditDate datetime2 NULL,Version rowversion,CONSTRAINT UX_TblArchiveGroup UNIQUE(DocumentID,DocumentType,MedicalServiceID,GroupName));", c, tx) : cmd.ExecuteNonQuery() : cmd.CommandText = "IF COL_LENGTH('dbo.TblArchiveGroup','ParentGroupName') IS NULL ALTER TABLE dbo.TblArchiveGroup ADD ParentGroupName nvarchar(255) NULL;" : cmd.ExecuteNonQuery() : tx.Commit() : End Using : End Using
    End Sub
    ''' <summary>
    ''' Builds a command bound to the caller's connection and transaction with the three scope
    ''' parameters already typed; callers add any further parameters themselves.
    ''' </summary>
    Private Shared Function Command(c As SqlConnection, tx As SqlTransaction, sql As String, doc As Long, kind As Long, service As Guid) As SqlCommand
        Dim cmd = New SqlCommand(sql, c, tx) : cmd.Parameters.Add("@doc", SqlDbType.BigInt).Value = doc : cmd.Parameters.Add("@kind", SqlDbType.BigInt).Value = kind : cmd.Parameters.Add("@service", SqlDbType.UniqueIdentifier).Value = service : Return cmd
    End Function
    ''' <summary>
    ''' Returns every group row of the scope, sorted by name; Rename uses ParentGroupName from this
    ''' result to walk the subtree.
    ''' </summary>
    Public Shared Function Read(c As SqlConnection, tx As SqlTransaction, doc As Long, kind As Long, service As Guid) As DataTable
        Using cmd = Command(c, tx, "SELECT GroupID,GroupName,ParentGroupName,Version FROM dbo.TblArchiveGroup WHERE DocumentID=@doc AND DocumentType=@kind AND MedicalServiceID=@service ORDER BY GroupName", doc, kind, service) : Using adapter = New SqlDataAdapter(cmd) : Dim groupTable = New DataTable() : adapter.Fill(groupTable) : Return groupTable : End Using : End Using
    End Function
    Public Shared Sub Change(c As SqlConnection, tx As SqlTransaction, doc As Long, kind As Long, service As Guid, user As Long, action As String, name As String, replacement As String, selected As IList(Of SilaArchiveEntry))
        name = Normalize(name) : replacement = Normalize(replacement)
        ' For a child, name is the existing parent and replacement is the bare child label, e.g.
        ' name "A" and replacement " B " become "A / B"; a "/" is refused because " / " separates
        ' path levels.
        If action = "CreateChild" Then
            If String.IsNullOrWhiteSpace(name) OrElse String.IsNullOrWhiteSpace(replacement) OrElse replacement.Contains("/") Then Throw New ArgumentException("اختر المجلد الأب واكتب اسم الفرع دون علامة /.")
            replacement = name & " / " & replacement.Trim()
        End If
        ' Only these actions produce a new group name, so only they go through the reserved-name
        ' and length checks.
        Dim newName = action = "Create" OrElse action = "CreateChild" OrElse action = "Rename" OrElse action = "RenameSingle"
        If newName AndAlso {"*", "كل الملفات", "بدون مجموعة"}.Contains(replacement) Then Throw New ArgumentException("هذا الاسم مخصص لمجموعات النظام؛ اختر اسمًا آخر.")
        If newName Then
            ' Enforces the nvarchar(255) column width and rejects leading or trailing whitespace,
            ' so stored names always compare exactly.
            If String.IsNullOrWhiteSpace(replacement) OrElse replacement.Length > 255 OrElse replacement <> replacement.Trim() Then Throw New ArgumentException("يجب ألا يتجاوز الاسم والمسار 255 حرفًا.")
        End If
        ' Serializes all changes within one scope, e.g. "Velrato:ArchiveGroup:12:3:" followed by
        ' the 32-digit "N" form of the GUID. Because the lock is owned by the transaction, it is
        ' held until the caller commits or rolls back.
        Using cmd = Command(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@lock,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51000,N'المجموعات مشغولة؛ حاول مجددًا.',1;", doc, kind, service) : cmd.Parameters.Add("@lock", SqlDbType.NVarChar, 255).Value = "Velrato:ArchiveGroup:" & doc.ToString() & ":" & kind.ToString() & ":" & service.ToString("N") : cmd.ExecuteNonQuery() : End Using
        ' Excludes files flagged as deleted; every file query below reuses this filter.
        Dim fileScope = "DocumentID=@doc AND DocumentType=@kind AND ISNULL(Del,0)=0"
        Using probe = New SqlCommand("SELECT COL_LENGTH('dbo.TblScanner','MedicalServiceID')", c, tx)
            ' The service filter is added only if TblScanner has a MedicalServiceID column; an
            ' empty GUID maps to NULL there. Without the column, only the empty-service scope can
            ' proceed.
            If Not Convert.IsDBNull(probe.ExecuteScalar()) Then
                fileScope &= If(service = Guid.Empty, " AND MedicalServiceID IS NULL", " AND MedicalServiceID=@service")
            ElseIf service <> Guid.Empty Then
                Throw New InvalidOperationException("أرشيف الخدمة غير جاهز.")
            End If
        End Using
        Dim groupExpr = "CASE WHEN ISNULL(FileGroup,N'')=N'بدون' THEN N'' ELSE ISNULL(FileGroup,N'') END"
        If action = "Create" OrElse action = "CreateChild" Then
            If action = "CreateChild" Then
                ' UPDLOCK and HOLDLOCK keep the parent row from being renamed or deleted until the
                ' insert commits.
                Using parentCheck = Command(c, tx, "SELECT COUNT(*) FROM dbo.TblArchiveGroup WITH(UPDLOCK,HOLDLOCK) WHERE DocumentID=@doc AND DocumentType=@kind AND MedicalServiceID=@service AND GroupName=@parent", doc, kind, service)
                    parentCheck.Parameters.AddWithValue("@parent", name)
                    If CInt(parentCheck.ExecuteScalar()) <> 1 Then Throw New DBConcurrencyException("المجلد الأب لم يعد موجودًا؛ حدّث القائمة.")
                End Using
            End If
            ' A duplicate name violates UX_TblArchiveGroup and fails as a SqlException; top-level
            ' groups get a NULL ParentGroupName.
            Using cmd = Command(c, tx, "INSERT dbo.TblArchiveGroup(DocumentID,DocumentType,MedicalServiceID,GroupName,ParentGroupName,SaveUser) VALUES(@doc,@kind,@service,@new,@parent,@user)", doc, kind, service) : cmd.Parameters.AddWithValue("@new", replacement) : cmd.Parameters.AddWithValue("@user", user) : cmd.Parameters.Add("@parent", SqlDbType.NVarChar, 255).Value = If(action = "CreateChild", CType(name, Object), DBNull.Value) : cmd.ExecuteNonQuery() : End Using
        ElseIf action = "Move" Then
            ' An empty replacement moves files out of every group, so there is no target row to
            ' check.
            If replacement.Length > 0 Then
                Using target = Command(c, tx, "SELECT COUNT(*) FROM dbo.TblArchiveGroup WITH(UPDLOCK,HOLDLOCK) WHERE DocumentID=@doc AND DocumentType=@kind AND MedicalServiceID=@service AND GroupName=@new", doc, kind, service)
                    target.Parameters.AddWithValue("@new", replacement)
                    If CInt(target.ExecuteScalar()) <> 1 Then Throw New DBConcurrencyException("المجموعة المستهدفة غير موجودة؛ أنشئها أو حدّث القائمة.")
                End Using
            End If
            For Each entry In selected.Where(Function(x) x.IDNumber > 0)
                ' Matching on the file's old group as well as its ID makes a stale selection
                ' update zero rows, and that aborts the whole move.
                Using cmd = Command(c, tx, "UPDATE dbo.TblScanner SET FileGroup=@new WHERE " & fileScope & " AND IDNumber=@id AND " & groupExpr & "=@old", doc, kind, service)
                    cmd.Parameters.AddWithValue("@id", entry.IDNumber) : cmd.Parameters.AddWithValue("@old", Normalize(entry.FileGroup)) : cmd.Parameters.AddWithValue("@new", replacement)
                    If cmd.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("تغيّر ملف أو أنه تابع لخدمة طبية؛ حدّث الأرشيف قبل النقل.")
                End Using
                ' Logs one review event for each moved file, describing the change as old group to
                ' new group.
                SilaArchiveReviewStore.RecordEvent(c, tx, doc, kind, service, entry.IDNumber, user, "نقل ملف", (If(String.IsNullOrEmpty(entry.FileGroup), "بدون مجلد", entry.FileGroup)) & " → " & (If(replacement = "", "بدون مجلد", replacement)), 0)
            Next
        Else
            ' The empty name stands for the "no group" bucket, which cannot be renamed or deleted.
            If name.Length = 0 Then Throw New ArgumentException("لا يمكن تعديل مجموعة النظام.")
            If action = "Rename" Then
                Dim names = Read(c, tx, doc, kind, service)
                Dim oldNames As New List(Of String) From {name}
                ' Breadth-first walk: oldNames grows as children of oldNames(depth) are found. The
                ' loop bound is only a cap, since the exit happens once every collected name has
                ' been expanded, e.g. "A" then "A / B" then "A / B / C".
                For depth = 0 To names.Rows.Count
                    If depth >= oldNames.Count Then Exit For
                    For Each row As DataRow In names.Rows
                        If Convert.ToString(row("ParentGroupName")) = oldNames(depth) AndAlso Not oldNames.Contains(CStr(row("GroupName"))) Then oldNames.Add(CStr(row("GroupName")))
                    Next
                Next
                For Each oldName In oldNames
                    ' Each descendant must carry the parent path as a prefix so the prefix can be
                    ' swapped; e.g. renaming "A" to "X" turns "A / B" into "X / B".
                    If oldName <> name AndAlso Not oldName.StartsWith(name & " / ", StringComparison.Ordinal) Then Throw New InvalidOperationException("مسار الفرع غير متسق؛ لم يتم تغيير الملفات.")
                    ' The parent is renamed first, and its RenameSingle re-points children's
                    ' ParentGroupName to the new name. Each child call then re-points its own
                    ' children in the same way.
                    Dim newPath = replacement & oldName.Substring(name.Length) : Change(c, tx, doc, kind, service, user, "RenameSingle", oldName, newPath, selected.Where(Function(x) Normalize(x.FileGroup) = oldName).ToList())
                Next
            Else
                If action = "Delete" Then
                    ' Deletion is allowed only for a group with no child groups and no live files;
                    ' both checks lock the rows they count.
                    Using childCheck = Command(c, tx, "SELECT COUNT(*) FROM dbo.TblArchiveGroup WITH(UPDLOCK,HOLDLOCK) WHERE DocumentID=@doc AND DocumentType=@kind AND MedicalServiceID=@service AND ParentGroupName=@old", doc, kind, service)
                        childCheck.Parameters.AddWithValue("@old", name)
                        If CInt(childCheck.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("يحتوي المجلد على فروع؛ احذف الفروع الفارغة أولًا.")
                    End Using
                    Using filesCheck = Command(c, tx, "SELECT COUNT(*) FROM dbo.TblScanner WITH(UPDLOCK,HOLDLOCK) WHERE " & fileScope & " AND " & groupExpr & "=@old", doc, kind, service)
                        filesCheck.Parameters.AddWithValue("@old", name)
                        If CInt(filesCheck.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("انقل ملفات المجموعة أولًا؛ يمكن حذف المجموعة الفارغة فقط.")
                    End Using
                ElseIf action = "RenameSingle" Then
                    Using snapshot = Command(c, tx, "SELECT IDNumber FROM dbo.TblScanner WITH(UPDLOCK,HOLDLOCK) WHERE " & fileScope & " AND " & groupExpr & "=@old", doc, kind, service)
                        snapshot.Parameters.AddWithValue("@old", name) : Dim expected As New List(Of Long)()
                        Using reader = snapshot.ExecuteReader() : While reader.Read() : expected.Add(reader.GetInt64(0)) : End While : End Using
                        ' The selected IDs must equal the group's current files exactly, with
                        ' order ignored and duplicates counted, or the rename is refused as a
                        ' concurrent change.
                        If Not expected.OrderBy(Function(x) x).SequenceEqual(selected.Where(Function(x) x.IDNumber > 0).Select(Function(x) x.IDNumber).OrderBy(Function(x) x)) Then Throw New DBConcurrencyException("تغيّرت محتويات المجموعة؛ حدّث القائمة.")
                    End Using
                    Using files = Command(c, tx, "UPDATE dbo.TblScanner SET FileGroup=@new WHERE " & fileScope & " AND " & groupExpr & "=@old", doc, kind, service) : files.Parameters.AddWithValue("@old", name) : files.Parameters.AddWithValue("@new", replacement) : files.ExecuteNonQuery() : End Using
                Else
                    Throw New ArgumentException("عملية مجموعة غير معروفة.")
                End If
                ' Delete and rename share one statement shape, and both require exactly one
                ' registry row for the old name.
                Using cmd = Command(c, tx, (If(action = "Delete", "DELETE dbo.TblArchiveGroup", "UPDATE dbo.TblArchiveGroup SET GroupName=@new,EditUser=@user,EditDate=SYSUTCDATETIME()")) & " WHERE DocumentID=@doc AND DocumentType=@kind AND MedicalServiceID=@service AND GroupName=@old", doc, kind, service)
                    cmd.Parameters.AddWithValue("@old", name) : cmd.Parameters.AddWithValue("@new", replacement) : cmd.Parameters.AddWithValue("@user", user) : Dim affected = cmd.ExecuteNonQuery()
                    ' A group can exist only as a FileGroup value on files, with no registry row.
                    ' When such a group is renamed and files were selected, a registry row is
                    ' created under the new name.
                    If affected = 0 AndAlso action = "RenameSingle" AndAlso selected.Any(Function(x) x.IDNumber > 0) Then
                        cmd.CommandText = "INSERT dbo.TblArchiveGroup(DocumentID,DocumentType,MedicalServiceID,GroupName,SaveUser) VALUES(@doc,@kind,@service,@new,@user)" : cmd.ExecuteNonQuery()
                    ElseIf affected <> 1 Then
                        Throw New DBConcurrencyException("تغيّرت المجموعة؛ حدّث القائمة.")
                    End If
                End Using
                If action = "RenameSingle" Then
                    ' Children keep pointing at their parent after it is renamed. Without this
                    ' step, a later Rename walk would not find them.
                    Using child = Command(c, tx, "UPDATE dbo.TblArchiveGroup SET ParentGroupName=@new,EditUser=@user,EditDate=SYSUTCDATETIME() WHERE DocumentID=@doc AND DocumentType=@kind AND MedicalServiceID=@service AND ParentGroupName=@old", doc, kind, service) : child.Parameters.AddWithValue("@old", name) : child.Parameters.AddWithValue("@new", replacement) : child.Parameters.AddWithValue("@user", user) : child.ExecuteNonQuery() : End Using
                End If
            End If
        End If
    End Sub
End Class
