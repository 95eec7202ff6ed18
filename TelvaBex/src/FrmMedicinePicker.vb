Imports System.Data.SqlClient

''' <summary>
'''     نافذة اختيار متعدّد للأدوية من الصيدلية (الكتالوج)؛ تُعيد العناصر المحددة للصفوف
'''     المناظرة في شبكة الوصفة مفتاحًا <see cref="PickedMedicine.ItemID"/>.
'''     استخدام من الصيدلية: الكتالوج المملوء من إعدادات المستشفى هو المصدر. عند وجود فئة
'''     جذر «الصيدلية» تُقصر النتائج على فروعها فقط؛ وإلا تظهر كل الأصناف المخزنية.
''' </summary>
Partial Public Class FrmMedicinePicker
#Region " عقد استدعاء "

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>رقم الطبيب الذي تُحسب له مرات وصف كل دواء (0 لكل الأطباء).</summary>
    Public Property DocNo As Long

    ''' <summary>
    '''     بعد الإغلاق بـ <see cref = "Windows.Forms.DialogResult.OK"/>، تحتوي على
    '''     الأدوية المحددة بترتيب تحديدها.
    ''' </summary>
    Public ReadOnly Property SelectedMedicines As New List(Of PickedMedicine)

    ''' <summary>
    ''' Result item handed back to the caller; instances are built only in AcceptSelection, from
    ''' pickOrder with the names held in picked.
    ''' </summary>
    Public NotInheritable Class PickedMedicine
        Public Property ItemID As Long
        Public Property ItemName As String = ""
    End Class
#End Region

