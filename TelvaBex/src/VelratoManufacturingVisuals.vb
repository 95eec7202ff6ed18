' Builds the right-to-left DevExpress controls for the manufacturing screen and the SQL ordering
' used when stock movements are valued. Each control constructor takes an action or kind key and
' maps it to a caption, width and SVG icon. The icons are read from the resources stored under
' VelratoManufacturingVisuals, and an unknown key throws ArgumentOutOfRangeException before any
' property is set. VelratoInventoryValuationOrder checks which optional manufacturing tables exist
' and builds a comma-separated ORDER BY list from them. Tables found present are cached per schema
' key behind a shared lock.
Option Strict On
Option Explicit On

Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTab

''' <summary>
''' Has no members; it is only the anchor type whose resource set every constructor below opens
''' through ComponentResourceManager.
''' </summary>
Public Class VelratoManufacturingVisuals
End Class

''' <summary>
''' Product toolbar button configured from one of seven action keys; the key also selects the
''' button's name, tooltip and icon.
''' </summary>
Public Class VelratoManufacturingProductCommand
    Inherits SimpleButton

    ''' <summary>
    ''' Holds the action key exactly as passed, and only after the Select Case has accepted it.
    ''' </summary>
    Public ReadOnly ActionID As String

    Public Sub New(action As String)
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(VelratoManufacturingVisuals))
        Dim caption As String
        ' Add, Delete and Reload keep this default width; the other actions widen the button for
        ' their longer captions.
        Dim buttonWidth As Integer = 118
        Select Case action
            Case "ApproveEffect"
                caption = "اعتماد التصحيح"
                buttonWidth = 136
            Case "CancelEffect"
                caption = "إلغاء أثر التصحيح"
                buttonWidth = 142
            Case "Revision"
                caption = "مراجعة جديدة"
                buttonWidth = 128
            Case "Add"
                caption = "إضافة منتج"
            Case "Delete"
                caption = "حذف المنتج"
            Case "Reload"
                caption = "إعادة القالب"
            Case "Contributions"
                caption = "تفصيل الخامات"
                buttonWidth = 130
            Case Else
                ' Throwing here leaves ActionID, Name and Text unset, so no button exists with an
                ' unrecognised key.
                Throw New System.ArgumentOutOfRangeException("action")
        End Select
        ActionID = action
        ' The key becomes part of the control name, e.g. "Delete" gives
        ' "ManufacturingProductDelete".
        Me.Name = "ManufacturingProduct" & action
        Me.Text = caption
        Me.AccessibleName = caption
        ' Only Reload and Contributions get an explanatory tooltip; every other action repeats its
        ' caption as the tooltip.
        Me.ToolTip = If(action = "Reload", "إعادة خامات آخر قالب محفوظ للمنتج المحدد فقط", If(action = "Contributions", "مراجعة وتعديل مساهمة كل منتج في الخامات", caption))
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(buttonWidth, 28)
        Me.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        ' Some actions share icons: Revision and ApproveEffect use "commandAdd", CancelEffect uses
        ' "commandDelete", and the rest use "command" plus the key, e.g. "commandContributions". A
        ' missing resource yields Nothing and no image, while a resource of another type makes
        ' DirectCast throw InvalidCastException.
        Me.ImageOptions.SvgImage = DirectCast(resources.GetObject("command" & If(action = "Revision" OrElse action = "ApproveEffect", "Add", If(action = "CancelEffect", "Delete", action))), DevExpress.Utils.Svg.SvgImage)
    End Sub
End Class

''' <summary>
''' Shared caption strings for the raw-material editors; it is not inheritable and holds only
''' constants.
''' </summary>
Public NotInheritable Class VelratoManufacturingRawPresentation

    Public Const UnitCostCaption As String = "تكلفة وحدة الخامة"

    Public Const UnitCostLabel As String = "التكلفة :"

    Public Const AddCaption As String = "إضافة خامة إلى مسودة التصنيع"

    Public Const DeleteCaption As String = "حذف الخامة المحددة من مسودة التصنيع"
End Class

''' <summary>Builds and styles the manufacturing expense-allocation method selector.</summary>
Public Class VelratoManufacturingAllocationChoice
    Inherits ImageComboBoxEdit

    ''' <summary>
    ''' Owned by this editor and handed to Properties.SmallImages; it is released in Dispose.
    ''' </summary>
    Private ReadOnly _icons As New SvgImageCollection()

    Public Sub New()
        MyBase.New()
        ' Icons are read from the resources stored under VelratoManufacturingVisuals, like
        ' every control in this file.
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(VelratoManufacturingVisuals))
        ' Adding the icons in this order fixes their image indexes at 0, 1 and 2, which the items
        ' below refer to.
        _icons.Add("allocationValue", CType(resources.GetObject("allocationValue"), SvgImage))
        _icons.Add("allocationQuantity", CType(resources.GetObject("allocationQuantity"), SvgImage))
        _icons.Add("allocationPercent", CType(resources.GetObject("allocationPercent"), SvgImage))
        Me._icons.ImageSize = New Size(16, 16)

        Me.Name = "ManufacturingExpenseAllocationMode"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Size = New System.Drawing.Size(260, 28)
        Me.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.Properties.AutoHeight = False
        Me.Properties.SmallImages = Me._icons
        ' Clearing first ensures the editor shows exactly one drop-down button, not a default one
        ' plus the added one.
        Me.Properties.Buttons.Clear()
        Me.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        ' With the text editor hidden, the user can only pick a listed item and cannot type a
        ' value.
        Me.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Properties.Appearance.Options.UseFont = True
        Me.Properties.Appearance.Options.UseTextOptions = True
        Me.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Properties.AppearanceDropDown.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Properties.AppearanceDropDown.Options.UseFont = True
        Me.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' Each item's value (0–3) is the allocation method code and the third argument is its icon
        ' index. The fourth item, value 3, reuses icon 0.
        Me.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("حسب قيمة الخامات", 0, 0))
        Me.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("حسب الكمية الأساسية", 1, 1))
        Me.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("حسب النسب اليدوية", 2, 2))
        Me.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("حسب القيمة النسبية للمنتجات", 3, 0))
        Me.SuperTip = New DevExpress.Utils.SuperToolTip()
        ' The super tooltip explains only the fourth method: cost is spread by quantity ×
        ' estimated price per product.
        Me.SuperTip.Items.Add("القيمة النسبية: تُوزَّع تكلفة الخامات والمصاريف كاملة على المنتجات بنسبة الكمية × السعر التقديري لكل منتج.")

        ' Starting at index 0 means the editor never opens empty; its value is 0 until the user
        ' changes it.
        Me.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Releases the icon collection only on an explicit dispose, then lets the base editor release
    ''' its own resources.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            Me._icons.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class

