' Handles the FrmTarkeba buttons that pick a product, load its TblTarkeba component rows into
' GridDt_1, move the loaded components onto another product, and print either GridView2 or the
' template grid. Products are chosen through FrmSearchItem. The _lookupOpening flag is shared by
' the search and copy paths, so only one picker can be open at a time. A product is accepted only
' when its ItemType is 3 and it has a named default unit with a positive UnitKmia. New values are
' written inside SaveStatus.BeginLoading with _recalculatingTarkeba set, and
' RecalculateAllComponentsAndTotals runs once after the flag is cleared.
#Region "Imports"
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Repository
Imports DevExpress.XtraGrid.Views.Grid

#End Region
Partial Public Class FrmTarkeba
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Definitions"
#End Region

    ''' <summary>
    ''' Opens the archive for the product whose ID is in MontajID, with the current product name in
    ''' the caption.
    ''' </summary>
    Private Sub BtnArsheef_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnArsheef.Click
        Dim tempID As Object = OBJ.ToDec(MontajID.Text)
        ' A zero ID means no product is loaded, so there is nothing to attach documents to.
        If tempID = 0 Then Exit Sub
        SilaArchiveLauncher.Open(Me, OBJ.ToDec(88888888), tempID, "بيانات صنـف", "item", False, "إضـافـة مـسـتند | " + MontajName.Text)

    End Sub

    ''' <summary>
    ''' Prints GridView2's grid control in a frame titled from the form caption, stamped with the
    ''' current user and time.
    ''' </summary>
    Private Sub btn_print_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrint.Click

        Dim info As New VelratoReportFrameInfo With {
            .Title = SilaGridPrint.TitleFromCaption(Text),
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now}
        SilaGridPrint.ShowPreview(GridView2.GridControl, info)

    End Sub

    ''' <summary>
    ''' Counts GridDt_1 rows whose state is not Deleted. Deleted rows stay in Rows until changes are
    ''' accepted, so Rows.Count alone would overcount. Returns 0 when the table has not been created
    ''' yet.
    ''' </summary>
    Private Function CountLiveComponentRows() As Integer

        Dim cnt As Integer = 0
        If GridDt_1 Is Nothing Then Return cnt
        For Each row As DataRow In GridDt_1.Rows
            If row.RowState <> DataRowState.Deleted Then cnt += 1
        Next
        Return cnt

    End Function
    ''' <summary>
    ''' A template counts as loaded only when MontajID is nonzero and at least one live component
    ''' row exists. Both the copy and the print-template buttons use this as their gate.
    ''' </summary>
    Private Function HasLoadedTemplate() As Boolean

        Return CBool(OBJ.ToDec(MontajID.Text) <> 0) AndAlso CountLiveComponentRows() > 0

    End Function
    ''' <summary>
    ''' Moves the components now in the grid onto another product chosen in FrmSearchItem. Rows are
    ''' rewritten in memory only; ReportEdited marks the form as changed so that a later save stores
    ''' them under the new product.
    ''' </summary>
    Private Sub Btn_copy_template_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCopyTemplate.Click

        ' The permission check runs before anything else, so a user without rights never sees the
        ' picker.
        If Not FrmItem.IsItemChildMutationAllowed(VelratoWorkspaceAuthorizationService.CurrentUserNumber(), UserDr, False) Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "ليس لديك صلاحية تنفيذ العملية.",
            "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If Not HasLoadedTemplate() Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "اختر منتجًا له تركيبة أولًا.",
            "قالب مماثل", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            Dim selectedItemID As Long = 0
            ' Stops a second picker from opening while one is already showing. The Finally resets
            ' the flag even if the dialog throws.
            If _lookupOpening Then Exit Sub
            _lookupOpening = True
            Try
                Using frm As New FrmSearchItem
                    frm.RememberStateKey = "FrmTarkeba|CopyTarget"
                    frm.ShowDialog()
                    ' A zero ItemID means the dialog was closed without a choice, and the method
                    ' exits at the next check.
                    If OBJ.ToDec(frm.ItemID) <> 0 Then selectedItemID = CLng(OBJ.ToDec(frm.ItemID))
                End Using
            Finally
                _lookupOpening = False
            End Try
            If selectedItemID = 0 Then Exit Sub

            ' Copying a template onto the product it came from is rejected.
            If selectedItemID = CLng(OBJ.ToDec(MontajID.Text)) Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "اختر منتجًا آخر غير المنتج الحالي.",
                "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The LEFT JOIN keeps the product even when it has no default unit. A missing unit
            ' then shows up as a blank UnitName or zero UnitID and is caught by the completeness
            ' check, not by the not-found check.
            Dim productRows As DataTable = OBJ.GetDataTable("SELECT a.ItemID, a.ItemName, a.ItemType, " & "u.UnitID, u.UnitName, u.UnitKmia FROM TblItem a LEFT JOIN TblUnity u ON " & "a.ItemID=u.ItemID AND u.UnitDefult=1 WHERE a.ItemID=" & selectedItemID)
            If productRows Is Nothing OrElse productRows.Rows.Count = 0 Then Throw New InvalidOperationException("تعذر قراءة المنتج؛ بقي الاختيار السابق كما هو.")
            Dim productRow As DataRow = productRows.Rows(0)
            ' Only items of type 3 can take components.
            If OBJ.ToDec(productRow("ItemType")) <> 3 Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "عذراً... نوع هذا الصنف ليس منتج, لا يمكن إضافة تركيبة له",
                "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim selectedItemName As String = Convert.ToString(productRow("ItemName"))
            Dim selectedUnitName As String = Convert.ToString(productRow("UnitName"))
            Dim selectedUnitID As Object = OBJ.ToDec(productRow("UnitID"))
            Dim selectedDefaultUnitName As String = selectedUnitName
            Dim selectedItemDefaultKmia As Object = OBJ.ToDec(productRow("UnitKmia"))
            If String.IsNullOrWhiteSpace(selectedItemName) OrElse String.IsNullOrWhiteSpace(selectedUnitName) OrElse selectedUnitID = 0 OrElse selectedItemDefaultKmia <= 0 Then
                Throw New InvalidOperationException("بيانات اسم المنتج أو وحدته غير مكتملة؛ بقي الاختيار السابق كما هو.")
            End If

            ' When the target already has stored rows, the user must confirm. Declining leaves the
            ' form untouched because nothing has been written yet.
            Dim newProductBusy As Boolean = OBJ.CheckRecordExsist("SELECT MontajID FROM " & "TblTarkeba WHERE MontajID=" & selectedItemID)
            If newProductBusy AndAlso DevExpress.XtraEditors.XtraMessageBox.Show(Me, "للمنتج المختار قالب محفوظ؛ سيُستبدل بالقالب المنسوخ عند الحفظ. متابعة؟",
            "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                Exit Sub
            End If

            Using SaveStatus.BeginLoading()
                ' The flag stays set while fields and rows are rewritten. It is cleared in
                ' Finally, even on an exception, before the single full recalculation.
                _recalculatingTarkeba = True
                Try
                    ' The quantity typed in MontajItemKmia is scaled by the target's default
                    ' UnitKmia. For example, 2 × 12 gives 24, shown as 24.0000. MontajItemKmia
                    ' itself is left as it is.
                    Dim selectedItemKmia As Object = OBJ.ToDec(OBJ.ToDec(MontajItemKmia.Text) * selectedItemDefaultKmia)

                    MontajID.Text = selectedItemID.ToString
                    MontajName.Text = selectedItemName
                    MontajUnitID.Text = selectedUnitID.ToString
                    MontajUnitName.Text = selectedUnitName
                    MontajUnitKmia.Text = selectedItemDefaultKmia.ToString
                    MontajKmia.Text = OBJ.ToDec(selectedItemKmia, "0.0000")

                    TempDufultUnity = selectedDefaultUnitName
                    lbl_kmia.Text = "الكمية (" + TempDufultUnity + ")"

                    ' Deleted rows are skipped because reading or writing their fields throws
                    ' DeletedRowInaccessibleException.
                    For Each row As DataRow In GridDt_1.Rows
                        If row.RowState = DataRowState.Deleted Then
                            Continue For
                        End If

                        ' IDNumber is cleared where the column exists, so the rows no longer carry
                        ' the values loaded with the source product.
                        If GridDt_1.Columns.Contains("IDNumber") Then
                            row("IDNumber") = DBNull.Value
                        End If
                        ' Each live row takes the target's ID, default unit and scaled quantity.
                        ' The optional display columns are set only if the table has them.
                        row("MontajID") = selectedItemID
                        row("MontajUnitID") = selectedUnitID
                        row("MontajKmia") = selectedItemKmia
                        If GridDt_1.Columns.Contains("MontajName") Then
                            row("MontajName") = selectedItemName
                        End If
                        If GridDt_1.Columns.Contains("MontajUnitName") Then
                            row("MontajUnitName") = selectedDefaultUnitName
                        End If
                        If GridDt_1.Columns.Contains("MontajUnitKmia") Then
                            row("MontajUnitKmia") = selectedItemDefaultKmia
                        End If
                    Next
                Finally
                    _recalculatingTarkeba = False
                End Try
                ' Runs after _recalculatingTarkeba is cleared but still inside the loading scope,
                ' so totals reflect the rewritten rows.
                RecalculateAllComponentsAndTotals()
            End Using

            SaveStatus.ReportEdited()
            FocusProductQuantityDeferred()
        Catch ex As Exception
            ' Any exception, including the InvalidOperationExceptions thrown above, ends here. The
            ' picker flag is reset and the exception message is shown.
            _lookupOpening = False
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
            ex, "FrmTarkeba.Btn_copy_template_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try

    End Sub

    ''' <summary>
    ''' Prints GridControl1 as a template report. The header carries the product, quantity and date,
    ''' and cost totals are added only when the cost column is visible.
    ''' </summary>
    Private Sub Btn_print_template_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrintTemplate.Click

        If Not HasLoadedTemplate() Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "اختر منتجًا له تركيبة أولًا.",
            "طباعة القالب", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim ps As DevExpress.XtraPrinting.PrintingSystem = Nothing
        Dim pcl As DevExpress.XtraPrinting.PrintableComponentLink = Nothing
        Try
            ' Posts any open cell editor and commits the current row, so the printout and the
            ' recalculated totals include an edit still in progress.
            GridView1.PostEditor()
            GridView1.UpdateCurrentRow()
            RecalculateAllComponentsAndTotals()

            Dim includeCosts As Boolean = colTarkebaItemCost.Visible
            ps = New DevExpress.XtraPrinting.PrintingSystem
            pcl = New DevExpress.XtraPrinting.PrintableComponentLink(ps)
            ps.Links.Add(pcl)
            pcl.Component = GridControl1
            SilaGridPrint.PrepareRightToLeft(pcl)
            pcl.RightToLeftLayout = True

            Dim rtl As New VelratoReportFrameInfo With {
                .Title = "قالب تصنيع",
                .PrintedBy = Convert.ToString(UserCaption),
                .PrintedAt = Now}

            rtl.AddFilter("المنتج", MontajName.Text)
            rtl.AddFilter("الكمية", MontajItemKmia.Text.Trim() & " " & MontajUnitName.Text.Trim())
            ' The invariant culture keeps the date as yyyy-MM-dd whatever the user's regional
            ' settings are.
            rtl.AddFilter("التاريخ", Now.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture))

            If includeCosts Then
                rtl.AddTotal("التكلفة",
                "تكلفة القالب", TarkebaTotalCost.Text, Nothing)
                rtl.AddTotal("التكلفة",
                "تكلفة الوحدة", TarkebaPieceCost.Text, Nothing)
            End If
            rtl.AddGridFilter(GridView1)

            VelratoReportFrame.Apply(pcl, rtl)
            ps.ExportOptions.PrintPreview.DefaultFileName = "قالب تصنيع"

            ' The document is built before it is handed to the viewer, which then only displays
            ' it.
            pcl.CreateDocument()
            Using reportForm As New FrmReport
                reportForm.docViewer.DocumentSource = pcl
                reportForm.docViewer.Refresh()
                reportForm.DocumentTitel = "قالب تصنيع" & " — " & MontajName.Text

                reportForm.ShowDialog(Me)
            End Using

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
            ex, "FrmTarkeba.Btn_print_template_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            ' The link and then the printing system are disposed after the preview closes or after
            ' a failure.
            If pcl IsNot Nothing Then pcl.Dispose()
            If ps IsNot Nothing Then ps.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Loads a product and its stored components into the form. With a non-Nothing e the user picks
    ''' a product in FrmSearchItem; with Nothing, the product already in MontajID is reloaded.
    ''' EventArgs.Empty is not Nothing, so the Enter-key path also opens the picker.
    ''' </summary>
    Private Sub btn_Search_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSearch.Click

        Try
            Dim selectedItemID As Long
            Dim keepSelection As Func(Of Boolean) = Function() True
            Dim selectedItemName As String
            Dim selectedUnitName As String
            Dim selectedUnitID As Object
            Dim selectedDefaultUnitName As String
            Dim selectedItemDefaultKmia As Object
            Dim tarkebaQuery As String
            Dim loadedGridDataTable As DataTable
            Dim selectedUnitKmia As Decimal
            Dim selectedUnitFactor As Decimal
            If Not IsNothing(e) Then
                ' Records the connection string at the moment the picker opens. The guard reports
                ' False if the form is disposed or the connection changes while the dialog is
                ' open, combined with whatever it tracks on the three editors passed in.
                Dim connectionAtOpen As String = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
                keepSelection = VelratoItemPickerEditorSupport.CaptureSelectionGuard(MontajName,
                    Function() Not IsDisposed AndAlso String.Equals(connectionAtOpen, If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)),
                    MontajID, MontajUnitID)
                selectedItemID = 0
                If _lookupOpening Then Exit Sub
                _lookupOpening = True
                Try
                    Using frm As New FrmSearchItem
                        frm.RememberStateKey = "FrmTarkeba|Montaj"
                        frm.ShowDialog()
                        If OBJ.ToDec(frm.ItemID) <> 0 Then selectedItemID = CLng(OBJ.ToDec(frm.ItemID))
                    End Using
                Finally
                    _lookupOpening = False
                End Try
                ' The guard is checked here after the dialog closes, and again before writing, so
                ' a result that went stale during the dialog or the queries is discarded.
                If Not keepSelection() Then Exit Sub
                ' When nothing was picked, focus goes back to the product name for another try.
                If selectedItemID = 0 Then
                    FocusProductNameDeferred()
                    Exit Sub
                End If
            Else
                selectedItemID = CLng(OBJ.ToDec(MontajID.Text))
            End If

            If selectedItemID = 0 Then Exit Sub

            ' Uses the same product and default-unit lookup as the copy path, with the same type
            ' and completeness checks.
            Dim productRows As DataTable = OBJ.GetDataTable("SELECT a.ItemID, a.ItemName, a.ItemType, " & "u.UnitID, u.UnitName, u.UnitKmia FROM TblItem a LEFT JOIN TblUnity u ON " & "a.ItemID=u.ItemID AND u.UnitDefult=1 WHERE a.ItemID=" & selectedItemID)
            If productRows Is Nothing OrElse productRows.Rows.Count = 0 Then Throw New InvalidOperationException("تعذر قراءة المنتج؛ بقي الاختيار السابق كما هو.")
            Dim productRow As DataRow = productRows.Rows(0)
            If OBJ.ToDec(productRow("ItemType")) <> 3 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عذراً... نوع هذا الصنف ليس منتج, لا يمكن إضافة تركيبة له",
                "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                FocusProductNameDeferred()
                Exit Sub
            End If

            selectedItemName = Convert.ToString(productRow("ItemName"))
            selectedUnitName = Convert.ToString(productRow("UnitName"))
            selectedUnitID = OBJ.ToDec(productRow("UnitID"))
            selectedDefaultUnitName = selectedUnitName
            selectedItemDefaultKmia = OBJ.ToDec(productRow("UnitKmia"))
            If String.IsNullOrWhiteSpace(selectedItemName) OrElse String.IsNullOrWhiteSpace(selectedUnitName) OrElse selectedUnitID = 0 OrElse selectedItemDefaultKmia <= 0 Then
                Throw New InvalidOperationException("بيانات اسم المنتج أو وحدته غير مكتملة؛ بقي الاختيار السابق كما هو.")
            End If

            ' Reads every TblTarkeba row of the product. Each row is joined with its component
            ' name and the product's name, and with the unit names and UnitKmia values for both
            ' the product and the component. The query also returns the card cost and a
            ' TarkebaItemCost column that starts at zero.
            tarkebaQuery = "SELECT FORMAT(a.EnterKmia, '0.0000') AS EnterKmia, a.*" & ", (SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.ItemID) AS ItemName" & ", (SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.MontajID) AS MontajName" & ", (SELECT UnitKmia FROM TblUnity WHERE ItemID=a.MontajID AND UnitID=a.MontajUnitID) AS MontajUnitKmia" & ", (SELECT UnitName FROM TblUnity WHERE ItemID=a.MontajID AND UnitID=a.MontajUnitID) AS MontajUnitName" & ", (SELECT UnitName FROM TblUnity WHERE ItemID=a.ItemID AND UnitID=a.UnitID) AS UnitName" & ", ISNULL((SELECT TOP(1) ItemCost FROM TblItem WHERE ItemID=a.ItemID),0) AS CardItemCost" & ", ISNULL((SELECT TOP(1) UnitKmia FROM TblUnity WHERE ItemID=a.ItemID AND UnitID=a.UnitID),0) AS ComponentUnitKmia" & ", CAST(0 AS DECIMAL(18,3)) AS TarkebaItemCost FROM TblTarkeba a WHERE MontajID=" & selectedItemID
            loadedGridDataTable = OBJ.GetDataTable(tarkebaQuery)
            If loadedGridDataTable Is Nothing Then Throw New InvalidOperationException("تعذر قراءة مكونات التركيبة؛ بقي الاختيار السابق كما هو.")

            ' One opening of the lookup must display the quantity registered in
            ' the template for the selected measuring unit.  The defensive case
            ' uses one base unit to produce exactly "1.0000" for an empty template.
            selectedUnitKmia = 1
            ' With an empty template, the unit quantity is 1 and the factor is the default
            ' UnitKmia. For example, UnitKmia 12 gives MontajKmia 12.0000 and MontajItemKmia
            ' 1.0000.
            selectedUnitFactor = CDec(selectedItemDefaultKmia)
            ' With stored rows, the unit and quantity come from the first row. For example,
            ' MontajKmia 24 with MontajUnitKmia 12 gives MontajItemKmia 2.0000. The check before
            ' the division rules out a zero or negative divisor.
            If loadedGridDataTable.Rows.Count > 0 Then
                Dim firstDetailRow As DataRow = loadedGridDataTable.Rows(0)
                selectedUnitID = OBJ.ToDec(firstDetailRow("MontajUnitID"))
                selectedUnitName = Convert.ToString(firstDetailRow("MontajUnitName"))
                selectedItemDefaultKmia = OBJ.ToDec(firstDetailRow("MontajUnitKmia"))
                selectedUnitFactor = CDec(OBJ.ToDec(firstDetailRow("MontajKmia")))
                If selectedUnitID = 0 OrElse selectedItemDefaultKmia <= 0 OrElse (String.IsNullOrWhiteSpace(selectedUnitName)) Then Throw New InvalidOperationException("تعذر قراءة وحدة التركيبة؛ بقي الاختيار السابق كما هو.")
                selectedUnitKmia = CDec(selectedUnitFactor / selectedItemDefaultKmia)
            End If
            ' The cost columns are ensured on the new table before it is bound, so the
            ' recalculation finds them.
            EnsureCostColumns(loadedGridDataTable)

            If Not keepSelection() Then Exit Sub

            Using SaveStatus.BeginLoading()
                _recalculatingTarkeba = True
                Try
                    MontajID.Text = selectedItemID.ToString
                    MontajName.Text = selectedItemName
                    MontajUnitID.Text = selectedUnitID.ToString
                    MontajUnitName.Text = selectedUnitName
                    MontajUnitKmia.Text = selectedItemDefaultKmia.ToString
                    MontajKmia.Text = selectedUnitFactor.ToString("0.0000")
                    MontajItemKmia.Text = selectedUnitKmia.ToString("0.0000")

                    ' The label always names the product's default unit, even when MontajUnitName
                    ' shows the template's stored unit.
                    TempDufultUnity = selectedDefaultUnitName
                    lbl_kmia.Text = "الكمية (" + TempDufultUnity + ")"

                    ' The whole table is replaced and the grid is rebound. Rows from the previous
                    ' product, including unsaved edits, are dropped.
                    GridDt_1 = loadedGridDataTable
                    GridControl1.DataSource = GridDt_1

                Finally
                    _recalculatingTarkeba = False
                End Try
                RecalculateAllComponentsAndTotals()
            End Using

            ' ReportLoaded is used here, where the copy path calls ReportEdited, because the rows
            ' now match what is stored.
            SaveStatus.ReportLoaded()
            FocusProductQuantityDeferred()

        Catch ex As Exception
            ' Resets the picker flag, shows the error and sends focus back to the product name.
            _lookupOpening = False
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
            ex, "FrmTarkeba.btn_Search_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            FocusProductNameDeferred()
        End Try

    End Sub

    Private Sub MontajName_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MontajName.KeyDown

        ' Enter triggers a search only when the name editor is editable and the search button is
        ' enabled. The key is marked handled and suppressed so the editor does not act on it too.
        If MontajName.Enabled AndAlso Not MontajName.Properties.ReadOnly AndAlso BtnSearch.Enabled AndAlso e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            ' The search is queued instead of called inline, and EventArgs.Empty makes it open the
            ' picker.
            QueueEnterAction(Sub() btn_Search_Click(BtnSearch, EventArgs.Empty))
        End If

    End Sub

    Private Sub gridView1_PopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing

        ' The context menu appears only when the right-click lands on a row.
        If Not e.HitInfo.InRow Then Exit Sub
        PopupMenu1.ShowPopup(MousePosition)

    End Sub

    ''' <summary>
    ''' After a component lookup, focus returns to that row's quantity if the row still exists and
    ''' is not deleted. Otherwise it goes to the product quantity.
    ''' </summary>
    Private Sub RestoreComponentLookupFocus(ByVal returnRow As DataRow)

        If returnRow IsNot Nothing AndAlso returnRow.RowState <> DataRowState.Deleted Then
            FocusComponentQuantityDeferred(returnRow)
        Else
            FocusProductQuantityDeferred()
        End If

    End Sub

End Class
