' Handles the web requests that add phone-uploaded files to a record's archive and soft-delete
' archived files. Both requests first resolve the target into an AttachmentRecord and then pass
' DemandAttachmentWrite before changing anything. AttachmentCommit resolves the record from the
' request body through AttachmentRecordOf and LoadAttachmentRecord, then matches the upload
' token's stored row against that record. AttachmentDelete starts from a stored TblScanner row and
' maps its DocumentType and DocumentID back to a family through AttachmentRecordOfFile. Every
' query runs on the caller's connection and transaction, so one failure rejects the whole request.
Option Explicit On
Option Strict On

Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' The record and write rights are settled before the token is read, so a token is only looked
    ''' at for a document the user may change. Both an unknown token and a token for another target
    ''' produce the same WEB_DOCUMENT_CHANGED rejection.
    ''' </summary>
    Private Shared Function AttachmentCommit(c As SqlConnection, tx As SqlTransaction,
                                      user As WebUser, body As JObject) As Outcome
        Allow(body, "", "version", "client_time", "family", "sheet_id", "document_id", "token")
        Dim record As AttachmentRecord = AttachmentRecordOf(c, tx, user, body)
        DemandAttachmentWrite(user, record, "archive.file.create")
        ' The token text is capped at 43 characters and must match AttachmentTokenPattern before
        ' it is hashed and used in any query.
        Dim token As String = Text(body, "token", 43, "token")
        If Not AttachmentTokenPattern.IsMatch(token) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "token")
        ' The token row is found by the hash of the token, not by its text, and the hash is bound
        ' as a Binary(32) parameter.
        Dim hash() As Byte = SilaArchivePhoneUpload.HashOf(token)
        Dim rows As DataTable
        Using cmd = VelratoStoreRepository.Cmd(c, tx,
            "SELECT UserNo,DocumentType,DocumentID,SourceKey FROM sila_web.ArchiveUploadToken WHERE TokenHash=@h")
            cmd.Parameters.Add("@h", SqlDbType.Binary, 32).Value = CObj(hash)
            rows = New DataTable()
            Using ad = New SqlDataAdapter(cmd) : ad.Fill(rows) : End Using
        End Using
        ' No row or more than one row is treated as a changed document rather than a missing one.
        If rows.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "token")
        Dim tokenRow As DataRow = rows.Rows(0)
        ' The token must have been issued to this same user, for the same archive type and ID,
        ' with an ordinal-equal source key. A DBNull SourceKey converts to an empty string before
        ' the comparison.
        If Convert.ToInt64(tokenRow("UserNo"), Globalization.CultureInfo.InvariantCulture) <> user.UserNo OrElse
                Convert.ToInt64(tokenRow("DocumentType"), Globalization.CultureInfo.InvariantCulture) <> record.ArchiveType OrElse
                Convert.ToInt64(tokenRow("DocumentID"), Globalization.CultureInfo.InvariantCulture) <> record.ArchiveID OrElse
                Not String.Equals(Convert.ToString(tokenRow("SourceKey"), Globalization.CultureInfo.InvariantCulture), record.SourceKey, StringComparison.Ordinal) Then
            Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "token")
        End If
        ' For CRM activities, this records the highest live scanner IDNumber before ingesting, so
        ' the first row above it afterwards is a new file. For example, an existing maximum of 40
        ' and new files 41 and 42 leads to 41 being chosen. With no rows, ISNULL yields 0.
        Dim fileMark As Long = 0
        If record.Family = "crmactivity" Then
            Dim maxMark As Object = VelratoStoreRepository.Scalar(c, tx,
                "SELECT ISNULL(MAX(s.IDNumber),0) FROM dbo.TblScanner s " &
                "WHERE s.DocumentType=@t AND s.DocumentID=@d AND ISNULL(s.Del,0)=0",
                "@t", record.ArchiveType, "@d", record.ArchiveID)
            If maxMark IsNot Nothing AndAlso Not IsDBNull(maxMark) Then
                fileMark = Convert.ToInt64(maxMark, Globalization.CultureInfo.InvariantCulture)
            End If
        End If
        ' Ingest and Close receive the connection string and the token rather than c and tx.
        ' Ingest returns the IDs of the files it added, and those IDs drive the photo link, the
        ' payload and the history text.
        Dim fileIDs As List(Of String) = SilaArchivePhoneUpload.Ingest(user.ConnectionString, token)
        SilaArchivePhoneUpload.Close(user.ConnectionString, token)
        ' The photo link is tried only when at least one file came in and a new scanner row is
        ' found above fileMark.
        If record.Family = "crmactivity" AndAlso fileIDs.Count > 0 Then
            Dim photoID As Object = VelratoStoreRepository.Scalar(c, tx,
                "SELECT TOP(1) s.IDNumber FROM dbo.TblScanner s " &
                "WHERE s.DocumentType=@t AND s.DocumentID=@d AND ISNULL(s.Del,0)=0 AND s.IDNumber>@m " &
                "ORDER BY s.IDNumber",
                "@t", record.ArchiveType, "@d", record.ArchiveID, "@m", fileMark)
            If photoID IsNot Nothing AndAlso Not IsDBNull(photoID) Then
                ' The update runs only if TblCrmVisit and its PhotoFileID column exist. It fills
                ' only a null PhotoFileID, so a visit that already has a photo keeps it.
                VelratoStoreRepository.Exec(c, tx,
                    "IF OBJECT_ID(N'dbo.TblCrmVisit',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblCrmVisit',N'PhotoFileID') IS NOT NULL " &
                    "UPDATE dbo.TblCrmVisit SET PhotoFileID=@f WHERE ActivityId=@a AND PhotoFileID IS NULL",
                    "@f", Convert.ToInt64(photoID, Globalization.CultureInfo.InvariantCulture), "@a", record.ArchiveID)
            End If
        End If
        ' Failed uploads are counted by the same token hash and reported next to the ingested IDs,
        ' for example {"files":["41","42"],"failed":1}.
        Dim failed As Integer
        Using cmd2 = VelratoStoreRepository.Cmd(c, tx, "SELECT COUNT(*) FROM sila_web.ArchiveUpload WHERE TokenHash=@h AND State='failed'")
            cmd2.Parameters.Add("@h", SqlDbType.Binary, 32).Value = CObj(hash)
            failed = Convert.ToInt32(cmd2.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
        Dim payload As New JObject(New JProperty("files", New JArray(fileIDs.Select(Function(n) CObj(n)).ToArray())),
            New JProperty("failed", failed))
        ' The file names lead the history text only when there are any. NoSideEffects is true
        ' exactly when nothing was ingested. HistoryDocumentID carries the archive ID while
        ' DocumentID stays 0.
        Dim fileNames As String = String.Join("، ", fileIDs)
        Return New Outcome With {
            .State = "done", .Posted = True, .SheetID = record.ArchiveType, .DocumentID = 0L,
            .HistoryDocumentID = record.ArchiveID, .NoSideEffects = fileIDs.Count = 0,
            .HistoryText = "إضافة مستند للأرشيف",
            .HistoryWasf = Clip((If(fileNames = "", "", fileNames & " — ")) & record.Title & " — من سيلا ويب", 1000),
            .ResultCode = "attachment.files",
            .ResultJson = payload.ToString(Newtonsoft.Json.Formatting.None)}
    End Function

    ''' <summary>
    ''' Each step can reject the request: first the inputs, then the locked scanner row, then the
    ''' record and rights, then the derived data and the soft delete.
    ''' </summary>
    Private Shared Function AttachmentDelete(c As SqlConnection, tx As SqlTransaction,
                                      user As WebUser, body As JObject) As Outcome
        Allow(body, "", "version", "client_time", "file_id", "reason")
        Dim fileID As Integer = Id(body, "file_id", "file_id", True)
        ' file_id is required, and zero or negative values are rejected with WEB_ID_INVALID.
        If fileID <= 0 Then Throw New SilaWebRejection("WEB_ID_INVALID", "file_id")
        Dim reason As String = Text(body, "reason", 500, "reason")
        ' A reason is required. It is capped at 500 characters and may not be empty.
        If reason = "" Then Throw New SilaWebRejection("WEB_TEXT_INVALID", "reason")
        ' COL_LENGTH returns NULL when the column is absent. In that case a NULL uniqueidentifier
        ' is selected under the same name, so the MedicalServiceID check below works on both
        ' schemas.
        Dim hasService As Boolean = Not IsDBNull(VelratoStoreRepository.Scalar(c, tx,
            "SELECT COL_LENGTH('dbo.TblScanner','MedicalServiceID')"))
        ' UPDLOCK with HOLDLOCK keeps this row locked until the transaction ends, so the later
        ' UPDATE acts on the row that was checked here.
        Dim rows As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT s.IDNumber,s.DocumentType,s.DocumentID,s.FileName" &
            If(hasService, ",s.MedicalServiceID", ",CAST(NULL AS uniqueidentifier) MedicalServiceID") &
            " FROM dbo.TblScanner s WITH(UPDLOCK,HOLDLOCK) WHERE s.IDNumber=@f AND ISNULL(s.Del,0)=0",
            "@f", fileID)
        If rows.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "file_id")
        Dim row As DataRow = rows.Rows(0)
        ' Files tied to a medical service cannot be deleted through this request.
        If Not IsDBNull(row("MedicalServiceID")) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "file_id")
        ' The record is rebuilt from the stored type and ID, not from request input, so the rights
        ' checks apply to the document the file really belongs to.
        Dim record As AttachmentRecord = AttachmentRecordOfFile(c, tx, user,
            Convert.ToInt64(row("DocumentType"), Globalization.CultureInfo.InvariantCulture),
            Convert.ToInt64(row("DocumentID"), Globalization.CultureInfo.InvariantCulture), fileID)
        DemandAttachmentWrite(user, record, "archive.file.delete")
        ' A file with no stored name gets a generated one for the history text, for example file
        ' 17 becomes "مستند 17.png".
        Dim fileName As String = If(IsDBNull(row("FileName")), "مستند " & fileID.ToString(Globalization.CultureInfo.InvariantCulture) & ".png",
            Convert.ToString(row("FileName"), Globalization.CultureInfo.InvariantCulture))
        ' Derived data is removed inside the same transaction before the row is marked deleted, so
        ' a failure in the update undoes it.
        SilaArchiveCenterSchema.DeleteDerived(c, tx, 0, record.ArchiveID, record.ArchiveType, fileID)
        ' The update repeats the document, the kind and the not-deleted filter. Any affected count
        ' other than one rejects the request and rolls back the derived deletion.
        Using cmd = VelratoStoreRepository.Cmd(c, tx,
            "UPDATE dbo.TblScanner SET Del=1,DelNote=@reason,DeleteUser=@user,DeleteDate=CAST(GETDATE() AS date)," &
            "DeleteTime=CAST(GETDATE() AS time) " &
            "WHERE IDNumber=@f AND DocumentID=@doc AND DocumentType=@kind AND ISNULL(Del,0)=0",
            "@reason", reason, "@user", user.UserNo, "@f", fileID, "@doc", record.ArchiveID, "@kind", record.ArchiveType)
            If cmd.ExecuteNonQuery() <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "file_id")
        End Using
        Return New Outcome With {
            .State = "done", .Posted = True, .SheetID = record.ArchiveType, .DocumentID = 0L,
            .HistoryDocumentID = record.ArchiveID, .HistoryText = "حذف من الأرشيف",
            .HistoryWasf = Clip("حذف الملف «" & fileName & "» — " & record.Title & " — السبب: " & reason & " — من سيلا ويب", 1000),
            .ResultCode = "attachment.deleted"}
    End Function

    ''' <summary>
    ''' The license is checked first, and any exception from FormAccess counts as no license. Next
    ''' comes the per-action permission, and then the lock flag set by LoadAttachmentRecord.
    ''' </summary>
    Private Shared Sub DemandAttachmentWrite(user As WebUser, record As AttachmentRecord, permissionKey As String)
        Dim allowed As Boolean
        Try
            allowed = GlobalVariables.FormAccess(AttachmentLicense, False)
        Catch
            allowed = False
        End Try
        If Not allowed Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Demand(user, permissionKey, "kind")
        If record.Locked Then Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
    End Sub

    ''' <summary>
    ''' Account, item-source, CRM-activity and party targets are chart families: for these, sheet_id
    ''' is optional and must be 0. Every other family needs a positive sheet_id. For example,
    ''' "account" with sheet_id 5 is rejected on sheet_id. When document_id is also invalid, the
    ''' rejection names document_id first.
    ''' </summary>
    Private Shared Function AttachmentRecordOf(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                        body As JObject) As AttachmentRecord
        Dim family As String = Text(body, "family", 20, "family")
        If Not AttachmentFamilies.Contains(family) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "family")
        Dim chartFamily As Boolean = family = "account" OrElse family = AttachmentItemSource OrElse
            family = "crmactivity" OrElse family = "party"
        Dim sheetId As Integer = Id(body, "sheet_id", "sheet_id", Not chartFamily)
        Dim documentId As Integer = Id(body, "document_id", "document_id", True)
        If documentId <= 0 OrElse (Not chartFamily AndAlso sheetId <= 0) OrElse (chartFamily AndAlso sheetId <> 0) Then
            Throw New SilaWebRejection("WEB_ID_INVALID", If(documentId <= 0, "document_id", "sheet_id"))
        End If
        Return LoadAttachmentRecord(c, tx, user, family, sheetId, documentId)
    End Function

    ''' <summary>
    ''' Archive types are mapped back to families. Item and party files also need exactly one
    ''' TblArchiveSourceLink row with the matching source key. Any other type is treated as a sheet
    ''' ID, and the sheet's DocumentType decides the family.
    ''' </summary>
    Private Shared Function AttachmentRecordOfFile(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                            archiveType As Long, archiveId As Long,
                                            fileId As Integer) As AttachmentRecord
        Dim record As AttachmentRecord
        If archiveType = AttachmentAccountType Then
            record = LoadAttachmentRecord(c, tx, user, "account", 0, CInt(archiveId))
        ElseIf archiveType = AttachmentItemType Then
            If Not ObjectExists(c, tx, "dbo.TblArchiveSourceLink") OrElse
                    CountOf(c, tx,
                        "SELECT COUNT(*) FROM dbo.TblArchiveSourceLink WHERE FileID=@f AND SourceKey=@k",
                        "@f", fileId, "@k", AttachmentItemSource) <> 1 Then
                Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "file_id")
            End If
            record = LoadAttachmentRecord(c, tx, user, AttachmentItemSource, 0, CInt(archiveId))
        ElseIf archiveType = SilaCrmDesktop.ArchiveType("Activity") Then
            record = LoadAttachmentRecord(c, tx, user, "crmactivity", 0, CInt(archiveId))
        ElseIf archiveType = 55555555L Then
            If Not ObjectExists(c, tx, "dbo.TblArchiveSourceLink") OrElse
                    CountOf(c, tx,
                        "SELECT COUNT(*) FROM dbo.TblArchiveSourceLink WHERE FileID=@f AND SourceKey=@k",
                        "@f", fileId, "@k", "party") <> 1 Then
                Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "file_id")
            End If
            record = LoadAttachmentRecord(c, tx, user, "party", 0, CInt(archiveId))
        Else
            Dim sheetType As Object = VelratoStoreRepository.Scalar(c, tx,
                "SELECT DocumentType FROM dbo.TblSheet WHERE SheetID=@s", "@s", archiveType)
            If sheetType Is Nothing OrElse IsDBNull(sheetType) Then
                Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "file_id")
            End If
            Dim kind As Integer = Convert.ToInt32(sheetType, Globalization.CultureInfo.InvariantCulture)
            ' For sheet kind 11 the stored archive ID is a QaidID. It is turned into the journal's
            ' DocumentID through TblQaidNo before loading, because LoadAttachmentRecord expects a
            ' DocumentID for journals.
            If kind = 11 Then
                Dim qaidDoc As Object = VelratoStoreRepository.Scalar(c, tx,
                    "SELECT TOP(1) DocumentID FROM dbo.TblQaidNo WHERE QaidID=@q AND DocumentType=@s",
                    "@q", archiveId, "@s", archiveType)
                If qaidDoc Is Nothing OrElse IsDBNull(qaidDoc) Then
                    Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "file_id")
                End If
                record = LoadAttachmentRecord(c, tx, user, "journal", CInt(archiveType),
                    Convert.ToInt32(qaidDoc, Globalization.CultureInfo.InvariantCulture))
            Else
                ' FinancialTxnKind maps to financialtxn, the listed kinds map to the receipt
                ' family, and every other kind maps to the invoice family.
                Dim family As String = If(kind = FinancialTxnKind, "financialtxn",
                    If({8, 9, 12, 19, 20, 21}.Contains(kind), LockFamilyReceipt, LockFamilyInvoice))
                record = LoadAttachmentRecord(c, tx, user, family, CInt(archiveType), CInt(archiveId))
            End If
        End If
        ' The loaded record must point back at the same type and ID the file was stored under.
        ' Otherwise the file is reported as not found, for example when a journal's QaidID no
        ' longer matches.
        If record.ArchiveType <> archiveType OrElse record.ArchiveID <> archiveId Then
            Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "file_id")
        End If
        Return record
    End Function

    ''' <summary>
    ''' The four chart families return early after their own existence and permission checks. Sheet
    ''' families pass the book-group check, load the header row, then check branch visibility,
    ''' permission and owner or manager before building the title.
    ''' </summary>
    Private Shared Function LoadAttachmentRecord(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                          family As String, sheetId As Integer,
                                          documentId As Integer) As AttachmentRecord
        Dim row As DataRow, permissionKey As String, resourceKey As String, docNo As String = ""
        Dim record As New AttachmentRecord() With {.Family = family, .SheetID = sheetId, .DocumentID = documentId}
        If family = "crmactivity" Then
            Dim label As String = ""
            RunAsWebUser(c, tx, user, user.ConnectionString,
                Sub() label = CStr(SilaCrmDesktop.CreateService().Read("Activity", documentId)("Name")),
                "WEB_CRM_UNAVAILABLE")
            ' The CRM archive type comes from SilaCrmDesktop, and the activity's Name becomes the
            ' title.
            record.ArchiveType = SilaCrmDesktop.ArchiveType("Activity")
            record.ArchiveID = documentId
            record.Title = label
            Return record
        End If
        If family = "party" Then
            ' A missing right gives the same WEB_DOCUMENT_NOT_FOUND as a missing or deleted party
            ' row.
            If Not user.Can("accountcards.party.access") Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            Dim partyRows As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT ISNULL(PartyName,N'') PartyName FROM dbo.TblParty WHERE PartyID=@d AND ISNULL(Del,0)=0",
                "@d", documentId)
            If partyRows.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            ' The party archive type is the same constant that AttachmentRecordOfFile checks for.
            record.ArchiveType = 55555555L
            record.ArchiveID = documentId
            record.SourceKey = "party"
            record.Title = "بطاقة " & TextOf(partyRows.Rows(0), "PartyName")
            Return record
        End If
        If family = "account" Then
            Dim accountRows As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT ISNULL(TreeNum,N'') TreeNum,ISNULL(TreeName,N'') TreeName " &
                "FROM dbo.TblTree WHERE TreeID=@a AND ISNULL(Del,0)<>1 AND ISNULL(HideTree,0)=0", "@a", documentId)
            If accountRows.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            ' An account is reachable with the chart permission or with the permission of any card
            ' kind attached to it.
            Dim accountKinds As List(Of CardKind) = SilaWebRequests.AccountKinds(c, tx, documentId, False, False, False)
            If Not user.Can(ChartPermission) AndAlso
                    Not accountKinds.Any(Function(k) user.Can(k.Permission)) Then
                Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            End If
            record.ArchiveType = AttachmentAccountType
            record.ArchiveID = documentId
            record.Title = "بيانات حساب " & TextOf(accountRows.Rows(0), "TreeName")
            Return record
        End If
        If family = AttachmentItemSource Then
            ' The item must exist, be live and visible, and pass StandardItemFilter for this
            ' connection.
            If Not user.Can("inventory.item.access") Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            Dim itemRows As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT ISNULL(i.ItemName,N'') ItemName FROM dbo.TblItem i " &
                "WHERE i.ItemID=@i AND ISNULL(i.Del,0)=0 AND ISNULL(i.HideItem,0)=0" &
                SilaItemMasterQueryHelper.StandardItemFilter(user.ConnectionString, "i"), "@i", documentId)
            If itemRows.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            record.ArchiveType = AttachmentItemType
            record.ArchiveID = documentId
            record.SourceKey = AttachmentItemSource
            record.Title = "بيانات صنف " & TextOf(itemRows.Rows(0), "ItemName")
            Return record
        End If
        ' Only sheet families reach this point. The sheet must be assigned to one of the user's
        ' groups.
        DemandAttachmentBook(c, tx, user, sheetId)
        If family = LockFamilyInvoice Then
            row = AttachmentHeader(c, tx, "SELECT f.*,s.DocumentType AS FormType,s.SheetName AS BookName FROM dbo.TblFatora f " &
                "JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@d AND f.DocumentType=@s AND ISNULL(f.Del,0)<>1",
                sheetId, documentId)
            DemandBranchVisible(c, tx, user, row)
            DemandInvoiceVisible(c, tx, user, row)
            permissionKey = SilaPermissionCatalog.DocumentPermissionKey(CLng(NumberOf(row, "FormType")), "access")
            resourceKey = If(permissionKey = "", "", ResourceOf(permissionKey))
            Dim qaid As Long = CLng(NumberOf(row, "QaidID"))
            ' An invoice counts as locked when its linked journal has a nonzero QaidDon. With no
            ' journal (QaidID 0), it is never locked.
            record.Locked = qaid > 0 AndAlso CountOf(c, tx,
                "SELECT COUNT(*) FROM dbo.TblQaidNo WHERE QaidID=@q AND ISNULL(QaidDon,0)<>0", "@q", qaid) > 0
            record.ArchiveType = sheetId : record.ArchiveID = documentId
        ElseIf family = LockFamilyReceipt Then
            row = AttachmentHeader(c, tx, "SELECT e.*,s.DocumentType AS FormType,s.SheetName AS BookName FROM dbo.TblEsal e " &
                "JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType WHERE e.EsalID=@d AND e.DocumentType=@s AND ISNULL(e.Del,0)<>1",
                sheetId, documentId)
            Dim formType As Integer = CInt(NumberOf(row, "FormType"))
            DemandBranchVisible(c, tx, user, row)
            DemandReceiptVisible(c, tx, user, row, formType)
            permissionKey = SilaPermissionCatalog.ReceiptPermissionKey(formType, "access")
            resourceKey = If(permissionKey = "", "", ResourceOf(permissionKey))
            record.ArchiveType = sheetId : record.ArchiveID = documentId
        ElseIf family = "journal" Then
            row = AttachmentHeader(c, tx, "SELECT n.*,s.DocumentType AS FormType,s.SheetName AS BookName FROM dbo.TblQaidNo n " &
                "JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType AND s.DocumentType=11 " &
                "WHERE n.DocumentID=@d AND n.DocumentType=@s AND ISNULL(n.Del,0)<>1", sheetId, documentId)
            DemandBranchVisible(c, tx, user, row)
            ' An empty permission key leads to the WEB_KIND_NOT_AVAILABLE rejection further down.
            permissionKey = If(SilaPermissionCatalog.Find("accounting.journal.access") IsNot Nothing, "accounting.journal.access", "")
            resourceKey = "accounting.journal"
            Dim qaidId As Long = CLng(NumberOf(row, "QaidID"))
            If qaidId <= 0 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            ' Journal archives are keyed by QaidID rather than by the requested DocumentID, and a
            ' nonpositive QaidID counts as not found.
            record.ArchiveType = sheetId : record.ArchiveID = qaidId
        Else
            row = AttachmentHeader(c, tx, "SELECT f.*,s.DocumentType AS FormType,s.SheetName AS BookName FROM dbo.TblFinancialTxn f " &
                "JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType AND s.DocumentType=25 " &
                "WHERE f.FinancialTxnID=@d AND f.DocumentType=@s AND ISNULL(f.Del,0)=0", sheetId, documentId)
            DemandBranchVisible(c, tx, user, row)
            permissionKey = "accounting.financialtxn.access"
            If SilaPermissionCatalog.Find(permissionKey) Is Nothing Then permissionKey = ""
            resourceKey = "accounting.financialtxn"
            record.ArchiveType = sheetId : record.ArchiveID = documentId
        End If
        ' A kind without a permission key is unavailable. A user without the right sees the
        ' document as not found.
        If permissionKey = "" Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
        If Not user.Can(permissionKey) Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        ' The saving user recorded in the header row is checked against the owner-or-manager rule
        ' for the resource.
        DemandOwnerOrManager(user, CLng(NumberOf(row, "SaveUser")), resourceKey)
        docNo = TextOf(row, "DocumentNo")
        ' The document number is used when present and the ID otherwise. For example, book "X", an
        ' empty DocumentNo and ID 12 give "X رقم 12".
        record.Title = TextOf(row, "BookName") & " رقم " & If(docNo = "", documentId.ToString(Globalization.CultureInfo.InvariantCulture), docNo)
        Return record
    End Function

    Private Shared Function AttachmentHeader(c As SqlConnection, tx As SqlTransaction, sql As String,
                                      sheetId As Integer, documentId As Integer) As DataRow
        Dim table As DataTable = VelratoStoreRepository.Table(c, tx, sql, "@d", documentId, "@s", sheetId)
        If table.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        Return table.Rows(0)
    End Function

    ''' <summary>
    ''' The sheet counts as granted when it is linked to the user's primary group (if above 0) or to
    ''' any group of the user's security roles.
    ''' </summary>
    Private Shared Sub DemandAttachmentBook(c As SqlConnection, tx As SqlTransaction, user As WebUser, sheetId As Integer)
        If CountOf(c, tx,
                "SELECT COUNT(*) FROM dbo.TblGroupAndSheet g WHERE g.SheetID=@s AND g.GroupNo IN(" &
                "SELECT u.GroupNo FROM dbo.TblUser u WHERE u.UserNo=@u AND ISNULL(u.GroupNo,0)>0 " &
                "UNION SELECT x.GroupNo FROM dbo.TblUserSecurityRole x WHERE x.UserNo=@u)", "@s", sheetId,
            "@u", user.UserNo) = 0 Then
            Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        End If
    End Sub

    ''' <summary>
    ''' Text is cut to the first length characters, for example 1200 characters become the first
    ''' 1000.
    ''' </summary>
    Private Shared Function Clip(value As String, length As Integer) As String
        Return If(value.Length <= length, value, value.Substring(0, length))
    End Function

End Class
