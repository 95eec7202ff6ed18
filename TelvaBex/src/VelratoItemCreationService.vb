' Creates and updates item master rows in SQL Server, each inside one ReadCommitted transaction
' that is committed only when the returned result reports success. CreateItem and UpdateItem open
' the connection and transaction and delegate to the WithinTransaction methods, which a caller
' that already owns a transaction can call directly. Those methods check the context, resolve the
' category, filter group and classification, and code series, then write TblItem and its TblUnity
' and TblBarcode rows. Writes go through InsertRow and UpdateRow, which keep only values whose
' keys match non-computed columns and type each parameter from the column metadata. Expected
' failures come back as result objects with a code, a user message and a diagnostic; only the
' public wrappers turn unexpected exceptions into results.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Public NotInheritable Class VelratoItemCreationService
    ''' <summary>
    ''' The private constructor blocks instances, so every entry point is a Shared method.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Returns a result rather than throwing. The request itself is not checked here;
    ''' CreateItemWithinTransaction returns ITEM_REQUEST_REQUIRED when it is Nothing.
    ''' </summary>
    Public Shared Function CreateItem(ByVal request As VelratoItemCreationRequest, ByVal connectionString As String) As VelratoItemCreationResult
        If String.IsNullOrWhiteSpace(connectionString) Then Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.Failed, "DATABASE_CONNECTION_REQUIRED", "تعذر قراءة اتصال قاعدة البيانات.", "")
        Try
            ' Surrounding whitespace is trimmed from the connection string before use; a blank
            ' string was already rejected above.
            Using connection As New SqlConnection(connectionString.Trim())
                connection.Open()
                ' All reads, locks and inserts for one item share this transaction, so an item
                ' never lands without its units and barcodes.
                Using transaction As SqlTransaction = connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                    Try
                        Dim result As VelratoItemCreationResult = CreateItemWithinTransaction(request, connection, transaction)
                        ' A failure result returned after TblItem was inserted, such as
                        ' BARCODE_REQUIRES_UNIT, is undone here by the rollback.
                        If result.IsSuccess Then transaction.Commit() Else transaction.Rollback()
                        Return result
                    Catch ex As Exception
                        Try
                            ' After a commit, a rollback or a severe server error the
                            ' transaction's Connection is Nothing and Rollback would throw, so the
                            ' rollback is attempted only while it is still attached.
                            If transaction.Connection IsNot Nothing Then
                                transaction.Rollback()
                            End If
                        Catch
                        End Try
                        ' Rollback errors are swallowed so that the original exception is the one
                        ' mapped into the result.
                        Return MapUnexpectedFailure(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' Reached for failures outside the inner Try, such as a connection that cannot open or
            ' a transaction that cannot begin.
            Return MapUnexpectedFailure(ex)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as CreateItem: the request and connection string are checked first, then the work
    ''' runs in one transaction that is committed only when Succeeded is True.
    ''' </summary>
    Public Shared Function UpdateItem(ByVal request As VelratoItemUpdateRequest, ByVal connectionString As String) As VelratoItemUpdateResult
        If request Is Nothing OrElse request.ItemID <= 0 Then
            Return UpdateFailure("بيانات الصنف المراد تعديله غير صالحة.", "ITEM_UPDATE_REQUEST_INVALID")
        End If
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return UpdateFailure("تعذر قراءة اتصال قاعدة البيانات.", "DATABASE_CONNECTION_REQUIRED")
        End If

        Try
            Using connection As New SqlConnection(connectionString.Trim())
                connection.Open()
                Using transaction As SqlTransaction = connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                    Try
                        Dim result As VelratoItemUpdateResult = UpdateItemWithinTransaction(request, connection, transaction)
                        If result.Succeeded Then
                            transaction.Commit()
                        Else
                            transaction.Rollback()
                        End If
                        Return result
                    Catch ex As Exception
                        Try
                            ' Rollback is attempted only while the transaction is still attached,
                            ' and any error it raises is swallowed so the original exception is
                            ' the one mapped.
                            If transaction.Connection IsNot Nothing Then transaction.Rollback()
                        Catch
                        End Try
                        Return MapUpdateFailure(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Return MapUpdateFailure(ex)
        End Try
    End Function

    ''' <summary>
    ''' Callers own the transaction and must roll back themselves when Succeeded is False.
    ''' Exceptions raised by filter resolution, UpdateRow or BeforeCommit propagate to the caller;
    ''' UpdateItem maps them through MapUpdateFailure.
    ''' </summary>
    Friend Shared Function UpdateItemWithinTransaction(ByVal request As VelratoItemUpdateRequest, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As VelratoItemUpdateResult
        ValidateDatabaseContext(connection, transaction)
        If request Is Nothing OrElse request.ItemID <= 0 Then
            Return UpdateFailure("بيانات الصنف المراد تعديله غير صالحة.", "ITEM_UPDATE_REQUEST_INVALID")
        End If
        ' UPDLOCK with HOLDLOCK keeps the item row locked until the transaction ends, so no
        ' concurrent writer can change it between this existence check and the UPDATE below.
        If Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@ItemID",
                                  New SqlParameter("@ItemID", SqlDbType.BigInt) With {.Value = request.ItemID}), CultureInfo.InvariantCulture) <> 1 Then
            Return UpdateFailure("الصنف غير موجود.", "ITEM_UPDATE_NOT_FOUND")
        End If

        Dim existingGroupID As Long? = Nothing
        Dim existingClassificationID As Long? = Nothing
        ' The current group and classification IDs are read so that ResolveOrCreate can compare
        ' the requested dimensions with what the item already has. A NULL column leaves the
        ' matching variable as Nothing.
        Using command As New SqlCommand("SELECT ItemFilterGroupID,ItemFilterClassificationID FROM dbo.TblItem WHERE ItemID=@ItemID", connection, transaction)
            command.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = request.ItemID
            Using reader As SqlDataReader = command.ExecuteReader()
                If reader.Read() Then
                    If Not reader.IsDBNull(0) Then existingGroupID = reader.GetInt64(0)
                    If Not reader.IsDBNull(1) Then existingClassificationID = reader.GetInt64(1)
                End If
            End Using
        End Using
        ' Unlike creation, this call is not wrapped in a Try: an InvalidOperationException from it
        ' goes up to UpdateItem, where MapUpdateFailure turns its message into a user message.
        Dim filterResolution As VelratoItemFilterDimensionResolution = SilaItemFilterDimensionService.ResolveOrCreate(request.ItemFilterGroupID, request.ItemFilterGroupName, request.ItemFilterClassificationID, request.ItemFilterClassificationName, request.SaveUser, connection, transaction, False, existingGroupID, existingClassificationID)
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' Caller values are merged first so that the fixed assignments below overwrite any caller
        ' value for the same column, such as EditUser or Del.
        MergeUpdateValues(values, request.ItemValues)
        values("ItemFilterGroupID") = If(filterResolution.FilterGroupID.HasValue, CType(filterResolution.FilterGroupID.Value, Object), DBNull.Value)
        values("ItemFilterClassificationID") = If(filterResolution.FilterClassificationID.HasValue, CType(filterResolution.FilterClassificationID.Value, Object), DBNull.Value)
        values("EditUser") = request.SaveUser
        values("EditDate") = Date.Today
        values("EditTime") = Date.Now.TimeOfDay
        ' Saving always sets Del to 0, so editing an item clears its Del flag.
        values("Del") = 0
        Try
            ' UpdateRow throws ITEM_UPDATE_ROW_NOT_FOUND unless exactly one row is affected, and
            ' it ignores keys that are not columns of TblItem.
            UpdateRow(connection, transaction, "TblItem", values, "ItemID", request.ItemID)
        Catch ex As SqlException When ex.Number = 2601 OrElse ex.Number = 2627
            Return UpdateFailure("كود الصنف مستخدم مسبقاً.", ex.Message)
        End Try
        ' The callback runs inside the same transaction, after the row write and before the
        ' commit. If it throws, the whole update is rolled back.
        If request.BeforeCommit IsNot Nothing Then request.BeforeCommit.Invoke(connection, transaction, request.ItemID)

        Return New VelratoItemUpdateResult() With {.Succeeded = True, .ItemID = request.ItemID, .ItemFilterGroupID = filterResolution.FilterGroupID, .ItemFilterClassificationID = filterResolution.FilterClassificationID, .UserMessage = "", .Diagnostic = ""}
    End Function

    ''' <summary>
    ''' Runs the category and filter dimension resolution that creation would run, then always rolls
    ''' back, so nothing written during resolution persists. The returned Saved result carries only
    ''' the resolved IDs.
    ''' </summary>
    Public Shared Function ValidateMasterSelection(ByVal request As VelratoItemCreationRequest, ByVal connectionString As String) As VelratoItemCreationResult
        If request Is Nothing Then Return FailureFor("CATEGORY_REQUIRED")
        If String.IsNullOrWhiteSpace(connectionString) Then Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.Failed, "DATABASE_CONNECTION_REQUIRED", "تعذر قراءة اتصال قاعدة البيانات.", "")
        Try
            Using connection As New SqlConnection(connectionString.Trim())
                connection.Open()
                Using transaction As SqlTransaction = connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
                    Dim category = ResolveCategory(connection, transaction, request.ItemCategoryID, request.CategoryCode, request.CategoryName)
                    ' A category failure is returned exactly as ResolveCategory built it.
                    If Not category.Result.IsSuccess Then transaction.Rollback() : Return category.Result
                    ' An exception here leaves the Using block; disposing an uncommitted
                    ' SqlTransaction rolls it back, and the outer Catch maps the exception.
                    Dim filterResolution As VelratoItemFilterDimensionResolution = ResolveFilterDimensions(request, connection, transaction)
                    transaction.Rollback()
                    ' ItemID and UnitID are 0 and the code is empty, because no item is written on
                    ' this path.
                    Return VelratoItemCreationResult.Saved(0, 0, "", If(category.HasValue, New Long?(category.ID), Nothing), filterResolution.FilterGroupID, filterResolution.FilterClassificationID)
                End Using
            End Using
        Catch ex As Exception
            Return MapUnexpectedFailure(ex)
        End Try
    End Function

    ''' <summary>
    ''' Callers own the transaction and must roll back when the result is not a success, because
    ''' later failures such as BARCODE_REQUIRES_UNIT can return after TblItem has already been
    ''' inserted. The steps run in this order: validate, resolve the category, resolve the
    ''' dimensions, pick the series, settle the code, validate the units and barcodes, then write.
    ''' </summary>
    Public Shared Function CreateItemWithinTransaction(ByVal request As VelratoItemCreationRequest, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As VelratoItemCreationResult
        ValidateDatabaseContext(connection, transaction)
        If request Is Nothing Then Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, "ITEM_REQUEST_REQUIRED", "بيانات الصنف غير صالحة.", "")
        Dim itemName As String = NormalizeText(request.ItemName)
        ' NormalizeText output decides emptiness, so a name that normalizes to blank is rejected.
        If itemName = "" Then Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, "ITEM_NAME_REQUIRED", "اسم الصنف مطلوب.", "")
        Dim category As VelratoItemCreationService.MasterReference = Nothing
        ' When the request names no category, this yields an empty success reference, HasValue is
        ' False, and the item is saved with a NULL category.
        category = ResolveCategory(connection, transaction, request.ItemCategoryID, request.CategoryCode, request.CategoryName)
        If Not category.Result.IsSuccess Then Return category.Result
        Dim filterResolution As VelratoItemFilterDimensionResolution
        Try
            ' Only InvalidOperationException is mapped to a dimension result; any other exception
            ' propagates to the caller.
            filterResolution = ResolveFilterDimensions(request, connection, transaction)
        Catch ex As InvalidOperationException
            Return MapDimensionFailure(ex)
        End Try

        ' The category ID is used only when no explicit series is requested. For example, SeriesID
        ' Nothing with category 12 first tries the series mapped to category 12, then falls back
        ' to the default series.
        Dim seriesID As Long = ResolveActiveSeriesID(connection, transaction, request.SeriesID, If(category.HasValue, category.ID, 0))
        If seriesID <= 0 Then Return FailureFor("ITEM_CODE_SERIES_MISSING_OR_INACTIVE")

        ' A blank code after normalization means an automatic code. Any other value is a manual
        ' code and must pass the series permission and the validation service.
        Dim itemCode As String = SilaItemMasterCore.NormalizeItemCode(request.ItemCode)
        If itemCode = "" Then
            Try
                ' The reservation runs on the same connection and transaction; any exception it
                ' raises becomes ITEM_CODE_RESERVATION_FAILED, with its message as the diagnostic.
                itemCode = VelratoItemCodeService.ReserveNextCode(seriesID, connection, transaction)
            Catch ex As Exception
                Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.Failed, "ITEM_CODE_RESERVATION_FAILED", "تعذر توليد كود الصنف.", ex.Message)
            End Try
        Else
            ' Manual codes are refused when the series is inactive, deleted or has AllowManual
            ' off.
            If Not SeriesAllowsManual(connection, transaction, seriesID) Then Return FailureFor("ITEM_CODE_MANUAL_NOT_ALLOWED")
            Dim validation As VelratoItemCodeValidationResult = VelratoItemCodeService.ValidateManualCode(itemCode, connection, transaction, Nothing)
            If Not validation.IsValid Then Return MapCodeValidation(validation)
            ' The validator's normalized code replaces the typed code, so the stored value is the
            ' validated form.
            itemCode = validation.NormalizedCode
        End If

        ' All unit and barcode rules are checked before anything is inserted, so most rejections
        ' cost no writes.
        Dim additionalFailure As VelratoItemCreationResult = ValidateExtraUnitsAndBarcodes(request, connection, transaction)
        If additionalFailure IsNot Nothing Then Return additionalFailure

        ' Keys with no matching TblItem column are dropped later by InsertRow, so this dictionary
        ' may carry more keys than the table has columns.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        values("ItemCode") = itemCode
        values("ItemCategoryID") = If(category.HasValue, CType(category.ID, Object), DBNull.Value)
        values("ItemFilterGroupID") = If(filterResolution.FilterGroupID.HasValue, CType(filterResolution.FilterGroupID.Value, Object), DBNull.Value)
        values("ItemFilterClassificationID") = If(filterResolution.FilterClassificationID.HasValue, CType(filterResolution.FilterClassificationID.Value, Object), DBNull.Value)
        values("ItemName") = itemName
        ' The full name is built from the raw additional values before they are merged, in the
        ' fixed key order BuildFullName uses.
        values("ItemFullName") = BuildFullName(itemName, category.Name, request.AdditionalItemValues)
        values("SaveUser") = request.SaveUser
        values("SaveDate") = Date.Today
        values("SaveTime") = Date.Now.TimeOfDay
        values("Del") = 0
        ' Merged last, but reserved keys are skipped, so the code, category, names, filter IDs and
        ' save stamps set above cannot be overridden.
        MergeAdditionalValues(values, request.AdditionalItemValues)

        Dim itemID As Long
        Try
            ' A duplicate key raised by this insert becomes ITEM_CODE_DUPLICATE. Errors from the
            ' later inserts are not caught here and propagate.
            itemID = InsertRow(connection, transaction, "TblItem", values, "ItemID")
        Catch ex As SqlException When ex.Number = 2601 OrElse ex.Number = 2627
            Return FailureFor("ITEM_CODE_DUPLICATE", ex.Message)
        End Try

        Dim unitID As Long = 0
        Dim unitName As String = NormalizeText(request.UnitName)
        ' The default unit always gets quantity 1 and UnitDefult 1. Its price is clamped at zero
        ' and rounded to 3 places: -5 becomes 0 and 12.34567 becomes 12.346.
        If unitName <> "" Then
            Dim unitValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"ItemID", itemID}, {"UnitName", unitName}, {"UnitKmia", 1D}, {"UnitSar", Math.Round(Math.Max(0D, request.UnitSalePrice), 3)}, {"UnitDefult", 1}
            }
            unitID = InsertRow(connection, transaction, "TblUnity", unitValues, "UnitID")
        End If

        Dim barcode As String = NormalizeText(request.Barcode)
        If barcode <> "" Then
            ' The item row already exists at this point; returning a failure depends on the caller
            ' rolling the transaction back.
            If unitID <= 0 Then Return FailureFor("BARCODE_REQUIRES_UNIT")
            Dim barcodeValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"ItemID", itemID}, {"BarcodeUnitID", unitID}, {"ItemBarcode", barcode}
            }
            InsertRow(connection, transaction, "TblBarcode", barcodeValues, "BarcodeID")
            ' The first barcode is also copied onto the item row as its default barcode.
            Using command As New SqlCommand("UPDATE dbo.TblItem SET DefultItemBarcode=@Barcode WHERE ItemID=@ItemID", connection, transaction)
                command.Parameters.Add("@Barcode", SqlDbType.NVarChar, -1).Value = barcode
                command.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = itemID
                command.ExecuteNonQuery()
            End Using
        End If

        ' A Nothing list is treated as empty. Blank entries and entries equal to the default
        ' barcode are skipped, matching the list that validation checked.
        For Each additionalBarcode As String In If(request.AdditionalBarcodes, New List(Of String)())
            Dim normalizedBarcode As String = NormalizeText(additionalBarcode)
            If normalizedBarcode = "" OrElse String.Equals(normalizedBarcode, barcode, StringComparison.Ordinal) Then Continue For
            If unitID <= 0 Then Return FailureFor("BARCODE_REQUIRES_UNIT")
            Dim additionalBarcodeValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"ItemID", itemID}, {"BarcodeUnitID", unitID}, {"ItemBarcode", normalizedBarcode}
            }
            InsertRow(connection, transaction, "TblBarcode", additionalBarcodeValues, "BarcodeID")
        Next

        ' Each extra unit is inserted with UnitDefult 0 and its quantity as given; validation has
        ' already required a positive quantity for named units.
        For Each extra As VelratoItemUnitRequest In If(request.AdditionalUnits, New List(Of VelratoItemUnitRequest)())
            If extra Is Nothing Then Continue For
            Dim name As String = NormalizeText(extra.UnitName)
            If name = "" Then Continue For
            ' Extra units are tied to the item through its default unit, so without a default unit
            ' they fail instead of being inserted.
            If unitID <= 0 Then Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, "ITEM_UNIT_REQUIRES_DEFAULT", "حدد الوحدة الافتراضية قبل الوحدات الإضافية.", "")
            ' The price is clamped at zero and rounded to 3 places like the default unit's price,
            ' while UnitKmia is stored unrounded.
            Dim newUnitID As Long = InsertRow(connection, transaction, "TblUnity", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"ItemID", itemID}, {"UnitName", NormalizeText(extra.UnitName)}, {"UnitKmia", extra.UnitKmia}, {"UnitSar", Math.Round(Math.Max(0D, extra.UnitSar), 3)}, {"UnitDefult", 0}
            }, "UnitID")
            ' An extra unit's barcode is bound to that unit's new UnitID, not to the default unit.
            Dim extraBarcode As String = NormalizeText(extra.Barcode)
            If extraBarcode <> "" Then
                InsertRow(connection, transaction, "TblBarcode", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"ItemID", itemID}, {"BarcodeUnitID", newUnitID}, {"ItemBarcode", extraBarcode}
                }, "BarcodeID")
            End If
        Next
        ' The callback sees the new ItemID inside the transaction before the wrapper commits; if
        ' it throws, the wrapper rolls everything back.
        If request.BeforeCommit IsNot Nothing Then request.BeforeCommit.Invoke(connection, transaction, itemID)
        Return VelratoItemCreationResult.Saved(itemID, unitID, itemCode, If(category.HasValue, New Long?(category.ID), Nothing), filterResolution.FilterGroupID, filterResolution.FilterClassificationID)
    End Function

    ''' <summary>
    ''' Returns Nothing when the units and barcodes pass, otherwise the first failure found. Unit
    ''' names are checked first, then duplicate barcodes within the request, then, if asked,
    ''' barcodes already stored in the database.
    ''' </summary>
    Private Shared Function ValidateExtraUnitsAndBarcodes(ByVal request As VelratoItemCreationRequest, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As VelratoItemCreationResult
        ' Unit names are compared case-insensitively under the current culture, so "Box" and "box"
        ' count as the same unit.
        Dim unitNames As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        Dim defaultUnitName As String = NormalizeText(request.UnitName)
        If defaultUnitName <> "" Then unitNames.Add(defaultUnitName)
        Dim barcodes As New List(Of String)()
        Dim defaultBarcode As String = NormalizeText(request.Barcode)
        If defaultBarcode <> "" Then barcodes.Add(defaultBarcode)
        ' Built the same way as the insert loop in CreateItemWithinTransaction: blank entries and
        ' copies of the default barcode are left out.
        For Each additionalBarcode As String In If(request.AdditionalBarcodes, New List(Of String)())
            Dim normalizedBarcode As String = NormalizeText(additionalBarcode)
            If normalizedBarcode <> "" AndAlso Not String.Equals(normalizedBarcode, defaultBarcode, StringComparison.Ordinal) Then
                barcodes.Add(normalizedBarcode)
            End If
        Next

        For Each extraUnit As VelratoItemUnitRequest In If(request.AdditionalUnits, New List(Of VelratoItemUnitRequest)())
            If extraUnit Is Nothing Then Continue For
            Dim extraUnitName As String = NormalizeText(extraUnit.UnitName)
            If extraUnitName = "" Then
                ' An extra unit with no name, no barcode and quantity 0 is treated as an empty row
                ' and skipped. A blank name with either of the others set is rejected.
                If NormalizeText(extraUnit.Barcode) = "" AndAlso extraUnit.UnitKmia = 0D Then Continue For
                Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, "ITEM_UNIT_INVALID", "اكتب اسم الوحدة الإضافية.", "")
            End If
            If extraUnit.UnitKmia <= 0D Then Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, "ITEM_UNIT_INVALID", "عبوة الوحدة [" & extraUnitName & "] يجب أن تكون أكبر من صفر.", "")
            ' HashSet.Add returns False for a name already present, including the default unit's
            ' name.
            If Not unitNames.Add(extraUnitName) Then Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, "ITEM_UNIT_INVALID", "الوحدة [" & extraUnitName & "] مكررة لهذا الصنف.", "")
            Dim extraBarcode As String = NormalizeText(extraUnit.Barcode)
            If extraBarcode <> "" Then barcodes.Add(extraBarcode)
        Next

        ' Barcodes are compared ordinally, so within this item a barcode repeated in the
        ' additional list or on an extra unit, or an extra-unit barcode equal to the default one,
        ' is reported as a duplicate.
        Dim innerSeen As New HashSet(Of String)(StringComparer.Ordinal)
        For Each barcode As String In barcodes
            If Not innerSeen.Add(barcode) Then Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, "ITEM_BARCODE_DUPLICATE", "رقم الباركود [" & barcode & "] مكرر لهذا الصنف.", "")
        Next
        ' UPDLOCK with HOLDLOCK keeps range locks until the transaction ends, so a barcode found
        ' absent here cannot be inserted by another transaction before this item's inserts run.
        If request.CheckBarcodeUniqueness Then
            For Each barcode As String In barcodes
                Dim existing As Object = Scalar(connection, transaction,
                     "SELECT TOP(1) ItemID FROM dbo.TblBarcode WITH (UPDLOCK,HOLDLOCK) WHERE ItemBarcode=@barcode",
                     New SqlParameter("@barcode", SqlDbType.NVarChar, 4000) With {.Value = barcode})
                ' The failure message includes the ItemID that already owns the barcode.
                If existing IsNot Nothing AndAlso existing IsNot DBNull.Value Then
                    Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, "ITEM_BARCODE_DUPLICATE", "رقم الباركود [" & barcode & "] موجود مسبقاً للصنف رقم: [ " & Convert.ToString(existing, CultureInfo.InvariantCulture) & " ]", "")
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Creation passes Nothing for the existing group and classification because there is no
    ''' existing item row to compare against.
    ''' </summary>
    Private Shared Function ResolveFilterDimensions(ByVal request As VelratoItemCreationRequest, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As VelratoItemFilterDimensionResolution
        Return SilaItemFilterDimensionService.ResolveOrCreate(
            request.ItemFilterGroupID,
            request.ItemFilterGroupName,
            request.ItemFilterClassificationID,
            request.ItemFilterClassificationName,
            request.SaveUser,
            connection,
            transaction,
            False,
            Nothing,
            Nothing)
    End Function

    ''' <summary>
    ''' Maps the exception messages thrown by the dimension service onto creation failure codes,
    ''' keeping the original message as the diagnostic except for the group-required case.
    ''' </summary>
    Private Shared Function MapDimensionFailure(ByVal ex As InvalidOperationException) As VelratoItemCreationResult
        Select Case ex.Message
            Case "ITEM_FILTER_GROUP_REQUIRED_FOR_CLASSIFICATION"
                Return FailureFor("ITEM_FILTER_GROUP_REQUIRED_FOR_CLASSIFICATION")
            Case "ITEM_FILTER_GROUP_INACTIVE", "ITEM_FILTER_CLASSIFICATION_INACTIVE"
                Return FailureFor("ITEM_FILTER_DIMENSION_INACTIVE", ex.Message)
            Case "ITEM_FILTER_GROUP_NOT_FOUND", "ITEM_FILTER_CLASSIFICATION_NOT_FOUND"
                Return FailureFor("ITEM_FILTER_DIMENSION_NOT_FOUND", ex.Message)
            Case "ITEM_FILTER_CLASSIFICATION_GROUP_MISMATCH", "ITEM_FILTER_GROUP_NAME_MISMATCH", "ITEM_FILTER_CLASSIFICATION_NAME_MISMATCH"
                Return FailureFor("ITEM_FILTER_DIMENSION_MISMATCH", ex.Message)
            ' An unrecognized message becomes a Failed status rather than a validation status.
            Case Else
                Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.Failed, "ITEM_FILTER_DIMENSION_RESOLUTION_FAILED", "تعذر التحقق من المجموعة والتصنيف.", ex.Message)
        End Select
    End Function

    ''' <summary>
    ''' Resolves the category by ID, or else by code, or else by name or full path. The returned
    ''' reference carries either a successful Result with the category's ID, code and full path, or
    ''' a failure Result.
    ''' </summary>
    Private Shared Function ResolveCategory(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal requestedID As Long?, ByVal requestedCode As String, ByVal requestedNameOrPath As String) As VelratoItemCreationService.MasterReference
        Try
            Dim snapshot As VelratoItemCategoryHierarchySnapshot = VelratoItemCategoryHierarchyService.Load(connection, transaction)

            Dim record As SilaItemCategoryRecord
            ' A positive ID takes precedence, and the code and name are then ignored even when
            ' supplied.
            If requestedID.HasValue AndAlso requestedID.Value > 0 Then
                record = snapshot.GetCategory(requestedID.Value)
            Else
                Dim selector As String = NormalizeText(requestedCode)
                ' The name or path is used only when the code normalizes to blank.
                If selector = "" Then selector = NormalizeText(requestedNameOrPath)
                ' No selector at all is a success with no category.
                If selector = "" Then Return VelratoItemCreationService.MasterReference.Empty()
                record = snapshot.ResolveByCodeOrFullPath(selector)
            End If

            ' The category is found but not active, so the failure carries no ID.
            If Not record.IsActive Then Return New VelratoItemCreationService.MasterReference(FailureFor("CATEGORY_INACTIVE"))
            Return New VelratoItemCreationService.MasterReference(record.CategoryID, record.CategoryCode, snapshot.GetFullPath(record.CategoryID), True)
        Catch ex As InvalidOperationException When ex.Message = "ITEM_CATEGORY_NOT_FOUND"
            Return New VelratoItemCreationService.MasterReference(FailureFor("CATEGORY_NOT_FOUND"))
        Catch ex As InvalidOperationException When ex.Message = "ITEM_CATEGORY_REFERENCE_REQUIRED"
            Return New VelratoItemCreationService.MasterReference(FailureFor("CATEGORY_REQUIRED"))
        Catch ex As InvalidOperationException When ex.Message = "ITEM_CATEGORY_REFERENCE_AMBIGUOUS"
            Return New VelratoItemCreationService.MasterReference(FailureFor("CATEGORY_AMBIGUOUS"))
        End Try
    End Function

    ''' <summary>
    ''' Returns the series to use for item codes, or 0 when none is usable, and the caller turns 0
    ''' into ITEM_CODE_SERIES_MISSING_OR_INACTIVE.
    ''' </summary>
    Private Shared Function ResolveActiveSeriesID(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal requestedSeriesID As Long?, Optional ByVal categoryID As Long = 0) As Long
        ' The category mapping is consulted only when no explicit series is given. A positive
        ' mapped series is returned as is, without the active query below.
        If (Not requestedSeriesID.HasValue OrElse requestedSeriesID.Value <= 0) AndAlso categoryID > 0 Then
            Dim mappedSeriesID As Long = VelratoItemMasterDataService.ResolveCategorySeriesID(connection, transaction, categoryID)
            If mappedSeriesID > 0 Then Return mappedSeriesID
        End If

        Dim sql As String
        Dim parameters As SqlParameter() = Nothing
        ' An explicit series must be active and not deleted. If it is not, the result is 0; there
        ' is no fallback to the default series.
        If requestedSeriesID.HasValue AndAlso requestedSeriesID.Value > 0 Then
            sql = "SELECT TOP(1) SeriesID FROM dbo.TblItemCodeSeries WHERE SeriesID=@id AND IsActive=1 AND Del=0"
            parameters = New SqlParameter() {New SqlParameter("@id", SqlDbType.BigInt) With {.Value = requestedSeriesID.Value}}
        Else
            ' When several series are flagged as default, the lowest SeriesID wins.
            sql = "SELECT TOP(1) SeriesID FROM dbo.TblItemCodeSeries WHERE IsDefault=1 AND IsActive=1 AND Del=0 ORDER BY SeriesID"
        End If
        Dim scalarValue As Object = Scalar(connection, transaction, sql, parameters)
        ' No matching row makes ExecuteScalar return Nothing, which is reported as 0.
        If scalarValue Is Nothing OrElse scalarValue Is DBNull.Value Then Return 0
        Return Convert.ToInt64(scalarValue, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns False for a missing, inactive or deleted series and for a NULL AllowManual value.
    ''' </summary>
    Private Shared Function SeriesAllowsManual(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal seriesID As Long) As Boolean
        Dim scalarValue As Object = Scalar(connection, transaction, "SELECT TOP(1) AllowManual FROM dbo.TblItemCodeSeries WHERE SeriesID=@id AND IsActive=1 AND Del=0",
                                           New SqlParameter("@id", SqlDbType.BigInt) With {.Value = seriesID})
        Return scalarValue IsNot Nothing AndAlso scalarValue IsNot DBNull.Value AndAlso Convert.ToBoolean(scalarValue, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Only TooLong and Duplicate have dedicated codes; every other non-valid status is reported as
    ''' ITEM_CODE_REQUIRED.
    ''' </summary>
    Private Shared Function MapCodeValidation(ByVal result As VelratoItemCodeValidationResult) As VelratoItemCreationResult
        Select Case result.Status
            Case SilaItemCodeValidationStatus.TooLong : Return FailureFor("ITEM_CODE_TOO_LONG")
            Case SilaItemCodeValidationStatus.Duplicate : Return FailureFor("ITEM_CODE_DUPLICATE")
            Case Else : Return FailureFor("ITEM_CODE_REQUIRED")
        End Select
    End Function

    ''' <summary>
    ''' Maps a failure code to its status and user message. For example,
    ''' ITEM_CODE_SERIES_MISSING_OR_INACTIVE gives MasterNotFound, and ITEM_CODE_DUPLICATE gives
    ''' DuplicateItemCode.
    ''' </summary>
    Private Shared Function FailureFor(ByVal code As String, Optional ByVal diagnostic As String = "") As VelratoItemCreationResult
        Select Case code
            Case "CATEGORY_REQUIRED" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, code, "فئة الصنف مطلوبة.", diagnostic)
            Case "CATEGORY_NOT_FOUND" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.MasterNotFound, code, "فئة الصنف غير موجودة.", diagnostic)
            Case "CATEGORY_INACTIVE" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.MasterInactive, code, "فئة الصنف موقوفة.", diagnostic)
            Case "CATEGORY_AMBIGUOUS" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.MasterAmbiguous, code, "اسم فئة الصنف غير محدد؛ استخدم الكود.", diagnostic)
            Case "ITEM_CODE_DUPLICATE" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.DuplicateItemCode, code, "كود الصنف مستخدم مسبقاً.", diagnostic)
            Case "ITEM_CODE_TOO_LONG" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, code, "كود الصنف يجب ألا يتجاوز 50 حرفاً.", diagnostic)
            Case "ITEM_CODE_MANUAL_NOT_ALLOWED" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, code, "السلسلة المحددة لا تسمح بإدخال كود يدوي.", diagnostic)
            Case "ITEM_CODE_SERIES_MISSING_OR_INACTIVE" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.MasterNotFound, code, "سلسلة أكواد الأصناف الافتراضية غير متاحة.", diagnostic)
            Case "BARCODE_REQUIRES_UNIT" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, code, "لا يمكن حفظ الباركود دون وحدة افتراضية.", diagnostic)
            Case "ITEM_FILTER_GROUP_REQUIRED_FOR_CLASSIFICATION" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, code, "اختر المجموعة قبل إدخال التصنيف.", diagnostic)
            Case "ITEM_FILTER_DIMENSION_INACTIVE" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.MasterInactive, code, "المجموعة أو التصنيف موقوف.", diagnostic)
            Case "ITEM_FILTER_DIMENSION_NOT_FOUND" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.MasterNotFound, code, "المجموعة أو التصنيف غير موجود.", diagnostic)
            Case "ITEM_FILTER_DIMENSION_MISMATCH" : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.MasterMismatch, code, "التصنيف لا يتبع المجموعة المختارة.", diagnostic)
            ' Codes not listed, including ITEM_CODE_REQUIRED, fall back to ValidationFailed with a
            ' generic message, while the code itself is kept.
            Case Else : Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.ValidationFailed, code, "بيانات الصنف غير مكتملة.", diagnostic)
        End Select
    End Function

    ''' <summary>
    ''' Builds a code by upper-casing the trimmed domain and joining it with an underscore; domain "
    ''' item " with suffix "X" gives "ITEM_X", and a Nothing domain gives "_X".
    ''' </summary>
    Private Shared Function DomainCode(ByVal domain As String, ByVal suffix As String) As String
        Return (If(domain, "")).Trim().ToUpperInvariant() & "_" & suffix
    End Function

    ''' <summary>
    ''' Copies caller values into the insert dictionary, overwriting existing keys except the
    ''' reserved ones.
    ''' </summary>
    Private Shared Sub MergeAdditionalValues(ByVal target As IDictionary(Of String, Object), ByVal additional As IDictionary(Of String, Object))
        If additional Is Nothing Then Return
        Dim reserved As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"ItemID", "ItemCode", "ItemCategoryID", "ItemName", "ItemFullName", "ItemFilterGroupID", "ItemFilterClassificationID", "ItemGroup", "ItemAltasnef", "SaveUser", "SaveDate", "SaveTime", "Del"}
        For Each entry As KeyValuePair(Of String, Object) In additional
            Dim key As String = If(entry.Key, "").Trim()
            ' Keys are trimmed before use, so " ItemNote " is stored as ItemNote. Blank keys are
            ' skipped, and Nothing values become DBNull.
            If key <> "" AndAlso Not reserved.Contains(key) Then target(key) = If(entry.Value, DBNull.Value)
        Next
    End Sub

    ''' <summary>
    ''' Reserved keys protect the identity, the filter IDs and the save and delete stamps. ItemCode
    ''' and ItemName are not reserved and can be changed through an update.
    ''' </summary>
    Private Shared Sub MergeUpdateValues(ByVal target As IDictionary(Of String, Object), ByVal source As IDictionary(Of String, Object))
        If source Is Nothing Then Return
        Dim reserved As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "ItemID", "ItemFilterGroupID", "ItemFilterClassificationID", "ItemGroup", "ItemAltasnef",
            "SaveUser", "SaveDate", "SaveTime", "DeleteUser", "DeleteDate", "DeleteTime"}
        For Each entry As KeyValuePair(Of String, Object) In source
            Dim key As String = If(entry.Key, "").Trim()
            ' Keys are trimmed, blank keys are skipped, and Nothing values become DBNull, the same
            ' as in MergeAdditionalValues.
            If key <> "" AndAlso Not reserved.Contains(key) Then target(key) = If(entry.Value, DBNull.Value)
        Next
    End Sub
    ''' <summary>
    ''' Joins the category path, the item name and the listed additional values in fixed order, then
    ''' collapses whitespace. For example, path "Food Dairy", name "Milk" and ItemModel "1L" give
    ''' "Food Dairy Milk 1L".
    ''' </summary>
    Private Shared Function BuildFullName(ByVal itemName As String, ByVal categoryPath As String, ByVal additional As IDictionary(Of String, Object)) As String
        Dim parts As New List(Of String)
        parts.Add(categoryPath)
        parts.Add(itemName)
        If additional IsNot Nothing Then
            For Each key As String In New String() {"ItemAlwasf", "ItemPartNumber", "ItemModel", "ItemSecondName", "ItemStoreName", "ItemNote"}
                ' Convert.ToString turns Nothing and DBNull into empty strings, and the whitespace
                ' collapse below then removes the gaps they leave.
                If additional.ContainsKey(key) Then parts.Add(Convert.ToString(additional(key), CultureInfo.InvariantCulture))
            Next
        End If
        ' A run of spaces, tabs or line breaks becomes one space, and the trim drops the leading
        ' space left by an empty category path.
        Return System.Text.RegularExpressions.Regex.Replace(String.Join(" ", parts.ToArray()), "\s+", " ").Trim()
    End Function
    ''' <summary>
    ''' Inserts one row from the dictionary and returns the new identity value. The table and
    ''' identity column names are concatenated into the SQL, and every caller in this class passes
    ''' fixed literals for them.
    ''' </summary>
    Private Shared Function InsertRow(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal tableName As String, ByVal values As IDictionary(Of String, Object), ByVal identityColumn As String) As Long
        Dim columns As Dictionary(Of String, VelratoItemCreationService.SqlColumnMetadata) = LoadColumns(connection, transaction, tableName)
        Dim names As New List(Of String)()
        Dim params As New List(Of String)()
        Dim actual As New List(Of SqlParameter)()
        For Each entry As KeyValuePair(Of String, Object) In values
            ' The column lookup ignores case, so a key like "itemname" still matches ItemName;
            ' keys that are not columns are dropped silently.
            If columns.ContainsKey(entry.Key) Then
                ' Parameters are numbered by the count of columns kept so far, giving @p0, @p1 and
                ' so on with no gaps when keys are skipped.
                Dim pn As String = "@p" & actual.Count.ToString(CultureInfo.InvariantCulture)
                ' Closing brackets are doubled so that a column name containing "]" stays inside
                ' its bracketed identifier.
                names.Add("[" & entry.Key.Replace("]", "]]") & "]")
                params.Add(pn)
                actual.Add(columns(entry.Key).CreateParameter(pn, entry.Value))
            End If
        Next
        ' A dictionary with no matching column is an error rather than an empty insert.
        If names.Count = 0 Then Throw New InvalidOperationException("ITEM_CREATE_NO_COLUMNS_" & tableName)
        ' OUTPUT goes into a table variable because SQL Server rejects a bare OUTPUT clause on a
        ' table with enabled triggers; the final SELECT returns the captured identity.
        Dim sql As String = "DECLARE @Inserted TABLE(ID bigint); INSERT INTO dbo.[" & tableName & "] (" & String.Join(",", names.ToArray()) & ") OUTPUT INSERTED.[" & identityColumn & "] INTO @Inserted VALUES (" & String.Join(",", params.ToArray()) & "); SELECT ID FROM @Inserted;"
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.AddRange(actual.ToArray())
            Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Updates the single row whose key column equals keyValue, using only keys that are
    ''' non-computed columns.
    ''' </summary>
    Private Shared Sub UpdateRow(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal tableName As String, ByVal values As IDictionary(Of String, Object), ByVal keyColumn As String, ByVal keyValue As Long)
        Dim columns As Dictionary(Of String, VelratoItemCreationService.SqlColumnMetadata) = LoadColumns(connection, transaction, tableName)
        Dim assignments As New List(Of String)()
        Dim actual As New List(Of SqlParameter)()
        For Each entry As KeyValuePair(Of String, Object) In values
            ' The key column is never assigned, even if the dictionary carries it.
            If columns.ContainsKey(entry.Key) AndAlso Not String.Equals(entry.Key, keyColumn, StringComparison.OrdinalIgnoreCase) Then
                Dim parameterName As String = "@p" & actual.Count.ToString(CultureInfo.InvariantCulture)
                assignments.Add("[" & entry.Key.Replace("]", "]]") & "]=" & parameterName)
                actual.Add(columns(entry.Key).CreateParameter(parameterName, entry.Value))
            End If
        Next
        ' Nothing left to assign is treated as an error rather than an empty UPDATE.
        If assignments.Count = 0 Then Throw New InvalidOperationException("ITEM_UPDATE_NO_COLUMNS_" & tableName)
        Dim sql As String = "UPDATE dbo.[" & tableName & "] SET " & String.Join(",", assignments.ToArray()) & " WHERE [" & keyColumn.Replace("]", "]]") & "]=@key"
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.AddRange(actual.ToArray())
            command.Parameters.Add("@key", SqlDbType.BigInt).Value = keyValue
            ' Zero or several affected rows both throw, and the calling transaction is then rolled
            ' back by the wrapper.
            If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("ITEM_UPDATE_ROW_NOT_FOUND")
        End Using
    End Sub

    ''' <summary>
    ''' Reads the column metadata of a dbo table on every call; the dictionary ignores case so that
    ''' value keys match column names in any casing.
    ''' </summary>
    Private Shared Function LoadColumns(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal tableName As String) As Dictionary(Of String, VelratoItemCreationService.SqlColumnMetadata)
        Dim columns As New Dictionary(Of String, VelratoItemCreationService.SqlColumnMetadata)(StringComparer.OrdinalIgnoreCase)
        ' Computed columns are left out because they cannot be assigned, so a value supplied for
        ' one is dropped.
        Using command As New SqlCommand("SELECT COLUMN_NAME,DATA_TYPE,CHARACTER_MAXIMUM_LENGTH,NUMERIC_PRECISION,NUMERIC_SCALE,DATETIME_PRECISION FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA=N'dbo' AND TABLE_NAME=@table AND COLUMNPROPERTY(OBJECT_ID(N'dbo.'+QUOTENAME(TABLE_NAME)),COLUMN_NAME,'IsComputed')=0", connection, transaction)
            command.Parameters.Add("@table", SqlDbType.NVarChar, 128).Value = tableName
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    ' CHARACTER_MAXIMUM_LENGTH is -1 for max types, and NUMERIC_PRECISION is read
                    ' as a byte. DATETIME_PRECISION goes through Convert because it is not read
                    ' with a typed getter. Any column type MapSqlDbType does not know makes this
                    ' line throw.
                    columns.Add(reader.GetString(0), New VelratoItemCreationService.SqlColumnMetadata(reader.GetString(1), If(reader.IsDBNull(2), CType(Nothing, Integer?), CInt(reader.GetInt32(2))), If(reader.IsDBNull(3), CType(Nothing, Byte?), CType(reader.GetByte(3), Byte?)), If(reader.IsDBNull(4), CType(Nothing, Integer?), CInt(reader.GetInt32(4))), If(reader.IsDBNull(5), CType(Nothing, Integer?), CType(Convert.ToInt32(reader.GetValue(5), CultureInfo.InvariantCulture), Integer?))))
                End While
            End Using
        End Using
        Return columns
    End Function

    ''' <summary>
    ''' Runs a single-value query on the given transaction. A parameter array passed as Nothing and
    ''' Nothing entries in it are both tolerated, as ResolveActiveSeriesID relies on for the
    ''' default-series query.
    ''' </summary>
    Private Shared Function Scalar(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal sql As String, ByVal ParamArray parameters As SqlParameter()) As Object
        Using command As New SqlCommand(sql, connection, transaction)
            If parameters IsNot Nothing Then
                For Each parameter As SqlParameter In parameters
                    If parameter IsNot Nothing Then command.Parameters.Add(parameter)
                Next
            End If
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Every name, unit, barcode and selector in this class goes through the same normalization, so
    ''' comparisons and emptiness checks agree with what is stored.
    ''' </summary>
    Private Shared Function NormalizeText(ByVal value As String) As String
        Return SilaItemMasterCore.NormalizeLegacyDisplayName(value)
    End Function

    ''' <summary>
    ''' Duplicate-key errors 2601 and 2627 become ITEM_CODE_DUPLICATE; everything else becomes
    ''' ITEM_CREATE_FAILED, with the exception message as the diagnostic.
    ''' </summary>
    Private Shared Function MapUnexpectedFailure(ByVal ex As Exception) As VelratoItemCreationResult
        Dim sqlException As SqlException = TryCast(ex, SqlException)
        If sqlException IsNot Nothing AndAlso (sqlException.Number = 2601 OrElse sqlException.Number = 2627) Then
            Return FailureFor("ITEM_CODE_DUPLICATE", ex.Message)
        End If
        Return VelratoItemCreationResult.Failure(SilaItemCreationStatus.Failed, "ITEM_CREATE_FAILED", "تعذر حفظ الصنف.", ex.Message)
    End Function

    Private Shared Function MapUpdateFailure(ByVal ex As Exception) As VelratoItemUpdateResult
        Dim sqlException As SqlException = TryCast(ex, SqlException)
        If sqlException IsNot Nothing AndAlso (sqlException.Number = 2601 OrElse sqlException.Number = 2627) Then
            ' On update, a unique-key violation outside the item row write is reported as a group
            ' or classification name already in use.
            Return UpdateFailure("اسم المجموعة أو التصنيف مستخدم مسبقاً.", ex.Message)
        End If

        ' Non-SQL failures are matched on the exception message thrown by the dimension service,
        ' and unmatched messages get the generic update failure.
        Select Case ex.Message
            Case "ITEM_FILTER_GROUP_REQUIRED_FOR_CLASSIFICATION"
                Return UpdateFailure("اختر المجموعة قبل إدخال التصنيف.", ex.Message)
            Case "ITEM_FILTER_GROUP_INACTIVE", "ITEM_FILTER_CLASSIFICATION_INACTIVE"
                Return UpdateFailure("المجموعة أو التصنيف موقوف.", ex.Message)
            Case "ITEM_FILTER_CLASSIFICATION_GROUP_MISMATCH"
                Return UpdateFailure("التصنيف لا يتبع المجموعة المختارة.", ex.Message)
            Case Else
                Return UpdateFailure("تعذر تعديل الصنف.", ex.Message)
        End Select
    End Function

    ''' <summary>
    ''' Nothing arguments become empty strings, so the result's messages are never Nothing.
    ''' </summary>
    Private Shared Function UpdateFailure(ByVal userMessage As String, ByVal diagnostic As String) As VelratoItemUpdateResult
        Return New VelratoItemUpdateResult() With {
            .Succeeded = False,
            .UserMessage = If(userMessage, ""),
            .Diagnostic = If(diagnostic, "")}
    End Function

    ''' <summary>
    ''' Rejects a missing, closed or mismatched connection and transaction with exceptions. Inside
    ''' CreateItem and UpdateItem these become failure results; direct callers receive them.
    ''' </summary>
    Private Shared Sub ValidateDatabaseContext(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If transaction Is Nothing Then Throw New ArgumentNullException(NameOf(transaction))
        If connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("The supplied SQL connection must be open.")
        ' Reference equality ensures the commands built here enlist in the given transaction on
        ' the same connection.
        If transaction.Connection Is Nothing OrElse Not Object.ReferenceEquals(transaction.Connection, connection) Then Throw New InvalidOperationException("The supplied SQL transaction must belong to the supplied connection.")
    End Sub

    ''' <summary>
    ''' Holds one column's SQL type, length, precision and scale, taken from INFORMATION_SCHEMA, and
    ''' builds parameters typed to match that column.
    ''' </summary>
    Private NotInheritable Class SqlColumnMetadata
        Private ReadOnly _type As SqlDbType
        ''' <summary>
        ''' Character or byte length; -1 marks a max type and Nothing marks a type with no length.
        ''' </summary>
        Private ReadOnly _size As Integer?
        Private ReadOnly _precision As Byte?
        Private ReadOnly _scale As Integer?
        Private ReadOnly _dateTimePrecision As Integer?

        Public Sub New(ByVal dataType As String, ByVal size As Integer?, ByVal precision As Byte?, ByVal scale As Integer?, ByVal dateTimePrecision As Integer?)
            _type = MapSqlDbType(dataType)
            _size = size : _precision = precision : _scale = scale : _dateTimePrecision = dateTimePrecision
        End Sub

        ''' <summary>
        ''' Rejects strings and byte arrays longer than a positive column length before the database
        ''' sees them. For example, a 51-character string for an nvarchar(50) column throws.
        ''' </summary>
        Public Function CreateParameter(ByVal parameterName As String, ByVal value As Object) As SqlParameter
            ' A max column reports -1, so the length check is skipped for it.
            If _size.HasValue AndAlso _size.Value > 0 AndAlso TypeOf value Is String AndAlso DirectCast(value, String).Length > _size.Value Then
                Throw New InvalidOperationException("القيمة النصية أطول من الحد المسموح للحقل (" & _size.Value.ToString() & " حرفاً).")
            End If
            If _size.HasValue AndAlso _size.Value > 0 AndAlso TypeOf value Is Byte() AndAlso DirectCast(value, Byte()).Length > _size.Value Then
                Throw New InvalidOperationException("حجم البيانات أكبر من الحد المسموح للحقل.")
            End If
            Dim parameter As New SqlParameter(parameterName, _type)
            ' Size is passed through as read, including -1 for max types.
            If _size.HasValue Then parameter.Size = _size.Value
            If _precision.HasValue Then parameter.Precision = _precision.Value
            ' For time, datetime2 and datetimeoffset the scale is the fractional-second precision
            ' (datetime2(7) gives 7); other types use NUMERIC_SCALE.
            Dim scale As Integer? = If(UsesDateTimePrecision() AndAlso _dateTimePrecision.HasValue, _dateTimePrecision, _scale)
            If scale.HasValue Then parameter.Scale = CType(scale.Value, Byte)
            ' Nothing is sent as DBNull so that the column receives NULL.
            parameter.Value = If(value, DBNull.Value)
            Return parameter
        End Function

        ''' <summary>
        ''' These are the three types whose fractional-second digits come from DATETIME_PRECISION.
        ''' </summary>
        Private Function UsesDateTimePrecision() As Boolean
            Return _type = SqlDbType.Time OrElse _type = SqlDbType.DateTime2 OrElse _type = SqlDbType.DateTimeOffset
        End Function

        ''' <summary>
        ''' Maps INFORMATION_SCHEMA type names to SqlDbType, ignoring case and surrounding spaces.
        ''' </summary>
        Private Shared Function MapSqlDbType(ByVal dataType As String) As SqlDbType
            Select Case (If(dataType, "")).Trim().ToLowerInvariant()
                Case "bigint" : Return SqlDbType.BigInt
                Case "binary" : Return SqlDbType.Binary
                Case "bit" : Return SqlDbType.Bit
                Case "char" : Return SqlDbType.Char
                Case "date" : Return SqlDbType.Date
                Case "datetime" : Return SqlDbType.DateTime
                Case "datetime2" : Return SqlDbType.DateTime2
                Case "datetimeoffset" : Return SqlDbType.DateTimeOffset
                Case "decimal" : Return SqlDbType.Decimal
                Case "float" : Return SqlDbType.Float
                Case "image" : Return SqlDbType.Image
                Case "int" : Return SqlDbType.Int
                Case "money" : Return SqlDbType.Money
                Case "nchar" : Return SqlDbType.NChar
                Case "ntext" : Return SqlDbType.NText
                ' numeric and decimal are the same type in SQL Server, so both map to Decimal.
                Case "numeric" : Return SqlDbType.Decimal
                Case "nvarchar" : Return SqlDbType.NVarChar
                Case "real" : Return SqlDbType.Real
                Case "smalldatetime" : Return SqlDbType.SmallDateTime
                Case "smallint" : Return SqlDbType.SmallInt
                Case "smallmoney" : Return SqlDbType.SmallMoney
                Case "sql_variant" : Return SqlDbType.Variant
                Case "text" : Return SqlDbType.Text
                Case "time" : Return SqlDbType.Time
                ' timestamp and rowversion name the same type.
                Case "timestamp", "rowversion" : Return SqlDbType.Timestamp
                Case "tinyint" : Return SqlDbType.TinyInt
                Case "uniqueidentifier" : Return SqlDbType.UniqueIdentifier
                Case "varbinary" : Return SqlDbType.VarBinary
                Case "varchar" : Return SqlDbType.VarChar
                Case "xml" : Return SqlDbType.Xml
                ' Any other type, such as a spatial type, throws with the type name in the
                ' message.
                Case Else : Throw New InvalidOperationException("ITEM_CREATE_UNSUPPORTED_SQL_TYPE_" & dataType)
            End Select
        End Function
    End Class
    ''' <summary>
    ''' Carries a resolved category or a failure, so callers can test Result.IsSuccess in both
    ''' cases.
    ''' </summary>
    Private NotInheritable Class MasterReference
        Public ReadOnly ID As Long, Code As String, Name As String, IsActive As Boolean
        Public ReadOnly Result As VelratoItemCreationResult
        Public ReadOnly Property HasValue As Boolean
            Get
                ' Zero, including the failure and Empty forms, means no category.
                Return ID > 0
            End Get
        End Property
        Public Sub New(ByVal id As Long, ByVal code As String, ByVal name As String, ByVal isActive As Boolean)
            ' A resolved reference gets a successful placeholder Result, so callers need not tell
            ' success from failure by other fields.
            Me.ID = id : Me.Code = If(code, "") : Me.Name = If(name, "") : Me.IsActive = isActive : Result = VelratoItemCreationResult.Saved(0, 0, "", Nothing, Nothing, Nothing)
        End Sub
        ''' <summary>
        ''' Leaves ID at 0 and the strings as Nothing; callers check Result before using any other
        ''' field.
        ''' </summary>
        Public Sub New(ByVal failure As VelratoItemCreationResult)
            Result = failure
        End Sub
        ''' <summary>
        ''' Success with no category: ID 0 and IsActive True.
        ''' </summary>
        Public Shared Function Empty() As VelratoItemCreationService.MasterReference
            Return New VelratoItemCreationService.MasterReference(0, "", "", True)
        End Function
    End Class
End Class