#Region " حالة الشبكة "

    ''' <summary>
    '''     خريطة «ItemID -> اسم الدواء» لا تُفقد عند تغيير البحث، وتحفظ اختيارات
    '''     غير قابلة للعرض حاليًا بسبب تصفية النص.
    ''' </summary>
    Private ReadOnly picked As New Dictionary(Of Long, String)
    ''' <summary>
    ''' Keeps the IDs in the order they were first checked, so the caller gets them in that order.
    ''' SetPick and ClearClicked always change it together with picked, which keeps the picked(id)
    ''' lookup in AcceptSelection valid.
    ''' </summary>
    Private ReadOnly pickOrder As New List(Of Long)

    ''' <summary>
    ''' A value of zero or less means no pharmacy root. LoadRows then drops the category-closure
    ''' filter and shows the fallback status text.
    ''' </summary>
    Private rootCategoryId As Long
    ''' <summary>
    ''' Re-entrancy guard for LoadRows. It also makes CellChanged ignore value changes raised while
    ''' rows are being rebound.
    ''' </summary>
    Private loadingRows As Boolean
    ''' <summary>
    '''     يُحفظ مرة واحدة: هل تحتوي سطور الوصفات على عمود الصنف؛ يُحسب عدد مرات الوصف
    '''     منها فقط عند وجوده.
    ''' </summary>
    Private Shared prescriptionItemColumnCache As Boolean?
#End Region

#Region " الفتح والتحميل "

    ''' <summary>
    ''' Resolves the pharmacy root once per opening. Any exception from the lookup is treated as "no
    ''' root" (0), so the picker still opens and lists all stock items.
    ''' </summary>
    Private Sub FormLoaded(sender As Object, e As EventArgs) Handles Me.Load
        If DesignMode Then Return
        Try
            rootCategoryId = MedicalPrescriptionService.PharmacyRootCategoryID(MedicalClinicalSql.ConnectionString())
        Catch
            rootCategoryId = 0
        End Try

        If rootCategoryId <= 0 Then
            StatusLabel.Text = "فئة «الصيدلية» غير موجودة بعد؛ تظهر كل الأصناف المخزنية." &
                                 " استورد كتالوج الصيدلية من إعدادات المستشفى."
        End If
        LoadRows()
    End Sub

    Private Sub FormShown(sender As Object, e As EventArgs) Handles Me.Shown
        SearchText.Focus()
    End Sub

    ''' <summary>
    ''' Builds the query from the search text, the "selected only" box, the root category and DocNo.
    ''' It fetches at most 300 rows, restores check marks from picked, and then swaps the grid's
    ''' data source.
    ''' </summary>
    Private Sub LoadRows()
        If loadingRows Then
            Return
        End If

        loadingRows = True
        UseWaitCursor = True
        Try
            ' If(..., "") guards against a Nothing Text before trimming.
            Dim search As String = If(SearchText.Text, "").Trim()
            Dim wantSelection As Boolean = SelectedOnly.Checked

            ' Pick is a constant false column that is filled on the client. UnitName prefers the
            ' default unit (UnitDefult=1 sorts as 0), then the lowest UnitID. UsedCount counts
            ' live prescription lines for the item, across all doctors when @doc is 0. It becomes
            ' the literal 0 when the prescription columns are absent, so the ORDER BY still works.
            ' Without a root, items whose ItemType is '1' are excluded, and a NULL type counts as
            ' '0' and passes.
            Dim sql As String =
                "SELECT TOP(300) CAST(0 AS bit) AS Pick, " &
                "i.ItemID, ISNULL(i.ItemName,N'') AS ItemName, ISNULL(i.ItemSecondName,N'') AS ItemSecondName, " &
                "ISNULL(i.ItemCode,N'') AS ItemCode, " &
                "ISNULL((SELECT TOP(1) u.UnitName FROM dbo.TblUnity u WHERE u.ItemID=i.ItemID ORDER BY CASE WHEN u.UnitDefult=1 THEN 0 ELSE 1 END,u.UnitID),N'') AS UnitName, " &
                "ISNULL(i.ItemMelsavel,0) AS Balance, " &
                If(PrescriptionLinesHaveItem(),
                   "(SELECT COUNT(*) FROM dbo.TblPresVisit v JOIN dbo.TblMedicalPrescription p ON p.PrescriptionID=v.PrescriptionID WHERE v.PresItemID=i.ItemID AND ISNULL(v.Del,0)=0 AND p.Del=0 AND (@doc=0 OR p.DocNo=@doc))",
                   "0") & " AS UsedCount " &
                "FROM dbo.TblItem i WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemStopPay,0)=0 AND ISNULL(i.IsRoom,0)<>1" &
                If(rootCategoryId > 0,
                   " AND i.ItemCategoryID IN (SELECT DescendantCategoryID FROM dbo.ViewItemCategoryClosure WHERE AncestorCategoryID=@root)",
                   " AND ISNULL(CONVERT(nvarchar(10),i.ItemType),N'0')<>N'1'")

            ' "Selected only" ignores the search text. IDs are inlined as invariant-culture
            ' integers, e.g. " AND i.ItemID IN (7,42)". With nothing picked, "1=0" returns an
            ' empty grid instead of producing an invalid "IN ()".
            If wantSelection Then
                sql &= If(picked.Count <> 0,
                          " AND i.ItemID IN (" &
                          String.Join(",", picked.Keys.Select(Function(id) id.ToString(Globalization.CultureInfo.InvariantCulture))) &
                          ")",
                          " AND 1=0")
            ElseIf search.Length > 0 Then
                ' Name, second name and code match as substrings; barcodes match only exactly,
                ' either the default barcode or any row in TblBarcode.
                sql &=
                    " AND (i.ItemName LIKE N'%'+@search+N'%' OR i.ItemSecondName LIKE N'%'+@search+N'%' OR " &
                    "i.ItemCode LIKE N'%'+@search+N'%' OR i.DefultItemBarcode=@search OR " &
                    "EXISTS(SELECT 1 FROM dbo.TblBarcode b WHERE b.ItemID=i.ItemID AND b.ItemBarcode=@search))"
            End If
            ' Most-prescribed first, then by name. TOP(300) is applied after this ordering, so the
            ' cap keeps the most-used items.
            sql &= " ORDER BY UsedCount DESC,i.ItemName"

            Dim data = New DataTable()
            Using cn = New SqlConnection(MedicalClinicalSql.ConnectionString())
                Using cmd = New SqlCommand(sql, cn)
                    cmd.CommandTimeout = 30
                    ' All three parameters are added whichever clauses were appended above.
                    cmd.Parameters.Add("@root", SqlDbType.BigInt).Value = rootCategoryId
                    cmd.Parameters.Add("@doc", SqlDbType.BigInt).Value = DocNo
                    cmd.Parameters.Add("@search", SqlDbType.NVarChar, 200).Value = search

                    Using adapter = New SqlDataAdapter(cmd)
                        adapter.Fill(data)
                    End Using
                End Using
            End Using

            ' Makes every returned column writable so Pick can be set below and toggled through
            ' the grid checkbox.
            For Each column As DataColumn In data.Columns
                column.ReadOnly = False
            Next

            ' Re-applies selections after a new search. For example, if item 42 was checked, the
            ' user searches for something else, then searches back, row 42 reappears checked.
            For Each dr As DataRow In data.Rows
                dr("Pick") = picked.ContainsKey(Convert.ToInt64(dr("ItemID"), Globalization.CultureInfo.InvariantCulture))
            Next
            ' Marks the restored Pick values as the rows' original state.
            data.AcceptChanges()

            ' The previous table is disposed only after the grid has been rebound to the new one.
            Dim oldTable = TryCast(Grid.DataSource, DataTable)
            Grid.DataSource = data
            If oldTable IsNot Nothing Then
                oldTable.Dispose()
            End If

            ' With no pharmacy root, a non-empty result shows the missing-category note from
            ' FormLoaded again.
            If data.Rows.Count = 0 AndAlso search.Length > 0 Then
                StatusLabel.Text = "لا يوجد دواء يطابق «" & search & "»؛ جرّب جزءًا من الاسم، أو أضفه من «دواء خارج المخزون» في الوصفة."
            ElseIf rootCategoryId > 0 Then
                StatusLabel.Text = "اضغط مربع «اختيار» أو مفتاح المسافة لتحديد الدواء، والنقر المزدوج يضيفه مباشرة."
            Else
                StatusLabel.Text = "فئة «الصيدلية» غير موجودة بعد؛ تظهر كل الأصناف المخزنية." &
                                     " استورد كتالوج الصيدلية من إعدادات المستشفى."
            End If
        Catch ex As Exception
            ' The Return inside Catch still runs Finally, so the wait cursor and guard are reset
            ' and the counter is refreshed on failure too.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                ex, "FrmMedicinePicker.LoadRows", "تعذر تحميل الأدوية: " & ex.Message)
            Return
        Finally
            UseWaitCursor = False
            loadingRows = False
            UpdateCount()
        End Try
    End Sub

    ''' <summary>
    ''' The Shared cache holds one answer for all instances. A failed check returns False without
    ''' storing it, so a later load checks again.
    ''' </summary>
    Private Shared Function PrescriptionLinesHaveItem() As Boolean
        If prescriptionItemColumnCache.HasValue Then
            Return prescriptionItemColumnCache.Value
        End If

        Try
            Using cn = New SqlConnection(MedicalClinicalSql.ConnectionString())
                cn.Open()
                prescriptionItemColumnCache = AdmissionRoomChargeService.HasColumn(cn, "TblPresVisit", "PresItemID") AndAlso
                    AdmissionRoomChargeService.HasColumn(cn, "TblMedicalPrescription", "PrescriptionID")
            End Using
        Catch
            Return False
        End Try

        Return prescriptionItemColumnCache.Value
    End Function

    ''' <summary>
    ''' Reflects the whole picked map, including items hidden by the current filter. The add button
    ''' stays disabled until at least one item is picked.
    ''' </summary>
    Private Sub UpdateCount()
        SelectionCount.Text = "المحدد: " & picked.Count.ToString(Globalization.CultureInfo.CurrentCulture)
        BtnAddSelected.Enabled = picked.Count > 0
    End Sub
