' Shared rules for the item master form: converting printer combo text to and from stored values,
' deciding how an item code is saved, building display names, mapping keys and saves in management
' mode, and finding a category's effective code series. The private constructor prevents
' instances, and every method works only on its arguments and the printer label constant. Code and
' name rules depend on SilaItemMasterCore's normalization and validation.
Partial Public NotInheritable Class FrmItemMasterUiLogic
    Public Const PrinterInheritLabel As String = "حسب الفئة"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Blank, Nothing or the disabled label all display as the inherit label, so a stored "" shows
    ''' that label and ComboTextToStoredPrinter turns it back into "".
    ''' </summary>
    Public Shared Function StoredPrinterToComboText(stored As String, disabledLabel As String) As String
        Dim normalized As String = If(stored, "").Trim()
        If normalized = "" OrElse normalized = If(disabledLabel, "").Trim() Then Return PrinterInheritLabel
        Return normalized
    End Function

    ''' <summary>
    ''' The inherit label, the disabled label and blank text are all stored as ""; any other trimmed
    ''' text is kept as the printer name.
    ''' </summary>
    Public Shared Function ComboTextToStoredPrinter(text As String, disabledLabel As String) As String
        Dim normalized As String = If(text, "").Trim()
        If normalized = "" OrElse normalized = PrinterInheritLabel OrElse normalized = If(disabledLabel, "").Trim() Then Return ""
        Return normalized
    End Function

    Public Shared Function CreateNewItemState(defaultSeriesID As Long) As FrmItemMasterSelectionState
        ' A series ID of zero or less is rejected, so a new item always starts with a positive
        ' series and no category.
        If defaultSeriesID <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(defaultSeriesID))
        Return New FrmItemMasterSelectionState With {
            .ItemCategoryID = Nothing,
            .ItemCodeSeriesID = defaultSeriesID,
            .ItemCode = ""
        }
    End Function

    ''' <summary>
    ''' Checks run in this order: a new item with an empty normalized code goes to automatic
    ''' numbering before validation; an invalid code wins over the manual rule; then a new item's
    ''' code needs a series that allows manual entry. For example, a valid code under a series that
    ''' forbids manual entry gives ManualNotAllowed for a new item and ProtectExisting for an
    ''' existing one.
    ''' </summary>
    Public Shared Function DecideCodeSave(isNewItem As Boolean, itemCode As String, selectedSeriesAllowsManual As Boolean) As FrmItemCodeSaveDecision
        Dim normalized As String = SilaItemMasterCore.NormalizeItemCode(itemCode)
        If isNewItem AndAlso normalized = "" Then Return Decision(FrmItemCodeSaveDecisionStatus.Automatic, "", "")

        Dim validation = SilaItemMasterCore.ValidateItemCode(normalized)
        If Not validation.IsValid Then Return Decision(FrmItemCodeSaveDecisionStatus.Invalid, validation.NormalizedCode, validation.Message)
        If isNewItem AndAlso Not selectedSeriesAllowsManual Then Return Decision(FrmItemCodeSaveDecisionStatus.ManualNotAllowed, validation.NormalizedCode, "ITEM_CODE_SERIES_MANUAL_NOT_ALLOWED")
        Return Decision(If(isNewItem, FrmItemCodeSaveDecisionStatus.ManualForNew, FrmItemCodeSaveDecisionStatus.ProtectExisting), validation.NormalizedCode, "")
    End Function

    ''' <summary>
    ''' A name that normalizes to empty stays empty even when inactive; otherwise an inactive entry
    ''' gets a fixed suffix.
    ''' </summary>
    Public Shared Function DisplayLookupName(friendlyName As String, isActive As Boolean) As String
        Dim normalized As String = SilaItemMasterCore.NormalizeLegacyDisplayName(friendlyName)
        If normalized = "" Then Return ""
        Return If(isActive, normalized, normalized & " (موقوف)")
    End Function

    ''' <summary>
    ''' Parts that normalize to empty are dropped, so {"A", "", "B"} joins as "A B" with no double
    ''' space.
    ''' </summary>
    Public Shared Function BuildItemFullName(parts As IEnumerable(Of String)) As String
        If parts Is Nothing Then Return ""
        Dim visibleParts As New List(Of String)()
        For Each part In parts
            Dim normalized As String = SilaItemMasterCore.NormalizeLegacyDisplayName(part)
            If normalized <> "" Then visibleParts.Add(normalized)
        Next
        Return String.Join(" ", visibleParts.ToArray())
    End Function

    ''' <summary>
    ''' Outside management mode every key maps to None; inside it, Escape returns to the item and
    ''' the contiguous F1 to F12 range is suppressed.
    ''' </summary>
    Public Shared Function ResolveManagementKeyboardAction(isManagementMode As Boolean, keyCode As Integer) As FrmItemMasterKeyboardAction
        If Not isManagementMode Then Return FrmItemMasterKeyboardAction.None
        If keyCode = CInt(Keys.Escape) Then Return FrmItemMasterKeyboardAction.ReturnToItem
        If keyCode >= CInt(Keys.F1) AndAlso keyCode <= CInt(Keys.F12) Then Return FrmItemMasterKeyboardAction.SuppressItemCommand
        Return FrmItemMasterKeyboardAction.None
    End Function

    ''' <summary>
    ''' Treats the save as a creation.
    ''' </summary>
    Public Shared Function ResolveManagementSaveDisposition(origin As FrmItemMasterEntryOrigin, requestedSection As UcItemMasterSection, savedSection As UcItemMasterSection) As FrmItemMasterSaveDisposition
        Return ResolveManagementSaveDisposition(origin, requestedSection, savedSection, True)
    End Function

    Public Shared Function ResolveManagementSaveDisposition(origin As FrmItemMasterEntryOrigin,
                                                            requestedSection As UcItemMasterSection,
                                                            savedSection As UcItemMasterSection,
                                                            wasCreated As Boolean) As FrmItemMasterSaveDisposition
        ' An update always stays; a creation returns and selects only when origin, requested
        ' section and saved section all point to the same category or code series.
        If Not wasCreated Then Return FrmItemMasterSaveDisposition.StayInManagement
        If origin = FrmItemMasterEntryOrigin.CategoryShortcut AndAlso
           requestedSection = UcItemMasterSection.Category AndAlso
           savedSection = UcItemMasterSection.Category Then Return FrmItemMasterSaveDisposition.ReturnAndSelect
        If origin = FrmItemMasterEntryOrigin.CodeSeriesShortcut AndAlso
           requestedSection = UcItemMasterSection.CodeSeries AndAlso
           savedSection = UcItemMasterSection.CodeSeries Then Return FrmItemMasterSaveDisposition.ReturnAndSelect
        Return FrmItemMasterSaveDisposition.StayInManagement
    End Function

    ''' <summary>
    ''' A stale version, or a form that is disposed or disposing, drops a late-finishing refresh.
    ''' </summary>
    Public Shared Function CanApplyItemGridRefresh(requestVersion As Integer, currentVersion As Integer, isDisposed As Boolean, isDisposing As Boolean) As Boolean
        Return requestVersion = currentVersion AndAlso Not isDisposed AndAlso Not isDisposing
    End Function

    ''' <summary>
    ''' The correlated subquery expects the outer query to alias its store table as a, and reads
    ''' StoreMelsavel from the highest-IDNumber row for this item and store.
    ''' </summary>
    Public Shared Function BuildStoreBalanceProjection(itemID As Long) As String
        Return "(SELECT TOP(1) storeItem.StoreMelsavel FROM TblStoreItem storeItem WHERE storeItem.ItemID=" & itemID.ToString() & " AND storeItem.StoreID=a.StoreID ORDER BY storeItem.IDNumber DESC) AS StoreMelsavel"
    End Function

    Public Shared Function CanBeginManagementShortcut(origin As FrmItemMasterEntryOrigin, isNewItem As Boolean) As Boolean
        Return origin = FrmItemMasterEntryOrigin.CategoryShortcut OrElse
               (origin = FrmItemMasterEntryOrigin.CodeSeriesShortcut AndAlso isNewItem)
    End Function

    Public Shared Function ResolveEffectiveSeries(categories As IEnumerable(Of VelratoItemCategoryLookup), series As IEnumerable(Of VelratoItemCodeSeriesLookup), categoryID As Long?) As VelratoItemCodeSeriesLookup
        ' Nothing and inactive series are skipped; a later duplicate SeriesID overwrites an
        ' earlier one, and the first active default stays the fallback.
        Dim activeSeries As New Dictionary(Of Long, VelratoItemCodeSeriesLookup)()
        Dim defaultSeries As VelratoItemCodeSeriesLookup = Nothing
        If series IsNot Nothing Then
            For Each item In series
                If item Is Nothing OrElse Not item.IsActive Then Continue For
                activeSeries(item.SeriesID) = item
                If item.IsDefault AndAlso defaultSeries Is Nothing Then defaultSeries = item
            Next
        End If

        Dim categoriesByID As New Dictionary(Of Long, VelratoItemCategoryLookup)()
        If categories IsNot Nothing Then
            For Each item In categories
                If item IsNot Nothing Then categoriesByID(item.CategoryID) = item
            Next
        End If

        ' Climbs from the category through its parents, returning the first active series found.
        ' guard.Add fails on a repeated ID and ends cycles; category 5 with no series under parent
        ' 2 with active series 7 yields 7, while an unknown ID or a cycle falls back to the
        ' default, possibly Nothing.
        Dim guard As New HashSet(Of Long)()
        Dim currentID As Long = If(categoryID.HasValue, categoryID.Value, 0L)
        Do While currentID > 0 AndAlso categoriesByID.ContainsKey(currentID) AndAlso guard.Add(currentID)
            Dim category = categoriesByID(currentID)
            Dim resolved As VelratoItemCodeSeriesLookup = Nothing
            If category.ItemCodeSeriesID > 0 AndAlso activeSeries.TryGetValue(category.ItemCodeSeriesID, resolved) Then Return resolved
            currentID = If(category.ParentCategoryID.HasValue, category.ParentCategoryID.Value, 0L)
        Loop
        Return defaultSeries
    End Function

    Public Shared Function SeriesPreviewText(value As VelratoItemCodeSeriesLookup) As String
        If value Is Nothing Then Return ""
        Dim preview As String = ""
        ' If formatting throws, the preview becomes prefix plus zeros clamped to 1–10 digits plus
        ' suffix, so a digit count of 0 shows one zero.
        Try
            preview = SilaItemMasterCore.FormatSeriesCode(value.Prefix, Math.Max(1L, value.NextNumber), value.DigitCount, value.Suffix)
        Catch ex As Exception
            preview = value.Prefix & New String("0"c, Math.Max(1, Math.Min(10, value.DigitCount))) & value.Suffix
        End Try
        Return value.SeriesName & " (" & preview & ")"
    End Function

    Public Shared Function ResolveCategoryNewParent(currentCategoryID As Long, currentCategoryName As String, selectedParentID As Long?) As Long?
        Return Nothing
    End Function

    ''' <summary>
    ''' A Nothing code or message becomes "" so a decision never carries Nothing.
    ''' </summary>
    Private Shared Function Decision(status As FrmItemCodeSaveDecisionStatus, normalizedCode As String, message As String) As FrmItemCodeSaveDecision
        Return New FrmItemCodeSaveDecision With {
            .Status = status,
            .NormalizedCode = If(normalizedCode, ""),
            .Message = If(message, "")
        }
    End Function

End Class
