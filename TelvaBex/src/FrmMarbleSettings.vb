' Loads and saves the marble workshop account choices kept in the general settings row of
' TblProgSetting, which is the row whose ProgGroupNo is null or 0. Those choices are an expense
' account, a journal book and, when the database has the column, a waste expense account. On
' Shown, a background task probes for the waste column, reads the row with display names for the
' stored IDs, and records the row ID and the connection it came from. Saving, by button or F10,
' checks permission and that state, validates the choices on the server, updates the row and reads
' it back to confirm. It then passes the row to SilaMarbleRuntime and invalidates
' SilaMarbleCatalogCache. The three picker fields share one pattern of handlers that open a search
' dialog or clear the choice, and a busy flag set around each async operation blocks overlapping
' saves.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading.Tasks
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports ZaldaTor

Partial Public Class FrmMarbleSettings
    Inherits XtraForm

    ''' <summary>
    ''' IDNumber of the loaded general row. It stays 0 until a load finds exactly one row, and
    ''' SaveSettings refuses to run while it is not positive.
    ''' </summary>
    Private _settingsRowID As Long
    ''' <summary>
    ''' True while a load or save is in progress. SaveSettings exits at once when it is set, so
    ''' pressing F10 during a save does not start a second one.
    ''' </summary>
    Private _busy As Boolean
    ''' <summary>
    ''' Makes ApplyWasteRowVisibility grow the layout at most once.
    ''' </summary>
    Private _wasteRowOpen As Boolean
    ''' <summary>
    ''' Whether dbo.TblProgSetting has the MarbleWasteExpenseTreeID column, as probed during load.
    ''' It decides whether the waste field is shown, loaded, validated and written.
    ''' </summary>
    Private _wasteReady As Boolean
    ''' <summary>
    ''' Connection string that the settings row was loaded from. SaveSettings writes only when the
    ''' current connection still matches it.
    ''' </summary>
    Private _loadedConnection As String

    ''' <summary>
    ''' Returns the current company's connection string, or empty when OBJ or its SQLconn is
    ''' missing. Load and save both stop on empty.
    ''' </summary>
    Private ReadOnly Property Connection As String
        Get
            If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
                Return OBJ.SQLconn.ConnectionString
            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' ProcessCmdKey sees keys before the focused editor does, so Escape closes and F10 saves from
    ''' any field. Returning True keeps the key from also reaching the control.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.Close()
            Return True
        ElseIf keyData = Keys.F10 Then
            SaveSettings()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' COL_LENGTH yields NULL when the table or column is absent, so the query returns 1 only when
    ''' the waste column exists. No table, no row or any other value gives False.
    ''' </summary>
    Private Shared Function ProbeWasteColumn(ByVal connectionString As String) As Boolean
        Using table = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'MarbleWasteExpenseTreeID') IS NULL THEN 0 ELSE 1 END AS Ready", 30, connectionString, Nothing)
            Return table IsNot Nothing AndAlso table.Rows.Count = 1 AndAlso Convert.ToDecimal(OBJ.ToDec(table.Rows(0)("Ready"), Nothing)) = 1
        End Using
    End Function

    ''' <summary>
    ''' Shows the waste label, editor and hint, sets the two editor rows to 34 and 24 pixels, and
    ''' grows the group box and the form by 62 pixels. MinimumSize is raised by the same amount so
    ''' the user cannot shrink the form back over the added row.
    ''' </summary>
    Private Sub ApplyWasteRowVisibility()
        If Not _wasteReady OrElse _wasteRowOpen Then Exit Sub
        _wasteRowOpen = True
        Me.WasteAccountLabel.Visible = True
        Me.WasteAccountName.Visible = True
        Me.WasteHintLabel.Visible = True
        Me.Editors.RowStyles(2).Height = 34
        Me.Editors.RowStyles(3).Height = 24
        Me.EditorsGroup.Height += 62
        Dim newClient = New Size(Me.ClientSize.Width, Me.ClientSize.Height + 62)
        Me.MinimumSize = New Size(Me.MinimumSize.Width, Me.MinimumSize.Height + 62)
        Me.ClientSize = newClient
    End Sub

    ''' <summary>
    ''' Only BtnSave is disabled. The F10 path still reaches SaveSettings, which relies on _busy
    ''' instead.
    ''' </summary>
    Private Sub SetBusy(ByVal busy As Boolean)
        _busy = busy
        Me.BtnSave.Enabled = Not busy
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        SaveSettings()
    End Sub

    ''' <summary>
    ''' IDs and the connection string are copied on the UI thread before the first await, so later
    ''' edits to the fields do not change what gets written. Validation, update and read-back each
    ''' run on a pool thread in that order. Each stage exits or throws on failure, and Finally
    ''' always clears the busy state.
    ''' </summary>
    Private Async Sub SaveSettings()
        If _busy Then Exit Sub
        If Not SilaMarbleTools.AllowSettingsManagement() Then
            XtraMessageBox.Show(Me, "عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If _settingsRowID <= 0 Then
            Me.StatusLabel.Text = "لم تُحمَّل الإعدادات بعد. أعد فتح الشاشة."
            Exit Sub
        End If
        ' IDs come from the hidden ID fields that the pickers fill, not from the names. A cleared
        ' field holds "0" and fails the check below.
        Dim expenseTreeID As Long = OBJ.ToDec(Me.ExpenseAccountID.Text, Nothing)
        Dim bookID As Long = OBJ.ToDec(Me.JournalBookID.Text, Nothing)
        ' Without the waste column the value is 0, which passes the @waste=0 branch of the server
        ' check and is never written.
        Dim wasteTreeID As Long = If(_wasteReady, CLng(OBJ.ToDec(Me.WasteAccountID.Text, Nothing)), 0)
        ' The waste account is optional and may be 0, but the expense account and the book are
        ' both required.
        If expenseTreeID <= 0 OrElse bookID <= 0 Then
            XtraMessageBox.Show(Me, "حدد حساب مصروف المصنعيات ودفتر القيود قبل الحفظ.", "إعدادات الرخام", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim connectionString As String = Me.Connection
        ' An empty Connection covers OBJ or SQLconn being missing. A connection other than the one
        ' the row was loaded from means the active company changed.
        If String.IsNullOrEmpty(connectionString) OrElse Not String.Equals(connectionString, _loadedConnection, StringComparison.Ordinal) Then
            Me.StatusLabel.Text = "تغيرت الشركة؛ أغلق الشاشة وافتحها من جديد."
            Exit Sub
        End If
        SetBusy(True)
        Me.StatusLabel.Text = "جارٍ تخزين حسابات الرخام..."
        Try
            ' One query requires three things. The expense account must be a leaf of TblTree,
            ' meaning no row names it as TreeParentID. The book must be a TblSheet row of
            ' DocumentType 11. The waste account must be 0 or also a leaf. Any failure gives a
            ' single 0 and one combined message. The TreeParentID IS NOT NULL filter matters
            ' because NOT IN against a list containing NULL matches nothing.
            Dim valid As Boolean = Await Task.Run(Function()
                Dim parameters = {New SqlParameter("@expense", SqlDbType.BigInt) With {.Value = expenseTreeID},
                                  New SqlParameter("@book", SqlDbType.BigInt) With {.Value = bookID},
                                  New SqlParameter("@waste", SqlDbType.BigInt) With {.Value = wasteTreeID}}
                Using validTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT CASE WHEN EXISTS(SELECT 1 FROM TblTree a WHERE a.TreeID=@expense AND a.TreeID NOT IN(SELECT TreeParentID FROM TblTree WHERE TreeParentID IS NOT NULL)) AND EXISTS(SELECT 1 FROM TblSheet WHERE SheetID=@book AND DocumentType=11) AND (@waste=0 OR EXISTS(SELECT 1 FROM TblTree w WHERE w.TreeID=@waste AND w.TreeID NOT IN(SELECT TreeParentID FROM TblTree WHERE TreeParentID IS NOT NULL))) THEN 1 ELSE 0 END AS Valid",
                                                                                    30, connectionString, parameters)
                    Return validTable IsNot Nothing AndAlso validTable.Rows.Count = 1 AndAlso Convert.ToDecimal(OBJ.ToDec(validTable.Rows(0)("Valid"), Nothing)) = 1
                End Using
            End Function)
            If Not valid Then
                Me.StatusLabel.Text = "حساب المصنعيات وحساب الهدر يجب أن يكونا حسابين فرعيين، ودفتر القيود دفتر قيد مالي. أعد اختيارها."
                XtraMessageBox.Show(Me, "تعذر التحقق من حساب المصنعيات أو حساب الهدر أو دفتر القيود. أعد اختيارها ثم احفظ.", "إعدادات الرخام", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' The update targets only the loaded row, and only while it is still the general row.
            ' The waste column and its parameter are added together only when the column exists.
            ' Any affected count other than 1, such as when the row was deleted or regrouped,
            ' throws into the Catch.
            Await Task.Run(Sub()
                               Using connection = New SqlConnection(connectionString)
                                   connection.Open()
                                   Using command = New SqlCommand("UPDATE TblProgSetting SET MarbleExpenseTreeID=@expense,MarbleJournalSheetID=@book" & If(_wasteReady, ",MarbleWasteExpenseTreeID=@waste ", " ") &
                                                                  "WHERE IDNumber=@id AND ISNULL(ProgGroupNo,0)=0", connection)
                                       command.CommandType = CommandType.Text
                                       If _wasteReady Then command.Parameters.Add("@waste", SqlDbType.BigInt).Value = wasteTreeID
                                       command.Parameters.Add("@expense", SqlDbType.BigInt).Value = expenseTreeID
                                       command.Parameters.Add("@book", SqlDbType.BigInt).Value = bookID
                                       command.Parameters.Add("@id", SqlDbType.BigInt).Value = _settingsRowID
                                       If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("لم يُحدَّث صف الإعدادات العام.")
                                   End Using
                               End Using
                           End Sub)
            ' Reads the row back and compares the stored IDs with what was sent. For example, if
            ' 512 was sent as the expense account but 0 is read back, an exception is thrown
            ' before the runtime settings or the cache are touched. The waste column is selected
            ' and compared only when it exists.
            Dim table = Await Task.Run(Function() VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT TOP(1) SystemEdit_Marble,MarbleExpenseTreeID,MarbleJournalSheetID,MarbleCatalogVersion,MarbleSchemaReady," & If(_wasteReady, "MarbleWasteExpenseTreeID,", "") & "ISNULL(ProgGroupNo,0) AS ProgGroupNo FROM TblProgSetting WHERE IDNumber=@id",
                                                                       30, connectionString, {New SqlParameter("@id", SqlDbType.BigInt) With {.Value = _settingsRowID}}))
            If table Is Nothing OrElse table.Rows.Count <> 1 OrElse CLng(OBJ.ToDec(table.Rows(0)("MarbleExpenseTreeID"), Nothing)) <> expenseTreeID OrElse CLng(OBJ.ToDec(table.Rows(0)("MarbleJournalSheetID"), Nothing)) <> bookID OrElse (_wasteReady AndAlso CLng(OBJ.ToDec(table.Rows(0)("MarbleWasteExpenseTreeID"), Nothing)) <> wasteTreeID) Then Throw New InvalidOperationException("تعذر تأكيد حفظ حسابات الرخام.")
            ' Reached only after the read-back matched, so SilaMarbleRuntime receives the stored
            ' values for this connection rather than the form's.
            SilaMarbleRuntime.CaptureCompanySettings(table.Rows(0), connectionString)
            SilaMarbleCatalogCache.Invalidate(connectionString)
            Me.StatusLabel.Text = "تم تخزين حسابات مصنعيات الرخام."
            XtraMessageBox.Show(Me, "تم تخزين حسابات مصنعيات الرخام.", "إعدادات الرخام", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            SilaMarbleTools.ShowError(Me, ex)
            Me.StatusLabel.Text = "تعذر تخزين حسابات الرخام."
        Finally
            SetBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' The delete button is routed to the Delete branch of KeyDown. Otherwise FrmSearchTree opens
    ''' limited to leaf accounts, the same rule as the server check. A TreeID of 0 leaves the fields
    ''' unchanged.
    ''' </summary>
    Private Sub ExpenseAccountName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ExpenseAccountName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' Marks the press so the Click handler that follows can consume it and not open the
            ' picker.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ExpenseAccountName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            Using pickTreeForm As New FrmSearchTree
                pickTreeForm.SQLConditional = " WHERE a.TreeID NOT IN(SELECT TreeParentID FROM TblTree WHERE TreeParentID IS NOT NULL)"
                pickTreeForm.ChildOnly = False
                pickTreeForm.ShowDialog(Me)
                If pickTreeForm.TreeID <> 0 Then
                    ExpenseAccountID.Text = pickTreeForm.TreeID.ToString(CultureInfo.InvariantCulture)
                    ExpenseAccountName.Text = pickTreeForm.TreeName
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Delete or Backspace clears the choice to ID "0" and an empty name, which SaveSettings
    ''' rejects for this account. Up, Down, or Enter on an empty field opens the picker instead.
    ''' </summary>
    Private Sub ExpenseAccountName_KeyDown(sender As Object, e As KeyEventArgs) Handles ExpenseAccountName.KeyDown
        If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
            ExpenseAccountID.Text = "0"
            ExpenseAccountName.Text = String.Empty
            e.Handled = True
        ElseIf e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Enter AndAlso ExpenseAccountName.Text.Length = 0) Then
            ExpenseAccountName_ButtonClick(sender, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' A click opens the picker only when the editor is not in Standard (typeable) style and the
    ''' click was not a consumed delete press.
    ''' </summary>
    Private Sub ExpenseAccountName_Click(sender As Object, e As EventArgs) Handles ExpenseAccountName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ExpenseAccountName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            ExpenseAccountName_ButtonClick(sender, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the expense picker, for the optional waste account, with the
    ''' same leaf-only filter.
    ''' </summary>
    Private Sub WasteAccountName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles WasteAccountName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            WasteAccountName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            Using pickTreeForm As New FrmSearchTree
                pickTreeForm.SQLConditional = " WHERE a.TreeID NOT IN(SELECT TreeParentID FROM TblTree WHERE TreeParentID IS NOT NULL)"
                pickTreeForm.ChildOnly = False
                pickTreeForm.ShowDialog(Me)
                If pickTreeForm.TreeID <> 0 Then
                    WasteAccountID.Text = pickTreeForm.TreeID.ToString(CultureInfo.InvariantCulture)
                    WasteAccountName.Text = pickTreeForm.TreeName
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Clearing sets ID "0", which saves as no waste account when the column exists.
    ''' </summary>
    Private Sub WasteAccountName_KeyDown(sender As Object, e As KeyEventArgs) Handles WasteAccountName.KeyDown
        If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
            WasteAccountID.Text = "0"
            WasteAccountName.Text = String.Empty
            e.Handled = True
        ElseIf e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Enter AndAlso WasteAccountName.Text.Length = 0) Then
            WasteAccountName_ButtonClick(sender, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Skips a consumed delete press; otherwise a click opens the picker unless the editor allows
    ''' typing.
    ''' </summary>
    Private Sub WasteAccountName_Click(sender As Object, e As EventArgs) Handles WasteAccountName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If WasteAccountName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            WasteAccountName_ButtonClick(sender, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' FrmSearch lists only TblSheet rows of DocumentType 11, matching the server check, with its
    ''' name column relabelled. A ReturnedNo of 0 leaves the fields unchanged.
    ''' </summary>
    Private Sub JournalBookName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles JournalBookName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            JournalBookName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            Using pickBookForm As New FrmSearch()
                pickBookForm.Query = "SELECT SheetID AS i,SheetID AS no,SheetName AS name FROM TblSheet WHERE DocumentType=11"
                pickBookForm.GridView1.Columns.ColumnByName("colName").Caption = "دفتر القيود"
                pickBookForm.ShowDialog(Me)
                If pickBookForm.ReturnedNo <> 0 Then
                    JournalBookID.Text = pickBookForm.ReturnedNo.ToString(CultureInfo.InvariantCulture)
                    JournalBookName.Text = pickBookForm.ReturnedName
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Clearing sets ID "0", which blocks saving until another book is picked.
    ''' </summary>
    Private Sub JournalBookName_KeyDown(sender As Object, e As KeyEventArgs) Handles JournalBookName.KeyDown
        If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
            JournalBookID.Text = "0"
            JournalBookName.Text = String.Empty
            e.Handled = True
        ElseIf e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Enter AndAlso JournalBookName.Text.Length = 0) Then
            JournalBookName_ButtonClick(sender, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Skips a consumed delete press; otherwise a click opens the book picker unless the editor
    ''' allows typing.
    ''' </summary>
    Private Sub JournalBookName_Click(sender As Object, e As EventArgs) Handles JournalBookName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If JournalBookName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            JournalBookName_ButtonClick(sender, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' With no connection this exits silently, leaving _settingsRowID at 0, so saving stays
    ''' refused.
    ''' </summary>
    Private Async Sub MarbleSettingsShown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If String.IsNullOrEmpty(Me.Connection) Then Exit Sub
        SetBusy(True)
        Me.StatusLabel.Text = "جارٍ تحميل حسابات الرخام..."
        Try
            Dim connectionString As String = Me.Connection
            ' The probe and the select run together on a pool thread. The waste column and its
            ' name lookup join the SELECT only when the probe found the column, since naming a
            ' missing column would fail the whole query. Names are built as TreeNum-TreeName for
            ' accounts, and SheetName for DocumentType 11 books only, so a stored ID pointing
            ' elsewhere loads with a blank name.
            Dim table = Await Task.Run(Function()
                                           Dim hasWasteColumn As Boolean = FrmMarbleSettings.ProbeWasteColumn(connectionString)
                                           Dim wasteSelect As String = If(hasWasteColumn, "MarbleWasteExpenseTreeID,(SELECT TOP(1) TreeNum+N'-'+TreeName FROM TblTree WHERE TreeID=p.MarbleWasteExpenseTreeID) AS MarbleWasteTreeName,", "")
                                           ' TOP(1) with ORDER BY IDNumber picks the lowest ID
                                           ' when several general rows exist.
                                           Dim settingsTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT TOP(1) IDNumber," & wasteSelect &
                                              "MarbleExpenseTreeID,MarbleJournalSheetID,(SELECT TOP(1) TreeNum+N'-'+TreeName FROM TblTree WHERE TreeID=p.MarbleExpenseTreeID) AS MarbleExpenseTreeName,(SELECT TOP(1) SheetName FROM TblSheet WHERE SheetID=p.MarbleJournalSheetID AND DocumentType=11) AS MarbleJournalSheetName FROM TblProgSetting p WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber",
                                              30, connectionString, Nothing)
                                           ' Assigned inside the task and read on the UI thread
                                           ' only after the await completes.
                                           Me._wasteReady = hasWasteColumn
                                           Return settingsTable
                                       End Function)
            ' Zero rows leaves _settingsRowID and _loadedConnection unset, so SaveSettings refuses
            ' until the form is reopened.
            If table Is Nothing OrElse table.Rows.Count <> 1 Then
                Me.StatusLabel.Text = "تعذر قراءة صف الإعدادات العام. أعد فتح الشاشة ثم أعد المحاولة."
                Exit Sub
            End If
            Dim row = table.Rows(0)
            ' The row ID and the connection it was read from are what SaveSettings later checks
            ' before writing.
            _settingsRowID = OBJ.ToDec(row("IDNumber"), Nothing)
            _loadedConnection = connectionString
            ExpenseAccountID.Text = CLng(OBJ.ToDec(row("MarbleExpenseTreeID"), Nothing)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            JournalBookID.Text = CLng(OBJ.ToDec(row("MarbleJournalSheetID"), Nothing)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            ExpenseAccountName.Text = If(row.IsNull("MarbleExpenseTreeName"), String.Empty, Convert.ToString(row("MarbleExpenseTreeName")))
            JournalBookName.Text = If(row.IsNull("MarbleJournalSheetName"), String.Empty, Convert.ToString(row("MarbleJournalSheetName")))
            ' Expands the layout only when _wasteReady, and runs before the waste fields are
            ' filled.
            ApplyWasteRowVisibility()
            If _wasteReady Then
                WasteAccountID.Text = CLng(OBJ.ToDec(row("MarbleWasteExpenseTreeID"), Nothing)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                WasteAccountName.Text = If(row.IsNull("MarbleWasteTreeName"), String.Empty, Convert.ToString(row("MarbleWasteTreeName")))
            End If
            Me.StatusLabel.Text = "اختر الحسابين ثم «تخزين». لا تُعتمد فاتورة رخام قبل تحديدهما."
        Catch ex As Exception
            ' If the load query itself failed, _settingsRowID stays 0 and saving is refused until
            ' the form is reopened.
            SilaMarbleTools.ShowError(Me, ex)
            Me.StatusLabel.Text = "تعذر تحميل حسابات الرخام."
        Finally
            SetBusy(False)
        End Try
    End Sub

End Class