#End Region

#Region " الشبكة والاختيار "

    ''' <summary>
    '''     يضيف أو يحذف من الخريطة على الاختيارات نفسها لقدرة المستخدم على تصفية
    '''     ثم إضافة النتائج الظاهرة دون فقدان ما خالف التصفية.
    ''' </summary>
    Private Sub SetPick(row As DataRow, value As Boolean)
        ' GetDataRow and GetFocusedDataRow can return Nothing, e.g. for a non-data row.
        If row Is Nothing Then
            Return
        End If

        Dim id = Convert.ToInt64(row("ItemID"), Globalization.CultureInfo.InvariantCulture)
        row("Pick") = value
        If value Then
            ' Appends only on the first check, so re-checking keeps the item's original position
            ' and adds no duplicate. The name is refreshed either way.
            If Not picked.ContainsKey(id) Then pickOrder.Add(id)
            picked(id) = Convert.ToString(row("ItemName"), Globalization.CultureInfo.CurrentCulture)
        Else
            ' Removing an ID that is not present changes nothing in either collection.
            picked.Remove(id)
            pickOrder.Remove(id)
        End If
        UpdateCount()
    End Sub

    ''' <summary>
    ''' Only edits to the Pick column update the selection. The loadingRows check keeps rebinding
    ''' from echoing back into picked.
    ''' </summary>
    Private Sub CellChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) _
        Handles View.CellValueChanged
        If loadingRows OrElse e.Column Is Nothing OrElse e.Column.FieldName <> "Pick" Then
            Return
        End If
        SetPick(View.GetDataRow(e.RowHandle),
                Convert.ToBoolean(e.Value, Globalization.CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Posting the editor commits the checkbox value at once, so CellValueChanged fires on the
    ''' click itself rather than when focus leaves the cell.
    ''' </summary>
    Private Sub PickEditorChanged(sender As Object, e As EventArgs) _
        Handles PickRepository.EditValueChanged
        View.PostEditor()
    End Sub

    ''' <summary>
    ''' Space toggles the focused row using its current Pick value. Enter accepts the whole
    ''' selection.
    ''' </summary>
    Private Sub GridKeyDown(sender As Object, e As KeyEventArgs) Handles View.KeyDown
        If e.KeyCode = Keys.Space Then
            Dim row = View.GetFocusedDataRow()
            If row IsNot Nothing Then
                SetPick(row, Not Convert.ToBoolean(row("Pick"), Globalization.CultureInfo.InvariantCulture))
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.Enter Then
            AcceptSelection()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' A double click on the Pick column is ignored so that it only toggles the checkbox. Anywhere
    ''' else in a row checks that item and accepts immediately.
    ''' </summary>
    Private Sub GridDoubleClick(sender As Object, e As EventArgs) Handles View.DoubleClick
        ' MousePosition is in screen coordinates, so it is converted to grid client coordinates
        ' before hit-testing.
        Dim hit = View.CalcHitInfo(Grid.PointToClient(MousePosition))
        If hit.InRow OrElse hit.InRowCell Then
            If hit.Column Is Nothing OrElse hit.Column.FieldName <> "Pick" Then
                Dim row = View.GetDataRow(hit.RowHandle)
                If row IsNot Nothing Then
                    SetPick(row, True)
                    AcceptSelection()
                End If
            End If
        End If
    End Sub
#End Region

#Region " البحث "

    ''' <summary>
    ''' Restarting the timer on each change debounces typing, so LoadRows runs once after input
    ''' pauses.
    ''' </summary>
    Private Sub SearchChanged(sender As Object, e As EventArgs) _
        Handles SearchText.EditValueChanged
        SearchDelay.Stop()
        SearchDelay.Start()
    End Sub

    ''' <summary>
    ''' Stopping first makes the timer fire once per pause.
    ''' </summary>
    Private Sub SearchTick(sender As Object, e As EventArgs) Handles SearchDelay.Tick
        SearchDelay.Stop()
        LoadRows()
    End Sub

    ''' <summary>
    ''' The Clear button empties the text first; any editor button then reloads immediately.
    ''' </summary>
    Private Sub SearchButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
        Handles SearchText.ButtonClick
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Clear Then
            SearchText.Text = ""
        End If
        LoadRows()
    End Sub

    ''' <summary>
    ''' Enter cancels the pending debounce, searches immediately and moves to the grid.
    ''' SuppressKeyPress keeps the Enter character from reaching the editor. Down just moves focus
    ''' into the results.
    ''' </summary>
    Private Sub SearchKeyDown(sender As Object, e As KeyEventArgs) Handles SearchText.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                SearchDelay.Stop()
                LoadRows()
                Grid.Focus()
                e.Handled = True
                e.SuppressKeyPress = True
            Case Keys.Down
                Grid.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub SelectedOnlyChanged(sender As Object, e As EventArgs) _
        Handles SelectedOnly.CheckedChanged
        LoadRows()
    End Sub
#End Region

#Region " أزرار "

    ''' <summary>
    ''' Both collections are cleared together, and the reload shows the visible rows unchecked.
    ''' </summary>
    Private Sub ClearClicked(sender As Object, e As EventArgs) Handles BtnClearSelection.Click
        picked.Clear()
        pickOrder.Clear()
        LoadRows()
    End Sub

    Private Sub AddClicked(sender As Object, e As EventArgs) Handles BtnAddSelected.Click
        AcceptSelection()
    End Sub

    ''' <summary>
    ''' PostEditor commits a checkbox edit still in progress, so it reaches picked before the count
    ''' check. Setting DialogResult closes the modal form.
    ''' </summary>
    Private Sub AcceptSelection()
        View.PostEditor()
        If picked.Count = 0 Then
            StatusLabel.Text = "حدد دواءً واحدًا على الأقل."
            Return
        End If

        ' Rebuilt on each accept from pickOrder, so the list matches the order in which items were
        ' first checked.
        SelectedMedicines.Clear()
        For Each id In pickOrder
            SelectedMedicines.Add(New PickedMedicine With {.ItemID = id, .ItemName = picked(id)})
        Next
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Handled at form level before the focused control, so Escape cancels and F10 accepts from
    ''' either the search box or the grid.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Escape
                DialogResult = DialogResult.Cancel
                Return True
            Case Keys.F10
                AcceptSelection()
                Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
#End Region

#Region " كتابة في البحث "

    ''' <summary>
    ''' Characters typed while the grid has focus are passed to SilaSearchTyping.Redirect together
    ''' with the view and the search box.
    ''' </summary>
    Private Sub SearchTyping_KeyPress(sender As Object, e As KeyPressEventArgs) _
        Handles View.KeyPress
        SilaSearchTyping.Redirect(View, SearchText, e)
    End Sub
#End Region

End Class
