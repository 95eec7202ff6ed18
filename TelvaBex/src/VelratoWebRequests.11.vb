Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

#Region "Accounts pane cards"

    ''' <summary>The outcome of a card edit: the applied and pending fields are recorded with
    ''' the offline capture, and the edit awaits approval while any reason is left.</summary>
    Private Shared Function CardOutcome(ByVal c As SqlClient.SqlConnection,
                                        ByVal tx As SqlClient.SqlTransaction,
                                        ByVal offline As OfflineCapture,
                                        ByVal run As CardRun,
                                        ByVal table As String, ByVal idColumn As String) As Outcome
        ' Any reason left keeps the edit awaiting approval and unposted.
        Dim r As New Outcome With {.SheetID = 0, .DocumentID = run.CardId, .DocumentNo = run.Number,
                                   .NoSideEffects = True,
                                   .State = If(run.Reasons.Count > 0, "awaiting_approval", "done"),
                                   .Posted = (run.Reasons.Count = 0)}
        Dim applied As New JArray, pending As New JArray
        For Each v As String In run.Applied : applied.Add(v) : Next
        For Each v As String In run.Pending : pending.Add(v) : Next
        CompleteOffline(c, tx, offline, table, idColumn, run.CardId, 0,
                        run.Reasons, r, New JObject(New JProperty("card",
                        New JObject(New JProperty("applied", applied), New JProperty("pending", pending)))))
        ' The result code is set only when nothing waits. It reads "unchanged" when no field was
        ' applied.
        If run.Reasons.Count = 0 Then r.ResultCode = If(run.Applied.Count = 0, "unchanged", "updated")
        Return r
    End Function

#End Region

