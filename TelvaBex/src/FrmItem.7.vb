' Saves the item card from its Save button, first checking the record and then either creating a
' new item or updating an existing one through the item service. Validation runs in a fixed order:
' branch and standard-item checks, fresh master lookups, filter dimensions, category, code series,
' item code, then the checks that depend on each configured system mode. The form is the shared
' state. Controls are filled with defaults and composed names before the values are sent, and
' service results are written back into them. After either save path, the unit, barcode, gift and
' ratio saves run, stores are refreshed and a tab is chosen.
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports TelvaBex.SilaItemSavePreparationService

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' Branch databases stop here when the card is a seeded item, before the loading scope
        ' starts or any validation runs.
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededCard(Me, SilaBranchCard.Item, CLng(OBJ.ToDec(ItemID.Text, Nothing))) Then Exit Sub

        ' The loading scope is disposed by the Using block on every Exit Sub below, so the early
        ' returns need no cleanup of their own.
        Using RecordStatus.BeginLoading()
            If ItemName.Text.Trim = "" Then
                XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ItemName.Select()
                Exit Sub
            End If

            ' An ID that parses to zero marks a new item; that flag chooses the create or update
            ' branch and the ID exclusions used later.
            Dim isNewItem As Boolean = OBJ.ToDec(ItemID.Text, Nothing) = 0
            ' Existing items must pass the child-mutation check before any lookup is refreshed;
            ' the update branch repeats this check after the defaults are applied.
            If Not isNewItem AndAlso Not AllowItemChildMutation(False) Then Exit Sub

            Dim selectedCategoryID As Long? = NullableMasterID(ItemCategoryID)
            Dim selectedSeries As VelratoItemCodeSeriesLookup
            Dim codeSaveDecision As FrmItemCodeSaveDecision
            Try
                ' Only existing items are checked here, because a new item has no stored row to
                ' classify yet.
                If Not isNewItem AndAlso Not SilaItemMasterQueryHelper.IsStandardItem(ItemMasterConnectionString, CLng(OBJ.ToDec(ItemID.Text, Nothing))) Then
                    XtraMessageBox.Show("هذا السجل غير متاح للحفظ من بطاقة الأصناف. افتح خدمات المستشفى من الخدمات والتشخيصات.",
                                        "بطاقة الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' Re-read master rows before using the in-memory combo snapshot. This keeps
                ' a barcode/item edit screen open for a while from accepting stale categories
                ' or item code series.
                RefreshItemMasterLookups()
                ' Runs after the lookups are refreshed, so the filter group and classification are
                ' checked against current master rows.
                If Not ValidateAndResolveFilterDimensions(isNewItem) Then Exit Sub

                ' Category is optional, but a selected category must still be active.
                If Not SilaItemSavePreparationService.ValidateItemSelection(
                    selectedCategoryID,
                    ItemMasterConnectionString,
                    If(isNewItem, Nothing, _originalItemCategoryID)).IsValid Then
                    XtraMessageBox.Show("الفئة المختارة غير موجودة أو موقوفة. يمكن ترك الفئة فارغة، ويمكن للصنف القديم الاحتفاظ بفئته الموقوفة دون تغيير.",
                                        "تعريفات الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ItemCategoryName.Select()
                    Exit Sub
                End If

                ' The series is resolved after the category check because it depends on the
                ' category that was just validated.
                RefreshEffectiveCodeSeries()
                selectedSeries = FindSelectedSeries()
                If isNewItem Then
                    ' Only new items need an active series; an existing item may save with a
                    ' missing or inactive one because its code already exists.
                    If selectedSeries Is Nothing OrElse Not selectedSeries.IsActive Then
                        XtraMessageBox.Show("لا يوجد تسلسل أرقام فعال لفئة الصنف ولا تسلسل افتراضي. حدد تسلسلًا للفئة من إدارة التعريفات.",
                                            "تعريفات الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ItemCategoryName.Select()
                        Exit Sub
                    End If
                End If

                ' The decision combines whether the item is new, the typed code and whether the
                ' series allows manual codes; with no series, manual entry counts as not allowed.
                codeSaveDecision = FrmItemMasterUiLogic.DecideCodeSave(
                    isNewItem,
                    ItemCode.Text,
                    selectedSeries IsNot Nothing AndAlso selectedSeries.AllowManual)
                Select Case codeSaveDecision.Status
                    Case FrmItemCodeSaveDecisionStatus.Automatic
                        ' An automatic decision clears the code so the creation service can assign
                        ' one from the series.
                        ItemCode.Text = ""
                    Case FrmItemCodeSaveDecisionStatus.ManualNotAllowed
                        XtraMessageBox.Show("سلسلة الأكواد المختارة لا تسمح بإدخال كود صنف يدوي.",
                                            "كود الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ItemCode.Select()
                        Exit Sub
                    Case FrmItemCodeSaveDecisionStatus.Invalid
                        XtraMessageBox.Show("كود الصنف مطلوب وألا يتجاوز الطول المسموح.",
                                            "كود الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ItemCode.Select()
                        Exit Sub
                    Case Else
                        ' A manual code is checked for uniqueness; an existing item passes its own
                        ' ID so its current code does not count as a duplicate.
                        Dim codeValidation = SilaItemSavePreparationService.ValidateManualCode(
                            codeSaveDecision.NormalizedCode,
                            If(isNewItem, Nothing, New Long?(CLng(OBJ.ToDec(ItemID.Text, Nothing)))),
                            ItemMasterConnectionString)
                        If Not codeValidation.IsValid Then
                            XtraMessageBox.Show("كود الصنف مستخدم مسبقاً أو غير صالح.",
                                                "كود الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            ItemCode.Select()
                            Exit Sub
                        End If
                        ' The normalized form of the code is written back so the saved value
                        ' matches what was validated.
                        ItemCode.Text = codeValidation.NormalizedCode
                End Select
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "تعذر التحقق من تعريفات الصنف.",
                    ex,
                    "FrmItem.BtnSave_Click",
                    Me,
                    "تعذر التحقق من تعريفات الصنف: " & ex.Message,
                    MessageBoxIcon.Error,
                    "")
                Exit Sub
            End Try


            ' In restaurant mode, item types at index 0 and 4 fall back to the system default unit
            ' while other types must have a unit entered; outside restaurant mode a blank unit
            ' always takes the default.
            If ProgDr("SystemEdit_Resturant") = 1 Then
                If ItemType.SelectedIndex = 0 Or ItemType.SelectedIndex = 4 Then
                    If DefultUnitName.Text = "" Then DefultUnitName.Text = SysDefultUnity
                Else
                    If DefultUnitName.Text = "" Then
                        XtraMessageBox.Show("الرجـاء التأكد من إدخال وحدة الصنف", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        DefultUnitName.Select()
                        Exit Sub
                    End If
                End If
            Else
                If DefultUnitName.Text = "" Then DefultUnitName.Text = SysDefultUnity
            End If

            ' An unselected item type defaults to index 1 in restaurant mode or when the system
            ' type setting is 4, and to index 0 otherwise.
            If ProgDr("SystemEdit_Resturant") = 1 Or OBJ.ToDec(ProgDr("SystemType"), Nothing) = 4 Then
                If ItemType.SelectedIndex < 0 Then ItemType.SelectedIndex = 1
            Else
                If ItemType.SelectedIndex < 0 Then ItemType.SelectedIndex = 0
            End If

            ' A missing currency takes the system currency ID and name together, so the two fields
            ' stay paired.
            If OBJ.ToDec(ItemCurrID.Text, Nothing) = 0 Then
                ItemCurrID.Text = SysCurrID
                ItemCurrName.Text = SysCurrName
            End If

            ' The description is rebuilt before the full name is composed. For example, 120 and 80
            ' with height 0 give "120 * 80"; a height of 30 appends " * 30".
            If ProgDr("SystemEdit_PelteZa") = 1 Then
                ItemAlwasf.Text = OBJ.ToDec(ItemAltol.Text, "n0") & " * " & OBJ.ToDec(ItemAlard.Text, "n0")
                If OBJ.ToDec(ItemAlertefa.Text, Nothing) <> 0 Then ItemAlwasf.Text &= " * " & OBJ.ToDec(ItemAlertefa.Text, "n0")
            End If

            ' Blank parts still add their separating spaces, so the full name can contain runs of
            ' spaces and always ends with one.
            ItemFullName.Text = ItemCategoryName.Text.Trim & " " & ItemAlwasf.Text.Trim & " " & ItemStoreName.Text.Trim & " " & ItemSecondName.Text.Trim & " " & ItemPartNumber.Text.Trim & " " & ItemNote.Text.Trim & " " & ItemModel.Text.Trim & " " & ItemMadeYear.Text.Trim & " "

            If ProgDr("SystemEdit_Gartefen") = 1 Then
                ' In this mode the store name is appended a second time, at the end.
                ItemFullName.Text &= ItemAlraqmAltejary.Text.Trim & " " & ItemCarName.Text.Trim & " " & ItemCarModel.Text.Trim & " " & ItemGlassType.Text.Trim & " " & ItemGlassColor.Text.Trim & " " & ItemAlmaqas.Text.Trim & " " & ItemStoreName.Text.Trim
                ' The composed name replaces the entered one only when it is not blank.
                Dim glassItemName As String = ItemGlassType.Text.Trim & " " & ItemCarName.Text.Trim & " " & ItemCarModel.Text.Trim & " " & ItemGlassColor.Text.Trim
                If glassItemName.Trim <> "" Then ItemName.Text = glassItemName
            End If

            If ProgDr("SystemEdit_Car") = 1 Then
                ' Car fields are appended after any glass fields when both modes are on.
                ItemFullName.Text &= CarIDNo.Text.Trim & " " & CarColor.Text.Trim & " " & CarCountry.Text.Trim & " " & CarMeter.Text.Trim & " " & CarYearMade.Text & " " & CarMoreInfo.Text.Trim
            End If

            If ProgDr("SystemEdit_PelteZa") = 1 Then
                ' Each mode's fields are appended in turn, so with several modes on the full name
                ' carries every block in the order of these checks.
                ItemFullName.Text &= ItemTreeName.Text.Trim & " " & ItemKham2.Text.Trim & " " & ItemKham1.Text.Trim & " " & ItemKham3.Text.Trim & " " & ItemKham2Wazn.Text & " " & ItemKham1Wazn.Text.Trim & " " & ItemKham3Wazn.Text.Trim & " " & ItemTadlee.Text.Trim & " " & ItemSenf.Text.Trim & " " & ItemAltol.Text.Trim & " " & ItemAlard.Text & " " & ItemAlertefa.Text.Trim & " " & ItemSharehaAltol.Text.Trim & " " & ItemSharehaAlard.Text.Trim & " " & ItemForma.Text.Trim & " " & ItemAdadInForma.Text.Trim & " " & ItemMasaha.Text.Trim & " " & MontajNote.Text & " " & ItemClolorCount.Text.Trim & " " & ItemKlasheh.Text.Trim & " " & MontajColor1.Text.Trim & " " & MontajColor2.Text.Trim & " " & MontajColor3.Text.Trim & " " & MontajColor4.Text.Trim & " " & MontajColor5.Text & " " & ItemTaglef.Text.Trim & " " & ItemTransfer.Text.Trim
            End If

            If ProgDr("SystemEdit_Resturant") = 1 Then
                ' An empty or unselected printer choice falls back to the first entry for both
                ' printers.
                If ItemTalabyaPrinter.SelectedIndex < 0 Or ItemTalabyaPrinter.Text.Trim = "" Then ItemTalabyaPrinter.SelectedIndex = 0
                If ItemBarPrinter.SelectedIndex < 0 Or ItemBarPrinter.Text.Trim = "" Then ItemBarPrinter.SelectedIndex = 0
            End If

            If ProgDr("SystemEdit_Car") = 1 Then
                If CarIDNo.Text.Trim <> "" Then
                    ' The chassis lookup skips the current item ID and deleted rows; for a new
                    ' item the ID is zero. Quotes in the input are doubled before it is placed in
                    ' the SQL text.
                    Dim quary = "SELECT ItemID, ItemName FROM TblItem WHERE CarIDNo=N'" & CarIDNo.Text.Trim.Replace("'", "''") & "' AND ItemID<>" & OBJ.ToDec(ItemID.Text, Nothing) & " AND Del=0"
                    Dim Dt = OBJ.GetDataTable(quary)
                    If Not IsNothing(Dt) Then
                        If Dt.Rows.Count > 0 Then
                            XtraMessageBox.Show("رقم الهيكل تم إدخال مسبقاً للمركبة: [ " & Dt.Rows(0)("ItemID") & " - " & Dt.Rows(0)("ItemName") & " ]  الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If
                    End If
                End If
            End If

            Dim HomeAssistantURL = ProgDr("HomeAssistantURL")
            ' The device checks run only when the URL setting is present, not blank and not "0".
            If Not (IsNothing(HomeAssistantURL) OrElse HomeAssistantURL.ToString.Trim = "" OrElse HomeAssistantURL = "0") Then
                If SmartDeviceID.Text.Trim <> "" Then
                    ' Like the chassis check, this rejects a device ID already used by another
                    ' live item.
                    Dim quary = "SELECT ItemID, ItemName FROM TblItem WHERE SmartDeviceID=N'" & SmartDeviceID.Text.Trim.Replace("'", "''") & "' AND ItemID<>" & OBJ.ToDec(ItemID.Text, Nothing) & " AND Del=0"
                    Dim Dt = OBJ.GetDataTable(quary)
                    If Not IsNothing(Dt) Then
                        If Dt.Rows.Count > 0 Then
                            XtraMessageBox.Show("هذا المعرف هذا تم إدخال مسبقاً للجهـاز: [ " & Dt.Rows(0)("ItemID") & " - " & Dt.Rows(0)("ItemName") & " ]  الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If
                    End If
                End If

                ' With that setting active, any unit other than minute or hour is replaced by
                ' minute.
                If DefultUnitName.Text <> "دقيقة" And DefultUnitName.Text <> "ساعة" Then
                    DefultUnitName.Text = "دقيقة"
                End If
            End If

            ' Only InvalidOperationException from image serialization is turned into a warning
            ' that stops the save; other exceptions are not caught here.
            Try
                SerializeItemImage()
            Catch ex As InvalidOperationException
                XtraMessageBox.Show(ex.Message, "صورة الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ItemImage.Select()
                Exit Sub
            End Try

            ' The image control keeps this changed name during the save steps and gets its usual
            ' name back once a save branch completes.
            ItemImage.Name = "Item_Image"

            If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
                ' Only a Yes answer marks the item as tracked by expiry date; No and Cancel both
                ' continue the save unchanged.
                If SilaExpiryDateSettings.IsEnabled AndAlso XtraMessageBox.Show("هـل الصـنف خاضـع لتـاريخ الصلاحيـة ؟", "رسـالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then ItemHasSlahia.IsOn = True

                Del.Text = 0
                SaveUser.Text = User
                SaveDate.Text = Format(Now, SysDateFormat)
                SaveTime.Text = Format(Now, "HH:mm:ss")

                ' Convert.ToString turns a Nothing tag into an empty string, so the Trim call is
                ' safe when no barcode was passed in.
                Dim Barcode As String = Convert.ToString(TxtItemBarcode.Tag).Trim()
                ' The status token started here is handed to ReportSaved only on success; a failed
                ' create exits without reporting it.
                Dim savingStatus = RecordStatus.BeginOperation()

                ' The CLEAR marker is sent as an empty barcode, so the service gets either a real
                ' barcode or none.
                Dim createResult = VelratoItemCreationService.CreateItem(BuildNewItemCreationRequest(If(Barcode <> "CLEAR", Barcode, "")),
                                                                     ItemMasterConnectionString)

                If Not createResult.IsSuccess Then
                    ' The message falls back to a default when the service gives none, and any
                    ' diagnostic text is added on a new line.
                    Dim failureMessage As String = If(createResult.UserMessage, "").Trim()
                    If failureMessage = "" Then failureMessage = "لم يتم حفظ السجل."
                    If Not String.IsNullOrWhiteSpace(createResult.Diagnostic) Then
                        failureMessage &= vbCrLf & createResult.Diagnostic.Trim()
                    End If
                    XtraMessageBox.Show(failureMessage, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ERR = ""
                ' The service-assigned ID, code, filter IDs and unit ID are copied back so the
                ' later child saves and the next Save see the item as existing.
                ItemID.Text = createResult.ItemID.ToString()
                ItemCode.Text = createResult.ItemCode
                ItemFilterGroupID.Text = If(createResult.ItemFilterGroupID Is Nothing, "", createResult.ItemFilterGroupID.ToString())
                ItemFilterClassificationID.Text = If(createResult.ItemFilterClassificationID Is Nothing, "", createResult.ItemFilterClassificationID.ToString())
                BarcodeUnitID.Text = createResult.UnitID.ToString()
                BarcodeUnitName.Text = DefultUnitName.Text
                ' The just-saved selection becomes the baseline that later saves compare against.
                RememberOriginalItemMasterSelection()


                ' A barcode history entry is written only for a real barcode, neither blank nor
                ' CLEAR.
                If Barcode <> "" And Barcode <> "CLEAR" Then
                    Dim Bd As String = "إضافة الباركود: [ " & Barcode & " ]  إلى الصنف: [ " & OBJ.ToDec(ItemID.Text, Nothing) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " "
                    SetUserHistory(0, 0, "إضافة باركود", Bd)
                End If

                RecordStatus.ReportSaved(savingStatus, "تم حفظ بيانات الصنف الأساسية")

                SetUserHistory(0, 0, "إضافة صنف", "إضافة الصنف [ " & OBJ.ToDec(ItemID.Text, Nothing) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")

                ' This tab choice can be replaced by the mode-based tab selection after the child
                ' saves run.
                If ProgDr("ChFatoraBarcode") = 1 Then
                    XtraTabControl1.SelectedTabPage = XtraTabPageBarcode
                    If GroupControlCysarex.Visible = True Then Altol.Select() Else ItemBarcode.Select()
                Else
                    XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo
                    UnitName.Select()
                End If


            Else
                If Not AllowItemChildMutation(False) Then Exit Sub
                ' Calls that pass Nothing for e skip the confirmation, so saving from code runs
                ' without prompting.
                If Not IsNothing(e) Then
                    If XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then Exit Sub
                End If

                Dim ItmID = OBJ.ToDec(ItemID.Text, Nothing)
                ' The stored ItemSar value is read before the update and passed to the commit hook
                ' with the unit-price choice.
                Dim OldItemSar = OBJ.ToDec(OBJ.GetValue("SELECT ItemSar FROM TblItem WHERE ItemID=" & ItmID, "ItemSar"), Nothing)

                Dim itemUpdateValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                CollectItemInsertValues(Me, itemUpdateValues)
                ' The collected values are completed with the serialized image, which overwrites
                ' any ItemImage entry gathered from the controls.
                itemUpdateValues("ItemImage") = SerializeItemImage()

                Dim newFilterGroupID = NullableMasterID(ItemFilterGroupID)
                Dim newFilterClassificationID = NullableMasterID(ItemFilterClassificationID)
                ' Inactive filter dimensions are allowed only when both IDs are unchanged; for
                ' example, an original group 5 with a new group 5 and both classifications Nothing
                ' gives True, while switching to group 6 gives False.
                Dim updateMasterSelection = NullableIDsEqual(_originalItemFilterGroupID, newFilterGroupID) AndAlso
                                           NullableIDsEqual(_originalItemFilterClassificationID, newFilterClassificationID)

                Dim UpdatePricesUnity As Boolean = False
                ' The unit-price question is asked only when the form is dirty and the item has
                ' more than one unit row.
                If is_Dirty AndAlso OBJ.ToDec(OBJ.GetValue("SELECT COUNT(*) UnitCount FROM TblUnity WHERE ItemID=" & ItmID, "UnitCount"), Nothing) > 1 Then
                    UpdatePricesUnity = (XtraMessageBox.Show("هـل تريد تحديث أسـعـار الوحدات الإضافية للصنف ؟",
                                                             "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes)
                End If

                Dim savingStatus = RecordStatus.BeginOperation()
                Dim updateResult = VelratoItemCreationService.UpdateItem(New VelratoItemUpdateRequest() With {
                    .ItemID = ItmID,
                    .ItemFilterGroupID = NullableMasterID(ItemFilterGroupID),
                    .ItemFilterGroupName = ItemFilterGroupName.Text.Trim(),
                    .ItemFilterClassificationID = NullableMasterID(ItemFilterClassificationID),
                    .ItemFilterClassificationName = ItemFilterClassificationName.Text.Trim(),
                    .AllowInactiveFilterDimensions = updateMasterSelection,
                    .SaveUser = CLng(OBJ.ToDec(User, Nothing)),
                    .ItemValues = itemUpdateValues,
                    .BeforeCommit = ItemUpdateSaveHook(OldItemSar, UpdatePricesUnity)
                }, ItemMasterConnectionString)

                If Not updateResult.Succeeded Then
                    Dim failureMessage As String = If(updateResult.UserMessage, "").Trim()
                    If failureMessage = "" Then failureMessage = "لم يتم تعديل السجل."
                    If Not String.IsNullOrWhiteSpace(updateResult.Diagnostic) Then
                        failureMessage &= vbCrLf & updateResult.Diagnostic.Trim()
                    End If
                    XtraMessageBox.Show(failureMessage, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ' The filter IDs returned by the service replace the form values, and they then
                ' become the new baseline.
                ItemFilterGroupID.Text = If(updateResult.ItemFilterGroupID Is Nothing, "", updateResult.ItemFilterGroupID.ToString())
                ItemFilterClassificationID.Text = If(updateResult.ItemFilterClassificationID Is Nothing, "", updateResult.ItemFilterClassificationID.ToString())
                RememberOriginalItemMasterSelection()

                ' The cached thumbnail for this ID is invalidated so an updated image is not
                ' served from the cache.
                VelratoItemImageThumbnailCache.Invalidate(ItmID)
                RecordStatus.ReportSaved(savingStatus, "تم تعديل بيانات الصنف الأساسية")
                SetUserHistory(0, 0, "تعديل صنف", "تعديل بيانات الصنف [ " & OBJ.ToDec(ItemID.Text, Nothing) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            End If


            ItemImage.Name = "ItemImage"


            ' These child saves run after both a create and an update, using the ID now in the
            ' form; Nothing arguments mark them as calls from code.
            BtnSaveUnity_Click(Nothing, Nothing)
            BtnSaveBarcode_Click(Nothing, Nothing, False)
            BtnSaveGift_Click(Nothing, Nothing)
            BtnSaveItemNisba_Click(Nothing, Nothing)
            RefreshStoreItem()

            Try
                ' When a barcode was passed in through the tag, the form pauses and closes after
                ' saving; a Nothing tag makes the late-bound Trim throw, which is swallowed and
                ' lets the save flow continue.
                If TxtItemBarcode.Tag.trim <> "CLEAR" And TxtItemBarcode.Tag.trim <> "" Then
                    Threading.Thread.Sleep(1000)
                    Me.Close()
                    Exit Sub
                End If
            Catch ex As Exception

            End Try

            ' The grid refresh is started without waiting, so the tab selection below is not held
            ' up by it.
            RunItemRefreshWithoutWaiting(FillGrid(""))

            Dim moved As Boolean = False


            ' These checks are not exclusive; when several modes are on, the last match wins, so
            ' restaurant beats car and car beats the glass tab.
            If ProgDr("SystemEdit_Gartefen") = 1 Then
                XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo_Gartefen
                moved = True
            End If

            If ProgDr("SystemEdit_Car") = 1 Then
                XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo_Car
                moved = True
            End If

            If ProgDr("SystemEdit_Resturant") = 1 Then
                XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo_Resturant
                moved = True
            End If

            ' With no mode tab chosen, navigation follows the same barcode-setting rule as after a
            ' new item is created.
            If moved = False Then
                If ProgDr("ChFatoraBarcode") = 1 Then
                    XtraTabControl1.SelectedTabPage = XtraTabPageBarcode
                    If GroupControlCysarex.Visible = True Then Altol.Select() Else ItemBarcode.Select()
                Else
                    XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo
                    UnitName.Select()
                End If

            End If

            ' The dirty flag is cleared only when the whole save finishes; every early exit above
            ' leaves it unchanged.
            is_Dirty = False
        End Using

    End Sub
End Class
