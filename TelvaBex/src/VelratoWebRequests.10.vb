' Handles the web side of spreadsheet import in two request steps. ImportParse turns an uploaded
' base64 workbook into a JSON preview of headers and rows, and ImportProfile describes the
' columns, row cap and flags of one import profile. Both first whitelist the request fields and
' check the import license, and both return an outcome marked as having no side effects.
' ImportProfile validates the profile key and the optional context object. ImportPrepare then
' fills a shared host context and an ImportSetup, passing control by key to per-profile helpers
' that check permissions, resolve sheet, store, currency and cost-center defaults, and build the
' matching profile object.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Validates the upload, decodes it, lets SilaImportFileReader read it from a temporary file,
    ''' and returns each non-null, non-fingerprint sheet as preview JSON. The connection,
    ''' transaction and user are not used here.
    ''' </summary>
    Private Shared Function ImportParse(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", "version", "client_time", "file_name", "content_base64")
        RequireImportLicense()
        Dim fileName As String = Text(body, "file_name", ImportMaxDocumentRows, "file_name")
        ' The extension is kept so the temporary copy carries the same suffix, since the reader is
        ' given only a path.
        Dim extension As String = Path.GetExtension(fileName).ToLowerInvariant()
        ' An empty name, or an extension the reader does not support, is rejected before any
        ' decoding.
        If fileName = "" OrElse Not SilaImportFileReader.IsSupported(fileName) Then
            Throw New SilaWebRejection("WEB_SMART_IMPORT_FILE_TYPE", "file_name")
        End If
        Dim contentToken As JToken = body("content_base64")
        ' A missing field, a null, a number or an object all fail here; only a JSON string goes on
        ' to be decoded.
        If contentToken Is Nothing OrElse contentToken.Type <> JTokenType.String Then
            Throw New SilaWebRejection("WEB_SMART_IMPORT_FILE_INVALID", "content_base64")
        End If
        Dim base64Text As String = CType(contentToken, String)
        If base64Text.Length = 0 Then Throw New SilaWebRejection("WEB_SMART_IMPORT_FILE_INVALID", "content_base64")
        ' Both length checks run on the encoded text, so empty or oversized uploads are refused
        ' before any bytes are allocated.
        If base64Text.Length > ImportMaxBase64Chars Then Throw New SilaWebRejection("WEB_SMART_IMPORT_FILE_TOO_LARGE", "content_base64")

        Dim buffer As Byte()
        Try
            ' Malformed base64 surfaces as FormatException and is reported as an invalid file.
            buffer = Convert.FromBase64String(base64Text)
        Catch ex As FormatException
            Throw New SilaWebRejection("WEB_SMART_IMPORT_FILE_INVALID", "content_base64", ex)
        End Try

        Dim tempDirectory As String = Path.Combine(Path.GetTempPath(), "VelratoWebImport")
        Directory.CreateDirectory(tempDirectory)
        ' A fresh GUID name per request keeps concurrent uploads from overwriting each other in
        ' the shared folder; for example, an .xlsx upload becomes 32 hex digits followed by .xlsx.
        Dim tempPath As String = Path.Combine(tempDirectory, Guid.NewGuid().ToString("N") & extension)
        Dim sheets As List(Of SilaImportSheet)
        Try
            File.WriteAllBytes(tempPath, buffer)
            sheets = SilaImportFileReader.ReadWorkbook(tempPath)
        Catch ex As SilaWebRejection
            Throw
        Catch ex As Exception
            Throw New SilaWebRejection("WEB_SMART_IMPORT_FILE_INVALID", "content_base64", ex)
        Finally
            ' The temporary copy is removed whether reading succeeded or failed, and a failed
            ' delete is swallowed so it cannot replace the real result or exception.
            Try
                If File.Exists(tempPath) Then File.Delete(tempPath)
            Catch
            End Try
        End Try

        Dim sheetsJson As New JArray()
        For Each sheet As SilaImportSheet In sheets
            ' Null entries and sheets flagged as fingerprint sheets are left out of the preview.
            If sheet Is Nothing OrElse sheet.IsFingerprintSheet Then Continue For
            sheetsJson.Add(ImportSheetJson(sheet))
        Next
        ' A workbook whose sheets were all skipped counts as empty, even when the file itself was
        ' read without error.
        If sheetsJson.Count = 0 Then Throw New SilaWebRejection("WEB_SMART_IMPORT_FILE_EMPTY", "content_base64")
        Dim empty As New Outcome() With {.State = "done", .NoSideEffects = True, .ResultCode = "import.parse",
            .ResultJson = (New JObject(New JProperty("sheets", sheetsJson))).ToString(Formatting.None)}
        Return empty
    End Function

    ''' <summary>
    ''' Builds one sheet's preview in two passes: it first picks the header row and the candidate
    ''' data row indexes, then exports at most 2000 non-blank rows, each passed through
    ''' ImportCellsJson.
    ''' </summary>
    Private Shared Function ImportSheetJson(sheet As SilaImportSheet) As JObject
        Dim headerIndex As Integer = -1
        Dim rowIndexes As New List(Of Integer)()
        Dim fingerprint As SilaDocumentFingerprint = sheet.Fingerprint
        ' A resolved fingerprint fixes the header and the line block. Example: FirstLineRowIndex 3
        ' and LineCount 5 give endRow 7, but a sheet with 6 rows clips the loop to rows 3 to 5. A
        ' negative LineCount counts as 0, so the loop takes no rows.
        If fingerprint IsNot Nothing AndAlso fingerprint.IsResolved Then
            headerIndex = fingerprint.HeaderRowIndex
            Dim endRow As Integer = fingerprint.FirstLineRowIndex + System.Math.Max(fingerprint.LineCount, 0) - 1
            For rowIndex As Integer = fingerprint.FirstLineRowIndex To System.Math.Min(endRow, sheet.Cells.Count - 1)
                rowIndexes.Add(rowIndex)
            Next
        Else
            ' Without a resolved fingerprint, the first row not in SkipRows becomes the header and
            ' every later unskipped row is data. A sheet whose rows are all skipped gets no header
            ' and no rows.
            For rowIndex As Integer = 0 To sheet.Cells.Count - 1
                If sheet.SkipRows.Contains(rowIndex) Then Continue For
                If headerIndex < 0 Then
                    headerIndex = rowIndex
                Else
                    rowIndexes.Add(rowIndex)
                End If
            Next
        End If

        Dim rows As New JArray()
        Dim exported As Integer = 0
        Dim truncated As Boolean = False
        For Each rowIndex As Integer In rowIndexes
            ' Out-of-range indexes and blank rows are skipped and do not count toward the cap.
            If rowIndex < 0 OrElse rowIndex >= sheet.Cells.Count OrElse VelratoImportClipboardParser.IsBlankRow(sheet.Cells(rowIndex)) Then Continue For
            ' truncated is set only when another usable row remains after 2000 have been exported,
            ' so a sheet with exactly 2000 usable rows is not marked truncated.
            If exported >= 2000 Then truncated = True : Exit For
            rows.Add(ImportCellsJson(sheet.Cells(rowIndex)))
            exported += 1
        Next
        ' total_rows counts every candidate index, blank rows included, so it can differ from the
        ' length of rows even when truncated is False.
        Dim totalRows As Integer = rowIndexes.Count
        Return New JObject(
            New JProperty("name", If(sheet.Name, "")),
            New JProperty("headers", If(headerIndex >= 0 AndAlso headerIndex < sheet.Cells.Count, ImportCellsJson(sheet.Cells(headerIndex)), New JArray())),
            New JProperty("rows", rows),
            New JProperty("total_rows", totalRows),
            New JProperty("truncated", truncated),
            New JProperty("velrato_document", fingerprint IsNot Nothing AndAlso fingerprint.IsResolved))
    End Function

    ''' <summary>
    ''' Converts one row to a JSON array of strings. It keeps at most ImportMaxColumns cells, turns
    ''' null cells into empty strings and cuts each value to ImportMaxCellChars characters; a null
    ''' row gives an empty array.
    ''' </summary>
    Private Shared Function ImportCellsJson(cells As String()) As JArray
        Dim result As New JArray()
        If cells Is Nothing Then Return result
        For cellIndex As Integer = 0 To Math.Min(cells.Length, ImportMaxColumns) - 1
            Dim value As String = If(cells(cellIndex), "")
            If value.Length > ImportMaxCellChars Then value = value.Substring(0, ImportMaxCellChars)
            result.Add(value)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Any exception from the access lookup is treated as unlicensed, so the check fails closed;
    ''' the rejection is reported against the kind field.
    ''' </summary>
    Private Shared Sub RequireImportLicense()
        Dim licensed As Boolean
        Try
            licensed = GlobalVariables.FormAccess("ملفات الإكسيل", False)
        Catch
            licensed = False
        End Try
        If Not licensed Then Throw New SilaWebRejection("WEB_SMART_IMPORT_NOT_LICENSED", "kind")
    End Sub

    ''' <summary>
    ''' Describes one profile for the client: its columns with type names, the row cap, whether the
    ''' key is in ImportCommitKeys and whether errors may be accepted. ImportPrepare runs with the
    ''' request's context, so the chosen profile's permission and sheet checks apply even though
    ''' nothing is written.
    ''' </summary>
    Private Shared Function ImportProfile(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        Allow(body, "", "version", "client_time", "profile", "context")
        RequireImportLicense()
        Dim key As String = ImportProfileKey(body)
        Dim setup As ImportSetup = ImportPrepare(c, tx, user, key, ImportContextOf(body))
        Dim columnsJson As New JArray()
        For Each column As VelratoImportColumnDefinition In setup.Profile.Columns
            columnsJson.Add(New JObject(
                New JProperty("key", column.FieldName),
                New JProperty("caption", column.Caption),
                New JProperty("required", column.Required),
                New JProperty("type", ImportTypeName(column.ColumnType)),
                New JProperty("aliases", New JArray(column.Aliases.Cast(Of Object).ToArray())),
                New JProperty("group", If(column.OptionalGroup, "")),
                New JProperty("ignored", column.Ignored),
                New JProperty("first_line_only", column.FirstLineOnly)))
        Next
        Dim result As New JObject(
            New JProperty("profile", key),
            New JProperty("title", setup.Profile.Title),
            New JProperty("columns", columnsJson),
            New JProperty("max_rows", ImportRowCap(key)),
            New JProperty("commit", ImportCommitKeys.Contains(key)),
            New JProperty("accepts_errors", setup.Profile.AllowsAcceptingErrors))
        Return New Outcome() With {.State = "done", .NoSideEffects = True, .ResultCode = "import.profile",
            .ResultJson = result.ToString(Formatting.None)}
    End Function

    ''' <summary>
    ''' Maps column types to the names the client sees; any type not matched here is reported as
    ''' text.
    ''' </summary>
    Private Shared Function ImportTypeName(type As SilaImportColumnType) As String
        If type = SilaImportColumnType.Decimal Then Return "decimal"
        If type = SilaImportColumnType.Integer Then Return "integer"
        If type = SilaImportColumnType.Date Then Return "date"
        If type = SilaImportColumnType.YesNo Then Return "yesno"
        Return "text"
    End Function

    ''' <summary>
    ''' Items and accounts are capped at 2000 rows, the same figure as the preview export cap; every
    ''' other profile uses ImportMaxDocumentRows.
    ''' </summary>
    Private Shared Function ImportRowCap(key As String) As Integer
        If key = "items" OrElse key = "accounts" Then Return 2000
        Return ImportMaxDocumentRows
    End Function

    Private Shared Function ImportProfileKey(body As JObject) As String
        ' The key is read with a 30-character limit and must be in ImportProfileKeys; that set
        ' decides which keys can reach the final fallback branch of ImportPrepare.
        Dim key As String = Text(body, "profile", 30, "profile")
        If Not ImportProfileKeys.Contains(key) Then Throw New SilaWebRejection("WEB_SMART_IMPORT_PROFILE_INVALID", "profile")
        Return key
    End Function

    ''' <summary>
    ''' An absent or null context yields an empty object, so the per-profile helpers see each
    ''' context field as missing and apply their own defaults or required-field rejections.
    ''' </summary>
    Private Shared Function ImportContextOf(body As JObject) As JObject
        Dim token As JToken = body("context")
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return New JObject()
        Dim context As JObject = TryCast(token, JObject)
        If context Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "context")
        ' Only these fields are accepted, and rejections name them with the context. prefix.
        Allow(context, "context.", "kind", "sheet_id", "store_id", "to_store_id", "session_id", "parent_id", "account_kind", "note")
        Return context
    End Function

    ''' <summary>
    ''' Builds the shared host context from the program row and the user, then picks a branch on the
    ''' profile key. Item and account creation start disabled, and only the items and accounts paths
    ''' switch them on. Any key not matched by name is handled as the counting-session profile.
    ''' </summary>
    Private Shared Function ImportPrepare(c As SqlConnection, tx As SqlTransaction, user As WebUser, key As String, context As JObject) As ImportSetup
        Dim prog As DataRow = ProgRow(c, tx, user)
        ' CanCreateAccountType is a callback, so its permission check runs per column name
        ' whenever the profile asks, not while the context is built.
        Dim host As New VelratoImportHostContext() With {.ConnectionString = user.ConnectionString, .SaveUser = user.UserNo,
            .SysCurrID = SystemCurrency(prog), .TreeNumberingMode = Convert.ToInt64(NumberOf(prog, "TreeType")),
            .SerialNumbersLicensed = SerialNumbersLicensed(), .CanCreateAccounts = False, .CanCreateItems = False,
            .CanCreateAccountType = Function(column As String) ImportCanCreateAccountType(user, column)}
        Dim setup As New ImportSetup() With {.Key = key, .Context = host, .Prog = prog}
        If key = "items" Then
            Demand(user, "inventory.item.access", "kind")
            ' Item import requires the standard item card layout, and the default unit name is
            ' taken from the program row.
            RequireStandardItemCard(prog)
            host.DefaultUnitName = CardDefaultUnit(prog, "", 0)
            host.CanCreateItems = True
            setup.Profile = New SilaItemImportProfile()
        ElseIf key = "accounts" Then
            ImportPrepareAccounts(c, tx, user, context, setup)
            setup.Profile = New VelratoTreeImportProfile()
        ElseIf key = "invoice_lines" Then
            ImportPrepareInvoice(c, tx, user, context, setup)
        ElseIf key = "journal_lines" Then
            ImportPrepareJournal(c, tx, user, context, setup)
        ElseIf key = "receipts" Then
            ImportPrepareReceipts(c, tx, user, context, setup)
        Else
            Demand(user, CountCreateKey, "kind")
            ' The session ID is required here. The session row supplies the store and the sheet,
            ' and setup.SheetID is that sheet narrowed to Integer.
            Dim sessionID As Integer = Id(context, "session_id", "context.session_id", True)
            Dim session As DataRow = CountSession(c, tx, user, sessionID)
            host.SessionID = sessionID
            host.StoreID = Convert.ToInt64(session("StoreID"), CultureInfo.InvariantCulture)
            host.DocumentType_Sheet = Convert.ToInt64(session("SheetID"), CultureInfo.InvariantCulture)
            host.TreeCostID = user.TreeCostID
            setup.SheetID = CInt(host.DocumentType_Sheet)
            setup.Profile = New SilaItemJardMemoImportProfile()
        End If
        Return setup
    End Function

    ''' <summary>
    ''' A column may create accounts only if it appears in ImportLegacyAccountPermission and the
    ''' user holds either the mapped permission or the chart permission; a null or unmapped column
    ''' gives False.
    ''' </summary>
    Private Shared Function ImportCanCreateAccountType(user As WebUser, column As String) As Boolean
        Dim permission As String = Nothing
        Return column IsNot Nothing AndAlso ImportLegacyAccountPermission.TryGetValue(column, permission) AndAlso
            (user.Can(permission) OrElse user.Can(ChartPermission))
    End Function

    Private Shared Sub ImportPrepareAccounts(c As SqlConnection, tx As SqlTransaction, user As WebUser, context As JObject, setup As ImportSetup)
        ' parent_id is optional. When given, it must match exactly one non-deleted, non-hidden
        ' tree row, and the card kind is derived from it. Otherwise account_kind picks the kind,
        ' the user needs its permission or the chart permission, and the kind's root becomes the
        ' parent.
        Dim parentID As Integer = Id(context, "parent_id", "context.parent_id", False)
        Dim kind As CardKind
        If parentID > 0 Then
            If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID=@p AND ISNULL(Del,0)<>1 AND ISNULL(HideTree,0)=0", "@p", parentID) <> 1 Then
                Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "context.parent_id")
            End If
            kind = NewCardParentKind(c, tx, user, parentID, "context.parent_id")
        Else
            kind = CardKindOf(Text(context, "account_kind", 20, "context.account_kind"))
            If Not user.Can(kind.Permission) AndAlso Not user.Can(ChartPermission) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "context.account_kind")
            parentID = CardRoot(c, tx, kind)
        End If
        ' The parent's number, level and type seed the new accounts; for example, a parent at
        ' TreeLevel 2 makes imported accounts level 3. A null TreeNum is read as an empty string
        ' and trimmed.
        Dim parent As DataRow = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(TreeNum,N'') TreeNum,ISNULL(TreeLevel,0) TreeLevel,ISNULL(TreeType,N'') TreeType FROM dbo.TblTree WHERE TreeID=@p", "@p", parentID).Rows(0)
        With setup.Context
            .TreeParentID = parentID
            .TreeParentNum = Convert.ToString(parent("TreeNum"), CultureInfo.InvariantCulture).Trim()
            .TreeParentLevel = Convert.ToInt64(parent("TreeLevel"), CultureInfo.InvariantCulture)
            .TreeLevel = .TreeParentLevel + 1
            .TreeType = Convert.ToString(parent("TreeType"), CultureInfo.InvariantCulture)
            .CanCreateAccounts = True
        End With
    End Sub

    Private Shared Sub ImportPrepareInvoice(c As SqlConnection, tx As SqlTransaction, user As WebUser, context As JObject, setup As ImportSetup)
        ' The kind name maps to a numeric form type through ImportInvoiceKinds; an unknown name is
        ' rejected as an invalid profile.
        Dim kindName As String = Text(context, "kind", 30, "context.kind"), kind As Integer
        If Not ImportInvoiceKinds.TryGetValue(kindName, kind) Then Throw New SilaWebRejection("WEB_SMART_IMPORT_PROFILE_INVALID", "context.kind")
        Demand(user, SilaPermissionCatalog.DocumentPermissionKey(kind, "access"), "context.kind")
        ' The sheet is looked up by the required sheet_id together with the form type, and SheetID
        ' is then read back from the returned row.
        Dim sheetRow As DataRow = Sheet(c, tx, user, Id(context, "sheet_id", "context.sheet_id", True), kind), sheetID As Integer = Convert.ToInt32(NumberOf(sheetRow, "SheetID"))
        Dim storeID As Integer = Id(context, "store_id", "context.store_id", False)
        ' A missing or non-positive store falls back to the user's store. A user bound to a store
        ' may choose another one only with the change-store permission, while a user with no store
        ' may choose any.
        If storeID <= 0 Then storeID = user.StoreID
        If user.StoreID > 0 AndAlso storeID <> user.StoreID AndAlso Not user.Can("inventory.changestore.access") Then Throw New SilaWebRejection("WEB_STORE_NOT_ALLOWED", "context.store_id")
        Dim prog As DataRow = setup.Prog
        ' These form types never check stock, whatever the sheet says. For other types, the check
        ' is also skipped when the sheet's SkipCheackItemMelsavel is 1.
        Dim isNoStock As Boolean = kind = 2 OrElse kind = 3 OrElse kind = 5 OrElse kind = 17 OrElse kind = 6 OrElse kind = 13 OrElse kind = 18 OrElse kind = 16
        ' Example for CheckStock: a kind outside the list above checks stock when
        ' SkipCheackItemMelsavel is 0 and skips it when that value is 1, while kind 2 never
        ' checks. New lines take cost as their price only for kinds 2 and 16, and item creation
        ' stays off.
        Dim invoiceSettings As New SilaInvoiceImportSettings() With {.FormType = kind, .SheetID = sheetID, .FatoraID = 0, .StoreID = storeID,
            .AllowRepeatItem = NumberOf(prog, "AlowRepeateItem") <> 0D, .UserCanSkipStock = user.Can("inventory.skipitembalance.access"),
            .CheckStock = Not isNoStock AndAlso NumberOf(sheetRow, "SkipCheackItemMelsavel") <> 1D, .PriceRequired = user.Can("sales.showprice.access"),
            .CanChangePrice = user.Can("sales.changeprice.access"), .ExpiryEnabled = ExpiryDatesEnabled(c, tx),
            .SheetScopeFiltered = NumberOf(sheetRow, "AllowFatoraItemGroupSheet") <> 0D,
            .IncludePackageBarcode = NumberOf(sheetRow, "ChFatoraBarcode") = 1D AndAlso NumberOf(sheetRow, "ShowAlbaad") = 1D,
            .CanCreateItems = False, .NewItemPriceIsCost = kind = 2 OrElse kind = 16, .UserCanSkipSerial = user.Can("sales.skipserial.access")}
        With setup.Context
            .FormType_Number = kind
            .DocumentType_Sheet = sheetID
            .StoreID = storeID
            ' One store serves as both StoreID and FromStoreID; to_store_id is optional.
            .FromStoreID = storeID
            .ToStoreID = Id(context, "to_store_id", "context.to_store_id", False)
        End With
        setup.FormType = kind
        setup.SheetID = sheetID
        setup.KindName = kindName
        setup.Profile = New SilaInvoiceLinesImportProfile(invoiceSettings)
    End Sub

    Private Shared Sub ImportPrepareJournal(c As SqlConnection, tx As SqlTransaction, user As WebUser, context As JObject, setup As ImportSetup)
        ' Journal import always uses form type 11, both for the sheet lookup and in the host
        ' context.
        Demand(user, "accounting.journal.access", "kind")
        Dim sheetRow As DataRow = Sheet(c, tx, user, Id(context, "sheet_id", "context.sheet_id", True), 11), sheetID As Integer = Convert.ToInt32(NumberOf(sheetRow, "SheetID"))
        Dim prog As DataRow = setup.Prog, defaultCurrencyID As Long = Convert.ToInt64(NumberOf(sheetRow, "QaidCurrID"))
        ' A non-positive sheet currency falls back to the system currency, and the currency name
        ' is then read for the validation context.
        If defaultCurrencyID <= 0 Then defaultCurrencyID = SystemCurrency(prog)
        Dim currencyName As String = Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(CurrName,N'') FROM dbo.TblCurrency WHERE CurrID=@c", "@c", defaultCurrencyID), CultureInfo.InvariantCulture)
        Dim costPermission As Boolean
        Try
            ' Cost-center permission needs both the module access and the user permission; an
            ' exception from the access lookup counts as no permission.
            costPermission = GlobalVariables.FormAccess("مراكز التكلفة", False) AndAlso user.Can("accounting.changecostcenter.access")
        Catch
            costPermission = False
        End Try
        Dim costID As Long = Convert.ToInt64(NumberOf(sheetRow, "QaidTreeCostID"))
        ' The sheet's cost center takes priority, and a non-positive value falls back to the
        ' user's.
        If costID <= 0 Then costID = user.TreeCostID
        ' Lines must carry a cost center only when the program's EnterTreeCost is 1 and the user
        ' lacks cost-center permission. The header note is limited to 500 characters.
        Dim settings As New VelratoQaidImportSettings() With {.DocumentType = sheetID, .DefaultDate = DateTime.Today,
            .HeaderNote = Text(context, "note", 500, "context.note"),
            .ValidationContext = New VelratoQaidLineValidationContext() With {.DefaultCurrencyID = defaultCurrencyID,
                .DefaultCurrencyName = If(currencyName, ""), .RequireCostCenter = NumberOf(prog, "EnterTreeCost") = 1D AndAlso Not costPermission, .CanEdit = True},
            .DefaultCostCenterID = costID, .CanCreateAccounts = False, .SubLedgerEnabled = ImportSubLedgerEnabled(c, tx)}
        With setup.Context
            .FormType_Number = 11
            .DocumentType_Sheet = sheetID
        End With
        setup.FormType = 11
        setup.SheetID = sheetID
        setup.Profile = New SilaQaidLinesImportProfile(settings)
    End Sub

    Private Shared Sub ImportPrepareReceipts(c As SqlConnection, tx As SqlTransaction, user As WebUser, context As JObject, setup As ImportSetup)
        Dim kindName As String = Text(context, "kind", 30, "context.kind"), kind As Integer
        If Not ImportReceiptKinds.TryGetValue(kindName, kind) Then Throw New SilaWebRejection("WEB_SMART_IMPORT_PROFILE_INVALID", "context.kind")
        Dim permission As String = SilaPermissionCatalog.ReceiptPermissionKey(kind, "create")
        ' An empty key from the catalog means the kind has no create permission, so it is denied
        ' before the create and approve checks run.
        If permission = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        Demand(user, permission, "kind") : DemandReceiptApprove(user, kind)
        Dim sheetRow As DataRow = Sheet(c, tx, user, Id(context, "sheet_id", "context.sheet_id", True), kind)
        ' Sheets with ChEsalSarfDriver set to 1 are refused with WEB_SHEET_IN_DESKTOP.
        If NumberOf(sheetRow, "ChEsalSarfDriver") = 1D Then Throw New SilaWebRejection("WEB_SHEET_IN_DESKTOP", "context.sheet_id")
        Dim sheetID As Integer = Convert.ToInt32(NumberOf(sheetRow, "SheetID")), prog As DataRow = setup.Prog
        ' The defaults resolve in different orders. The cash account prefers the user's KhazenaID
        ' and falls back to the sheet, while the cost center prefers the sheet and falls back to
        ' the user. Kind 9 reads the _da columns, and every other kind reads the _ma columns.
        Dim defaultCashID As Long = user.KhazenaID
        If defaultCashID <= 0 Then defaultCashID = Convert.ToInt64(NumberOf(sheetRow, If(kind = 9, "EsalTreeID_da", "EsalTreeID_ma")))
        Dim defaultCostID As Long = Convert.ToInt64(NumberOf(sheetRow, If(kind = 9, "EsalTreeCostID_da", "EsalTreeCostID_ma")))
        If defaultCostID <= 0 Then defaultCostID = user.TreeCostID
        Dim defaultCurrencyID As Long = Convert.ToInt64(NumberOf(sheetRow, "EsalCurrID"))
        ' Only a currency of exactly 0 falls back to the system currency here.
        If defaultCurrencyID = 0 Then defaultCurrencyID = SystemCurrency(prog)
        ' The first TblTreeStatic row by IDNumber supplies the customer and supplier roots and the
        ' discount account; with no row, all three are 0.
        Dim staticRoots As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) * FROM dbo.TblTreeStatic ORDER BY IDNumber")
        Dim staticRoot As DataRow = If(staticRoots.Rows.Count > 0, staticRoots.Rows(0), Nothing)
        ' Account creation is off and the shift is fixed at 0, while the branch and the project
        ' requirement come from the user's dimensions.
        Dim settings As New VelratoReceiptImportSettings() With {.FormType = kind, .SheetID = sheetID,
            .SheetName = TextOf(sheetRow, "SheetName"), .TblNoName = TextOf(sheetRow, "TblNoName"), .DefaultCashAccountID = defaultCashID,
            .DefaultCostCenterID = defaultCostID, .DefaultCurrencyID = defaultCurrencyID, .RequireCostCenter = NumberOf(prog, "EnterTreeCost") = 1D,
            .ProjectRequired = user.Dims.ProjectRequired, .ShiftID = 0, .BranchID = user.Dims.CurrentBranchID,
            .CanCreateAccounts = False, .UserCanSkipNature = user.Can("accounting.skipaccountnature.access"),
            .UserCanSkipMaxMelsavel = user.Can("inventory.skipmaxbalance.access"), .RestaurantMode = NumberOf(prog, "SystemEdit_Resturant") = 1D,
            .CustomerRootID = If(staticRoot Is Nothing, 0, Convert.ToInt64(NumberOf(staticRoot, "TreeID_Customer"))),
            .SupplierRootID = If(staticRoot Is Nothing, 0, Convert.ToInt64(NumberOf(staticRoot, "TreeID_Supplier"))),
            .DefaultDate = DateTime.Today,
            .DiscountAccountID = If(staticRoot Is Nothing, 0, Convert.ToInt64(NumberOf(staticRoot, If(kind = 9, "TreeID_AlKhasmAlMoktasab", "TreeID_AlKhasmAlMasmoh"))))}
        With setup.Context
            .FormType_Number = kind
            .DocumentType_Sheet = sheetID
        End With
        setup.FormType = kind
        setup.SheetID = sheetID
        setup.KindName = kindName
        setup.Profile = New VelratoReceiptsImportProfile(settings)
    End Sub

    ''' <summary>
    ''' The column check runs first and the count goes through sp_executesql, so the batch still
    ''' compiles on databases without UseSubLedger and then returns 0. Otherwise the result is True
    ''' when any group-0 settings row has UseSubLedger set to 1.
    ''' </summary>
    Private Shared Function ImportSubLedgerEnabled(c As SqlConnection, tx As SqlTransaction) As Boolean
        Return CountOf(c, tx, "IF COL_LENGTH(N'dbo.TblProgSetting',N'UseSubLedger') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(UseSubLedger,0)=1'") > 0
    End Function

End Class