#Region "Desktop account record edit"

    ''' <summary>The account-card screen's edit handler: a partial update from the open account
    ''' card, sent through the offline envelope; a replayed envelope returns its first outcome.</summary>
    Private Shared Function DesktopAccountEdit(ByVal c As SqlClient.SqlConnection,
                                               ByVal tx As SqlClient.SqlTransaction,
                                               ByVal request As DataRow,
                                               ByVal user As WebUser,
                                               ByVal body As JObject) As Outcome
        Allow(body, "", {"version", "client_time",
                         "account_id", "stopped_before", "changes", "offline"})
        Dim offline = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, request, offline)
        ' A replayed envelope returns the outcome recorded for it, so no change is applied twice.
        Dim replay = OfflineDuplicate(c, tx, request, offline, "account", 0)
        If replay IsNot Nothing Then Return replay
        Dim run As New CardRun
        ApplyAccountEdit(c, tx, user, body, run)
        Return CardOutcome(c, tx, offline, run, "TblTree", "TreeID")
    End Function

    ''' <summary>The change engine of the account card. The row is locked then re-read; a
    ''' deleted account, or one the user has no right to edit, holds every change pending. A
    ''' stopped account holds them too, unless the user saw it stopped or changes its hide flag.
    ''' A changed hide flag is carried down to the accounts under it.</summary>
    Private Shared Sub ApplyAccountEdit(ByVal c As SqlClient.SqlConnection,
                                        ByVal tx As SqlClient.SqlTransaction,
                                        ByVal user As WebUser,
                                        ByVal body As JObject, ByVal run As CardRun)
        Dim acc = Id(body, "account_id", "account_id", True)
        ' Zero or a negative id is refused.
        If acc <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "account_id")
        run.CardId = acc
        Dim parsed = CardChanges(body, "changes", "", AccountCardFields, Nothing)
        ' An empty change list refuses the envelope rather than recording an unchanged edit.
        If parsed.Count = 0 Then Throw New SilaWebRejection("WEB_NOTHING_TO_UPDATE", "")
        ' Only changes whose field has a column are written here or listed as pending on a hold.
        Dim existing = parsed.Where(Function(ch) ch.Field.Column <> "").ToList
        ' UPDLOCK with HOLDLOCK keeps the row locked until the transaction ends, so the before
        ' values compared below cannot change between this read and the UPDATE.
        Dim rows = VelratoStoreRepository.Table(c, tx,
            "SELECT t.* FROM dbo.TblTree t WITH(UPDLOCK,HOLDLOCK) WHERE t.TreeID=@a", "@a", acc)
        ' A missing row or a nonzero Del holds every change and writes nothing.
        If rows.Rows.Count <> 1 OrElse NumberOf(rows.Rows(0), "Del") <> 0 Then
            run.Pending.AddRange(existing.Select(Function(ch) ch.Field.Key))
            run.Reasons.Add(New SilaWebRejection(DesktopCardDeletedCode, "account_id"))
            Return
        End If
        Dim row = rows.Rows(0)
        ' The edit is held when the user lacks the card-edit right. It is also held when the user
        ' lacks the chart permission and the account is a middle level (no card leaf of any kind).
        If Not CardEditRight(c, tx, user) _
            OrElse (Not user.Can(ChartPermission) AndAlso
                    Not AccountKinds(c, tx, acc, False, False, True).Any()) Then
            run.Pending.AddRange(existing.Select(Function(ch) ch.Field.Key))
            run.Reasons.Add(New SilaWebRejection(DesktopCardNoRightCode, "account_id"))
            Return
        End If
        run.Number = TextOf(row, "TreeNum")
        run.Name = TextOf(row, "TreeName")
        ' Force skips this hold. A stopped account still takes the edit when the client saw it
        ' stopped or the edit changes the hide flag itself.
        If Not run.Force AndAlso NumberOf(row, "HideTree") <> 0 _
            AndAlso Not CardStoppedBefore(body) _
            AndAlso Not parsed.Any(Function(ch) ch.Field.Key = "hidden") Then
            run.Pending.AddRange(existing.Select(Function(ch) ch.Field.Key))
            run.Reasons.Add(New SilaWebRejection(DesktopCardStoppedCode, "account_id"))
            Return
        End If
        Dim sets As New List(Of String)
        Dim args As New List(Of Object) From {"@a", acc}
        Dim newHide As Integer = -1
        For Each ch In existing
            ' A column missing from the table refuses the whole request, not just this field.
            If Not row.Table.Columns.Contains(ch.Field.Column) Then _
                Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", ch.Field.Key)
            ' A blank or whitespace-only name refuses the whole request before any comparison.
            If ch.Field.Key = "name" AndAlso ch.NewText.Trim = "" _
                Then Throw New SilaWebRejection("WEB_ACCOUNT_NAME_REQUIRED", "name")
            ' Result 1 writes the field and result 2 holds it for approval with its caption. Any
            ' other result leaves the field out of both lists.
            Select Case CardDecide(CardStoredText(ch.Field, row(ch.Field.Column)),
                                   ch.OldText, ch.NewText, run.Force)
                Case 1
                    ' The parameter name comes from the count before the add, so each name is
                    ' unique. For example, the third applied field becomes @p2.
                    Dim p = "@p" & sets.Count.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    sets.Add("[" & ch.Field.Column & "]=" & p)
                    args.Add(p) : args.Add(CardColumnValue(ch.Field, ch.NewText))
                    run.Applied.Add(ch.Field.Key)
                    ' -1 means the hide flag is unchanged. Only the exact text "1" hides, and any
                    ' other value shows.
                    If ch.Field.Key = "hidden" Then newHide = If(ch.NewText = "1", 1, 0)
                    If ch.Field.Key = "name" Then run.Name = ch.NewText.Trim()
                Case 2
                    run.Pending.Add(ch.Field.Key) : run.Changed.Add(ch.Field.Caption)
            End Select
        Next
        ' The edit stamp, the history entry and the cache clear run only when at least one field
        ' was written.
        If sets.Count > 0 Then
            sets.Add("EditUser=@u") : sets.Add("EditDate=@d") : sets.Add("EditTime=@tm")
            args.AddRange(New Object() {"@u", user.UserNo, "@d", DateTime.Today,
                                        "@tm", DateTime.Now.TimeOfDay})
            VelratoStoreRepository.Exec(c, tx,
                "UPDATE dbo.TblTree SET " & String.Join(",", sets) & " WHERE TreeID=@a",
                args.ToArray())
            If newHide >= 0 Then
                Dim child = CInt(NumberOf(row, "TreeLevel")) + 1
                ' The column name is built into the SQL text, so only child levels 1 to 10 are
                ' used, and only when ViewTree has that column. For example, an account at
                ' TreeLevel 3 gives child 4, and every row whose TreeID_4 equals this account
                ' takes the new hide flag.
                If child >= 1 AndAlso child <= 10 AndAlso
                   CountOf(c, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.ViewTree',N'TreeID_" &
                                  child.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                                  "') IS NULL THEN 0 ELSE 1 END") = 1 Then _
                    VelratoStoreRepository.Exec(c, tx,
                        "UPDATE dbo.TblTree SET HideTree=@h WHERE TreeID IN (SELECT TreeID " &
                        "FROM dbo.ViewTree WHERE TreeID_" & child.ToString(
                        System.Globalization.CultureInfo.InvariantCulture) & "=@a)",
                        "@h", newHide, "@a", acc)
            End If
            CardHistory(c, tx, run, user.UserNo, "تعديل حساب",
                        "تعديل بيانات الحساب [ " & run.Number & " - " & run.Name & " ]")
            SilaAccountClassService.ClearCache()
        End If
        CardCloseReasons(run)
    End Sub

#End Region

