' Drives a slab editor dialog for one item. On first show it loads item and company header data on
' a worker thread, applies it to the form fields, then refreshes the slab grid, keeping the form
' busy the whole time. Double-clicking a grid row, or clicking its print column, pushes that row
' into the editors. The pack status line counts sold and unsold slabs of the current pack from the
' in-memory slab table. Key handlers move focus through the dimension editors and send Enter and
' Delete to buttons, while button handlers return early whenever the shared _busy flag set by
' SetBusy is on.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class FrmSlabEditor
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Escape closes the form whichever control has focus; returning True keeps the key from
    ''' reaching that control, while every other key goes through normal processing.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub FrmSlabEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Tints the length editor's background with a blend of the window and success colours,
        ' using a factor of 0.18.
        VelratoWorkspaceThemeHelper.ApplySemanticBackground(
            LengthEditor,
            VelratoWorkspaceThemeHelper.Blend(
                VelratoWorkspaceThemeHelper.WindowColor,
                VelratoWorkspaceThemeHelper.SuccessColor,
                0.18F))
    End Sub

    ''' <summary>
    ''' Runs on a worker thread from the Shown handler, so it reads data only and touches no
    ''' controls; it throws when the item header cannot be read, and the caller then shows the error
    ''' and closes the form.
    ''' </summary>
    Private Shared Function LoadHeaderData(itemId As Long) As SlabHeaderData
        Dim dr = SilaSlabBarcodeService.LoadItemHeader(itemId)
        If dr Is Nothing Then
            Throw New InvalidOperationException("الصنف غير موجود أو لا يمكن قراءته.")
        End If

        Dim header As New SlabHeaderData With {
            .ItemCode = ReadText(dr, "ItemCode"),
            .ItemName = ReadText(dr, "ItemName"),
            .UnitId = ReadLong(dr, "UnitID"),
            .UnitName = ReadText(dr, "UnitName")
        }

        ' Company title and address come from the first TblInfo row ordered by IDNumber, read over
        ' a new connection built from the shared connection string; without a connection string
        ' both stay empty.
        Dim con As String = If(OBJ?.SQLconn Is Nothing, String.Empty, OBJ.SQLconn.ConnectionString)
        If Not String.IsNullOrWhiteSpace(con) Then
            Using cn As New SqlConnection(con)
                cn.Open()
                Using cmd As New SqlCommand("SELECT TOP(1) Titel, Adress FROM dbo.TblInfo ORDER BY IDNumber", cn)
                    Using sdr = cmd.ExecuteReader()
                        If sdr.Read() Then
                            ' A null column becomes an empty string, and values are trimmed before
                            ' being stored for labels and printing.
                            header.CompanyTitle = If(sdr.IsDBNull(0), String.Empty, Convert.ToString(sdr.GetValue(0), CultureInfo.CurrentCulture).Trim())
                            header.CompanyAddress = If(sdr.IsDBNull(1), String.Empty, Convert.ToString(sdr.GetValue(1), CultureInfo.CurrentCulture).Trim())
                        End If
                    End Using
                End Using
            End Using
        End If

        Return header
    End Function

    ''' <summary>
    ''' Copies header values into form fields; the item name replaces the current one only when
    ''' non-empty, so a name already on the form survives a blank header value.
    ''' </summary>
    Private Sub ApplyHeader(header As SlabHeaderData)
        _itemCode = header.ItemCode
        If header.ItemName.Length > 0 Then _itemName = header.ItemName
        _defaultUnitId = header.UnitId
        _defaultUnitName = header.UnitName
        _companyTitle = header.CompanyTitle
        _companyAddress = header.CompanyAddress
        HeaderLabel.Text = "ألواح الصنف — " & _itemName
    End Sub

    ''' <summary>
    ''' Returns 0 for negative handles such as group rows, for non-data rows, and when no DataRow is
    ''' behind the handle.
    ''' </summary>
    Private Function FocusedBarcodeId() As Long
        Dim rowHandle As Integer = SlabView.FocusedRowHandle
        If rowHandle < 0 OrElse Not SlabView.IsDataRow(rowHandle) Then
            Return 0
        End If
        Dim dr = SlabView.GetDataRow(rowHandle)
        If dr Is Nothing Then
            Return 0
        End If
        Return ReadLong(dr, "BarcodeID")
    End Function

    ''' <summary>
    ''' Clears the editors for another slab: the id text goes back to 0, count to 1 and the unit to
    ''' the item's default unit, while keepPack True leaves the pack text so more slabs can go into
    ''' the same pack.
    ''' </summary>
    Private Sub ResetEditors(keepPack As Boolean)
        BarcodeIDEditor.Text = "0"
        BarcodeEditor.Text = String.Empty
        LengthEditor.EditValue = Nothing
        WidthEditor.EditValue = Nothing
        ThicknessEditor.EditValue = Nothing
        SaleEditor.Text = "0"
        CountEditor.Value = 1D
        UnitIDEditor.Text = _defaultUnitId.ToString(CultureInfo.InvariantCulture)
        UnitEditor.Text = _defaultUnitName
        If Not keepPack Then
            PackEditor.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Fills the editors from a grid data row, returning False for group rows or invalid handles so
    ''' that callers skip their follow-up step of focusing or printing.
    ''' </summary>
    Private Function LoadSlab(rowHandle As Integer) As Boolean
        If rowHandle < 0 OrElse Not SlabView.IsDataRow(rowHandle) Then
            Return False
        End If

        Dim dr = SlabView.GetDataRow(rowHandle)
        If dr Is Nothing Then
            Return False
        End If

        Dim barcodeId As Long = ReadLong(dr, "BarcodeID")
        BarcodeIDEditor.Text = barcodeId.ToString(CultureInfo.InvariantCulture)
        Dim unitId As Long = ReadLong(dr, "BarcodeUnitID")
        ' A row whose own unit id is zero or null falls back to the item's default unit; an empty
        ' unit name falls back the same way.
        If unitId <= 0 Then unitId = _defaultUnitId
        UnitIDEditor.Text = unitId.ToString(CultureInfo.InvariantCulture)
        Dim unitName As String = ReadText(dr, "BarcodeUnitName")
        UnitEditor.Text = If(unitName.Length > 0, unitName, _defaultUnitName)
        PackEditor.Text = ReadText(dr, "Alhozma")
        BarcodeEditor.Text = ReadText(dr, "ItemBarcode")
        LengthEditor.EditValue = ReadDecimal(dr, "Altol")
        WidthEditor.EditValue = ReadDecimal(dr, "Alard")
        ' Thickness passes through StoredSlabValueToCentimetres before display, while length and
        ' width are shown exactly as stored.
        ThicknessEditor.EditValue = SilaMarbleFactoryService.StoredSlabValueToCentimetres(ReadDecimal(dr, "Alertefa"), True)
        SaleEditor.Text = ReadLong(dr, "BarcodeSale").ToString(CultureInfo.InvariantCulture)
        CountEditor.Value = 1D
        ' Called explicitly so the pack summary matches the loaded row even when setting the pack
        ' text raised no change event.
        UpdatePackStatus()
        StatusLabel.Text = "اللوح " & BarcodeEditor.Text & " جاهز للتعديل. عدّل الخانات ثم «حفظ»."
        Return True
    End Function

    ''' <summary>
    ''' Summarises the pack typed in PackEditor by scanning all rows of _slabs whose pack text
    ''' matches exactly; rows with nonzero BarcodeSale count as sold, the rest as unsold and add
    ''' their AreaSquareMeters. Example: pack rows with areas 2.5 and 3.0 unsold plus one sold row
    ''' give 2 unsold, area 5.5, 1 sold.
    ''' </summary>
    Private Sub UpdatePackStatus()
        Dim pack As String = PackEditor.Text.Trim()
        ' An empty pack shows the new-pack text instead of counts.
        If pack.Length = 0 Then
            PackStatusLabel.Text = NewPackText
            Return
        End If

        Dim unsoldCount As Integer
        Dim soldCount As Integer
        Dim area As Decimal
        If _slabs IsNot Nothing Then
            For Each row As DataRow In _slabs.Rows
                ' Deleted rows are skipped first because reading fields of a deleted DataRow
                ' throws; the comparison is ordinal and case-sensitive on trimmed text.
                If row.RowState = DataRowState.Deleted OrElse Not String.Equals(ReadText(row, "Alhozma"), pack, StringComparison.Ordinal) Then Continue For
                If ReadLong(row, "BarcodeSale") <> 0 Then
                    soldCount += 1
                Else
                    unsoldCount += 1
                    area += ReadDecimal(row, "AreaSquareMeters")
                End If
            Next
        End If

        PackStatusLabel.Text = "الحزمة الحالية: " & pack &
            " — غير مباع: " & unsoldCount.ToString(CultureInfo.InvariantCulture) &
            " لوح (" & VelratoSlabAreaLogic.FormatArea(area) &
            " م²) — مباع: " & soldCount.ToString(CultureInfo.InvariantCulture)
    End Sub

    Private Sub PackEditor_EditValueChanged(sender As Object, e As EventArgs) Handles PackEditor.EditValueChanged
        UpdatePackStatus()
    End Sub

    ''' <summary>
    ''' When focus leaves length or width, the typed value is checked and may be rewritten in
    ''' metres.
    ''' </summary>
    Private Sub DimensionEditor_Leave(sender As Object, e As EventArgs) Handles LengthEditor.Leave, WidthEditor.Leave

        Dim editor = TryCast(sender, TextEdit)
        If editor IsNot Nothing Then
            ConvertCentimeterInput(editor)
        End If
    End Sub

    ''' <summary>
    ''' VelratoSlabAreaLogic decides whether the number counts as centimetres; only then is the
    ''' metre value written back and the conversion shown in the status line, otherwise the editor
    ''' is left untouched.
    ''' </summary>
    Private Sub ConvertCentimeterInput(editor As TextEdit)
        Dim value = ReadEditorDecimal(editor)
        If VelratoSlabAreaLogic.IsCentimeterValue(value) Then
            Dim metres = VelratoSlabAreaLogic.ToMeters(value)
            editor.EditValue = metres
            StatusLabel.Text = "حُوِّل " & value.ToString("0.##", CultureInfo.InvariantCulture) &
                " سم إلى " & metres.ToString("0.00", CultureInfo.InvariantCulture) & " م"
        End If
    End Sub

    ''' <summary>
    ''' Enter in the count editor acts like pressing the add button, and suppressing the key stops
    ''' the editor from handling it as well.
    ''' </summary>
    Private Sub CountEditor_KeyDown(sender As Object, e As KeyEventArgs) Handles CountEditor.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            BtnAddDimensions.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Turns every action button and the show-sold toggle off while work runs, but always keeps
    ''' Close enabled so the user can leave a slow load; the wait cursor follows the same flag.
    ''' </summary>
    Private Sub SetBusy(value As Boolean)
        _busy = value
        BtnAddDimensions.Enabled = Not value
        BtnSave.Enabled = Not value
        BtnNew.Enabled = Not value
        BtnNewPack.Enabled = Not value
        BtnDelete.Enabled = Not value
        BtnDeletePack.Enabled = Not value
        BtnSubPack.Enabled = Not value
        BtnPrintPack.Enabled = Not value
        BtnItemStatement.Enabled = Not value
        ShowSoldEditor.Enabled = Not value
        BtnClose.Enabled = True
        UseWaitCursor = value
    End Sub

    ''' <summary>
    ''' Asks FrmItem whether the current user may change, or when deleting may delete, the item's
    ''' child data; on refusal it warns with the denied action and returns False so the caller
    ''' stops.
    ''' </summary>
    Private Function AllowMutation(deleting As Boolean) As Boolean
        If FrmItem.IsItemChildMutationAllowed(
            VelratoWorkspaceAuthorizationService.CurrentUserNumber(),
            UserDr,
            deleting) Then
            Return True
        End If

        XtraMessageBox.Show(
            Me,
            "ليس لديك صلاحية " & If(deleting, "الحذف.", "تعديل بيانات الصنف."),
            "الصلاحيات",
            MessageBoxButtons.OK,
            MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' The message goes to the status line as well, so it stays visible after the modal box is
    ''' dismissed.
    ''' </summary>
    Private Sub ShowWarning(message As String)
        StatusLabel.Text = message
        XtraMessageBox.Show(Me, message, DialogCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Starts another slab in the same pack: the editors clear but the pack text stays, and the
    ''' pack summary is recalculated.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        If _busy Then Return
        ResetEditors(True)
        UpdatePackStatus()
        LengthEditor.Select()
    End Sub

    ''' <summary>
    ''' Starts a new pack: the pack text and all editors are cleared and the summary shows the
    ''' new-pack text.
    ''' </summary>
    Private Sub BtnNewPack_Click(sender As Object, e As EventArgs) Handles BtnNewPack.Click
        If _busy Then Return
        PackEditor.Text = String.Empty
        ResetEditors(False)
        PackStatusLabel.Text = NewPackText
        LengthEditor.Select()
    End Sub

    Private Sub ShowInformation(message As String)
        StatusLabel.Text = message
        XtraMessageBox.Show(Me, message, DialogCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Gives the pack value of the focused group row when the grid is grouped by colAlhozma; data
    ''' rows and null group values give an empty string.
    ''' </summary>
    Private Function FocusedGroupPack() As String
        Dim groupRowHandle As Integer = SlabView.FocusedRowHandle
        If Not SlabView.IsGroupRow(groupRowHandle) Then
            Return String.Empty
        End If
        Dim value As Object = SlabView.GetGroupRowValue(groupRowHandle, colAlhozma)
        If value Is Nothing OrElse IsDBNull(value) Then
            Return String.Empty
        End If
        Return Convert.ToString(value, CultureInfo.CurrentCulture).Trim()
    End Function

    ''' <summary>
    ''' Gives the trimmed pack of the focused data row, or an empty string for group rows and
    ''' invalid handles.
    ''' </summary>
    Private Function FocusedRowPack() As String
        Dim rowHandle As Integer = SlabView.FocusedRowHandle
        If rowHandle < 0 OrElse Not SlabView.IsDataRow(rowHandle) Then
            Return String.Empty
        End If
        Return ReadText(SlabView.GetDataRow(rowHandle), "Alhozma")
    End Function

    Private Sub SlabView_KeyDown(sender As Object, e As KeyEventArgs) Handles SlabView.KeyDown
        ' A plain Delete with no modifiers runs the delete button; with modifiers, or while busy,
        ' the grid keeps its own handling.
        If e.KeyCode = Keys.Delete AndAlso e.Modifiers = Keys.None AndAlso Not _busy Then
            e.Handled = True
            BtnDelete.PerformClick()
        End If
    End Sub

    Private Sub DimensionEditor_KeyDown(sender As Object, e As KeyEventArgs) Handles LengthEditor.KeyDown, WidthEditor.KeyDown, ThicknessEditor.KeyDown

        ' Only Enter without modifiers is taken over; other keys keep their default behaviour.
        If e.KeyCode <> Keys.Enter OrElse e.Modifiers <> Keys.None Then Return
        e.Handled = True
        e.SuppressKeyPress = True
        ' Moves from length to width to thickness to count, skipping thickness when its editor is
        ' disabled.
        If sender Is LengthEditor Then
            WidthEditor.Select()
        ElseIf sender Is WidthEditor AndAlso ThicknessEditor.Enabled Then
            ThicknessEditor.Select()
        Else
            CountEditor.Select()
        End If
    End Sub

    ''' <summary>
    ''' Collects ids of selected data rows in selection order, skipping group rows, ids of zero or
    ''' less and duplicates, so the list can be empty.
    ''' </summary>
    Private Function SelectedSlabIds() As List(Of Long)
        Dim result As New List(Of Long)()
        For Each rowHandle In SlabView.GetSelectedRows()
            If rowHandle < 0 OrElse Not SlabView.IsDataRow(rowHandle) Then Continue For
            Dim dr = SlabView.GetDataRow(rowHandle)
            If dr Is Nothing Then
                Continue For
            End If

            Dim barcodeId = ReadLong(dr, "BarcodeID")
            If barcodeId > 0 AndAlso Not result.Contains(barcodeId) Then
                result.Add(barcodeId)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Opens the barcode creator in pack mode with the item id and the pack text; without a pack it
    ''' only shows a prompt.
    ''' </summary>
    Private Sub BtnPrintPack_Click(sender As Object, e As EventArgs) Handles BtnPrintPack.Click
        If _busy Then Return
        Dim pack = PackEditor.Text.Trim()
        If pack.Length = 0 Then
            StatusLabel.Text = "الرجاء إدخال أو اختيار رقم الحزمة أولًا."
            XtraMessageBox.Show(Me, "الرجاء إدخال أو اختيار رقم الحزمة أولًا.", "طباعة الحزمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using form As New FrmBarcodeCreator
            form.MinimizeBox = False
            form.IsHozmaCode = True
            form.HozmaItemID = _itemId
            form.TempBarcode = pack
            form.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Prints a label for the slab loaded in the editors and needs a barcode; the second text line
    ''' reads length × width = area, each side formatted to two decimals.
    ''' </summary>
    Private Sub PrintSlabLabel()
        Dim barcode = BarcodeEditor.Text.Trim()
        If barcode.Length = 0 Then
            StatusLabel.Text = "اختر لوحًا من القائمة أولًا."
            Return
        End If

        Dim lengthM = ReadEditorDecimal(LengthEditor)
        Dim widthM = ReadEditorDecimal(WidthEditor)
        ' Area is computed from the raw editor values before they are formatted for the label.
        Dim area = VelratoSlabAreaLogic.Area(lengthM, widthM)

        Using form As New FrmBarcodeCreator
            form.MinimizeBox = False
            form.TempBarcode = barcode
            form.TempTitel = _companyTitle
            form.TempText1 = _itemName
            form.TempText2 = VelratoSlabAreaLogic.ToMeters(lengthM).ToString("0.00", CultureInfo.InvariantCulture) &
                " × " & VelratoSlabAreaLogic.ToMeters(widthM).ToString("0.00", CultureInfo.InvariantCulture) &
                " = " & VelratoSlabAreaLogic.FormatArea(area)
            form.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Only non-empty ItemBarcode and Alhozma values are changed: the same character is added on
    ''' each side of the text, while null values and other columns keep their default text.
    ''' </summary>
    Private Sub SlabView_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles SlabView.CustomColumnDisplayText
        If e.Column Is Nothing OrElse e.Value Is Nothing OrElse IsDBNull(e.Value) Then
            Return
        End If

        If e.Column.FieldName = "ItemBarcode" OrElse e.Column.FieldName = "Alhozma" Then
            Dim text = Convert.ToString(e.Value)
            If text <> "" Then
                e.DisplayText = ChrW(&H200E) & text & ChrW(&H200E)
            End If
        End If
    End Sub

    Private Sub SlabView_DoubleClick(sender As Object, e As EventArgs) Handles SlabView.DoubleClick
        If _busy Then
            Return
        End If

        Dim mouse = TryCast(e, DXMouseEventArgs)
        If mouse Is Nothing Then
            Return
        End If

        ' Clicks on headers, group panels or empty space are ignored; a group row under the cursor
        ' makes LoadSlab return False, so focus stays where it was.
        Dim hit As GridHitInfo = SlabView.CalcHitInfo(mouse.Location)
        If Not hit.InRow AndAlso Not hit.InRowCell Then
            Return
        End If

        If LoadSlab(hit.RowHandle) Then
            LengthEditor.Select()
        End If
    End Sub

    Private Sub SlabView_RowCellClick(sender As Object, e As RowCellClickEventArgs) Handles SlabView.RowCellClick
        ' Only clicks in the print column act; the slab is loaded first because PrintSlabLabel
        ' reads its values from the editors.
        If _busy OrElse e.Column Is Nothing OrElse e.Column IsNot colPrintBarcode Then
            Return
        End If

        If LoadSlab(e.RowHandle) Then
            PrintSlabLabel()
        End If
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' Unbinds the grid before disposing the slab table so the grid is never left bound to a
    ''' disposed table.
    ''' </summary>
    Private Sub FrmSlabEditor_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Grid.DataSource = Nothing
        If _slabs IsNot Nothing Then
            _slabs.Dispose()
            _slabs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Reads the id held in the barcode id editor; an empty or non-integer text gives 0.
    ''' </summary>
    Private Function CurrentBarcodeId() As Long
        Return ReadHiddenLong(BarcodeIDEditor)
    End Function

    Private Shared Function ReadHiddenLong(editor As TextEdit) As Long
        Dim value As Long
        ' Parses invariantly, since the hidden editors are filled with invariant-formatted
        ' numbers.
        If Long.TryParse((If(editor.Text, String.Empty)).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return 0
    End Function

    Private Shared Function ReadHiddenDecimal(editor As TextEdit) As Decimal
        Dim value As Decimal
        If Decimal.TryParse((If(editor.Text, String.Empty)).Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return 0D
    End Function

    ''' <summary>
    ''' Accepts whatever the editor holds: null or DBNull give 0, a Decimal is returned as is, other
    ''' non-string convertible values are converted with any failure giving 0, and text is parsed in
    ''' the current culture first and then invariantly. Example: with NumberStyles.Number, "2,5"
    ''' under a culture that groups with commas parses as 25.
    ''' </summary>
    Private Shared Function ReadEditorDecimal(editor As BaseEdit) As Decimal
        Dim value As Object = editor.EditValue
        If value Is Nothing OrElse TypeOf value Is DBNull Then
            Return 0D
        End If

        If TypeOf value Is Decimal Then
            Return CType(value, Decimal)
        End If
        If TypeOf value IsNot String AndAlso TypeOf value Is IConvertible Then
            Try
                Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
            Catch ex As FormatException
                Return 0D
            Catch ex As InvalidCastException
                Return 0D
            Catch ex As OverflowException
                Return 0D
            End Try
        End If

        Dim text = Convert.ToString(value, CultureInfo.CurrentCulture).Trim()
        Dim decimalValue As Decimal
        If Decimal.TryParse(text, NumberStyles.Number, CultureInfo.CurrentCulture, decimalValue) Then
            Return decimalValue
        End If
        If Decimal.TryParse(text, NumberStyles.Number, CultureInfo.InvariantCulture, decimalValue) Then
            Return decimalValue
        End If
        Return 0D
    End Function

    ''' <summary>
    ''' A null row, a missing column or a database null all give an empty string; other values are
    ''' trimmed.
    ''' </summary>
    Private Shared Function ReadText(row As DataRow, field As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then
            Return String.Empty
        End If
        Return Convert.ToString(row(field), CultureInfo.CurrentCulture).Trim()
    End Function

    ''' <summary>
    ''' Missing or null values give 0; a value that cannot convert to Int64 still throws from
    ''' Convert.
    ''' </summary>
    Private Shared Function ReadLong(row As DataRow, field As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then
            Return 0
        End If
        Return Convert.ToInt64(row(field), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ReadDecimal(row As DataRow, field As String) As Decimal
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then
            Return 0D
        End If
        Return Convert.ToDecimal(row(field), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Joins up to two trimmed messages with a newline, dropping blanks and a second message equal
    ''' to the first; when both are blank it returns the fallback.
    ''' </summary>
    Private Shared Function JoinMessages(first As String, second As String, fallback As String) As String
        Dim parts As New List(Of String)()
        If Not String.IsNullOrWhiteSpace(first) Then
            parts.Add(first.Trim())
        End If
        If Not String.IsNullOrWhiteSpace(second) AndAlso Not parts.Contains(second.Trim()) Then
            parts.Add(second.Trim())
        End If
        If parts.Count = 0 Then
            Return fallback
        End If
        Return String.Join(Environment.NewLine, parts.ToArray())
    End Function

    ''' <summary>
    ''' Carries header values from the worker thread to the UI thread; the string fields start
    ''' empty, so the Length checks in ApplyHeader never see Nothing for unset fields.
    ''' </summary>
    Private NotInheritable Class SlabHeaderData
        Public ItemCode As String = String.Empty
        Public ItemName As String = String.Empty
        Public UnitId As Long
        Public UnitName As String = String.Empty
        Public CompanyTitle As String = String.Empty
        Public CompanyAddress As String = String.Empty
    End Class

    ''' <summary>
    ''' Loads after the form is visible: without a valid item id it closes at once, otherwise it
    ''' loads the header off the UI thread, applies it, refreshes the grid, and only then sets
    ''' _loaded. Each await is followed by an IsDisposed check in case the form closed meanwhile;
    ''' any failure shows error details and closes the form, and Finally re-enables controls only if
    ''' the form still exists.
    ''' </summary>
    Private Async Sub FrmSlabEditor_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If _itemId <= 0 Then
            Close()
            Return
        End If

        SetBusy(True)
        StatusLabel.Text = "جارٍ تحميل ألواح الصنف..."

        Try
            ' Copies the field into a local, so the worker lambda reads a fixed value.
            Dim itemId As Long = _itemId
            Dim header = Await Task.Run(Function() LoadHeaderData(itemId))
            If IsDisposed Then
                Return
            End If

            ApplyHeader(header)
            Await RefreshAsync(False)
            If IsDisposed Then
                Return
            End If

            _loaded = True
            StatusLabel.Text = "اختر لوحًا بالنقر مرتين لتعديله، أو اكتب الأبعاد ثم «إضافة الأبعاد»."
            LengthEditor.Select()
        Catch ex As Exception
            If IsDisposed Then
                Return
            End If
            FrmVelratoErrorDetails.ShowFailure("تعذر فتح ألواح الصنف.", ex, "FrmSlabEditor.Shown", Me, ex.Message, "")
            Close()
        Finally
            If Not IsDisposed Then
                SetBusy(False)
            End If
        End Try
    End Sub
End Class
