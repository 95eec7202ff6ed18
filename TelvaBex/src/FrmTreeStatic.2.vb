' Edits the program's account-linking settings, where each setting pairs a TreeID_ text box
' holding an account id with a TreeName_ editor showing that account's name. The two halves of a
' pair are found at runtime through the control's Tag, so one set of handlers serves every pair.
' Load reads TblTreeStatic and the TblProgSetting row with DoEvent on, so each id that is set also
' looks up its name. Save rewrites TblTreeStatic, updates the settings row, and then rereads the
' shared TreeDt/TreeDr and ProgDt/ProgDr. A second tab lists accounts with their stored or
' suggested class code, lets the user edit the codes or apply the suggestions, and while it is
' selected swaps the visible buttons and the F5/F10 keys.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Partial Public Class FrmTreeStatic
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FrmTreeStatic_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A User value that converts to anything but zero turns off both deleting and clearing the
        ' settings.
        If OBJ.ToDec(User, Nothing) <> 0 Then
            BtnDelete.Enabled = False : BtnNew.Enabled = False
        End If
        ' The flag is kept in a field so the loading step below can tell whether the hospital
        ' editors are hidden.
        _hospitalSettingsVisible = VelratoModuleAccessService.ScopeAvailable("Hospital")
        XtraTabPage4.PageVisible = _hospitalSettingsVisible

        ' DoEvent is on while the rows are read so that each id set during loading fires
        ' TreeID_TextChanged and fills its paired name. It is switched off once loading ends, so
        ' later id edits skip that lookup.
        DoEvent = True

        ' The Using block closes the loading scope even if a query throws; ReportLoaded is reached
        ' only when the block ends normally.
        Using SaveStatus.BeginLoading
            OBJ.GetDataRowByQuery("SELECT * FROM TblTreeStatic", Me)
            ' When the hospital tab is hidden, its editors are refilled by name straight from the
            ' stored row, so those pairs still carry the stored ids and names.
            If Not _hospitalSettingsVisible Then RestoreHiddenHospitalSettingValues()
            ' The first IDNumber selects the settings row. Its currency name is added by a
            ' subquery, and the row is read against GroupControl29 rather than the whole form.
            Dim Progid = OBJ.GetValue("SELECT TOP(1) IDNumber FROM TblProgSetting", "IDNumber")
            OBJ.GetDataRowByQuery("SELECT *, (SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) AS CurrName FROM TblProgSetting a WHERE IDNumber=" & Progid, GroupControl29)
        End Using
        SaveStatus.ReportLoaded()
        DoEvent = False

    End Sub
    ''' <summary>
    ''' Refills the five hospital id/name pairs from the first TblTreeStatic row. A field is skipped
    ''' when its column, its TextEdit or its TreeName_ partner is absent. An id that converts to 0
    ''' blanks both editors; for example, a TreeID_HospitalDoctor of 37 writes 37 into that box and
    ''' writes the TblTree name of account 37 into TreeName_HospitalDoctor.
    ''' </summary>
    Private Sub RestoreHiddenHospitalSettingValues()
        Dim rows = OBJ.GetDataTable("SELECT TOP(1) * FROM TblTreeStatic")
        ' With no table or no row, the editors keep whatever values they already had.
        If IsNothing(rows) OrElse rows.Rows.Count = 0 Then Return

        Dim data = rows.Rows(0)
        For Each fieldName In New String() {
            "TreeID_HospitalCompany", "TreeID_HospitalDoctor", "TreeID_HospitalEiada",
            "TreeID_HospitalOutsideEiada", "TreeID_HospitalDoctorNisba"
        }
            If Not rows.Columns.Contains(fieldName) Then Continue For

            ' Passing True to Controls.Find searches nested containers, so editors on tab pages
            ' and group controls are found; only the first match is used.
            Dim idControl = Controls.Find(fieldName, True)
            If idControl.Length = 0 Then Continue For

            Dim idEditor = TryCast(idControl(0), TextEdit)
            If idEditor Is Nothing Then Continue For

            Dim treeId = OBJ.ToDec(data(fieldName), Nothing)
            idEditor.Text = If(treeId = 0, "", treeId.ToString())

            ' The partner's name comes from swapping the prefix, e.g. TreeID_HospitalEiada becomes
            ' TreeName_HospitalEiada. A DevExpress ComboBoxEdit derives from TextEdit, so the
            ' TryCast below accepts combo-box name editors.
            Dim nameControl = Controls.Find(fieldName.Replace("TreeID_", "TreeName_"), True)
            If nameControl.Length = 0 Then Continue For
            Dim nameEditor = TryCast(nameControl(0), TextEdit)
            If nameEditor IsNot Nothing Then
                nameEditor.Text = If(treeId = 0, "", OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & treeId, "TreeName"))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Shared by every TreeName_ combo box. The sender's Tag supplies the suffix of its TreeID_
    ''' partner, so a new pair needs its Tag set and its controls added to the Handles lists of this
    ''' handler, KeyDown and TextChanged.
    ''' </summary>
    Private Sub TreeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeName_Customer.ButtonClick, TreeName_Supplier.ButtonClick, TreeName_Employee.ButtonClick, TreeName_Masrof.ButtonClick, TreeName_Khazena.ButtonClick, TreeName_Bank.ButtonClick, TreeName_TotalPay.ButtonClick, TreeName_MardodPay.ButtonClick, TreeName_TotalShra.ButtonClick, TreeName_MardodShra.ButtonClick, TreeName_AlKhasmAlMasmoh.ButtonClick, TreeName_AlKhasmAlMoktasab.ButtonClick, TreeName_MakhzonFirst.ButtonClick, TreeName_Alrebah.ButtonClick, TreeName_AjezFaied.ButtonClick, TreeName_EradKhazena.ButtonClick, TreeName_Mandob.ButtonClick, TreeName_MandobMasrof.ButtonClick, TreeName_Makhzon.ButtonClick, TreeName_CostSale.ButtonClick, TreeName_AjezFaiedStore.ButtonClick, TreeName_AlKhasmAlMoktasab1.ButtonClick, TreeName_MawadCost.ButtonClick, TreeName_TahtAltashgelCost.ButtonClick, TreeName_AlmohamalaCost.ButtonClick, TreeName_AlfealyaCost.ButtonClick, TreeName_AlamalCost.ButtonClick, TreeName_AltamCost.ButtonClick, TreeName_AlmoqadaraCost.ButtonClick, TreeName_CardKhazena.ButtonClick, TreeName_CurrencyRebah.ButtonClick, TreeName_CurrencyKhasara.ButtonClick, TreeName_Moratabat.ButtonClick, TreeName_EradCard.ButtonClick, TreeName_CardMasrof.ButtonClick, TreeName_MakhzonLast.ButtonClick, TreeName_OtherDaen.ButtonClick, TreeName_OtherMaden.ButtonClick, TreeName_HospitalCompany.ButtonClick, TreeName_HospitalDoctor.ButtonClick, TreeName_HospitalEiada.ButtonClick, TreeName_HospitalDoctorNisba.ButtonClick, TreeName_HospitalOutsideEiada.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' زر الحذف يمسح الربط والاسم كاستثناء مقصود دون فتح قائمة البحث.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' Clearing is handed to the KeyDown handler with a synthetic Delete key, so that
            ' handler's TextEditStyle check decides whether anything is cleared.
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim TreeName As DevExpress.XtraEditors.ComboBoxEdit
        Dim TreeID As DevExpress.XtraEditors.TextEdit
        Dim Txt() As Control = Nothing
        TreeName = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        Txt = Controls.Find("TreeID_" & TreeName.Tag, True)
        If Txt.Length > 0 Then
            If TypeOf Txt(0) Is DevExpress.XtraEditors.TextEdit Then
                TreeID = Txt(0)

            End If
        End If
        ' The search dialog opens only when a TextEdit partner was found for the Tag.
        If Not IsNothing(TreeID) Then
            Using SearchTree As New FrmSearchTree
            ' TreeID=TreeID holds for every row whose TreeID is not null, so the whole chart is
            ' offered. Each row also carries its parent's number and name, or its own name when it
            ' has no parent.
            SearchTree.SQLQuery = "SELECT *, ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE TreeID=TreeID "
            SearchTree.ChildOnly = False
            ' When the program setting TreeType is 1, the search grid is grouped by the
            ' colTreeType column.
            If ProgDr("TreeType") = 1 Then
                SearchTree.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
            End If
            SearchTree.ShowDialog()
            ' A TreeID of 0 from the dialog means nothing was picked, so both editors keep their
            ' values.
            If SearchTree.TreeID <> 0 Then

                ' The id is written before the name; if DoEvent is on, the id's TextChanged lookup
                ' runs first and the dialog's name then overwrites its result.
                TreeID.Text = SearchTree.TreeID
                TreeName.Text = SearchTree.TreeName
            End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Backspace or Delete clears a pair, finding the id box through the Tag just as ButtonClick
    ''' does. The button-click path also sends Delete here.
    ''' </summary>
    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_Customer.KeyDown, TreeName_Supplier.KeyDown, TreeName_Employee.KeyDown, TreeName_Masrof.KeyDown, TreeName_Khazena.KeyDown, TreeName_Bank.KeyDown, TreeName_TotalPay.KeyDown, TreeName_MardodPay.KeyDown, TreeName_TotalShra.KeyDown, TreeName_MardodShra.KeyDown, TreeName_AlKhasmAlMasmoh.KeyDown, TreeName_AlKhasmAlMoktasab.KeyDown, TreeName_MakhzonFirst.KeyDown, TreeName_Alrebah.KeyDown, TreeName_AjezFaied.KeyDown, TreeName_EradKhazena.KeyDown, TreeName_Mandob.KeyDown, TreeName_MandobMasrof.KeyDown, TreeName_Makhzon.KeyDown, TreeName_CostSale.KeyDown, TreeName_AjezFaiedStore.KeyDown, TreeName_AlKhasmAlMoktasab1.KeyDown, TreeName_MawadCost.KeyDown, TreeName_TahtAltashgelCost.KeyDown, TreeName_AlmohamalaCost.KeyDown, TreeName_AlfealyaCost.KeyDown, TreeName_AlamalCost.KeyDown, TreeName_AltamCost.KeyDown, TreeName_AlmoqadaraCost.KeyDown, TreeName_CardKhazena.KeyDown, TreeName_CurrencyRebah.KeyDown, TreeName_CurrencyKhasara.KeyDown, TreeName_Moratabat.KeyDown, TreeName_EradCard.KeyDown, TreeName_CardMasrof.KeyDown, TreeName_MakhzonLast.KeyDown, TreeName_OtherDaen.KeyDown, TreeName_OtherMaden.KeyDown, TreeName_HospitalCompany.KeyDown, TreeName_HospitalDoctor.KeyDown, TreeName_HospitalEiada.KeyDown, TreeName_HospitalDoctorNisba.KeyDown, TreeName_HospitalOutsideEiada.KeyDown
        Dim TreeName As DevExpress.XtraEditors.ComboBoxEdit
        Dim TreeID As DevExpress.XtraEditors.TextEdit
        Dim Txt() As Control = Nothing
        TreeName = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        Txt = Controls.Find("TreeID_" & TreeName.Tag, True)
        If Txt.Length > 0 Then
            If TypeOf Txt(0) Is DevExpress.XtraEditors.TextEdit Then
                TreeID = Txt(0)

            End If
        End If
        If Not IsNothing(TreeID) Then
            ' The style value is used as a Boolean, so only a nonzero TextEditStyle clears both
            ' the name and its id. With the zero style, the keys are left to normal text editing.
            If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
                ' The properties of a ComboBoxEdit derive from RepositoryItemButtonEdit, so this
                ' cast holds for the combo-box name editors.
                If CType(TreeName.Properties, RepositoryItemButtonEdit).TextEditStyle Then
                    TreeName.Text = "" : TreeID.Text = ""
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills a name from its id, but only while DoEvent is True, which in this form is during Load.
    ''' The TreeName_ target is found through the sender's Tag.
    ''' </summary>
    Private Sub TreeID_TextChanged(sender As Object, e As EventArgs) Handles TreeID_Customer.TextChanged, TreeID_Supplier.TextChanged, TreeID_Employee.TextChanged, TreeID_Masrof.TextChanged, TreeID_Khazena.TextChanged, TreeID_Bank.TextChanged, TreeID_TotalPay.TextChanged, TreeID_MardodPay.TextChanged, TreeID_TotalShra.TextChanged, TreeID_MardodShra.TextChanged, TreeID_AlKhasmAlMasmoh.TextChanged, TreeID_AlKhasmAlMoktasab.TextChanged, TreeID_MakhzonFirst.TextChanged, TreeID_Alrebah.TextChanged, TreeID_AjezFaied.TextChanged, TreeID_EradKhazena.TextChanged, TreeID_Mandob.TextChanged, TreeID_MandobMasrof.TextChanged, TreeID_Makhzon.TextChanged, TreeID_CostSale.TextChanged, TreeID_AjezFaiedStore.TextChanged, TreeID_AlKhasmAlMoktasab1.TextChanged, TreeID_MawadCost.TextChanged, TreeID_TahtAltashgelCost.TextChanged, TreeID_AlmohamalaCost.TextChanged, TreeID_AlfealyaCost.TextChanged, TreeID_AlamalCost.TextChanged, TreeID_AltamCost.TextChanged, TreeID_AlmoqadaraCost.TextChanged, TreeID_CardKhazena.TextChanged, TreeID_CurrencyRebah.TextChanged, TreeID_CurrencyKhasara.TextChanged, TreeID_Moratabat.TextChanged, TreeID_EradCard.TextChanged, TreeID_CardMasrof.TextChanged, TreeID_MakhzonLast.TextChanged, TreeID_OtherDaen.TextChanged, TreeID_OtherMaden.TextChanged, TreeID_HospitalCompany.TextChanged, TreeID_HospitalDoctor.TextChanged, TreeID_HospitalEiada.TextChanged, TreeID_HospitalDoctorNisba.TextChanged, TreeID_HospitalOutsideEiada.TextChanged
        If DoEvent = False Then Exit Sub
        Dim TreeID As DevExpress.XtraEditors.TextEdit
        Dim TreeName As DevExpress.XtraEditors.TextEdit
        Dim Txt() As Control = Nothing
        TreeID = TryCast(sender, DevExpress.XtraEditors.TextEdit)

        Txt = Controls.Find("TreeName_" & TreeID.Tag, True)
        If Txt.Length > 0 Then
            If TypeOf Txt(0) Is DevExpress.XtraEditors.TextEdit Then
                TreeName = Txt(0)
            End If
        End If
        ' An id that converts to 0, such as an empty box after clearing, leaves the name
        ' untouched; clearing relies on KeyDown blanking both editors.
        If IsNothing(TreeName) Or OBJ.ToDec(TreeID.Text, Nothing) = 0 Then Exit Sub
        ' For example, TreeID_Bank text 12 sets TreeName_Bank to the TreeName of TblTree row 12.
        TreeName.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text, Nothing), "TreeName")
    End Sub


    ''' <summary>
    ''' The order of the steps matters: rewrite TblTreeStatic, update the settings row, then reread
    ''' the shared caches. An error from either write shows a warning and returns, so nothing after
    ''' it runs and the cached rows stay as they were.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click

        Dim SaveOperation = SaveStatus.BeginOperation()
        ' The table is kept as a single row: every row is removed and one row is added from this
        ' form in one transaction, so if the add reports an error the stored row stays.
        ERR = OBJ.AddNewRowByDelete("TblTreeStatic", "1=1", Me, False, Nothing)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة." _
                , ERR, "FrmTreeStatic.BtnSave_Click", Me, MessageBoxIcon.Warning)
            Return
        End If
        ' Every DBNull cell is set to 0, so code reading TreeDr gets 0 rather than DBNull for an
        ' unset account. TreeDr becomes the first row and is left unchanged when the table is
        ' empty.
        TreeDt = OBJ.GetDataTable("SELECT * FROM TblTreeStatic")
        If IsNothing(TreeDt) = False Then
            If TreeDt.Rows.Count > 0 Then
                For r = 0 To TreeDt.Rows.Count - 1
                    For c = 0 To TreeDt.Columns.Count - 1
                        If IsDBNull(TreeDt.Rows(r)(c)) = True Then
                            TreeDt.Rows(r)(c) = 0
                        End If
                    Next c
                Next r
                TreeDr = TreeDt.Rows(0)
            End If
        End If

        ' The same first IDNumber used in Load identifies the settings row to update.
        Dim Progid = OBJ.GetValue("SELECT TOP(1) IDNumber FROM TblProgSetting", "IDNumber")
        ERR = OBJ.UpdateRowByTableName("TblProgSetting", "IDNumber", CStr(Progid), Me, False, False, Nothing)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة." _
                , ERR, "FrmTreeStatic.BtnSave_Click", Me, MessageBoxIcon.Warning)
            Return
        End If
        ' Success is reported once both writes return no error, before the caches are reread.
        SaveStatus.ReportSaved(SaveOperation, "تم الحفظ")
        ' ProgDt is filtered by the user's GroupNo when UserDr has a nonzero group. If that filter
        ' finds no row, the unfiltered table is read instead.
        Dim sWhere As String = ""
        If IsNothing(UserDr) = False Then
            If OBJ.ToDec(UserDr("GroupNo"), Nothing) <> 0 Then
                sWhere = " WHERE ProgGroupNo=" & OBJ.ToDec(OBJ.ToDec(UserDr("GroupNo"), Nothing), Nothing)
            End If
        End If
        ProgDt = OBJ.GetDataTable("SELECT * FROM TblProgSetting" & sWhere)
        If IsNothing(ProgDt) OrElse ProgDt.Rows.Count = 0 Then
            ProgDt = OBJ.GetDataTable("SELECT * FROM TblProgSetting")
        End If
        If IsNothing(ProgDt) = False Then
            If ProgDt.Rows.Count > 0 Then
                ' As with TreeDt, every DBNull becomes 0 and ProgDr becomes the first row. An
                ' empty table shows an error message and End stops the application.
                For r = 0 To ProgDt.Rows.Count - 1
                    For c = 0 To ProgDt.Columns.Count - 1
                        On Error Resume Next
                        If IsDBNull(ProgDt.Rows(r)(c)) = True Then
                            ProgDt.Rows(r)(c) = 0
                        End If
                    Next c
                Next r
                ProgDr = ProgDt.Rows(0)
            Else
                XtraMessageBox.Show("تـوجـد مـشـكـلـة فـي مـلـف تـحـمـيـل مـلـف الإعـدادات, الرجاء الإتصال بمسـؤول النظـام", "Error On Logging", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
        End If

        ' A history entry stamped with the current time is written for each save that gets this
        ' far.
        SetUserHistory(0, 0, "تعديل إعدادت الحسابات", "تعديل إعدادت الحسابات  عند الساعة: " & Now & " ")

    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click

        ' Any answer other than No deletes every TblTreeStatic row, clears the form through
        ' BtnNew_Click, and writes a history entry.
        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> vbNo Then
            OBJ.SqlCommand("DELETE FROM TblTreeStatic", False)
            BtnNew_Click(Nothing, Nothing)
            SetUserHistory(0, 0, "حذف إعدادت الحسابات", "حذف إعدادت الحسابات  عند الساعة: " & Now & " ")

        End If

    End Sub

    ''' <summary>
    ''' Clearing runs inside a loading scope, and SaveStatus is then told that the form holds a new
    ''' record.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        Using SaveStatus.BeginLoading
            OBJ.ClearControls(Me, "CLEAR")
        End Using
        SaveStatus.ReportNew()
    End Sub

