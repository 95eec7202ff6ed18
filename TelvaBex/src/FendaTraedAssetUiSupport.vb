' Shared helpers for the fixed-asset screens: license and permission gates, typed reads from
' DevExpress editors, combo lists that pair a stored code with a display label, grid binding that
' sets column captions, visibility, alignment, width and display text, and lookup dialogs that
' fill an ID editor and a name combo. Grid formatting runs from BindGrid to
' ConfigureFixedAssetGrid and then to a CustomColumnDisplayText handler. That handler uses the
' same StatusDisplay and MovementDisplay mappings as the combo item lists, so grid cells and
' combos show the same labels for the same codes. The lookup helpers that fill an ID and name pair
' all write through SetLookupEditor. Permission checks read the module-level User and UserDr
' values, and SelectItemInto discards its result if the active connection string changes while its
' dialog is open.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Linq
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks

Public Module FendaTraedAssetUiSupport

    ''' <summary>
    ''' License name passed to GlobalVariables.FormAccess. It also serves as the default title for
    ''' messages and dialogs.
    ''' </summary>
    Public Const FixedAssetLicenseName As String = "الأصول الثابتة"

    ''' <summary>
    ''' License is checked before permission, so a missing license is reported even for a user who
    ''' holds the permission. On either failure the form is closed and False is returned, so the
    ''' caller should stop loading. With showMessage False the form closes without any message.
    ''' </summary>
    Public Function CheckFixedAssetFormAccess(form As Form, permissionName As String, Optional showMessage As Boolean = True) As Boolean
        If Not GlobalVariables.FormAccess(FixedAssetLicenseName, False) Then
            If showMessage Then XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            form.Close()
            Return False
        End If
        If Not HasFixedAssetPermission(permissionName) Then
            If showMessage Then XtraMessageBox.Show("عذراً... ليس لديك الصلاحيات اللازمة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            form.Close()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Gives full access when User converts to zero. Otherwise it needs a user row whose table has
    ''' a column with this permission name. A missing or blank name, a missing row or a missing
    ''' column all deny access rather than throw.
    ''' </summary>
    Public Function HasFixedAssetPermission(permissionName As String) As Boolean
        If OBJ.ToDec(User, Nothing) = 0 Then Return True
        If String.IsNullOrWhiteSpace(permissionName) Then Return False
        If UserDr Is Nothing OrElse UserDr.Table Is Nothing Then Return False
        If Not UserDr.Table.Columns.Contains(permissionName) Then Return False

        ' When the name maps to a catalog key, the decision goes to SilaPermissionEvaluator
        ' together with whether the column is nonzero. Otherwise the nonzero column value alone
        ' decides.
        Dim permissionKey = FixedAssetPermissionKey(permissionName)
        If permissionKey <> "" Then
            Return SilaPermissionEvaluator.CanExecute(permissionKey, OBJ.ToDec(UserDr(permissionName), Nothing) <> 0)
        End If
        Return OBJ.ToDec(UserDr(permissionName), Nothing) <> 0
    End Function

    ''' <summary>
    ''' Maps a permission column name to a catalog key. It returns an empty string when there is no
    ''' mapping or when the catalog does not know the key. The empty string sends
    ''' HasFixedAssetPermission back to the plain column check.
    ''' </summary>
    Friend Function FixedAssetPermissionKey(permissionName As String) As String
        If String.IsNullOrWhiteSpace(permissionName) OrElse String.Equals(permissionName, "BarFixedAssetCenter", StringComparison.OrdinalIgnoreCase) Then Return String.Empty

        Dim permissionKey As String
        ' The movement-delete permission gets its own key. The generic rule below would otherwise
        ' produce "fixedassets.fixedassetmovementdelete.access".
        If String.Equals(permissionName, "BarFixedAssetMovementDelete", StringComparison.OrdinalIgnoreCase) Then
            permissionKey = "fixedassets.movementdelete.access"
        ElseIf permissionName.StartsWith("BarFixedAsset", StringComparison.OrdinalIgnoreCase) Then
            ' Substring(3) drops the first three characters. For example, "BarFixedAssetCard"
            ' becomes "FixedAssetCard", then "fixedassetcard", giving the key
            ' "fixedassets.fixedassetcard.access".
            permissionKey = $"fixedassets.{permissionName.Substring(3).ToLowerInvariant()}.access"
        Else
            Return String.Empty
        End If

        Return If(SilaPermissionCatalog.Find(permissionKey) Is Nothing, String.Empty, permissionKey)
    End Function

    ''' <summary>
    ''' LongValue, IntValue and DecValue return zero for a missing editor and otherwise pass
    ''' EditValue to the matching FendaTraedAssetService conversion.
    ''' </summary>
    Public Function LongValue(edit As BaseEdit) As Long
        If edit Is Nothing Then Return 0
        Return FendaTraedAssetService.ToLong(edit.EditValue)
    End Function

    Public Function IntValue(edit As BaseEdit) As Integer
        If edit Is Nothing Then Return 0
        Return FendaTraedAssetService.ToInt(edit.EditValue)
    End Function

    Public Function DecValue(edit As BaseEdit) As Decimal
        If edit Is Nothing Then Return 0D
        Return FendaTraedAssetService.ToDecimalSafe(edit.EditValue)
    End Function

    ''' <summary>
    ''' Null, DBNull and a missing editor all give an empty string. Any other value is converted to
    ''' text and trimmed.
    ''' </summary>
    Public Function TextValue(edit As BaseEdit) As String
        If edit Is Nothing OrElse edit.EditValue Is Nothing OrElse IsDBNull(edit.EditValue) Then Return ""
        Return Convert.ToString(edit.EditValue).Trim()
    End Function

    Public Function ComboText(edit As ComboBoxEdit) As String
        If edit Is Nothing Then Return ""
        ' Prefers the stored code of a FendaTraedAssetComboItem over its display text. A plain
        ' selected item is returned untrimmed. With nothing selected, the typed text is returned
        ' trimmed.
        Dim item = TryCast(edit.SelectedItem, FendaTraedAssetComboItem)
        If item IsNot Nothing Then Return item.Value
        If edit.SelectedItem IsNot Nothing Then Return Convert.ToString(edit.SelectedItem)
        Return edit.Text.Trim()
    End Function

    ''' <summary>
    ''' Works with combos built from FendaTraedAssetComboItem codes. For example, the March item
    ''' from FixedAssetMonthItems returns its code "3", which converts to 3.
    ''' </summary>
    Public Function ComboIntValue(edit As ComboBoxEdit) As Integer
        Return FendaTraedAssetService.ToInt(ComboText(edit))
    End Function

    ''' <summary>
    ''' Finds the item whose code, or for plain items whose text, matches value regardless of letter
    ''' case, and selects the first match. If nothing matches, the raw value is written to EditValue
    ''' so an unlisted code still shows in the editor.
    ''' </summary>
    Public Sub SetComboValue(edit As ComboBoxEdit, value As String)
        If edit Is Nothing Then Return
        For Each obj As Object In edit.Properties.Items
            Dim item = TryCast(obj, FendaTraedAssetComboItem)
            If item IsNot Nothing AndAlso String.Equals(item.Value, value, StringComparison.OrdinalIgnoreCase) Then
                edit.SelectedItem = obj
                Return
            ElseIf item Is Nothing AndAlso String.Equals(Convert.ToString(obj), value, StringComparison.OrdinalIgnoreCase) Then
                edit.SelectedItem = obj
                Return
            End If
        Next
        edit.EditValue = value
    End Sub

    ''' <summary>
    ''' The codes are "1" to "12", so ComboIntValue on this list returns the month number directly.
    ''' </summary>
    Public Function FixedAssetMonthItems() As Object()
        Return {
            New FendaTraedAssetComboItem("1", "يناير"),
            New FendaTraedAssetComboItem("2", "فبراير"),
            New FendaTraedAssetComboItem("3", "مارس"),
            New FendaTraedAssetComboItem("4", "أبريل"),
            New FendaTraedAssetComboItem("5", "مايو"),
            New FendaTraedAssetComboItem("6", "يونيو"),
            New FendaTraedAssetComboItem("7", "يوليو"),
            New FendaTraedAssetComboItem("8", "أغسطس"),
            New FendaTraedAssetComboItem("9", "سبتمبر"),
            New FendaTraedAssetComboItem("10", "أكتوبر"),
            New FendaTraedAssetComboItem("11", "نوفمبر"),
            New FendaTraedAssetComboItem("12", "ديسمبر")
        }
    End Function

    ''' <summary>
    ''' Only the date part is kept. Null, DBNull or a value that cannot be converted to a date
    ''' returns defaultDate instead of throwing.
    ''' </summary>
    Public Function DateValue(edit As DateEdit, defaultDate As DateTime) As DateTime
        If edit Is Nothing OrElse edit.EditValue Is Nothing OrElse IsDBNull(edit.EditValue) Then Return defaultDate
        Try
            Return CDate(edit.EditValue).Date
        Catch
            Return defaultDate
        End Try
    End Function

    ''' <summary>
    ''' Suspends view and grid updates around the rebind, and the Finally block ends them even if
    ''' binding or configuration throws. ForceInitialize makes the grid build its columns from the
    ''' new data source, so ConfigureFixedAssetGrid sees them. With no view, only the data source is
    ''' set.
    ''' </summary>
    Public Sub BindGrid(grid As GridControl, view As GridView, data As DataTable)
        If grid Is Nothing Then Return
        If view IsNot Nothing Then view.BeginDataUpdate()
        grid.BeginUpdate()
        Try
            grid.DataSource = data
            If view IsNot Nothing Then
                grid.ForceInitialize()
                ConfigureFixedAssetGrid(view)
            End If
        Finally
            grid.EndUpdate()
            If view IsNot Nothing Then view.EndDataUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every bind. The handler is removed before it is added, so binding the same view
    ''' again leaves exactly one display-text handler instead of stacking copies.
    ''' </summary>
    Private Sub ConfigureFixedAssetGrid(view As GridView)
        If view Is Nothing Then Return
        RemoveHandler view.CustomColumnDisplayText, AddressOf FixedAssetGridCustomColumnDisplayText
        AddHandler view.CustomColumnDisplayText, AddressOf FixedAssetGridCustomColumnDisplayText
        ApplyFixedAssetGridViewAlignment(view)
        For Each column As GridColumn In view.Columns
            Dim fieldName = Convert.ToString(column.FieldName)
            ' All columns become read-only and unfocusable, so these grids only display data.
            column.OptionsColumn.AllowFocus = False
            column.OptionsColumn.ReadOnly = True
            ApplyFixedAssetColumnAlignment(column)
            ' Technical columns are hidden and also removed from the customization form, so users
            ' cannot show them again. Other columns get a mapped caption and a minimum width. On
            ' the asset card form, columns outside its default set start hidden but users can
            ' still show them.
            If IsFixedAssetTechnicalColumn(fieldName) Then
                column.Visible = False
                column.OptionsColumn.ShowInCustomizationForm = False
            Else
                column.OptionsColumn.ShowInCustomizationForm = True
                column.Caption = FixedAssetColumnCaption(fieldName)
                If IsFixedAssetCardDefaultHidden(view, fieldName) Then column.Visible = False
                ApplyFixedAssetColumnWidth(column)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Centres text horizontally and vertically in the header, rows, footer, group footers and
    ''' group rows. UseTextOptions must be True for the alignment settings to take effect.
    ''' </summary>
    Private Sub ApplyFixedAssetGridViewAlignment(view As GridView)
        If view Is Nothing Then Return
        ApplyFixedAssetAppearanceAlignment(view.Appearance.HeaderPanel)
        ApplyFixedAssetAppearanceAlignment(view.Appearance.Row)
        ApplyFixedAssetAppearanceAlignment(view.Appearance.FooterPanel)
        ApplyFixedAssetAppearanceAlignment(view.Appearance.GroupFooter)
        ApplyFixedAssetAppearanceAlignment(view.Appearance.GroupRow)
    End Sub

    Private Sub ApplyFixedAssetColumnAlignment(column As GridColumn)
        If column Is Nothing Then Return
        ApplyFixedAssetAppearanceAlignment(column.AppearanceCell)
        ApplyFixedAssetAppearanceAlignment(column.AppearanceHeader)
    End Sub

    Private Sub ApplyFixedAssetAppearanceAlignment(appearance As AppearanceObject)
        If appearance Is Nothing Then Return
        appearance.Options.UseTextOptions = True
        appearance.TextOptions.HAlignment = HorzAlignment.Center
        appearance.TextOptions.VAlignment = VertAlignment.Center
    End Sub

    ''' <summary>
    ''' Numeric columns get a minimum width of 70 and all others 90. A column already wider than its
    ''' minimum keeps its width; only narrower columns are widened.
    ''' </summary>
    Private Sub ApplyFixedAssetColumnWidth(column As GridColumn)
        If column Is Nothing Then Return
        Dim minWidth As Integer = If(IsFixedAssetNumericColumn(column), 70, 90)

        column.MinWidth = minWidth

        If column.Width < minWidth Then column.Width = minWidth
    End Sub

    ''' <summary>
    ''' The column's data type is checked first. Only when it is not a numeric type are the
    ''' field-name markers consulted.
    ''' </summary>
    Private Function IsFixedAssetNumericColumn(column As GridColumn) As Boolean
        If column Is Nothing Then Return False

        Dim columnType = column.ColumnType
        If columnType IsNot Nothing Then
            Select Case Type.GetTypeCode(columnType)
                Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16
                    Return True
                Case TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                    Return True
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return True
            End Select
        End If

        Dim fieldName = Convert.ToString(column.FieldName)
        If String.IsNullOrWhiteSpace(fieldName) Then Return False

        Dim lookupName = fieldName.Trim()
        Dim numericMarkers As String() = {
        "Amount", "Value", "Cost", "Dep", "Debit", "Credit",
        "Quantity", "Rate", "Melsavel", "Balance", "Ma", "Da",
        "Qema", "Total", "Price", "Percent",
        "نسبة", "قيمة", "مبلغ", "تكلفة", "مدين", "دائن",
        "كمية", "مجمع", "إهلاك"
    }

        ' Markers match as substrings and ignore letter case, so short markers match widely. For
        ' example, "InServiceDate" contains "Da" and "ManualReason" contains "Ma", so both are
        ' treated as numeric and get width 70.
        For Each marker As String In numericMarkers
            If lookupName.IndexOf(marker, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Any field ending in "ID" in any letter case is technical. After that, a fixed list of audit
    ''' and status names is compared in lowercase, and a few Arabic captions are compared exactly
    ''' after trimming.
    ''' </summary>
    Private Function IsFixedAssetTechnicalColumn(fieldName As String) As Boolean
        If String.IsNullOrWhiteSpace(fieldName) Then Return False
        If fieldName.EndsWith("ID", StringComparison.OrdinalIgnoreCase) Then Return True
        Select Case fieldName.Trim().ToLowerInvariant()
            Case "del", "saveuser", "savedate", "savetime", "edituser", "editdate", "edittime", "deleteuser", "deletedate", "deletetime", "deprowstatuscode", "documenttype", "qaiddocumenttype", "sourceqaiddocumenttype", "directsaleqaiddocumenttype", "isposted", "isapproved"
                Return True
            Case Else
                Select Case fieldName.Trim()
                    Case "رقم الأصل", "رقم القيد", "رقم المستند", "رقم الحساب", "المخزن"
                        Return True
                    Case Else
                        Return False
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Applies only when the grid sits on a form named FrmFixedAssetCard. If looking up the form
    ''' throws, formName stays empty and nothing is hidden.
    ''' </summary>
    Private Function IsFixedAssetCardDefaultHidden(view As GridView, fieldName As String) As Boolean
        If view Is Nothing OrElse String.IsNullOrWhiteSpace(fieldName) Then Return False
        Dim formName = ""
        Try
            If view.GridControl IsNot Nothing AndAlso view.GridControl.FindForm() IsNot Nothing Then formName = view.GridControl.FindForm().Name
        Catch
        End Try
        If Not String.Equals(formName, "FrmFixedAssetCard", StringComparison.OrdinalIgnoreCase) Then Return False
        Return Not IsFixedAssetCardDefaultColumn(fieldName)
    End Function

    Private Function IsFixedAssetCardDefaultColumn(fieldName As String) As Boolean
        Select Case fieldName.Trim()
            Case "AssetCode", "AssetName", "FixedAssetTypeName", "AssetStatus", "AcquisitionDate", "InServiceDate",
                 "UsefulLifeMonths", "OriginalCost", "SalvageValue", "AccumulatedDepreciation",
                 "CurrentBookValue", "AssetTreeName"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The dictionary is rebuilt on each call and ignores letter case. A field with no entry keeps
    ''' its own name as caption.
    ''' </summary>
    Private Function FixedAssetColumnCaption(fieldName As String) As String
        If String.IsNullOrWhiteSpace(fieldName) Then Return ""
        Dim map = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"TypeName", "نوع الأصل"}, {"DefaultUsefulLifeMonths", "العمر الافتراضي بالشهور"}, {"DefaultSalvageValue", "قيمة التخريد الافتراضية"}, {"DefaultDepRateAnnual", "نسبة الإهلاك السنوية"}, {"TypeNote", "ملاحظات النوع"},
            {"AssetCode", "كود الأصل"}, {"AssetName", "اسم الأصل"}, {"AssetStatus", "الحالة"}, {"AcquisitionDate", "تاريخ الاقتناء"}, {"InServiceDate", "تاريخ التشغيل"},
            {"DepStartDate", "تاريخ بدء الإهلاك"}, {"UsefulLifeMonths", "العمر الإنتاجي بالشهور"}, {"SalvageValue", "قيمة التخريد"}, {"DepRateAnnual", "نسبة الإهلاك السنوية"},
            {"OriginalCost", "التكلفة الأصلية"}, {"CapitalizedCost", "التكلفة الرأسمالية"}, {"DisposedCost", "تكلفة مستبعدة"}, {"AccumulatedDepreciation", "مجمع الإهلاك"},
            {"CurrentBookValue", "القيمة الدفترية"}, {"CustodyName", "العهدة"}, {"AssetNote", "ملاحظات الأصل"}, {"AssetTreeName", "حساب الأصل"},
            {"FixedAssetTypeName", "نوع الأصل"}, {"ParentAssetName", "الأصل الأب"}, {"FixedAssetName", "اسم الأصل"}, {"TreeCostName", "مركز التكلفة"}, {"StoreName", "المخزن"},
            {"ItemName", "الصنف"}, {"UnitName", "الوحدة"}, {"AssetToInventoryName", "الأصل المحول"}, {"AssetToInventoryItemName", "صنف المخزون"},
            {"AssetToInventoryStoreName", "مخزن التحويل"}, {"AccumDepTreeName", "مجمع الإهلاك"}, {"DepExpenseTreeName", "مصروف الإهلاك"}, {"GainTreeName", "حساب ربح البيع"},
            {"LossTreeName", "حساب خسارة البيع"}, {"InventoryTreeName", "حساب المخزون"}, {"ProceedsTreeName", "حساب النقد/العميل"}, {"MovementDate", "تاريخ الحركة"},
            {"MovementType", "نوع الحركة"}, {"CostAmount", "التكلفة"}, {"AccumDepRelease", "مجمع مستبعد"}, {"BookValueAmount", "القيمة الدفترية"},
            {"ProceedsAmount", "المتحصلات"}, {"Quantity", "الكمية"}, {"DocumentType", "نوع المستند"}, {"IsPosted", "مرحل"}, {"IsApproved", "معتمد"}, {"MovementNote", "البيان"},
            {"DepYear", "السنة"}, {"DepMonth", "الشهر"}, {"PeriodStart", "بداية الفترة"}, {"PeriodEnd", "نهاية الفترة"}, {"RunDate", "تاريخ التشغيل"}, {"RunSource", "مصدر التشغيل"},
            {"RunStatus", "حالة التشغيل"}, {"TotalDepreciation", "إجمالي الإهلاك"}, {"RunNote", "بيان التشغيل"}, {"UserName", "المستخدم"}, {"LineType", "نوع السطر"},
            {"OriginalDepreciationAmount", "القسط الأصلي"}, {"ManualDepreciationAmount", "القسط اليدوي"}, {"OriginalDepAmount", "القسط الأصلي"}, {"ManualDepAmount", "القسط اليدوي"}, {"ManualReason", "سبب التعديل"},
            {"AccumulatedBefore", "مجمع سابق"}, {"BookValueBefore", "قيمة دفترية سابقة"}, {"DepreciationAmount", "قسط الإهلاك"}, {"AccumulatedAfter", "مجمع بعد الإهلاك"},
            {"BookValueAfter", "قيمة دفترية بعد الإهلاك"}, {"DepreciationEligibilityReason", "سبب عدم الإهلاك"}, {"EntrySide", "الطرف"}, {"TreeDisplay", "الحساب"},
            {"Debit", "مدين"}, {"Credit", "دائن"}, {"JournalNote", "بيان القيد"}, {"QaidSheetName", "دفتر القيد"}
        }
        If map.ContainsKey(fieldName) Then Return map(fieldName)
        Return fieldName
    End Function

    ''' <summary>
    ''' Any name ending in "Date" counts as a date column, plus four named period and sale fields.
    ''' </summary>
    Private Function IsFixedAssetDateColumn(fieldName As String) As Boolean
        If String.IsNullOrWhiteSpace(fieldName) Then Return False
        Dim name = fieldName.Trim()
        If name.EndsWith("Date", StringComparison.OrdinalIgnoreCase) Then Return True
        Select Case name
            Case "PeriodStart", "PeriodEnd", "SoldDate", "DisposedDate"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Null and DBNull values keep the grid's default text. Date columns are shown as yyyy-MM-dd in
    ''' the invariant culture. If a date column's value cannot be converted, the exception is
    ''' swallowed and the field still goes through the code mappings below.
    ''' </summary>
    Private Sub FixedAssetGridCustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs)
        If e Is Nothing OrElse e.Column Is Nothing OrElse e.Value Is Nothing OrElse IsDBNull(e.Value) Then Return
        Dim fieldName = Convert.ToString(e.Column.FieldName)
        If IsFixedAssetDateColumn(fieldName) Then
            Try
                e.DisplayText = CDate(e.Value).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                Return
            Catch
            End Try
        End If
        Select Case fieldName
            Case "DepRateAnnual", "DefaultDepRateAnnual"
                ' Rates are shown with two decimals and a percent sign. For example, 12.5 is shown
                ' as "12.50%".
                e.DisplayText = FendaTraedAssetService.ToDecimalSafe(e.Value).ToString("n2") & "%"
            Case "AssetStatus"
                e.DisplayText = StatusDisplay(Convert.ToString(e.Value))
            Case "MovementType"
                e.DisplayText = MovementDisplay(Convert.ToString(e.Value))
            Case "RunSource"
                e.DisplayText = DepRunSourceDisplay(Convert.ToString(e.Value))
            Case "RunStatus"
                e.DisplayText = DepRunStatusDisplay(Convert.ToString(e.Value))
            Case "LineType"
                e.DisplayText = DepLineTypeDisplay(Convert.ToString(e.Value))
            Case "DepRowStatusCode"
                e.DisplayText = DepRowStatusDisplay(Convert.ToString(e.Value))
            Case "IsPosted", "IsApproved"
                ' Any nonzero value shows the yes label and zero shows the no label.
                e.DisplayText = If(FendaTraedAssetService.ToLong(e.Value) <> 0, "نعم", "لا")
        End Select
    End Sub

    ''' <summary>
    ''' Any value other than Automatic or Adjustment, including an empty one, shows the manual
    ''' label.
    ''' </summary>
    Public Function DepRunSourceDisplay(value As String) As String
        Select Case Convert.ToString(value)
            Case "Automatic" : Return "تلقائي"
            Case "Adjustment" : Return "تسوية"
            Case Else : Return "يدوي"
        End Select
    End Function

    ''' <summary>
    ''' Every value except Adjustment is shown as a monthly depreciation line.
    ''' </summary>
    Public Function DepLineTypeDisplay(value As String) As String
        Dim lineType = Convert.ToString(value)
        If lineType = "Adjustment" Then Return "تسوية"
        Return "إهلاك شهري"
    End Function

    ''' <summary>
    ''' DepRunStatusDisplay, DepRowStatusDisplay, StatusDisplay and MovementDisplay return an
    ''' unknown code unchanged, so new codes still show as their raw text.
    ''' </summary>
    Public Function DepRunStatusDisplay(value As String) As String
        Select Case Convert.ToString(value)
            Case "Posted" : Return "مرحل"
            Case "Preview" : Return "معاينة"
            Case "Cancelled" : Return "ملغي"
            Case Else : Return Convert.ToString(value)
        End Select
    End Function

    Public Function DepRowStatusDisplay(value As String) As String
        Select Case Convert.ToString(value)
            Case "Eligible" : Return "مؤهل"
            Case "Problem" : Return "مشكلة"
            Case "Posted" : Return "مرحل"
            Case "Run" : Return "تشغيل"
            Case "Line" : Return "سطر إهلاك"
            Case "Journal" : Return "قيد"
            Case Else : Return Convert.ToString(value)
        End Select
    End Function

    ''' <summary>
    ''' Lists all eight codes that StatusDisplay maps, each labelled by StatusDisplay, so a selected
    ''' item's Value is the code stored in the data.
    ''' </summary>
    Public Function FixedAssetStatusItems() As Object()
        Return {
            New FendaTraedAssetComboItem("Draft", StatusDisplay("Draft")),
            New FendaTraedAssetComboItem("InStoreNotInUse", StatusDisplay("InStoreNotInUse")),
            New FendaTraedAssetComboItem("Active", StatusDisplay("Active")),
            New FendaTraedAssetComboItem("Suspended", StatusDisplay("Suspended")),
            New FendaTraedAssetComboItem("HeldForSale", StatusDisplay("HeldForSale")),
            New FendaTraedAssetComboItem("TransferredToInventory", StatusDisplay("TransferredToInventory")),
            New FendaTraedAssetComboItem("Sold", StatusDisplay("Sold")),
            New FendaTraedAssetComboItem("Disposed", StatusDisplay("Disposed"))
        }
    End Function

    ''' <summary>
    ''' Offers eight of the thirteen codes MovementDisplay knows. The acquire,
    ''' transfer-to-inventory, inventory-sale-link and direct-sale codes have grid labels but are
    ''' not offered here.
    ''' </summary>
    Public Function FixedAssetMovementItems() As Object()
        Return {
            New FendaTraedAssetComboItem("Addition", MovementDisplay("Addition")),
            New FendaTraedAssetComboItem("ComponentAddition", MovementDisplay("ComponentAddition")),
            New FendaTraedAssetComboItem("ReplacementIn", MovementDisplay("ReplacementIn")),
            New FendaTraedAssetComboItem("ReplacementOut", MovementDisplay("ReplacementOut")),
            New FendaTraedAssetComboItem("PartialDisposal", MovementDisplay("PartialDisposal")),
            New FendaTraedAssetComboItem("FullDisposal", MovementDisplay("FullDisposal")),
            New FendaTraedAssetComboItem("Activate", MovementDisplay("Activate")),
            New FendaTraedAssetComboItem("EstimateChange", MovementDisplay("EstimateChange"))
        }
    End Function

    Public Function StatusDisplay(value As String) As String
        Select Case Convert.ToString(value)
            Case "Draft" : Return "مسودة"
            Case "InStoreNotInUse" : Return "بالمخزن غير مستخدم"
            Case "Active" : Return "نشط"
            Case "Suspended" : Return "موقوف"
            Case "HeldForSale" : Return "محتفظ به للبيع"
            Case "TransferredToInventory" : Return "محول إلى مخزون"
            Case "Sold" : Return "مباع"
            Case "Disposed" : Return "مستبعد"
            Case Else : Return Convert.ToString(value)
        End Select
    End Function

    Public Function MovementDisplay(value As String) As String
        Select Case Convert.ToString(value)
            Case "AcquireDirect" : Return "شراء مباشر"
            Case "AcquireFromInventory" : Return "تحويل من المخزون إلى أصل"
            Case "Activate" : Return "تشغيل الأصل"
            Case "Addition" : Return "إضافة"
            Case "ComponentAddition" : Return "إضافة مكون"
            Case "ReplacementIn" : Return "استبدال داخل"
            Case "ReplacementOut" : Return "استبعاد جزء مستبدل"
            Case "PartialDisposal" : Return "استبعاد جزئي"
            Case "FullDisposal" : Return "استبعاد كامل"
            Case "TransferToInventory" : Return "تحويل أصل إلى مخزون"
            Case "InventorySaleLink" : Return "ربط بيع مخزني"
            Case "DirectSale" : Return "بيع مباشر"
            Case "EstimateChange" : Return "تغيير تقدير"
            Case Else : Return Convert.ToString(value)
        End Select
    End Function

    ''' <summary>
    ''' Returns an empty string when no data row is focused (negative handle), when the view has no
    ''' column for the field, or when the cell is null or DBNull.
    ''' </summary>
    Public Function FocusedValue(view As GridView, fieldName As String) As String
        If view Is Nothing OrElse view.FocusedRowHandle < 0 OrElse view.Columns.ColumnByFieldName(fieldName) Is Nothing Then Return ""
        Dim value = view.GetFocusedRowCellValue(fieldName)
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Convert.ToString(value)
    End Function

    ''' <summary>
    ''' Follows the same rule as HasFixedAssetPermission but for the fixed column BarQaidMaly,
    ''' without any catalog lookup.
    ''' </summary>
    Public Function CanOpenQaid() As Boolean
        If OBJ.ToDec(User, Nothing) = 0 Then Return True
        If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains("BarQaidMaly") Then Return False
        Return OBJ.ToDec(UserDr("BarQaidMaly"), Nothing) <> 0
    End Function

    ''' <summary>
    ''' Checks in order: a zero entry ID, then permission, then reference resolution. Each failure
    ''' shows an informational or warning message and returns without opening a form.
    ''' </summary>
    Public Sub OpenFixedAssetQaid(qaidId As Long, Optional qaidDocumentType As Long = 0, Optional qaidDocumentId As Long = 0, Optional ownerTitle As String = "الأصول الثابتة")
        If qaidId = 0 Then
            XtraMessageBox.Show("لا يوجد قيد مرتبط بالسطر المحدد.", ownerTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If Not CanOpenQaid() Then
            XtraMessageBox.Show("ليس لديك صلاحية فتح القيود المالية.", ownerTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim reference = FendaTraedAssetService.ResolveQaidReference(qaidId, qaidDocumentType, qaidDocumentId)
        ' A resolved document type of zero is taken to mean the journal sheet was not found.
        If reference.QaidDocumentType = 0 Then
            XtraMessageBox.Show("لم يتم العثور على دفتر القيد المرتبط.", ownerTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Using qaidForm As New FrmQaidMaly()
            qaidForm.DocumentType_Sheet = reference.QaidDocumentType
            qaidForm.SelectedQaidID = reference.QaidID
            ' The document ID is set only when it was resolved. Otherwise the form receives just
            ' the sheet type and entry ID.
            If reference.QaidDocumentID <> 0 Then qaidForm.SelectedQaidMalyID = reference.QaidDocumentID
            qaidForm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the dialog's ReturnedNo after it closes. The callers here treat 0 as no selection.
    ''' </summary>
    Public Function SelectLookup(query As String, Optional caption As String = "") As Long
        Using search As New FrmSearch() With {.Query = query}
            If Not caption.Trim() = "" Then search.Text = caption
            search.ShowDialog()
            Return search.ReturnedNo
        End Using
    End Function

    ''' <summary>
    ''' Writes the chosen ID as text into the editor. Cancelling leaves the editor unchanged.
    ''' </summary>
    Public Sub SelectLookupInto(edit As ButtonEdit, query As String, Optional caption As String = "")
        If edit Is Nothing Then Return
        Dim selectedId = SelectLookup(query, caption)
        If selectedId <> 0 Then edit.Text = selectedId.ToString()
    End Sub

    ''' <summary>
    ''' Selects the table and name expression LookupDisplay queries.
    ''' </summary>
    Public Enum FixedAssetLookupKind
        AssetType
        Asset
        TreeCost
        Store
        Item
        Unit
    End Enum

    ''' <summary>
    ''' When the search dialog returns an ID with a blank name, the name is read from the database
    ''' through LookupDisplay. Cancelling leaves both editors unchanged.
    ''' </summary>
    Public Sub SelectLookupNameInto(idEdit As BaseEdit, nameEdit As ComboBoxEdit, query As String, lookupKind As FixedAssetLookupKind, Optional caption As String = "")
        If idEdit Is Nothing OrElse nameEdit Is Nothing Then Return
        Using search As New FrmSearch() With {.Query = query}
            If Not caption.Trim() = "" Then search.Text = caption
            search.ShowDialog()
            If search.ReturnedNo = 0 Then Return
            Dim displayText = search.ReturnedName
            If displayText.Trim() = "" Then displayText = LookupDisplay(lookupKind, search.ReturnedNo)
            SetLookupEditor(idEdit, nameEdit, search.ReturnedNo, displayText)
        End Using
    End Sub

    Public Sub SelectTreeCostInto(idEdit As BaseEdit, nameEdit As ComboBoxEdit)
        If idEdit Is Nothing OrElse nameEdit Is Nothing Then Return
        Using search As New FrmTreeCost()
            search.FormBorderStyle = FormBorderStyle.FixedToolWindow
            search.ShowDialog()
            If search.ReturnedNo = 0 Then Return
            SetLookupEditor(idEdit, nameEdit, search.ReturnedNo, search.ReturnedName)
        End Using
    End Sub

    ''' <summary>
    ''' Returns at once when the name editor is disposed, disabled or read-only. Unit editors are
    ''' filled only when both unit controls are supplied. Store editors only pre-fill the search
    ''' dialog and are never written.
    ''' </summary>
    Public Sub SelectItemInto(idEdit As BaseEdit, nameEdit As ComboBoxEdit, Optional storeIdEdit As BaseEdit = Nothing, Optional storeNameEdit As ComboBoxEdit = Nothing, Optional unitIdEdit As BaseEdit = Nothing, Optional unitNameEdit As ComboBoxEdit = Nothing, Optional selectionContext As Control() = Nothing)
        If idEdit Is Nothing OrElse nameEdit Is Nothing OrElse nameEdit.IsDisposed OrElse Not nameEdit.Enabled OrElse nameEdit.Properties.ReadOnly Then Return

        ' The connection string in use at the start is captured here. It is used both for the
        ' guard and for the later item read.
        Dim currentConnection = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        Dim includeUnit = unitIdEdit IsNot Nothing AndAlso unitNameEdit IsNot Nothing
        Dim guardedControls As New List(Of Control) From {idEdit}
        If includeUnit Then guardedControls.AddRange(New Control() {unitIdEdit, unitNameEdit})
        If storeIdEdit IsNot Nothing Then guardedControls.Add(storeIdEdit)
        If storeNameEdit IsNot Nothing Then guardedControls.Add(storeNameEdit)
        If selectionContext IsNot Nothing Then guardedControls.AddRange(selectionContext)
        ' The guard captures the name editor and the other affected controls. Its closure also
        ' requires the current connection string to equal the captured one. Each check below drops
        ' the result if the connection changed while the modal dialog or the read was in progress.
        Dim selectionStillCurrent = VelratoItemPickerEditorSupport.CaptureSelectionGuard(nameEdit, Function() OBJ.SQLconn IsNot Nothing AndAlso String.Equals(currentConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal), guardedControls.ToArray())

        Try
            Using search As New FrmSearchItem()
                If storeIdEdit IsNot Nothing Then search.StoreID.Text = LongValue(storeIdEdit).ToString()
                If storeNameEdit IsNot Nothing Then search.StoreName.Text = storeNameEdit.Text
                search.FormBorderStyle = FormBorderStyle.Sizable
                search.MinimizeBox = False
                search.RememberStateKey = NameOf(FendaTraedAssetUiSupport)
                search.ShowDialog()
                If search.ItemID = 0 OrElse Not selectionStillCurrent() Then Return

                ' defaultUnitOnly is False, so when a unit is wanted the item's lowest UnitID is
                ' used.
                Dim selection = ReadItemPickerSelection(currentConnection, search.ItemID, includeUnit, False)
                If Not selectionStillCurrent() Then Return

                ' Editors are written only after a successful read. A failure in the search or the
                ' read therefore leaves the previous selection untouched.
                SetLookupEditor(idEdit, nameEdit, selection.ItemID, selection.ItemName)
                If includeUnit Then SetLookupEditor(unitIdEdit, unitNameEdit, selection.UnitID, selection.UnitName)
            End Using
        Catch ex As Exception
            ' Errors are reported only if the selection is still current, so a failure after a
            ' connection change stays silent.
            If selectionStillCurrent() Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر اختيار الصنف. لم يتم تغيير الاختيار السابق.", ex, "FendaTraedAssetUiSupport.SelectItemInto", Nothing, "تعذر اختيار الصنف. لم يتم تغيير الاختيار السابق." & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' When no unit is requested, the query returns a constant 0 and an empty string as UnitID and
    ''' UnitName so the reader always has the same four columns.
    ''' </summary>
    Friend Function ReadItemPickerSelection(connectionString As String, itemID As Long, includeUnit As Boolean, defaultUnitOnly As Boolean) As FixedAssetItemPickerSelection
        Dim sql As String = "SELECT a.ItemID, a.ItemName, " & If(includeUnit, "u.UnitID, u.UnitName ", "CONVERT(bigint,0) AS UnitID, CONVERT(nvarchar(4000),N'') AS UnitName ") & "FROM dbo.TblItem a "
        If includeUnit Then
            ' OUTER APPLY keeps the item row even when it has no units; the unit columns are then
            ' DBNull and become 0 and an empty string. With defaultUnitOnly the first row flagged
            ' UnitDefult=1 is taken, with no ordering. Otherwise the lowest UnitID is taken.
            sql &= "OUTER APPLY(SELECT TOP(1) UnitID, UnitName FROM dbo.TblUnity WHERE ItemID=a.ItemID " & If(defaultUnitOnly, "AND UnitDefult=1", "ORDER BY UnitID") & ") u "
        End If
        sql &= "WHERE a.ItemID=@ItemID AND ISNULL(a.Del,0)<>1"

        Using connection As New SqlConnection(connectionString)
            Using command As New SqlCommand(sql, connection)
                command.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = itemID
                connection.Open()
                Using reader = command.ExecuteReader(CommandBehavior.SingleRow)
                    ' A missing or deleted item (Del=1) throws InvalidOperationException instead
                    ' of returning an empty selection. SelectItemInto reports that exception.
                    If Not reader.Read() Then Throw New InvalidOperationException("تعذر العثور على الصنف المحدد.")
                    Return New FixedAssetItemPickerSelection() With {.ItemID = Convert.ToInt64(reader("ItemID")), .ItemName = If(IsDBNull(reader("ItemName")), "", Convert.ToString(reader("ItemName"))), .UnitID = If(IsDBNull(reader("UnitID")), 0, Convert.ToInt64(reader("UnitID"))), .UnitName = If(IsDBNull(reader("UnitName")), "", Convert.ToString(reader("UnitName")))}
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Restricts the search to the units of the given item.
    ''' </summary>
    Public Sub SelectUnitInto(idEdit As BaseEdit, nameEdit As ComboBoxEdit, itemId As Long)
        SelectLookupNameInto(idEdit, nameEdit, UnitLookupSql(itemId), FixedAssetLookupKind.Unit, "بحث الوحدات")
    End Sub

    ''' <summary>
    ''' A zero ID, or a kind with no query, returns an empty string without touching the database.
    ''' Store and unit names are read without the Del filter that the other kinds apply.
    ''' </summary>
    Public Function LookupDisplay(lookupKind As FixedAssetLookupKind, lookupId As Long, Optional relatedId As Long = 0) As String
        If lookupId = 0 Then Return ""
        Dim sql = ""
        Select Case lookupKind
            Case FixedAssetLookupKind.AssetType
                sql = "SELECT TOP(1) TypeName AS DisplayName FROM TblFixedAssetType WHERE FixedAssetTypeID=" & lookupId & " AND ISNULL(Del,0)<>1"
            Case FixedAssetLookupKind.Asset
                sql = "SELECT TOP(1) ISNULL(NULLIF(AssetCode,N''),CONVERT(nvarchar,FixedAssetID)) + N'-' + AssetName AS DisplayName FROM TblFixedAsset WHERE FixedAssetID=" & lookupId & " AND ISNULL(Del,0)<>1"
            Case FixedAssetLookupKind.TreeCost
                sql = "SELECT TOP(1) TreeCostName AS DisplayName FROM TblTreeCost WHERE TreeCostID=" & lookupId & " AND ISNULL(Del,0)<>1"
            Case FixedAssetLookupKind.Store
                sql = "SELECT TOP(1) StoreName AS DisplayName FROM TblStore WHERE StoreID=" & lookupId
            Case FixedAssetLookupKind.Item
                sql = "SELECT TOP(1) ItemName AS DisplayName FROM TblItem WHERE ItemID=" & lookupId & " AND ISNULL(Del,0)<>1"
            Case FixedAssetLookupKind.Unit
                sql = "SELECT TOP(1) UnitName AS DisplayName FROM TblUnity WHERE UnitID=" & lookupId
        End Select
        If sql.Trim() = "" Then Return ""
        Return Convert.ToString(OBJ.GetValue(sql, "DisplayName"))
    End Function

    ''' <summary>
    ''' ID zero clears the name text. A blank display text falls back to the ID itself. For example,
    ''' ID 42 with an empty name shows "42".
    ''' </summary>
    Public Sub SetLookupEditor(idEdit As BaseEdit, nameEdit As ComboBoxEdit, lookupId As Long, Optional displayText As String = "")
        If idEdit IsNot Nothing Then idEdit.EditValue = lookupId
        If nameEdit Is Nothing Then Return
        If lookupId = 0 Then
            nameEdit.Text = ""
        ElseIf Not displayText.Trim() = "" Then
            nameEdit.Text = displayText
        Else
            nameEdit.Text = lookupId.ToString()
        End If
    End Sub

    Public Sub ClearLookupEditor(idEdit As BaseEdit, nameEdit As ComboBoxEdit)
        If idEdit IsNot Nothing Then idEdit.EditValue = 0
        If nameEdit IsNot Nothing Then nameEdit.Text = ""
    End Sub

    ''' <summary>
    ''' Enter on an empty name, or the Up or Down arrow, opens the lookup and marks the key handled
    ''' so the combo does not act on it. Backspace and Delete clear both editors only when the text
    ''' editor style is not Standard. In Standard style those keys edit the typed text as usual.
    ''' </summary>
    Public Sub HandleLookupEditorKeyDown(idEdit As BaseEdit, nameEdit As ComboBoxEdit, e As KeyEventArgs, openLookup As Action)
        If nameEdit Is Nothing OrElse e Is Nothing Then Return
        If (e.KeyCode = Keys.Enter AndAlso nameEdit.Text.Trim() = "") OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            If openLookup IsNot Nothing Then openLookup()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            If nameEdit.Properties.TextEditStyle <> TextEditStyles.Standard Then
                ClearLookupEditor(idEdit, nameEdit)
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the lookup on click only when typing is not possible in the standard way, matching the
    ''' key rule above.
    ''' </summary>
    Public Sub HandleLookupEditorClick(nameEdit As ComboBoxEdit, openLookup As Action)
        If nameEdit IsNot Nothing AndAlso nameEdit.Properties.TextEditStyle <> TextEditStyles.Standard AndAlso openLookup IsNot Nothing Then
            openLookup()
        End If
    End Sub

    ''' <summary>
    ''' Event args that are not mouse args, such as a keyboard-raised double click, count as a row
    ''' double click. With mouse args, only a hit on a row or a row cell counts, so double clicks on
    ''' headers or empty space are ignored.
    ''' </summary>
    Public Function IsGridRowDoubleClick(sender As Object, e As EventArgs) As Boolean
        Dim view = TryCast(sender, GridView)
        If view Is Nothing Then Return False
        Dim mouse = TryCast(e, DXMouseEventArgs)
        If mouse Is Nothing Then Return True
        Dim hitInfo = view.CalcHitInfo(mouse.Location)
        Return hitInfo IsNot Nothing AndAlso (hitInfo.InRow OrElse hitInfo.InRowCell)
    End Function

    Public Function TreeNameOnly(treeId As Long) As String
        If treeId = 0 Then Return ""
        Return Convert.ToString(OBJ.GetValue("SELECT TOP(1) TreeName FROM TblTree WHERE TreeID=" & treeId & " AND ISNULL(Del,0)<>1", "TreeName"))
    End Function

    ''' <summary>
    ''' Produces "TreeNum-TreeName". For example, TreeNum 1201 gives "1201-" followed by the account
    ''' name.
    ''' </summary>
    Public Function TreeDisplay(treeId As Long) As String
        If treeId = 0 Then Return ""
        Dim sql As String = "SELECT TOP(1) CONVERT(nvarchar, TreeNum) + N'-' + TreeName AS TreeDisplay FROM TblTree WHERE TreeID=" & treeId & " AND ISNULL(Del,0)<>1"
        Return Convert.ToString(OBJ.GetValue(sql, "TreeDisplay"))
    End Function

    Private Function TreeInfo(treeId As Long) As DataTable
        If treeId = 0 Then Return Nothing
        Return OBJ.GetDataTable("SELECT TOP(1) TreeID, TreeParentID, TreeName, TreeNum, TreeType, TreeLevel FROM TblTree WHERE TreeID=" & treeId & " AND ISNULL(Del,0)<>1")
    End Function

    ''' <summary>
    ''' Walks up the parent chain and succeeds on TreeID 1 or on TreeNum "1". It stops with False on
    ''' a zero parent, a missing or deleted row, or after 20 steps. The step cap also ends the loop
    ''' on a chain that points back on itself. For example, an account whose parent's parent has
    ''' TreeNum "1" returns True on the third query.
    ''' </summary>
    Public Function IsUnderFixedAssetRootAccount(treeId As Long) As Boolean
        Dim currentId = treeId
        Dim safe As Integer = 0
        While currentId <> 0 AndAlso safe < 20
            safe += 1
            Dim info = TreeInfo(currentId)
            If info Is Nothing OrElse info.Rows.Count = 0 Then Exit While
            Dim row = info.Rows(0)
            If FendaTraedAssetService.ToLong(row("TreeID")) = 1 Then Return True
            If Convert.ToString(row("TreeNum")).Trim() = "1" Then Return True
            currentId = FendaTraedAssetService.ToLong(row("TreeParentID"))
        End While
        Return False
    End Function

    ''' <summary>
    ''' Runs these gates in order: license (with a message), card permission (silent), schema
    ''' readiness, then the asset-root account check. Each failing gate ends the method before any
    ''' asset query.
    ''' </summary>
    Public Sub OpenFixedAssetCardFromTree(treeId As Long)
        If treeId = 0 Then Return
        If Not GlobalVariables.FormAccess(FixedAssetLicenseName, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If Not HasFixedAssetPermission("BarFixedAssetCard") Then Return
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(True) Then Return
        If Not IsUnderFixedAssetRootAccount(treeId) Then
            XtraMessageBox.Show("يجب اختيار حساب تحت حساب الأصول رقم 1", FixedAssetLicenseName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim selectedAssetId As Long = 0
        Dim existingSql = "SELECT FixedAssetID, ISNULL(NULLIF(AssetCode,N''),CONVERT(nvarchar,FixedAssetID)) + N'-' + AssetName AS FixedAssetName FROM TblFixedAsset WHERE AssetTreeID=" & treeId & " AND ISNULL(Del,0)<>1 ORDER BY FixedAssetID DESC"
        Dim existing = OBJ.GetDataTable(existingSql)
        ' With exactly one asset on the account, that asset opens directly. With several, the user
        ' picks one, and cancelling the picker ends the method. With none, the card opens
        ' pre-filled from the account for a new asset.
        If existing IsNot Nothing AndAlso existing.Rows.Count = 1 Then
            selectedAssetId = FendaTraedAssetService.ToLong(existing.Rows(0)("FixedAssetID"))
        ElseIf existing IsNot Nothing AndAlso existing.Rows.Count > 1 Then
            Using search As New FrmSearch()
                search.Text = "اختيار الأصل"
                search.Query = "SELECT FixedAssetID AS i, FixedAssetID AS no, ISNULL(NULLIF(AssetCode,N''),CONVERT(nvarchar,FixedAssetID)) + N'-' + AssetName AS name FROM TblFixedAsset WHERE AssetTreeID=" & treeId & " AND ISNULL(Del,0)<>1 ORDER BY FixedAssetID DESC"
                search.ShowDialog()
                selectedAssetId = search.ReturnedNo
            End Using
            If selectedAssetId = 0 Then Return
        End If

        Using frm As New FrmFixedAssetCard()
            If selectedAssetId <> 0 Then
                frm.OpenAsset(selectedAssetId)
            Else
                frm.PrefillFromTree(treeId, TreeNameOnly(treeId), TreeDisplay(treeId))
            End If
            frm.ShowDialog()
        End Using
    End Sub

#Region "Lookup SQL"
    ''' <summary>
    ''' Each lookup query returns the columns i, no and name, the same shape that
    ''' OpenFixedAssetCardFromTree passes to FrmSearch.
    ''' </summary>
    Public Function AssetTypeLookupSql() As String
        Return "SELECT FixedAssetTypeID AS i, FixedAssetTypeID AS no, TypeName AS name FROM TblFixedAssetType WHERE ISNULL(Del,0)<>1 ORDER BY FixedAssetTypeID DESC"
    End Function
    Public Function AssetLookupSql() As String
        Return "SELECT FixedAssetID AS i, FixedAssetID AS no, ISNULL(NULLIF(AssetCode,N''),CONVERT(nvarchar,FixedAssetID)) + N'-' + AssetName AS name FROM TblFixedAsset WHERE ISNULL(Del,0)<>1 ORDER BY FixedAssetID DESC"
    End Function
    Public Function StoreLookupSql() As String
        Return "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore ORDER BY StoreID"
    End Function
    Public Function ItemLookupSql() As String
        Return "SELECT ItemID AS i, ItemID AS no, ItemName AS name FROM TblItem WHERE ISNULL(Del,0)<>1 ORDER BY ItemID DESC"
    End Function
    Public Function UnitLookupSql(itemId As Long) As String
        Return "SELECT UnitID AS i, UnitID AS no, UnitName AS name FROM TblUnity WHERE ItemID=" & itemId & " ORDER BY UnitID"
    End Function
    Public Function TreeCostLookupSql() As String
        Return "SELECT TreeCostID AS i, TreeCostID AS no, TreeCostName AS name FROM TblTreeCost WHERE ISNULL(Del,0)<>1 ORDER BY TreeCostID DESC"
    End Function
#End Region

    ''' <summary>
    ''' Builds a right-to-left printable link for the grid. The report header carries the title, the
    ''' printing user, the current time and the main view's active filter. The result is shown in
    ''' the shared FrmReport instance.
    ''' </summary>
    Public Sub PrintGrid(grid As GridControl, documentTitle As String)
        Dim printSys As New PrintingSystem()
        Dim gridLink As New PrintableComponentLink(printSys)
        printSys.Links.Add(gridLink)
        gridLink.Component = grid
        SilaGridPrint.PrepareRightToLeft(gridLink)
        gridLink.RightToLeftLayout = True
        Dim reportFrame = New VelratoReportFrameInfo() With {
            .Title = documentTitle,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        reportFrame.AddGridFilter(TryCast(grid.MainView, GridView))
        VelratoReportFrame.Apply(gridLink, reportFrame)

        ' The document title doubles as the default file name when exporting from the preview.
        printSys.ExportOptions.PrintPreview.DefaultFileName = documentTitle
        gridLink.CreateDocument()
        My.Forms.FrmReport.docViewer.DocumentSource = gridLink
        My.Forms.FrmReport.docViewer.Refresh()
        My.Forms.FrmReport.DocumentTitel = documentTitle
        ' FrmReport is the shared default instance, so the document number and account fields are
        ' cleared to stop values from an earlier report showing on this one.
        My.Forms.FrmReport.DocumentNo = ""
        My.Forms.FrmReport.HesabNum = ""
        My.Forms.FrmReport.reciver_number = ""
        My.Forms.FrmReport.ShowDialog()
    End Sub

End Module