''' <summary>
''' Products tab page with a fixed name, caption and header font.
''' </summary>
Public Class VelratoManufacturingProductsPage
    Inherits XtraTabPage

    Public Sub New()
        MyBase.New()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(VelratoManufacturingVisuals))

        Me.Name = "XtraTabPageManufacturingProducts"
        Me.Text = "منتجات التصنيع"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Appearance.Header.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Appearance.Header.Options.UseFont = True
        ' The "productsPage" icon is also reused by the "negative" and "demandProducts" preview
        ' pages.
        Me.ImageOptions.SvgImage = DirectCast(resources.GetObject("productsPage"), DevExpress.Utils.Svg.SvgImage)
        Me.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub
End Class

''' <summary>Configures the invoice expenses tab page.</summary>
Public Class VelratoInvoiceExpensesPage
    Inherits XtraTabPage

    ''' <summary>
    ''' Same setup as the products page; its "expensesPage" icon is also reused by the "journal" and
    ''' "demandReturns" preview pages.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(VelratoManufacturingVisuals))
        Me.Name = "XtraTabPageInvoiceExpenses"
        Me.Text = "مصاريف الفاتورة"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Appearance.Header.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Appearance.Header.Options.UseFont = True
        Me.ImageOptions.SvgImage = DirectCast(resources.GetObject("expensesPage"), DevExpress.Utils.Svg.SvgImage)
        Me.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub
End Class

''' <summary>Configures a manufacturing preview tab page (icon and tab text per kind).</summary>
Public Class VelratoManufacturingPreviewPage
    Inherits XtraTabPage

    ''' <summary>
    ''' Sets only the text, direction and icon for each kind. Unlike the two pages above, it assigns
    ''' no Name and no header font.
    ''' </summary>
    Public Sub New(kind As String)
        MyBase.New()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(VelratoManufacturingVisuals))
        Dim iconName As String
        Select Case kind
            Case "cost"
                Me.Text = "التكلفة قبل وبعد"
                iconName = "allocationValue"
            Case "journal"
                Me.Text = "أثر القيد قبل وبعد"
                iconName = "expensesPage"
            Case "allocation"
                Me.Text = "توزيع التكلفة قبل وبعد"
                iconName = "allocationPercent"
            Case "negative"
                Me.Text = "الأرصدة السالبة أثناء الفترة"
                iconName = "productsPage"
            Case "demandProducts"
                Me.Text = "المنتجات المقترحة"
                iconName = "productsPage"
            Case "demandReturns"
                Me.Text = "تسوية المردودات"
                iconName = "expensesPage"
            Case Else
                ' Unknown kinds throw before iconName is used, so GetObject never receives an
                ' unassigned name.
                Throw New System.ArgumentOutOfRangeException("kind")
        End Select
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ImageOptions.SvgImage = DirectCast(resources.GetObject(iconName), DevExpress.Utils.Svg.SvgImage)
        Me.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub
