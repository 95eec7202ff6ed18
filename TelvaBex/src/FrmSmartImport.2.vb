' Builds a grid-based import screen around a SilaImportEngine whose context is completed from
' global settings by PrepareContext. The constructor that takes a prepare callback starts the form
' unready, so Load disables the grid and commands until EnsureDocumentImportReady runs the
' callback successfully and calls InitializeImportView. That method builds a column per profile
' definition and binds the engine's Book to the grid. Columns with a lookup share one combo
' repository item per lookup key, and its list is filled from the database the first time an
' editor for that key opens.
Imports DevExpress.Data
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmSmartImport
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' True by default so the other constructors build the view directly on Load; only the callback
    ''' constructor clears it.
    ''' </summary>
    Private _documentImportReady As Boolean = True
    Private _sourceFile As String = ""
    Private ReadOnly _shownGroups As New HashSet(Of String)(StringComparer.Ordinal)
    Private ReadOnly _emptyFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' One combo item per lookup key from LookupKeyOf, shared by every column with that key so its
    ''' list is queried once.
    ''' </summary>
    Private ReadOnly _lookupEditors As New Dictionary(Of String, RepositoryItemComboBox)(StringComparer.Ordinal)
    ''' <summary>
    ''' A key is added before its query runs, so a failed load is not attempted again on later
    ''' edits.
    ''' </summary>
    Private ReadOnly _lookupLoaded As New HashSet(Of String)(StringComparer.Ordinal)

    ''' <summary>
    ''' Me.New() first runs the default chain (item profile, empty context, InitializeComponent),
    ''' then stores the callbacks. The export button is shown only when an export action is given.
    ''' </summary>
    Public Sub New(prepareImport As Func(Of FrmSmartImport, Boolean), exportDocument As Action(Of Form))
        Me.New()
        _prepareDocumentImport = prepareImport
        _exportDocument = exportDocument
        _documentImportReady = False
        BtnExportDocument.Visible = exportDocument IsNot Nothing
    End Sub

    ''' <summary>
    ''' Replaces the engine built by the constructor. The completed action runs on close only if the
    ''' form has become ready.
    ''' </summary>
    Public Sub ConfigureDocumentImport(profile As SilaImportProfile, context As VelratoImportHostContext, Optional completed As Action = Nothing)
        _engine = New SilaImportEngine(profile, PrepareContext(context))
        _importCompleted = completed
    End Sub

    ''' <summary>
    ''' The preparing flag stops re-entry: a nested call made while the callback runs returns False
    ''' instead of calling it again. Only a True result enables the header and split panel, clears
    ''' the busy state and builds the view. The Finally resets the flag whether the callback returns
    ''' False or throws, so a later call can try again.
    ''' </summary>
    Private Function EnsureDocumentImportReady() As Boolean
        If _documentImportReady Then Return True
        If _preparingDocumentImport OrElse _prepareDocumentImport Is Nothing Then Return False
        _preparingDocumentImport = True
        Try
            If Not _prepareDocumentImport(Me) Then Return False
            _documentImportReady = True
            HeaderCommands.Enabled = True
            SplitMain.Enabled = True
            SetBusy(False, "")
            InitializeImportView()
            Return True
        Finally
            _preparingDocumentImport = False
        End Try
    End Function

    Private Sub BtnExportDocument_Click(sender As Object, e As EventArgs) Handles BtnExportDocument.Click
        ' Ignored while busy, when no export action was supplied, or when FormAccess denies the
        ' named permission.
        If _busy OrElse _exportDocument Is Nothing OrElse Not FormAccess("ملفات الإكسيل", False) Then Return
        _exportDocument(Me)
    End Sub

    Private Sub DocumentImport_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' A callback-constructed form closed before preparation succeeded does not report
        ' completion.
        If _documentImportReady AndAlso _importCompleted IsNot Nothing Then _importCompleted()
    End Sub

    Public Sub New()
        Me.New(New SilaItemImportProfile, New VelratoImportHostContext)
    End Sub

    Public Sub New(profile As SilaImportProfile, context As VelratoImportHostContext)
        InitializeComponent()
        _engine = New SilaImportEngine(profile, PrepareContext(context))
    End Sub

    Public ReadOnly Property Engine As SilaImportEngine
        Get
            Return _engine
        End Get
    End Property

    ''' <summary>
    ''' A null context is replaced by a new one. Each setting is filled only while it is still
    ''' blank, zero or False, so caller values win: SaveUser 5 stays 5, while 0 takes the global
    ''' user.
    ''' </summary>
    Private Shared Function PrepareContext(context As VelratoImportHostContext) As VelratoImportHostContext
        Dim value = If(context, New VelratoImportHostContext)
        If value.ConnectionString = "" AndAlso OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then value.ConnectionString = OBJ.SQLconn.ConnectionString
        If value.SaveUser = 0 Then value.SaveUser = OBJ.ToDec(User, Nothing)
        If value.DefaultUnitName = "" Then value.DefaultUnitName = Convert.ToString(SysDefultUnity)
        If value.SysCurrID = 0 Then value.SysCurrID = OBJ.ToDec(SysCurrID, Nothing)
        If Not value.SerialNumbersLicensed Then value.SerialNumbersLicensed = FormAccess("الأرقام التسلسلية", False)
        If value.PreferredDateFormat = "" Then
            Dim sysFormatText = Convert.ToString(SysDateFormat).Trim
            ' The system format is adopted only if it starts with d or y in any case, e.g.
            ' "dd/MM/yyyy" or "yyyy-MM-dd"; otherwise the preference stays blank.
            If sysFormatText.StartsWith("d", StringComparison.OrdinalIgnoreCase) OrElse sysFormatText.StartsWith("y", StringComparison.OrdinalIgnoreCase) Then value.PreferredDateFormat = sysFormatText
        End If
        Return value
    End Function

    Private Sub FrmSmartImport_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The license check uses the form's Tag; on denial the form closes before any setup.
        If Not FormAccess(Tag, False) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Close()
            Return
        End If
        If Not _documentImportReady Then
            HeaderCommands.Enabled = False
            SplitMain.Enabled = False
            ' Editing and output commands stay off until preparation, while input buttons are
            ' enabled only if a prepare callback exists.
            For Each button In {BtnSave, BtnValidate, BtnDeleteRows, BtnMapping, BtnPrint, BtnClear}
                button.Enabled = False
            Next
            For Each button In {BtnPaste, BtnOpenFile, BtnAddRow, BtnTemplate}
                button.Enabled = _prepareDocumentImport IsNot Nothing
            Next
            LblSummary.Text = "الصق البيانات أو افتح ملفًا للاستيراد، أو اختر «تصدير المستند» لحفظ نسخة من المستند الحالي."
            Return
        End If
        InitializeImportView()
    End Sub

    Private Sub InitializeImportView()
        ' The profile title is appended only while the caption is still the bare base text, so
        ' repeated calls do not append it twice.
        If Text = "الاستيراد الذكي" Then Text = "الاستيراد الذكي | " & _engine.Profile.Title
        ChkBackupBefore.Visible = _engine.Profile.OffersBackup
        ChkBackupBefore.Checked = _engine.Profile.OffersBackup
        LoadOptionalGroupPreference()
        BuildProfileColumns()
        ' The draft row is normalized before binding so the grid shows it when first displayed.
        _engine.KeepDraftRow = True
        _engine.NormalizeDraft()
        GridControl1.DataSource = _engine.Book
        RefreshAll()
        FocusDraftRow(False)
    End Sub

    ''' <summary>
    ''' BeginUpdate batches the column additions, and the Finally guarantees EndUpdate even if
    ''' building a column throws. Each column is unbound string data named with ColumnPrefix, and
    ''' its Tag holds the definition read later by FocusedLookupDefinition.
    ''' </summary>
    Private Sub BuildProfileColumns()
        GridView1.BeginUpdate()
        Try
            For Each definition In OrderedDefinitions()
                Dim column As New GridColumn With {
                    .FieldName = ColumnPrefix & definition.FieldName,
                    .Caption = definition.Caption & If(definition.Required, " *", ""),
                    .Tag = definition,
                    .UnboundDataType = GetType(String),
                    .ColumnEdit = If(definition.Lookup <> "", LookupEditor(definition), RepTextEdit),
                    .MinWidth = 80,
                    .Width = definition.Width,
                    .Visible = True
                }
                ' Required captions get " *", and sum columns get a custom summary shown with
                ' three decimals.
                If definition.SummarySum Then column.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(SummaryItemType.Custom, column.FieldName, "{0:n3}"))
                GridView1.Columns.Add(column)
                SilaGridAlignment.CenterColumn(column)
            Next
            ApplyColumnOrder()
        Finally
            GridView1.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' An "Account" lookup on the AccountName field gives "Account|name", and on any other field
    ''' "Account", so name-only and number-name lists get separate editors.
    ''' </summary>
    Private Shared Function LookupKeyOf(definition As VelratoImportColumnDefinition) As String
        Return definition.Lookup & If(definition.FieldName = "AccountName", "|name", "")
    End Function

    Private Function LookupEditor(definition As VelratoImportColumnDefinition) As RepositoryItem
        Dim key = LookupKeyOf(definition)
        Dim editor As RepositoryItemComboBox = Nothing
        If _lookupEditors.TryGetValue(key, editor) Then Return editor
        editor = New RepositoryItemComboBox With {.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard, .AutoComplete = True, .CaseSensitiveSearch = False, .DropDownRows = 12}
        ' The key in Tag is how ShownEditor finds which list to load for an open editor.
        editor.Tag = key
        editor.Buttons.Clear()
        editor.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        editor.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis) With {.ToolTip = "بحث (F4)"})
        AddHandler editor.ButtonClick, AddressOf LookupButtonClick
        AddHandler editor.KeyDown, AddressOf LookupEditorKeyDown
        GridControl1.RepositoryItems.Add(editor)
        _lookupEditors(key) = editor
        Return editor
    End Function

    ''' <summary>
    ''' Runs for every shown editor and skips non-combo editors and tags that are not strings. The
    ''' values are stored in the shared item and copied into the already open editor so its first
    ''' dropdown shows them. A failure is reported in LblProgress and the key stays marked as
    ''' loaded.
    ''' </summary>
    Private Sub GridView1_ShownEditor_Lookup(sender As Object, e As EventArgs) Handles GridView1.ShownEditor
        Dim editor = TryCast(GridView1.ActiveEditor, DevExpress.XtraEditors.ComboBoxEdit)
        If editor Is Nothing Then Return
        Dim key = TryCast(editor.Properties.Tag, String)
        If String.IsNullOrEmpty(key) OrElse _lookupLoaded.Contains(key) Then Return
        _lookupLoaded.Add(key)
        Dim repo As RepositoryItemComboBox = Nothing
        If _lookupEditors.TryGetValue(key, repo) Then
            Try
                Dim values = LoadLookupValues(key)
                repo.Items.BeginUpdate()
                Try
                    repo.Items.Clear()
                    repo.Items.AddRange(values.ToArray)
                Finally
                    repo.Items.EndUpdate()
                End Try
                editor.Properties.Items.Assign(repo.Items)
            Catch ex As Exception
                LblProgress.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSmartImport.GridView1_ShownEditor_Lookup", "تعذر تحميل قائمة الاقتراحات: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The text before "|" picks the query, and unknown types return an empty list without opening
    ''' a connection. Account lists hold undeleted, unhidden leaves, with distinct trimmed names in
    ''' name mode or ordered "number - name" entries otherwise. CashAccount walks down from the cash
    ''' and bank roots in TblTreeStatic, keeps leaves and caps recursion at 50 levels.
    ''' </summary>
    Private Function LoadLookupValues(key As String) As List(Of String)
        Dim type = key.Split("|"c)(0)
        Dim useName = key.EndsWith("|name", StringComparison.Ordinal)
        Dim leafWhere As String = " FROM dbo.TblTree t WHERE ISNULL(t.Del,0)<>1 AND ISNULL(t.HideTree,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree c WHERE c.TreeParentID=t.TreeID)"
        Dim sql As String
        Select Case type
            Case "Account"
                sql = If(useName, "SELECT DISTINCT LTRIM(RTRIM(t.TreeName))" & leafWhere, "SELECT CONVERT(nvarchar(100),t.TreeNum)+N' - '+t.TreeName" & leafWhere & " ORDER BY 1")
            Case "ParentAccount"
                sql = "SELECT CONVERT(nvarchar(100),t.TreeNum)+N' - '+t.TreeName FROM dbo.TblTree t WHERE ISNULL(t.Del,0)<>1 AND EXISTS(SELECT 1 FROM dbo.TblTree c WHERE c.TreeParentID=t.TreeID) ORDER BY 1"
            Case "CashAccount"
                sql = ";WITH r AS (SELECT TreeID FROM dbo.TblTree WHERE TreeID IN (SELECT ISNULL(TreeID_Khazena,0) FROM dbo.TblTreeStatic UNION SELECT ISNULL(TreeID_Bank,0) FROM dbo.TblTreeStatic) UNION ALL SELECT c.TreeID FROM dbo.TblTree c JOIN r ON c.TreeParentID=r.TreeID) SELECT CONVERT(nvarchar(100),t.TreeNum)+N' - '+t.TreeName FROM dbo.TblTree t WHERE t.TreeID IN (SELECT TreeID FROM r) AND ISNULL(t.Del,0)<>1 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree c WHERE c.TreeParentID=t.TreeID) ORDER BY 1 OPTION(MAXRECURSION 50)"
            Case "CostCenter"
                sql = "SELECT CONVERT(nvarchar(30),TreeCostID)+N' - '+ISNULL(TreeCostName,N'') FROM dbo.TblTreeCost ORDER BY TreeCostID"
            Case "Project"
                ' If TblProject is absent the batch returns no result set, which the FieldCount
                ' check handles.
                sql = "IF OBJECT_ID(N'dbo.TblProject',N'U') IS NOT NULL EXEC(N'SELECT CONVERT(nvarchar(30),ProjectID)+N'' - ''+ISNULL(ProjectName,N'''') FROM dbo.TblProject WHERE Del=0 AND ISNULL(HideProject,0)=0 ORDER BY ProjectID')"
            Case "Currency"
                sql = "SELECT ISNULL(CurrName,N'') FROM dbo.TblCurrency WHERE ISNULL(Del,0)<>1 ORDER BY CurrID"
            Case Else
                Return New List(Of String)
        End Select
        Dim values As New List(Of String)
        Using connection As New SqlClient.SqlConnection(_engine.Context.ConnectionString)
            connection.Open()
            Using command As New SqlClient.SqlCommand(sql, connection)
                command.CommandTimeout = 60
                Using reader = command.ExecuteReader
                    If reader.FieldCount > 0 Then
                        While reader.Read
                            ' Null values and values that are blank after trimming are dropped.
                            If Not reader.IsDBNull(0) Then
                                Dim value = Convert.ToString(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture).Trim
                                If value <> "" Then values.Add(value)
                            End If
                        End While
                    End If
                End Using
            End Using
        End Using
        Return values
    End Function

    ''' <summary>
    ''' Only the ellipsis opens the search; the combo button keeps its normal dropdown.
    ''' </summary>
    Private Sub LookupButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis Then OpenFocusedLookup()
    End Sub

    Private Sub LookupEditorKeyDown(sender As Object, e As KeyEventArgs)
        Dim editor = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        ' F4 always opens the search, while Enter does so only on an empty cell with the popup
        ' closed, so Enter on a filled cell commits as usual. The key is suppressed and the search
        ' runs via BeginInvoke after the key event completes.
        If e.KeyCode = Keys.F4 OrElse (e.KeyCode = Keys.Enter AndAlso editor IsNot Nothing AndAlso editor.Text.Trim = "" AndAlso Not editor.IsPopupOpen) Then
            e.Handled = True
            e.SuppressKeyPress = True
            BeginInvoke(New MethodInvoker(AddressOf OpenFocusedLookup))
        End If
    End Sub

    Private Function FocusedLookupDefinition() As VelratoImportColumnDefinition
        ' Returns Nothing when the focused column has no definition or its definition has no
        ' lookup.
        Dim definition = TryCast(GridView1.FocusedColumn?.Tag, VelratoImportColumnDefinition)
        Return If(definition Is Nothing OrElse definition.Lookup = "", Nothing, definition)
    End Function

    Private Function HasField(field As String) As Boolean
        ' Matches FieldName exactly, case-sensitive, against the profile's visible columns only.
        Return _engine.Profile.VisibleColumns().Any(Function(x) x.FieldName = field)
    End Function

End Class