#Region "Desktop item record edit"

    ''' <summary>The item-card screen's edit handler, in the same manner as the account card's:
    ''' a partial update from the open card, sent through the offline envelope. A change of
    ''' category may point at a category created in the same offline batch through the
    ''' category-ref field.</summary>
    Private Shared Function DesktopItemEdit(ByVal c As SqlClient.SqlConnection,
                                            ByVal tx As SqlClient.SqlTransaction,
                                            ByVal request As DataRow,
                                            ByVal user As WebUser,
                                            ByVal body As JObject,
                                            ByVal connectionString As String) As Outcome
        Allow(body, "", {"version", "client_time",
                         "item_id", "stopped_before", "changes", "units", "barcodes",
                         "offline", "category_ref", "slabs"})
        Dim offline = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, request, offline)
        Dim replay = OfflineDuplicate(c, tx, request, offline, "item", 0)
        If replay IsNot Nothing Then Return replay
        ' This runs before the edit is applied, so the category change already carries the
        ' resolved id.
        DesktopItemEditCategoryRef(c, tx, request, body)
        Dim run As New CardRun
        ApplyItemEdit(c, tx, user, body, run, connectionString)
        Return CardOutcome(c, tx, offline, run, "TblItem", "ItemID")
    End Function

    ''' <summary>Redirect the category_ref field of an item edit to the category field of its
    ''' changes, as the resolved id of a category created in the same offline batch. A ref that
    ''' is not a request id, or has no matching category field, refuses the envelope.</summary>
    Private Shared Sub DesktopItemEditCategoryRef(ByVal c As SqlClient.SqlConnection,
                                                  ByVal tx As SqlClient.SqlTransaction,
                                                  ByVal request As DataRow,
                                                  ByVal body As JObject)
        Dim ref = body("category_ref")
        If ref Is Nothing OrElse ref.Type = JTokenType.Null Then Return
        Dim requestId As Guid
        If ref.Type <> JTokenType.String OrElse
           Not Guid.TryParse(CStr(ref), requestId) _
            Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "category_ref")
        Dim hook As JObject = Nothing
        Dim changes = TryCast(body("changes"), JArray)
        If changes IsNot Nothing Then
            For Each row As JObject In changes.OfType(Of JObject)()
                If row("field") IsNot Nothing AndAlso
                   row("field").Type = JTokenType.String AndAlso
                   CStr(row("field")) = ItemCategoryField.Key Then
                    hook = row : Exit For
                End If
            Next
        End If
        If hook Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "category_ref")
        Dim resolved = ResolveRef(c, tx, request, "category.create", requestId, "category_ref")
        ' Only the first change naming the category field takes the resolved id, and its "new"
        ' value is overwritten.
        hook("new") = New JValue(resolved.DocumentID)
        ' The ref is removed once its value has moved into the change, so later steps see only the
        ' change.
        body.Remove("category_ref")
    End Sub

#End Region

#Region "Shared transaction envelope pieces"

    ''' <summary>The sub-records of a transaction envelope that may hold up to max rows: a
    ''' bounded array of objects, an absent or null list reading as empty.</summary>
    Private Shared Function CardRows(ByVal body As JObject, ByVal name As String,
                                     Optional ByVal maxRows As Integer = 200) As List(Of JObject)
        Dim out As New List(Of JObject)
        Dim list = body(name)
        If list Is Nothing OrElse list.Type = JTokenType.Null Then Return out
        Dim arr = TryCast(list, JArray)
        ' More rows than maxRows (200 by default), or a value that is not an array, refuses the
        ' whole envelope.
        If arr Is Nothing OrElse arr.Count > maxRows Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name)
        For Each item In arr
            Dim row = TryCast(item, JObject)
            If row Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name)
            out.Add(row)
        Next
        Return out
    End Function

    ''' <summary>The op of a sub-record: add, change or remove, else the envelope refuses.</summary>
    Private Shared Function CardOp(ByVal row As JObject, ByVal path As String) As String
        Dim op = If(row("op") IsNot Nothing AndAlso row("op").Type = JTokenType.String,
                    CStr(row("op")), "")
        ' The match is exact and case-sensitive. A missing or non-string op reads as "" and
        ' refuses.
        If op <> "add" AndAlso op <> "change" AndAlso op <> "remove" _
            Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "op")
        Return op
    End Function

    ''' <summary>The hash of an image's raw bytes: empty for a blank image.</summary>
    Private Shared Function ImageHash(ByVal bytes As Byte()) As String
        ' Null and empty input both give "", not the hash of zero bytes.
        If bytes Is Nothing OrElse bytes.Length = 0 Then Return ""
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            ' Lower-case hex, 64 characters for SHA-256, so two hashes compare as plain text.
            Return VelratoOfflineCrypto.ToHex(sha.ComputeHash(bytes)).ToLowerInvariant()
        End Using
    End Function

#End Region

End Class