End Class

''' <summary>يُفرِّق إجراءات قائمة الإنتاج المتوقعة (إنشاء المسودة، الإلغاء، تسوية المرتجعات).</summary>
Public Class VelratoManufacturingDemandCommand
    Inherits SimpleButton

    ''' <summary>
    ''' Each demand action key selects a caption, width and full icon resource key. No Name or
    ''' tooltip is assigned here.
    ''' </summary>
    Public Sub New(action As String)
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(VelratoManufacturingVisuals))
        Dim svgPath As String
        Select Case action
            Case "Refresh"
                Me.Text = "تحديث المعاينة"
                Me.Width = 150
                svgPath = "commandReload"
            Case "Create"
                Me.Text = "إنشاء مسودة التصنيع"
                Me.Width = 190
                svgPath = "commandAdd"
            Case "Cancel"
                Me.Text = "إلغاء"
                Me.Width = 100
                ' Cancel borrows the icon stored for the dialog buttons instead of a "command"
                ' icon.
                svgPath = "dialogCancel"
            Case "ResolveReturn"
                Me.Text = "تطبيق تسوية المردودات"
                Me.Width = 190
                svgPath = "dialogConfirm"
            Case "AddReturn"
                Me.Text = "إضافة فاتورة مصدر للمردود"
                Me.Width = 210
                svgPath = "commandAdd"
            Case Else
                Throw New System.ArgumentOutOfRangeException("action")
        End Select
        Me.AccessibleName = Me.Text
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Height = 30
        Me.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ImageOptions.SvgImage = DirectCast(resources.GetObject(svgPath), DevExpress.Utils.Svg.SvgImage)
    End Sub

End Class

''' <summary>يُفرِّق أزرار الحوار (تأكيد المتابعة، حفظ التفاصيل، الإلغاء).</summary>
Public Class VelratoManufacturingDialogCommand
    Inherits SimpleButton

    ''' <summary>
    ''' The icon key defaults to the action itself and later gets the "dialog" prefix. ConfirmDate
    ''' and SaveLines override it so they reuse "dialogConfirm" and "dialogSave".
    ''' </summary>
    Public Sub New(action As String)
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(VelratoManufacturingVisuals))
        Dim svgPath = action
        Select Case action
            Case "Confirm"
                Me.Text = "تأكيد المتابعة"
                ' On a form shown modally, clicking a button whose DialogResult is OK sets the
                ' form's result, and that closes the form.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Width = 154
            Case "ConfirmDate"
                Me.Text = "تأكيد التاريخ"
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Width = 154
                svgPath = "Confirm"
            Case "Save"
                Me.Text = "حفظ التفصيل"
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Width = 140
            ' SaveLines sets no DialogResult, so clicking it does not close the dialog on its own;
            ' whatever handles its Click decides.
            Case "SaveLines"
                Me.Text = "حفظ البنود"
                Me.Width = 140
                svgPath = "Save"
            Case "Cancel"
                Me.Text = "إلغاء"
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Width = 106
            Case Else
                Throw New System.ArgumentOutOfRangeException("action")
        End Select

        Me.AccessibleName = Me.Text
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Height = 30
        Me.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ImageOptions.SvgImage = DirectCast(resources.GetObject("dialog" & svgPath), DevExpress.Utils.Svg.SvgImage)
    End Sub