#Region " Account classification "

    ''' <summary>
    ''' Every classification call resolves its connection here with the same empty argument, so all
    ''' of them use one connection.
    ''' </summary>
    Private Function ClassConnection() As String

        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
    End Function

    ''' <summary>
    ''' Hides the classification tab when the schema check returns false or throws. Otherwise it
    ''' rebuilds the picker: first an item with an empty value for automatic classification, then
    ''' one item per code with its caption.
    ''' </summary>
    Private Sub ClassTabShown(sender As Object, e As EventArgs)

        Dim schemaReady As Boolean
        Try
            schemaReady = SilaAccountClassService.SchemaReady(ClassConnection())
        Catch
            schemaReady = False
        End Try

        TabAccountClass.PageVisible = schemaReady
        If Not schemaReady Then Return

        ClassPickerEditor.Items.Clear()
        ClassPickerEditor.Items.Add(New ImageComboBoxItem("تلقائي من الدليل", "", -1))
        For Each code In VelratoAccountClassifier.Codes
            ClassPickerEditor.Items.Add(New ImageComboBoxItem(VelratoAccountClassifier.Caption(code), code, -1))
        Next
    End Sub

    ''' <summary>
    ''' Selecting the classification tab shows its two buttons and hides Save, Delete and New. The
    ''' grid loads on the first visit to the tab and again whenever ClassLoaded has been reset.
    ''' </summary>
    Private Sub ClassTabChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged

        Dim onClassPage As Boolean = (e.Page Is TabAccountClass)
        BtnClassAuto.Visible = onClassPage
        BtnClassSave.Visible = onClassPage
        BtnSave.Visible = Not onClassPage
        BtnDelete.Visible = Not onClassPage
        BtnNew.Visible = Not onClassPage
        If onClassPage AndAlso Not ClassLoaded Then LoadClassGrid()
    End Sub

    ''' <summary>
    ''' Builds a DataTable from the service's suggestions. OriginalCode keeps the stored code beside
    ''' the editable ClassCode so that save can compare the two.
    ''' </summary>
    Private Sub LoadClassGrid()

        Try
            Cursor = Cursors.WaitCursor

            Dim suggestions = SilaAccountClassService.Suggest(ClassConnection())

            Dim table As New DataTable("AccountClass")
            table.Columns.Add("TreeID", GetType(Long))
            table.Columns.Add("TreeNum", GetType(String))
            table.Columns.Add("TreeName", GetType(String))
            table.Columns.Add("ClassCode", GetType(String))
            table.Columns.Add("OriginalCode", GetType(String))
            table.Columns.Add("StoredManual", GetType(Boolean))
            table.Columns.Add("ClassCaption", GetType(String))
            table.Columns.Add("SourceText", GetType(String))
            table.Columns.Add("SuggestedCaption", GetType(String))

            Dim manualCount As Integer = 0
            Dim classifiedCount As Integer = 0
            Dim unclassifiedCount As Integer = 0

            ' A missing StoredClass becomes "". For example, three items (one with a stored manual
            ' code, one with a stored automatic code, one with neither a stored nor a suggested
            ' code) give classified 2, manual 1 and unclassified 1.
            For Each item In suggestions
                Dim storedCode As String = If(item.StoredClass, "")
                If item.StoredManual AndAlso storedCode.Length > 0 Then manualCount += 1
                If storedCode.Length > 0 Then classifiedCount += 1
                If storedCode.Length = 0 AndAlso item.SuggestedClass.Length = 0 Then unclassifiedCount += 1

                table.Rows.Add(item.TreeID, item.TreeNum, item.TreeName, storedCode, storedCode, item.StoredManual,
                               VelratoAccountClassifier.Caption(storedCode), ClassSourceText(storedCode, item.StoredManual, item),
                               If(item.SuggestedClass.Length > 0, item.SuggestedCaption, "بلا اقتراح"))
            Next

            ' AcceptChanges marks the built rows as unchanged, so the grid starts with no pending
            ' edits.
            table.AcceptChanges()

            ClassTable = table
            ClassGrid.DataSource = table
            ClassLoaded = True

            ClassStatusLabel.Text = "الحسابات: " & CStr(suggestions.Count) & " — محفوظ تصنيفها " & CStr(classifiedCount) &
                                    " (منها يدوي " & CStr(manualCount) & ")، وبلا تصنيف ولا اقتراح " & CStr(unclassifiedCount) & ". " &
                                    "«توزيع آلي» (F5) يحفظ الاقتراح على غير اليدوي، و«حفظ التصنيف» (F10) يحفظ تعديلك."
        Catch ex As Exception
            ' On failure only the status label is set and ClassLoaded is not set to True, so the
            ' next visit to the tab tries again.
            ClassStatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmTreeStatic.LoadClassGrid", ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' A stored code reads as manual or as saved automatically. Without one, the suggestion's
    ''' source caption is shown, or a no-class text when there is no suggestion.
    ''' </summary>
    Private Shared Function ClassSourceText(code As String, storedManual As Boolean, row As VelratoAccountClassSuggestionRow) As String

        If code.Length > 0 Then Return If(storedManual, "يدوي", "محفوظ آليًا")
        If row.SuggestedClass.Length = 0 Then Return "بلا تصنيف"
        Return "مقترح: " & row.SourceCaption
    End Function

    Private Sub ClassCellChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles ClassView.CellValueChanged

        ' After a ClassCode edit, the caption and source text are recomputed from the normalized
        ' code; an empty code is labelled automatic and not yet saved.
        If e.Column IsNot Nothing AndAlso e.Column.FieldName = "ClassCode" Then
            Dim row = ClassView.GetDataRow(e.RowHandle)
            If row IsNot Nothing Then
                Dim code As String = VelratoAccountClassifier.Normalize(Convert.ToString(row("ClassCode")))
                row("ClassCaption") = VelratoAccountClassifier.Caption(code)
                row("SourceText") = If(code.Length > 0, "يدوي (لم يُحفظ بعد)", "تلقائي (لم يُحفظ بعد)")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves, as a manual class under the current user number, only the rows whose normalized code
    ''' differs from their normalized OriginalCode. A false return throws, which ends the loop and
    ''' leaves rows saved before it in place.
    ''' </summary>
    Private Sub BtnClassSave_Click(sender As Object, e As EventArgs) Handles BtnClassSave.Click

        If ClassTable Is Nothing Then Return

        ' These calls push an edit still open in the grid into ClassTable before the rows are
        ' read.
        ClassView.CloseEditor()
        ClassView.UpdateCurrentRow()

        Try
            Dim saved As Integer = 0

            For Each row As DataRow In ClassTable.Rows
                Dim code As String = VelratoAccountClassifier.Normalize(Convert.ToString(row("ClassCode")))
                Dim originalCode As String = VelratoAccountClassifier.Normalize(Convert.ToString(row("OriginalCode")))

                If Not String.Equals(code, originalCode, StringComparison.Ordinal) Then
                    If Not SilaAccountClassService.SaveManual(ClassConnection(), CLng(row("TreeID")), code, MedicalClinicalSql.UserNo()) Then
                        Throw New InvalidOperationException("قاعدة البيانات تحتاج تحديث البنية لتصنيف الحسابات؛ أعد تسجيل الدخول.")
                    End If
                    saved += 1
                End If
            Next

            If saved > 0 Then SetUserHistory(0, 0, "تصنيف الحسابات", "حفظ تصنيف " & saved & " حسابًا يدويًا عند الساعة: " & Now & " ")

            ' Reloading from the database makes OriginalCode match what was just saved. The save
            ' count is then put in front of the fresh status text.
            ClassLoaded = False
            LoadClassGrid()
            ClassStatusLabel.Text = (If(saved = 0, "لا تغيير لحفظه.", "حُفظ تصنيف " & saved & " حسابًا يدويًا.")) & " " & ClassStatusLabel.Text
        Catch ex As Exception
            ClassStatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                                                       ex, "FrmTreeStatic.BtnClassSave_Click", Me, ex.Message,
                                                       MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub BtnClassAuto_Click(sender As Object, e As EventArgs) Handles BtnClassAuto.Click

        ' After the user confirms, the service stores the suggested class on each account that has
        ' no manual class; the False argument is passed on as is.
        If XtraMessageBox.Show(Me, "سيُحفظ التصنيف المقترح على كل حساب ليس له تصنيف يدوي. الحسابات المصنفة يدويًا لا تُمس. هل تريد المتابعة؟",
                               "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Try
            Cursor = Cursors.WaitCursor

            Dim result As VelratoAccountClassApplyResult = SilaAccountClassService.ApplyAuto(ClassConnection(),
                                                                                          False, MedicalClinicalSql.UserNo())
            ' A missing schema is turned into an exception, so the catch shows the same warning as
            ' a failed manual save.
            If result.SchemaMissing Then Throw New InvalidOperationException("قاعدة البيانات تحتاج تحديث البنية لتصنيف الحسابات؛ أعد تسجيل الدخول.")

            SetUserHistory(0, 0, "تصنيف الحسابات", "توزيع آلي لتصنيف الحسابات: حُدِّث " & result.Updated & "، يدوي لم يُمس " & result.SkippedManual & "، بلا تصنيف " & result.Unclassified & " عند الساعة: " & Now & " ")

            ' The grid is reloaded so the applied classes and new counts show, with the apply
            ' summary placed in front of the fresh status text.
            ClassLoaded = False
            LoadClassGrid()
            ClassStatusLabel.Text = "التوزيع الآلي: حُفظ تصنيف " & result.Updated & " حسابًا، وتُرك " & result.SkippedManual &
                                    " يدويًا كما هو، وبقي " & result.Unclassified & " بلا تصنيف. " & ClassStatusLabel.Text
        Catch ex As Exception
            ClassStatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                                                       ex, "FrmTreeStatic.BtnClassAuto_Click", Me, ex.Message,
                                                       MessageBoxIcon.Warning, "")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ' Keyboard shortcuts for the account classification tab only (F5 auto-distribution, F10
    ' save); on other tabs the normal key handling is kept.
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean

        ' Returning True marks F5 or F10 as handled, so the key doesn't reach the focused control;
        ' PerformClick runs the same handlers as clicking the buttons.
        If XtraTabControl1.SelectedTabPage Is TabAccountClass Then
            If keyData = Keys.F5 Then
                BtnClassAuto.PerformClick()
                Return True
            End If
            If keyData = Keys.F10 Then
                BtnClassSave.PerformClick()
                Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

#End Region

End Class
