Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting

''' <summary>
''' مسؤول عن أعمدة شاشات التقارير (القوائم):
''' <list type="bullet">
''' <item>وضع الأعمدة الظاهرة بالترتيب المعتمد ثم بقية الأعمدة الظاهرة بعدها.</item>
''' <item>احتواء عرض الأعمدة داخل العرض المرئي للشبكة حين يتسع لها، وإلا يظهر شريط أفقي.</item>
''' <item>في الطباعة: توزيع عروض الأعمدة بأوزان ثم إعادة الإعدادات السابقة بعد الطباعة.</item>
''' </list>
''' كل شاشة تقرير تستدعي <see cref="Attach"/> مرة واحدة عند تهيئة عرض الشبكة. رفع
''' LayoutVersion يجعل التصميم المحفوظ بنسخة أخرى يُعاد إلى الافتراضي بعد تحميله.
''' </summary>
Public NotInheritable Class VelratoReportColumnPlan

    Private ReadOnly _form As Form
    Private ReadOnly _view As GridView
    Private ReadOnly _version As String
    Private ReadOnly _order As Func(Of GridColumn())
    Private ReadOnly _defaultsForOldLayout As Action
    Private ReadOnly _enforce As Action
    Private ReadOnly _printWeight As Func(Of GridColumn, Integer)

    Private _oldLayoutPending As Boolean
    Private _fitting As Boolean
    Private _printColumnAutoWidth As Boolean
    Private _printOptionsAutoWidth As Boolean
    Private _printApplied As Boolean
    Private ReadOnly _printWidths As New Dictionary(Of GridColumn, Integer())()

    Private Sub New(form As Form, view As GridView, version As String,
                    order As Func(Of GridColumn()), defaultsForOldLayout As Action,
                    enforce As Action, printWeight As Func(Of GridColumn, Integer))
        _form = form
        _view = view
        _version = version
        _order = order
        _defaultsForOldLayout = defaultsForOldLayout
        _enforce = enforce
        _printWeight = printWeight
    End Sub

    ''' <summary>يربط شاشة تقرير بترتيب أعمدتها ويعيد الكائن المسؤول عنها.</summary>
    Public Shared Function Attach(form As Form, view As GridView, version As String,
                                  order As Func(Of GridColumn()),
                                  defaultsForOldLayout As Action,
                                  Optional enforce As Action = Nothing,
                                  Optional printWeight As Func(Of GridColumn, Integer) = Nothing) As VelratoReportColumnPlan
        ' Throws with parameter name view even when form or order is the missing argument.
        If form Is Nothing OrElse view Is Nothing OrElse order Is Nothing Then Throw New ArgumentNullException("view")
        Dim plan As New VelratoReportColumnPlan(form, view, version, order, defaultsForOldLayout, enforce, printWeight)
        ' Set before any layout loads so BeforeLoadLayout can compare the saved version with
        ' this one.
        view.OptionsLayout.LayoutVersion = version
        AddHandler view.BeforeLoadLayout, AddressOf plan.OnBeforeLoadLayout
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf plan.HandleLayoutRestored
        ' LayoutRestored is a shared event. Without removal on close, it would keep this plan
        ' and form alive and keep calling them.
        AddHandler form.FormClosed, Sub() RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf plan.HandleLayoutRestored
        If view.GridControl IsNot Nothing Then
            AddHandler view.GridControl.SizeChanged, Sub() plan.Fit()
            ' Fit does nothing until the grid has a handle, so this is the first chance to
            ' fit.
            AddHandler view.GridControl.HandleCreated, Sub() plan.Fit()
        End If
        AddHandler view.ColumnPositionChanged, Sub() plan.Fit()
        plan.ApplyOrder()
        Return plan
    End Function

    ''' <summary>رقم نسخة تصميم الشاشة: أي تغيير له يُعيد التصميم المحفوظ بنسخة أخرى إلى الافتراضي.</summary>
    Public ReadOnly Property Version As String
        Get
            Return _version
        End Get
    End Property

    Private Sub OnBeforeLoadLayout(sender As Object, e As LayoutAllowEventArgs)
        ' A saved layout with no version counts as empty. The comparison is ordinal, so "1.0"
        ' and "1.00" differ.
        If String.Equals(If(CType(e, LayoutUpgradeEventArgs).PreviousVersion, String.Empty), _version, StringComparison.Ordinal) = False Then
            _oldLayoutPending = True
        End If
    End Sub

    ''' <summary>هل حُمّل تصميم محفوظ بنسخة مختلفة ولم يُعالج بعد؟</summary>
    Public ReadOnly Property OldLayoutPending As Boolean
        Get
            Return _oldLayoutPending
        End Get
    End Property

    ''' <summary>
    ''' يُستدعى بعد استعادة تصميم الشاشة. إن كان التصميم المحمّل بنسخة مختلفة تُطبّق الإعدادات
    ''' الافتراضية أولًا ثم يُعاد ترتيب الأعمدة، وإلا يُعاد احتواء العرض فقط.
    ''' </summary>
    Public Sub HandleLayoutRestored(view As Object)
        If view IsNot _view OrElse _form.IsDisposed OrElse _form.Disposing Then Return
        If _oldLayoutPending Then
            _oldLayoutPending = False
            If _defaultsForOldLayout IsNot Nothing Then _defaultsForOldLayout.Invoke()
            ' enforce runs after the defaults so its rules win over them.
            If _enforce IsNot Nothing Then _enforce.Invoke()
            ApplyOrder()
        Else
            If _enforce IsNot Nothing Then _enforce.Invoke()
            Fit()
        End If
    End Sub

    ''' <summary>يضع الأعمدة الظاهرة بالترتيب المعتمد ثم بقية الأعمدة الظاهرة بعدها.</summary>
    Public Sub ApplyOrder()
        If _form.IsDisposed Then Return
        _view.BeginUpdate()
        Try
            Dim position = 0
            Dim assigned = New HashSet(Of GridColumn)()
            For Each column As GridColumn In _order()
                ' A column listed twice keeps its first position, and null entries are
                ' skipped. A listed hidden column gets no index and is also left out of the
                ' remaining columns.
                If column IsNot Nothing AndAlso assigned.Add(column) AndAlso column.Visible Then
                    column.VisibleIndex = position
                    position += 1
                End If
            Next
            ' Remaining visible columns keep their current relative order. For example,
            ' visible A, B, C with order C, A gives C 0, A 1, B 2.
            For Each column In _view.Columns.Cast(Of GridColumn)().Where(Function(c) c.Visible AndAlso Not assigned.Contains(c)).OrderBy(Function(c) c.VisibleIndex).ToList()
                column.VisibleIndex = position
                position += 1
            Next
        Finally
            ' In Finally so the view is not left locked when the order function throws.
            _view.EndUpdate()
        End Try
        Fit()
    End Sub

    ''' <summary>
    ''' يحتوي عرض الأعمدة داخل منطقة العرض المرئي: إن كان مجموع أدنى العروض لا يزيد عن عرض المساحة
    ''' فُعّل الاحتواء التلقائي فلا يظهر شريط أفقي، وإن زاد أُلغي الاحتواء فيظهر الشريط.
    ''' </summary>
    Public Sub Fit()
        ' _fitting blocks re-entry from events raised while the width mode changes and while
        ' print settings are applied.
        If _fitting OrElse _form.IsDisposed OrElse _form.Disposing OrElse _view.GridControl Is Nothing OrElse _view.GridControl.IsHandleCreated = False Then Return
        Dim width = VelratoGridFillWidthHelper.GetColumnViewportWidth(_view)
        If width <= 0 Then Return
        ' Each column counts at least 20 px. MinWidth values 0, 50 and 100 sum to 170, so a
        ' 160 px viewport turns auto width off and shows the scroll bar.
        Dim general = _view.VisibleColumns.Cast(Of GridColumn)().Sum(Function(c) Math.Max(c.MinWidth, 20))
        Dim shouldFit = general <= width
        ' Nothing changes when the mode already matches, which avoids a needless relayout.
        If _view.OptionsView.ColumnAutoWidth = shouldFit Then Return
        _fitting = True
        Try
            _view.OptionsView.ColumnAutoWidth = shouldFit
            If shouldFit Then _view.LayoutChanged()
        Finally
            _fitting = False
        End Try
    End Sub

    ''' <summary>
    ''' Call once per link. A second registration would save the print settings as the
    ''' originals.
    ''' </summary>
    Public Sub PreparePrint(link As PrintableComponentLink)
        If link Is Nothing Then Return
        AddHandler link.BeforeCreateAreas, AddressOf OnPrintBefore
        AddHandler link.AfterCreateAreas, AddressOf OnPrintAfter
    End Sub

    Private Function Weight(column As GridColumn) As Integer
        ' Never below 30, matching the MinWidth set for printing; 90 when there is no weight
        ' function.
        Return If(_printWeight Is Nothing, 90, Math.Max(30, _printWeight(column)))
    End Function

    Private Sub OnPrintBefore(sender As Object, e As EventArgs)
        _printApplied = True
        _printOptionsAutoWidth = _view.OptionsPrint.AutoWidth
        _printColumnAutoWidth = _view.OptionsView.ColumnAutoWidth
        _fitting = True
        Try
            ' Auto width is turned off first so the assigned widths are kept rather than
            ' recalculated.
            _view.OptionsView.ColumnAutoWidth = False
            _printWidths.Clear()
            For Each column In _view.VisibleColumns.Cast(Of GridColumn)().ToList()
                _printWidths(column) = New Integer() {column.MinWidth, column.Width}
                column.MinWidth = 30
                column.Width = Weight(column)
            Next
            ' With print auto width, widths act as weights: a Name column at 170 beside an ID
            ' column at 90 takes 170/260 of the page.
            _view.OptionsPrint.AutoWidth = True
        Finally
            _fitting = False
        End Try
    End Sub

    Private Sub OnPrintAfter(sender As Object, e As EventArgs)
        ' Skips restoring when no BeforeCreateAreas saved the settings.
        If _printApplied = False Then Return
        _printApplied = False
        _view.OptionsPrint.AutoWidth = _printOptionsAutoWidth
        _fitting = True
        Try
            ' Restored inside _fitting so Fit does not override it during the change.
            For Each pair In _printWidths
                pair.Key.MinWidth = pair.Value(0)
                pair.Key.Width = pair.Value(1)
            Next
            _printWidths.Clear()
            _view.OptionsView.ColumnAutoWidth = _printColumnAutoWidth
        Finally
            _fitting = False
        End Try
    End Sub

    ''' <summary>توزيع عروض افتراضي للطباعة يوازن بين أعمدة تحتاج نصًا طويلًا وأعمدة رقمية فقط.</summary>
    Public Shared Function DefaultPrintWeight(column As GridColumn) As Integer
        ' The first matching rule wins, so NoteDate gets 150, not 120. A missing FieldName
        ' gets 85.
        Dim fieldName = If(column.FieldName, String.Empty)
        If fieldName.EndsWith("Name", StringComparison.OrdinalIgnoreCase) Then Return 170
        If fieldName.IndexOf("Note", StringComparison.OrdinalIgnoreCase) >= 0 OrElse fieldName.IndexOf("Wasf", StringComparison.OrdinalIgnoreCase) >= 0 Then Return 150
        If fieldName.IndexOf("Date", StringComparison.OrdinalIgnoreCase) >= 0 Then Return 120
        If fieldName.EndsWith("No", StringComparison.OrdinalIgnoreCase) OrElse fieldName.EndsWith("ID", StringComparison.OrdinalIgnoreCase) Then Return 90
        Return 85
    End Function

End Class