End Class

''' <summary>يُفرِّق أزرار شريط مصاريف الفاتورة (إضافة، حذف، ترتيب بالأعلى/الأسفل).</summary>
Public Class VelratoInvoiceExpenseCommand
    Inherits SimpleButton

    ''' <summary>
    ''' Each expense-line action key selects a caption, width, icon and tooltip. The control name is
    ''' "InvoiceExpense" plus the key, e.g. "InvoiceExpenseMoveUp".
    ''' </summary>
    Public Sub New(action As String)
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(VelratoManufacturingVisuals))
        Dim svgPath As String
        Select Case action
            Case "Add"
                Me.Text = "إضافة بند"
                Me.Width = 112
                svgPath = "commandAdd"
                Me.ToolTip = "إضافة بند مصروف واختيار حسابه"
            Case "Delete"
                Me.Text = "حذف البند"
                Me.Width = 112
                svgPath = "commandDelete"
                Me.ToolTip = "حذف البند المحدد"
            Case "MoveUp"
                Me.Text = "أعلى"
                Me.Width = 84
                svgPath = "commandMoveUp"
                Me.ToolTip = "نقل البند المحدد إلى الأعلى"
            Case "MoveDown"
                Me.Text = "أسفل"
                Me.Width = 84
                svgPath = "commandMoveDown"
                Me.ToolTip = "نقل البند المحدد إلى الأسفل"
            Case Else
                Throw New System.ArgumentOutOfRangeException("action")
        End Select
        Me.Name = "InvoiceExpense" & action
        Me.AccessibleName = Me.Text
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Height = 28
        Me.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ImageOptions.SvgImage = DirectCast(resources.GetObject(svgPath), DevExpress.Utils.Svg.SvgImage)
    End Sub

End Class

''' <summary>Builds the SQL ordering used when stock movements are valued against their invoices.</summary>
Public NotInheritable Class VelratoInventoryValuationOrder
    ''' <summary>
    ''' Maps a schema key to the names of tables already found present. Only positive results are
    ''' stored, so a missing table is checked again on every call, and entries are never removed.
    ''' </summary>
    Private Shared ReadOnly PresentTablesByConnection As New Dictionary(Of String, HashSet(Of String))()
    ''' <summary>
    ''' Guards both the dictionary and the sets inside it, which may be read and written from
    ''' several threads.
    ''' </summary>
    Private Shared ReadOnly PresentTablesLock As New Object()

    ''' <summary>
    ''' The private constructor allows no instances; all members are shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a cached True when possible, otherwise asks SQL Server via OBJECT_ID with type 'U'
    ''' for a user table in dbo. A null or empty key skips the cache entirely, so every call
    ''' queries. The lock is not held during the query, so two threads may both query and both add;
    ''' HashSet.Add ignores the duplicate.
    ''' </summary>
    Private Shared Function TableRemembered(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, tableName As String, schemaCacheKey As String) As Boolean
        If Not String.IsNullOrEmpty(schemaCacheKey) Then
            SyncLock PresentTablesLock
                Dim remembered As HashSet(Of String) = Nothing
                If PresentTablesByConnection.TryGetValue(schemaCacheKey, remembered) AndAlso remembered.Contains(tableName) Then
                    Return True
                End If
            End SyncLock
        End If

        Dim present As Boolean
        ' The table name is concatenated into the statement; within this class only fixed literals
        ' are passed.
        Using cmd As New SqlClient.SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo." & tableName & "',N'U') IS NULL THEN 0 ELSE 1 END", con, tx)
            ' The CASE yields 1 only when OBJECT_ID finds the table, so any other value means
            ' absent.
            present = (Convert.ToInt32(cmd.ExecuteScalar()) = 1)
        End Using

        If present AndAlso Not String.IsNullOrEmpty(schemaCacheKey) Then
            SyncLock PresentTablesLock
                Dim rememberedTables As HashSet(Of String) = Nothing
                If Not PresentTablesByConnection.TryGetValue(schemaCacheKey, rememberedTables) Then
                    rememberedTables = New HashSet(Of String)()
                    PresentTablesByConnection(schemaCacheKey) = rememberedTables
                End If
                rememberedTables.Add(tableName)
            End SyncLock
        End If

        Return present
    End Function

    ''' <summary>
    ''' Opens and closes its own connection and uses the full connection string as the cache key.
    ''' Because of that, its cache entries are separate from those of the other overload, even for
    ''' the same database.
    ''' </summary>
    Public Shared Function BuildSql(connectionString As String, headerAlias As String, movementAlias As String) As String
        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()
            Return BuildSqlCore(con, Nothing, headerAlias, movementAlias, connectionString)
        End Using
    End Function

    ''' <summary>
    ''' Runs on the caller's open connection and transaction. The cache key is server plus database,
    ''' e.g. "srv|Shop" for DataSource "srv" and Database "Shop".
    ''' </summary>
    Public Shared Function BuildSql(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, headerAlias As String, movementAlias As String) As String
        Return BuildSqlCore(con, tx, headerAlias, movementAlias, con.DataSource & "|" & con.Database)
    End Function

    Private Shared Function BuildSqlCore(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, headerAlias As String, movementAlias As String, schemaCacheKey As String) As String
        ' The movement key is built first because it validates both aliases, so an invalid alias
        ' throws before either is concatenated below.
        Dim movementKey As String = BuildMovementKeySqlCore(con, tx, headerAlias, movementAlias, schemaCacheKey)
        If Not TableRemembered(con, tx, "TblManufacturingBatch", schemaCacheKey) Then
            ' Without the batch table the result is just date then movement id, e.g.
            ' "h.DocumentDate,m.IDNumber".
            Return headerAlias & ".DocumentDate," & movementAlias & ".IDNumber"
        End If

        Dim invoiceRowFilter As String = "mb.FatoraID=" & headerAlias & ".FatoraID AND mb.DocumentType=" & headerAlias & ".DocumentType"
        ' Rows of an invoice that has a batch sort by a step value: non-production rows get 0 and
        ' IsEntajRow=1 rows get 1. Rows of invoices without a batch get 2, so within the same date
        ' and key they come after batch rows.
        Dim movementStep As String = "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblManufacturingBatch mb WHERE " & invoiceRowFilter & ") THEN " &
                                     "CASE WHEN ISNULL(" & movementAlias & ".IsEntajRow,0)=1 THEN 1 ELSE 0 END ELSE 2 END"

        ' The final order is invoice date, then logical movement key, then step, with the
        ' movement's own IDNumber as the tiebreak.
        Return headerAlias & ".DocumentDate," & movementKey & "," & movementStep & "," & movementAlias & ".IDNumber"
    End Function

    ''' <summary>
    ''' Passes no cache key, so each table check here queries the database.
    ''' </summary>
    Friend Shared Function BuildMovementKeySql(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, headerAlias As String, movementAlias As String) As String
        Return BuildMovementKeySqlCore(con, tx, headerAlias, movementAlias, Nothing)
    End Function

    Private Shared Function BuildMovementKeySqlCore(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, headerAlias As String, movementAlias As String, schemaCacheKey As String) As String
        ' Both aliases are pasted into SQL, so each must be a plain identifier. For example, "h"
        ' and "_m1" pass, while "1h", "h.x" and "h;" throw ArgumentException.
        For Each sqlAlias As String In {headerAlias, movementAlias}
            If Not System.Text.RegularExpressions.Regex.IsMatch(sqlAlias, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                Throw New ArgumentException("اسم SQL غير صالح.")
            End If
        Next

        Dim batchTableExists As Boolean = TableRemembered(con, tx, "TblManufacturingBatch", schemaCacheKey)
        Dim sameMovementKey As String = movementAlias & ".IDNumber"

        ' Without batches every movement orders by its own id.
        If Not batchTableExists Then
            Return sameMovementKey
        End If

        Dim anchorBatchCondition As String = "mb.FatoraID=" & headerAlias & ".FatoraID AND mb.DocumentType=" & headerAlias & ".DocumentType"
        ' The batch's anchor movement counts only if its invoice is on the same date as the
        ' current header and is neither deleted nor waiting. NULLIF turns an anchor of 0 into
        ' NULL, and a failed check also yields NULL.
        Dim anchoredBatchKey As String = "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka am JOIN dbo.TblFatora af " &
                                         "ON af.FatoraID=am.FatoraID AND af.DocumentType=am.DocumentType " &
                                         "WHERE am.IDNumber=mb.AnchorMovementID AND af.DocumentDate=" & headerAlias &
                                         ".DocumentDate AND af.Del=0 AND af.DocumentWait=0) THEN NULLIF(mb.AnchorMovementID,0) END"
        ' When active demand links exist for the batch, they replace the anchor entirely. The key
        ' is the earliest linked source movement, ordered by source date then id, and only if that
        ' source is on the header's date. Otherwise the result is NULL and the fallback below
        ' applies.
        If TableRemembered(con, tx, "TblManufacturingDemandLink", schemaCacheKey) Then
            Dim linksBatch As String = "dl.FatoraID=mb.FatoraID AND dl.DocumentType=mb.DocumentType AND dl.Del=0"
            Dim sourceMovementKey As String =
                "SELECT TOP(1) CASE WHEN sf.DocumentDate=" & headerAlias & ".DocumentDate THEN sh.IDNumber END " &
                "FROM dbo.TblManufacturingDemandLink dl " &
                "JOIN dbo.TblFatoraHaraka sh ON sh.IDNumber=dl.SourceMovementID AND sh.FatoraID=dl.SourceFatoraID " &
                "AND sh.DocumentType=dl.SourceDocumentType " &
                "JOIN dbo.TblFatora sf ON sf.FatoraID=sh.FatoraID AND sf.DocumentType=sh.DocumentType " &
                "WHERE " & linksBatch & " AND sf.Del=0 AND sf.DocumentWait=0 ORDER BY sf.DocumentDate,sh.IDNumber"
            anchoredBatchKey = "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblManufacturingDemandLink dl WHERE " & linksBatch & ") THEN (" & sourceMovementKey & ") ELSE " & anchoredBatchKey & " END"
        End If

        ' Fallback key: the smallest movement id on the batch's own invoice.
        Dim singleBatchKey As String = "SELECT MIN(vm.IDNumber) FROM dbo.TblFatoraHaraka vm WHERE vm.FatoraID=mb.FatoraID AND vm.DocumentType=mb.DocumentType"
        ' The inner subquery returns NULL when the invoice has no batch row, and the outer
        ' COALESCE then uses the row's own id. It must match at most one batch row; SQL Server
        ' raises an error for a scalar subquery returning more. Example: movement 500 in a batch
        ' whose anchor 120 is on the same date gives key 120, so it sorts beside movement 120.
        Dim movementKey As String = "COALESCE((SELECT COALESCE(" & anchoredBatchKey & ",(" & singleBatchKey & ")) " &
                                    "FROM dbo.TblManufacturingBatch mb WHERE " & anchorBatchCondition & ")," & sameMovementKey & ")"
        If TableRemembered(con, tx, "TblManufacturingSourceRevision", schemaCacheKey) Then
            ' A revision row for the header's invoice takes precedence over everything above, as
            ' long as its LogicalOrderMovementID is not NULL.
            movementKey = "COALESCE((SELECT mr.LogicalOrderMovementID FROM dbo.TblManufacturingSourceRevision mr " &
                          "WHERE mr.ChildFatoraID=" & headerAlias & ".FatoraID AND mr.ChildDocumentType=" & headerAlias &
                          ".DocumentType)," & movementKey & ")"
        End If

        Return movementKey
    End Function

End Class
