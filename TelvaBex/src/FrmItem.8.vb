' Runs the item card's record lifecycle: it loads an item by its ID, resets the form for a new
' entry, deletes an item together with its units and barcodes, and prints the item grid.
' ItemID_KeyDown builds one query for the master row and binds it through OBJ. It then refreshes
' the lookup names and starts the child-grid fills. BtnNew_Click either refreshes those same grids
' or wipes the form back to edition-specific defaults. BtnDelete_Click ends by calling
' BtnNew_Click. Both load and reset run inside a RecordStatus.BeginLoading scope and finish by
' clearing is_Dirty.
Imports DevExpress.XtraEditors

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' Nothing happens while no item is loaded, because a zero ItemID means there is no saved
        ' record to delete.
        If OBJ.ToDec(ItemID.Text) <> 0 Then
            If Not AllowItemChildMutation(True) Then
                Exit Sub
            End If

            ' Any invoice movement row for the item blocks deletion. A single matching row is
            ' enough, hence TOP(1).
            If OBJ.CheckRecordExsist("SELECT TOP(1) ItemID FROM TblFatoraHAraka  WHERE ItemID=" & OBJ.ToDec(ItemID.Text)) = True Then
                XtraMessageBox.Show("لا يمـكن حـذف هذا الصـنـف لأن لديـه حـركـة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf OBJ.CheckRecordExsist("SELECT TOP(1) ItemIDGift FROM TblItemGift  WHERE ItemIDGift=" & OBJ.ToDec(ItemID.Text)) = True Then
                XtraMessageBox.Show("لا يمـكن حـذف هذا الصـنـف لأنه مرتبط بصنف مرتبط", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.No Then
                ' Deletes the rows keyed by this ItemID from TblItem, TblUnity and TblBarcode in
                ' one call. Its error text is empty on success.
                ERR = OBJ.DeleteRowMultiTable("TblItem", "TblUnity", "TblBarcode", "ItemID", "ItemID", "ItemID", OBJ.ToDec(ItemID.Text), OBJ.ToDec(ItemID.Text), OBJ.ToDec(ItemID.Text), Me)
                If ERR <> "" Then
                    Call FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbCrLf & ERR.Trim, "FrmItem.BtnDelete_Click", Me, MessageBoxIcon.Error)
                Else
                    ' The percentage rows are removed only after the main delete succeeded. They
                    ' go through a separate command, after making sure their table exists.
                    EnsureItemNisbaSchema()
                    ERR = OBJ.SqlCommand("DELETE FROM TblItemNisba WHERE ItemID=" & OBJ.ToDec(ItemID.Text))
                    If ERR <> "" Then
                        Call FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف نسبة الصنف" & vbCrLf & ERR.Trim, "FrmItem.BtnDelete_Click", Me, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    ' The history line is built before BtnNew_Click, because that call clears
                    ' ItemName and ItemID.
                    SetUserHistory(0, 0, "حذف صنف", "حذف الصنف [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
                    ' Resetting through the new-record path leaves the form empty after a
                    ' successful delete.
                    Call BtnNew_Click(Nothing, Nothing)
                End If
            End If
        End If
    End Sub
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' The using block ends the loading scope on every exit, including the early Exit Sub
        ' branches below.
        Using RecordStatus.BeginLoading()
            ' A nonzero unit or barcode ID means a child entry is being edited. New then only
            ' reloads the child grids and returns focus to the open tab, and the item itself stays
            ' loaded.
            If OBJ.ToDec(UnitID.Text) <> 0 Or OBJ.ToDec(BarcodeID.Text) <> 0 Then
                RunItemRefreshWithoutWaiting(FillUnity())
                RunItemRefreshWithoutWaiting(FillBarcode())
                RunItemRefreshWithoutWaiting(FillSlahiaDate())
                RunItemRefreshWithoutWaiting(FillStore())
                RunItemRefreshWithoutWaiting(FillSerialNumber())
                RunItemRefreshWithoutWaiting(FillItemGift())
                RunItemRefreshWithoutWaiting(FillItemNisba())

                If XtraTabControl1.SelectedTabPage.Name = XtraTabPageUnity.Name Then
                    UnitName.Select()
                    Exit Sub
                ElseIf XtraTabControl1.SelectedTabPage.Name = XtraTabPageBarcode.Name Then
                    If GroupControlCysarex.Visible Then
                        Altol.Select()
                    Else
                        ItemBarcode.Select()
                    End If
                    Exit Sub
                End If
                Exit Sub
            End If

            ' This is a full reset. The generic clear empties the controls, and the lines after it
            ' restore the fields that need non-empty defaults or cleared grid sources.
            OBJ.ClearControls(Me, "CLEAR")
            MarbleWastePercent.EditValue = Nothing
            _originalItemCategoryID = Nothing
            GridControl2.DataSource = Nothing
            GridControl3.DataSource = Nothing
            GridControlItemNisba.DataSource = Nothing

            SaveUser.Text = DBNull.Value.ToString
            SaveDate.Text = DBNull.Value.ToString
            SaveTime.Text = DBNull.Value.ToString

            TxtItemBarcode.Text = "البحث برقم الباركود ..."
            If ProgDr("SystemEdit_Resturant") = 1 Then
                DefultUnitName.Text = ""
            Else
                DefultUnitName.Text = SysDefultUnity
            End If

            ItemMelsavel.Text = "0.000"
            ItemCost.Text = "0.000"
            ItemSar.Text = "0.000"
            ItemSarJ.Text = "0.000"
            ItemSarJJ.Text = "0.000"
            UnitKmia.Text = "0.000"
            UnitSar.Text = "0.000"

            ' Restaurant editions and SystemType 4 start a new item with the second item type. All
            ' others start with the first.
            If ProgDr("SystemEdit_Resturant") = 1 Or OBJ.ToDec(ProgDr("SystemType")) = 4 Then
                ItemType.SelectedIndex = 1
            Else
                ItemType.SelectedIndex = 0
            End If
            LabelItemMelsavelLow.Text = "حد الطلب :"
            ItemImage.Name = "ItemImage"

            If ItemType.SelectedIndex <> 3 Then
                ItemSenf.SelectedIndex = -1
            Else
                ItemSenf.SelectedIndex = 0
            End If
            ItemClolorCount.Value = 3

            ' A failure while loading master defaults is reported, but the rest of the reset still
            ' runs.
            Try
                ApplyNewItemMasterDefaults()
            Catch ex As Exception
                Call FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحميل تعريفات الصنف الافتراضية.", ex, "FrmItem.BtnNew_Click", Me,
                    "تعذر تحميل تعريفات الصنف الافتراضية: " & ex.Message, MessageBoxIcon.Error)
            End Try

            RunItemRefreshWithoutWaiting(FillGrid())
            RunItemRefreshWithoutWaiting(LoadDevicesAsync())

            XtraTabControlItem.SelectedTabPage = XtraTabPageMain
            Dim expirySettingEnabled = SilaExpiryDateSettings.IsEnabled()
            ' Keeps the expiry setting as it was read at this reset, and also uses it to show or
            ' hide the expiry tab.
            _newClickExpirySetting = expirySettingEnabled
            If expirySettingEnabled Then
                XtraTabPageSlahiaDate.PageVisible = True
            Else
                XtraTabPageSlahiaDate.PageVisible = False
                ' With expiry dates disabled, the switch is forced off so that a hidden tab cannot
                ' leave expiry tracking on.
                ItemHasSlahia.IsOn = False
            End If

            ' Gartefen, Car and Restaurant each choose a tab, and the last enabled one wins. The
            ' barcode or more-info default applies only when none of them is enabled.
            Dim SkipDefultTab As Boolean = False
            If ProgDr("SystemEdit_Gartefen") = 1 Then
                XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo_Gartefen
                SkipDefultTab = True
            End If

            If ProgDr("SystemEdit_Car") = 1 Then
                XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo_Car
                SkipDefultTab = True
            End If

            If ProgDr("SystemEdit_Resturant") = 1 Then
                XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo_Resturant
                ItemTalabyaPrinter.Properties.Items.Clear()
                ItemBarPrinter.Properties.Items.Clear()
                ' Both printer lists are rebuilt from the printers installed on this machine.
                For Each strPrinter As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                    ItemTalabyaPrinter.Properties.Items.Add(strPrinter)
                    ItemBarPrinter.Properties.Items.Add(strPrinter)
                Next
                ' Each insert at index 0 pushes the previous one down. With printers P1 and P2,
                ' the final order is "by category", "don't print", P1, P2, so index 0 selects "by
                ' category".
                ItemTalabyaPrinter.Properties.Items.Insert(0, "لا تطبع")
                ItemTalabyaPrinter.Properties.Items.Insert(0, "حسب الفئة")

                ItemBarPrinter.Properties.Items.Insert(0, "لا تطبع")
                ItemBarPrinter.Properties.Items.Insert(0, "حسب الفئة")

                ItemTalabyaPrinter.SelectedIndex = 0
                ItemBarPrinter.SelectedIndex = 0
                SkipDefultTab = True
            End If
            If SkipDefultTab = False Then
                If ProgDr("ChFatoraBarcode") = 1 Then
                    XtraTabControl1.SelectedTabPage = XtraTabPageBarcode
                    If GroupControlCysarex.Visible Then
                        Altol.Select()
                    Else
                        ItemBarcode.Select()
                    End If
                Else
                    XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo
                    UnitName.Select()
                End If
            End If

            ' The system currency fills in only when the reset left no currency on the item.
            If OBJ.ToDec(ItemCurrID.Text) = 0 Then
                ItemCurrID.Text = SysCurrID
                ItemCurrName.Text = SysCurrName
            End If

            'تنظيف الفرم وعمل تشيك
            ItemName.Select()
            ' These flags are cleared last, so the default values set above do not count as user
            ' edits.
            IsGridEditForm = False
            SkipSearch = False
            is_Dirty = False
            RecordStatus.ReportNew()
        End Using

    End Sub

    ''' <summary>
    ''' Builds the print header from the caption of the current user, the current time and the
    ''' filter active on GridView1, so the printout states which rows it covers.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim frame As New VelratoReportFrameInfo With {
            .Title = "الأصناف",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }

        ' The filter is read at print time, so the header matches the rows the grid shows at that
        ' moment.
        frame.AddGridFilter(GridView1)

        Return frame
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim PS As New DevExpress.XtraPrinting.PrintingSystem
        Dim Link1 As New DevExpress.XtraPrinting.PrintableComponentLink(PS)
        PS.Links.Add(Link1)
        ' The printable link wraps GridControl1 directly, so the preview shows the grid as it is
        ' currently laid out.
        Link1.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(Link1)
        Link1.RightToLeftLayout = True
        VelratoReportFrame.Apply(Link1, BuildPrintFrame())

        'show preview form
        PS.ExportOptions.PrintPreview.DefaultFileName = "الأصناف"
        ' The viewer is attached before CreateDocument and refreshed on both sides of it, so the
        ' preview shows the generated pages.
        FrmReport.docViewer.DocumentSource = Link1
        FrmReport.docViewer.Refresh()
        Link1.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        ' The document source is detached before the link and printing system are disposed, so the
        ' shared preview form does not keep disposed objects.
        FrmReport.docViewer.DocumentSource = Nothing
        Link1.Dispose()
        PS.Dispose()
        ' The print is logged after the preview closes, whatever the user did in it.
        SetUserHistory(0, 0, "طباعة الأصناف", "طباعة قائمة الأصناف " & " عند الساعة: " & Now & " ")

    End Sub
    Private Sub ItemID_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemID.KeyDown
        Using RecordStatus.BeginLoading()
            ' A null event argument lets other code trigger a load directly, without a key press.
            If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
                ' Items that fail the standard-item check are refused here. The same filter is
                ' appended to the main query below.
                If OBJ.ToDec(ItemID.Text) > 0 AndAlso Not SilaItemMasterQueryHelper.IsStandardItem(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(ItemID.Text))) Then
                    XtraMessageBox.Show("هذا السجل غير متاح في بطاقة الأصناف. خدمات المستشفى تُفتح من الخدمات والتشخيصات.", "بطاقة الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                Dim salnashar As String = ""
                ' Only the PelteZa edition adds the tree number and name as an extra column.
                If ProgDr("SystemEdit_PelteZa") = 1 Then
                    salnashar = " , (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.ItemTreeID) AS ItemTreeName "
                End If
                ' Gives the latest purchase price per unit with its currency name. CurrSar is
                ' divided by UnitKmia, and a zero or null quantity counts as 1. For example, 12
                ' over a quantity of 4 shows as "3.000" followed by the currency name. Only
                ' non-waiting, non-deleted purchase-type documents (types 2, 6 and 14) with a
                ' positive purchase quantity and no paid quantity count, newest first.
                Dim LastItemSarShra = "(SELECT TOP(1) (CONVERT(nVarchar, FORMAT(CurrSar/ISNULL(NULLIF(UnitKmia, 0), 1), 'n3')) + ' ' + CONVERT(nVarchar, (SELECT CurrName FROM TblCurrency WHERE CurrID=y.CurrID))) As LastItemSarShra " &
            "FROM TblFatoraHaraka y JOIN TblFatora z On ( y.FatoraID=z.FatoraID And y.DocumentType=z.DocumentType) JOIN TblSheet s On y.DocumentType=s.SheetID " &
            "  WHERE ItemID=a.ItemID And (s.DocumentType=2 Or s.DocumentType=6 Or s.DocumentType=14) AND y.KmiaShra>0 AND ISNULL(y.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1" &
            " And (s.DocumentType=2 Or s.DocumentType=6 Or s.DocumentType=14) AND y.KmiaShra>0 AND ISNULL(y.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 And z.DocumentWait<>1 And z.Del<>1 " &
            " ORDER BY z.DocumentDate DESC, y.IDNumber DESC) AS ItemLastSarShra, "
                ' The ID goes through CLng before it is joined into the SQL, so only a whole
                ' number reaches the query. A fractional value is rounded to even, so 12.5 becomes
                ' 12.
                Dim SQLColmand = "SELECT " & LastItemSarShra &
            " FORMAT(CONVERT(DATE, a.CarYearMade), 'yyyy-MM') AS CarYearMade, a.*, " &
            " REPLACE(cp.FullPath,N' / ',N' \ ') AS ItemCategoryName," &
            " fg.GroupName AS ItemFilterGroupName, " &
            " fc.ClassificationName AS ItemFilterClassificationName, " &
            " lt.LegacyGroupName AS ItemGroup, lt.LegacyClassificationName AS ItemAltasnef," &
            " (SELECT UnitID FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1) AS DefultUnitID," &
            " (SELECT UnitName FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1) AS DefultUnitName," &
            " (SELECT CurrName FROM TblCurrency WHERE CurrID=a.ItemCurrID) AS ItemCurrName " & salnashar &
            " FROM dbo.TblItem a" &
            " LEFT JOIN dbo.ViewItemCategoryPath cp ON cp.CategoryID=a.ItemCategoryID" &
            " LEFT JOIN dbo.TblItemFilterGroup fg ON fg.FilterGroupID=a.ItemFilterGroupID" &
            " LEFT JOIN dbo.TblItemFilterClassification fc ON fc.FilterClassificationID=a.ItemFilterClassificationID" &
            " LEFT JOIN dbo.TblItemLegacyTaxonomy lt ON lt.ItemID=a.ItemID" &
            " WHERE a.ItemID=" & CStr(CLng(OBJ.ToDec(ItemID.Text))) & SilaItemMasterQueryHelper.StandardItemFilter(OBJ.SQLconn.ConnectionString, "a")
                Try
                    ' The flag is raised while the row binds, and the Finally clears it again even
                    ' if the load throws.
                    _refreshingItemFilterEditors = True
                    Dim dr As DataRow = Nothing
                    ERR = OBJ.GetDataRowByQuery(SQLColmand, Me, dr)
                    ApplyRestaurantPrinterComboState()
                    ApplyLoadedMarbleWastePercent(dr)
                Finally
                    _refreshingItemFilterEditors = False
                End Try

                ' A load error is shown, but the steps after it still run on whatever values the
                ' controls now hold.
                If ERR <> "" Then
                    Call FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmItem.ItemID_KeyDown", Me, MessageBoxIcon.Error)
                End If
                Try
                    ' The original selection is recorded both before and after the lookups and
                    ' names are refreshed. The second call leaves the post-refresh values as the
                    ' baseline.
                    RememberOriginalItemMasterSelection()
                    RefreshItemMasterLookups()
                    RefreshCurrentItemMasterNames()
                    RememberOriginalItemMasterSelection()
                Catch ex As Exception
                    Call FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحميل أسماء تعريفات الصنف.", ex, "FrmItem.ItemID_KeyDown", Me,
                        "تعذر تحميل أسماء تعريفات الصنف: " & ex.Message, MessageBoxIcon.Error)
                End Try
                ' The unit entry fields are cleared so that values from the previous item are not
                ' carried into this one.
                UnitKmia.Text = "0.000"
                UnitSar.Text = "0.000"
                ' The Tag holds a barcode waiting to be attached to whichever item gets loaded.
                ' "CLEAR" and an empty value mean none is pending.
                Dim txt = TxtItemBarcode.Tag.ToString.Trim
                If txt <> "" And txt <> "CLEAR" Then
                    ' Answering No skips only the merge. The currency label, child grids,
                    ' history entry and is_Dirty reset still run.
                    If XtraMessageBox.Show("هـل تريد تأكيد دمج رقم الباركود [ " & txt & " ] مع الصـنف [ " & ItemName.Text.Trim & " ] ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.No Then

                    ' The merged barcode is bound to the item's default unit.
                    BarcodeUnitID.Text = OBJ.ToDec(OBJ.GetValue("SELECT UnitID FROM TblUnity WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND UnitDefult=1", "UnitID"))
                    ERR = OBJ.AddFieldRow("TblBarcode", New Dictionary(Of String, Object) From {
                        {"ItemID", OBJ.ToDec(ItemID.Text)},
                        {"BarcodeUnitID", BarcodeUnitID.Text},
                        {"ItemBarcode", txt}
                    })
                    If ERR.Trim = "" Then
                        ' After the insert, the item's default barcode is reset to its lowest-ID
                        ' barcode that has no Alhozma value.
                        Dim cmd1 As String = "UPDATE TblItem SET DefultItemBarcode=(SELECT TOP(1) ItemBarcode FROM TblBarcode WHERE ItemID=TblItem.ItemID AND (Alhozma IS NULL OR Alhozma='') ORDER BY BarcodeID) WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " "
                        ' ERR was empty here, so it becomes a line break followed by the update's
                        ' own result.
                        ERR = ERR & vbCrLf & OBJ.SqlCommand(cmd1)
                        Dim saveTitel = "إضافة الباركود: [ " & txt & " ]  إلى الصنف: [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " "
                        SetUserHistory(0, 0, "إضافة باركود", saveTitel)
                    End If
                    End If
                End If

                ' Warns when the item's prices are not in the system currency.
                If OBJ.ToDec(ItemCurrID.Text) <> SysCurrID Then
                    LabelCurrName.Text = "الأسعار بـعمـلة [ " & ItemCurrName.Text.Trim & " ], للتأكيـد!!"
                Else
                    LabelCurrName.Text = ""
                End If

                RunItemRefreshWithoutWaiting(FillUnity())
                RunItemRefreshWithoutWaiting(FillBarcode())
                RunItemRefreshWithoutWaiting(FillSlahiaDate())
                RunItemRefreshWithoutWaiting(FillStore())
                RunItemRefreshWithoutWaiting(FillSerialNumber())
                RunItemRefreshWithoutWaiting(FillItemGift())
                RunItemRefreshWithoutWaiting(FillItemNisba())

                ' The vehicle expense total appears only in the car edition and only for an item
                ' with a vehicle ID. It sums the non-deleted receipt values for this item.
                If ProgDr("SystemEdit_Car") = 1 AndAlso CarIDNo.Text.Trim <> "" Then
                    Dim SQLEsal = "SELECT SUM(EsalAlQema) AS EsalAlQema FROM TblEsal a WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND Del<>1"
                    Dim EsalAlQema = OBJ.ToDec(OBJ.GetValue(SQLEsal, "EsalAlQema"))
                    CarMasrofNote.Text = "إجمالي مصاريف المركبة : " & EsalAlQema
                End If
                ItemName.Select()
                RecordStatus.ReportLoaded()
                SetUserHistory(0, 0, "عرض بيانات صنف", "عرض بيانات الصنف: [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
                ' The dirty flag is cleared after all the loading steps, so the values they set
                ' are not taken as edits.
                is_Dirty = False
            End If
        End Using
    End Sub
    ''' <summary>
    ''' The unit and barcode groups are enabled only while the ID is nonzero, so child rows can only
    ''' be added to an item that exists.
    ''' </summary>
    Private Sub ItemID_TextChanged(sender As Object, e As EventArgs) Handles ItemID.TextChanged
        If OBJ.ToDec(ItemID.Text) = 0 Then
            GroupUnity.Enabled = False
            GroupBarcode.Enabled = False
        Else
            GroupUnity.Enabled = True
            GroupBarcode.Enabled = True
        End If
    End Sub

End Class
