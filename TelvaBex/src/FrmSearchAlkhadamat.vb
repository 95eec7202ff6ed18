' Runs a service picker dialog that loads services from TblItem, lets the user filter and
' multi-select them, and hands the choice back to the caller through Rows, SelectedLines and the
' Selected* properties. The caller sets the mode flags and Selected* values before showing the
' form. Load copies those values into the header editors and calls LoadServices, which binds a
' DataTable through its DefaultView. ApplySearch filters by writing a PickerVisible column that
' the view's RowFilter reads. The HashSet selectedServices holds the selection apart from the
' grid, so it survives filtering; RestoreSelection copies it back to grid rows while the
' synchronizing flag mutes selection events. GridView1_KeyDown is the accept path, and
' PickerClosing wipes every output unless accepted was set.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports System.Data.SqlClient

Public Class FrmSearchAlkhadamat
    Public Property Frm_load As Int64 = 0
    ''' <summary>
    ''' When False and the current user row has IsDoctor = 1, the department and doctor lookups are
    ''' limited to the user's own doctor record.
    ''' </summary>
    Public Property ServiceRequestMode As Boolean = False
    ''' <summary>
    ''' Global mode loads services of every department grouped by department and builds one
    ''' SelectedLines entry per service with its own executor. Department or doctor changes never
    ''' prompt to clear the selection in this mode.
    ''' </summary>
    Public Property GlobalCatalogMode As Boolean = False
    ''' <summary>
    ''' Keeps PickerActions visible even in global mode and switches the header wording to executing
    ''' department and executor.
    ''' </summary>
    Public Property AllowExecutingDepartmentSelection As Boolean = False
    ''' <summary>
    ''' Filled only by the global-mode accept path. It is cleared on Load, on a failed preparation,
    ''' on cancel and by AcceptQuickService.
    ''' </summary>
    Private ReadOnly _SelectedLines As New Generic.List(Of MedicalServiceSelectionLine)
    Public ReadOnly Property SelectedLines As Generic.List(Of MedicalServiceSelectionLine)
        Get
            Return _SelectedLines
        End Get
    End Property
    ''' <summary>
    ''' When True outside global mode and no doctor is set, accepting first asks whether to pick a
    ''' doctor; answering Yes opens the doctor lookup instead of closing.
    ''' </summary>
    Public Property PromptForOptionalDoctor As Boolean = True
    Public Property LaboratoryPickerMode As Boolean = False
    Public Property QuickPickerMode As Boolean = False
    ''' <summary>
    ''' Either picker mode turns on the bilingual DisplayName and SearchText columns, the
    ''' selected-names summary, and Enter-to-toggle in the search box.
    ''' </summary>
    Private ReadOnly Property QuickSearch As Boolean
        Get
            Return LaboratoryPickerMode OrElse QuickPickerMode
        End Get
    End Property
    ''' <summary>
    ''' ItemIDs of the accepted services, in the order of the loaded services table. Nothing means
    ''' nothing was accepted, because Load, Escape and PickerClosing all reset it.
    ''' </summary>
    Public Property Rows As New Collections.ArrayList
    ''' <summary>
    ''' The Selected* values are seeded by the caller, hold the chosen context after acceptance, and
    ''' are reset to "0" or "" when the form closes without acceptance.
    ''' </summary>
    Public Property SelectedEiadaTypeNo As String
    Public Property SelectedEiadaNo As String
    Public Property SelectedDocNo As String

    Public Property SelectedEiadaTypeName As String
    Public Property SelectedEiadaName As String
    Public Property SelectedDocName As String
    ''' <summary>
    ''' Receives the last service SQL built by LoadServices; it is blanked on a load failure or on
    ''' Escape.
    ''' </summary>
    Public Property Query As String
    ''' <summary>
    ''' The selection of record, keyed by ItemID. Grid row selection is rebuilt from it, so items
    ''' hidden by the current filter stay selected.
    ''' </summary>
    Private ReadOnly selectedServices As New HashSet(Of Long)
    ''' <summary>
    ''' Executor chosen per ItemID in global mode; an entry is dropped when its item is deselected
    ''' or the selection is cleared.
    ''' </summary>
    Private ReadOnly selectedDoctors As New Dictionary(Of Long, Tuple(Of Long, String))
    Private services As DataTable
    ''' <summary>
    ''' True while this code itself rebinds, filters or reselects grid rows, so SelectionChanged,
    ''' RowCountChanged and SearchChanged ignore the events that causes.
    ''' </summary>
    Private synchronizing As Boolean
    ''' <summary>
    ''' True until Load has copied the caller's values into the editors, so the TextChanged handlers
    ''' it fires don't reload services or clear the selection.
    ''' </summary>
    Private initializing As Boolean = True
    ''' <summary>
    ''' Set only by the accept paths; PickerClosing uses it to decide whether the outputs are kept.
    ''' </summary>
    Private accepted As Boolean
    ''' <summary>
    ''' Gates acceptance and the Add button; it is False while loading, after a failed load, or when
    ''' no department is chosen.
    ''' </summary>
    Private loadedSuccessfully As Boolean
    ''' <summary>
    ''' Snapshot of the caller's department and doctor taken on Load. In global mode, services of
    ''' this department default to this doctor as executor.
    ''' </summary>
    Private requesterClinicNo As Long
    Private requesterDocNo As Long
    Private requesterDocName As String = ""
    ''' <summary>
    ''' Global mode only: 0 shows every department, and any other value limits ApplySearch to that
    ''' EiadaNo.
    ''' </summary>
    Private departmentFilterNo As Long

    ''' <summary>
    ''' Accepts one service without using the grid: it sets Rows to that single ItemID and
    ''' normalises the Selected* numbers through OBJ.ToDec, treating Nothing as "". The form is not
    ''' closed here, but accepted is set, so PickerClosing keeps these outputs. Global mode and
    ''' non-positive ids are rejected with an exception.
    ''' </summary>
    Friend Sub AcceptQuickService(itemId As Long)
        If itemId <= 0 OrElse GlobalCatalogMode Then Throw New ArgumentException("خدمة غير صالحة.")
        SelectedLines.Clear()
        Rows = New Collections.ArrayList From {itemId}
        SelectedEiadaTypeNo = Convert.ToString(OBJ.ToDec(If(SelectedEiadaTypeNo, ""), Nothing))
        SelectedEiadaNo = Convert.ToString(OBJ.ToDec(If(SelectedEiadaNo, ""), Nothing))
        SelectedDocNo = Convert.ToString(OBJ.ToDec(If(SelectedDocNo, ""), Nothing))
        If String.IsNullOrWhiteSpace(SelectedDocName) Then SelectedDocName = "بدون"
        accepted = True
    End Sub

    ''' <summary>
    ''' Order matters here. Setting EiadaTypeNo fires EiadaTypeNo_TextChanged, which blanks the
    ''' department and doctor editors, and setting EiadaNo blanks the doctor editors. So type, then
    ''' department, then doctor must be written in this sequence, or later values get wiped.
    ''' </summary>
    Private Sub FrmSearchAlkhadamat_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Rows = Nothing
        SelectedLines.Clear()
        EiadaTypeNo.Text = SelectedEiadaTypeNo
        EiadaNo.Text = SelectedEiadaNo
        DocNo.Text = SelectedDocNo
        EiadaTypeName.Text = SelectedEiadaTypeName
        EiadaName.Text = SelectedEiadaName
        DocName.Text = SelectedDocName
        ' The requester snapshot is read from the properties rather than the editors, so later
        ' header edits in global mode don't change the default executor.
        requesterClinicNo = OBJ.ToDec(SelectedEiadaNo, Nothing)
        requesterDocNo = OBJ.ToDec(SelectedDocNo, Nothing)
        requesterDocName = If(requesterDocNo > 0, (If(SelectedDocName, "")).Trim(), "")
        departmentFilterNo = 0
        ' Cleared before LoadServices so the TextChanged and selection handlers react normally
        ' from here on.
        initializing = False
        ' Shrinks the form to fit the working area of the owner's screen, or of its own screen
        ' when there is no owner; it never enlarges it.
        With Screen.FromControl(If(Me.Owner, Me)).WorkingArea
            Me.Size = New Size(Math.Min(Me.Width, .Width), Math.Min(Me.Height, .Height))
        End With
        ' The action buttons are hidden only in global mode without executing-department
        ' selection; the context label then takes the freed third column.
        PickerActions.Visible = AllowExecutingDepartmentSelection OrElse Not GlobalCatalogMode
        HeaderLayout.SetColumnSpan(ContextLabel, If(PickerActions.Visible, 2, 3))
        UpdateContextHeader()
        LoadServices()
        ServiceSearch.Select()
    End Sub

    ''' <summary>
    ''' Rebuilds the context label from the requester snapshot in global mode, or from the header
    ''' editors otherwise. Any editor DocNo that is not positive shows a placeholder instead of a
    ''' name.
    ''' </summary>
    Private Sub UpdateContextHeader()
        Dim departmentName = If(EiadaName.Text.Trim.Length > 0, EiadaName.Text.Trim, "لم يُحدد قسم منفذ")
        ' The global branch returns early, so its explanatory tooltip is not overwritten by the
        ' label text at the end.
        If GlobalCatalogMode Then
            Dim viewedDepartment = If(requesterClinicNo > 0 AndAlso EiadaName.Text.Trim.Length > 0,
                                      EiadaName.Text.Trim, "كل الأقسام")
            Dim executor = If(requesterDocNo > 0 AndAlso requesterDocName <> "",
                              requesterDocName, "بدون منفذ")
            ContextLabel.Text = "قسم الطبيب: " & viewedDepartment & "   |   منفذ خدمات قسمه: " & executor
            ContextLabel.ToolTip = "تظهر خدمات كل الأقسام؛ خدمات قسم الطبيب تأخذه منفذاً، وخدمات الأقسام الأخرى بدون منفذ إلا إذا اخترته."
            ' The button names the action the next click performs: with a filter active, a click
            ' shows all departments again.
            BtnChooseDepartment.Text = If(departmentFilterNo > 0, "كل الأقسام", "القسم المنفذ")
            BtnChooseDepartment.ToolTip = If(departmentFilterNo > 0,
                                             "إظهار خدمات كل الأقسام",
                                             "عرض خدمات قسم واحد فقط")
            Return
        End If
        If AllowExecutingDepartmentSelection Then
            Dim executor = If(OBJ.ToDec(DocNo.Text, Nothing) > 0, DocName.Text.Trim, "بدون منفذ محدد")
            ContextLabel.Text = "القسم المنفذ: " & departmentName & "   |   المنفذ: " & executor
        Else
            Dim doctorName = If(OBJ.ToDec(DocNo.Text, Nothing) > 0, DocName.Text.Trim, "بدون")
            ContextLabel.Text = "القسم: " & departmentName & "   |   الطبيب: " & doctorName
            BtnChooseDepartment.Text = "القسم"
            BtnChooseDepartment.ToolTip = "تغيير القسم الذي تُضاف خدماته إلى الفاتورة"
            BtnChooseDoctor.Text = "الطبيب"
            BtnChooseDoctor.ToolTip = "اختيار طبيب هذا القسم لهذه الخدمات"
        End If
        ContextLabel.ToolTip = ContextLabel.Text
    End Sub

    ''' <summary>
    ''' In global mode this toggles the department filter and re-filters the loaded catalog without
    ''' reloading. In other modes it picks a new department, asks before discarding a selection,
    ''' reads that department's type from the database, and writes the editors so their TextChanged
    ''' handlers clear the doctor and reload services.
    ''' </summary>
    Private Sub ChooseDepartmentClick(sender As Object, e As EventArgs) Handles BtnChooseDepartment.Click
        If Not PickerActions.Visible Then Return
        If GlobalCatalogMode Then
            If departmentFilterNo > 0 Then
                departmentFilterNo = 0
            Else
                Using frm As New FrmSearch
                    frm.Query = "SELECT e.EiadaNo AS i,e.EiadaNo AS no,t.EiadaTypeName + N' / ' + e.EiadaName AS name " &
                                "FROM dbo.TblEiada e JOIN dbo.TblEiadaType t ON t.EiadaTypeNo=e.EiadaTypeNo " &
                                "WHERE ISNULL(e.Del,0)<>1 AND ISNULL(t.Del,0)<>1"
                    frm.GridView1.Columns.ColumnByName("colName").Caption = "القسم المنفذ"
                    frm.ShowDialog(Me)
                    ' A cancelled lookup leaves the filter and the grid unchanged.
                    If frm.ReturnedNo <= 0 Then Return
                    departmentFilterNo = frm.ReturnedNo
                End Using
            End If
            UpdateContextHeader()
            ApplySearch()
            Return
        End If
        Using frm As New FrmSearch
            frm.Query = "SELECT e.EiadaNo AS i,e.EiadaNo AS no,t.EiadaTypeName + N' / ' + e.EiadaName AS name " &
                        "FROM dbo.TblEiada e JOIN dbo.TblEiadaType t ON t.EiadaTypeNo=e.EiadaTypeNo " &
                        "WHERE ISNULL(e.Del,0)<>1 AND ISNULL(t.Del,0)<>1"
            frm.GridView1.Columns.ColumnByName("colName").Caption = If(AllowExecutingDepartmentSelection, "القسم المنفذ", "القسم")
            frm.ShowDialog(Me)
            ' Re-picking the current department is a no-op, so the selection is not cleared.
            If frm.ReturnedNo <= 0 OrElse CLng(OBJ.ToDec(EiadaNo.Text, Nothing)) = frm.ReturnedNo Then Return
            If Not ConfirmContextChange() Then Return
            Using cn As New SqlConnection(OBJ.SQLconn.ConnectionString)
                cn.Open()
                Using cm As New SqlCommand("SELECT e.EiadaTypeNo,t.EiadaTypeName,e.EiadaName " &
                                           "FROM dbo.TblEiada e JOIN dbo.TblEiadaType t ON t.EiadaTypeNo=e.EiadaTypeNo " &
                                           "WHERE e.EiadaNo=@clinic AND ISNULL(e.Del,0)<>1 AND ISNULL(t.Del,0)<>1", cn)
                    cm.Parameters.Add("@clinic", SqlDbType.BigInt).Value = frm.ReturnedNo
                    Using reader = cm.ExecuteReader
                        ' If the department row is no longer readable as non-deleted, the editors
                        ' are left untouched.
                        If Not reader.Read Then Return
                        ' EiadaNo is written last: the type change blanks the department fields,
                        ' and the EiadaNo change then clears the doctor, refreshes the header and
                        ' calls LoadServices for the new department.
                        EiadaTypeNo.Text = Convert.ToString(reader("EiadaTypeNo"), Globalization.CultureInfo.InvariantCulture)
                        EiadaTypeName.Text = Convert.ToString(reader("EiadaTypeName"))
                        EiadaName.Text = Convert.ToString(reader("EiadaName"))
                        EiadaNo.Text = frm.ReturnedNo.ToString(Globalization.CultureInfo.InvariantCulture)
                    End Using
                End Using
            End Using
            UpdateContextHeader()
        End Using
    End Sub

    Private Sub ChooseDoctorClick(sender As Object, e As EventArgs) Handles BtnChooseDoctor.Click
        ' Runs only when the action buttons are shown and, outside global mode, a positive
        ' department number is set.
        If PickerActions.Visible AndAlso (GlobalCatalogMode OrElse Not OBJ.ToDec(EiadaNo.Text, Nothing) <= 0) Then
            DocName_ButtonClick(Nothing, Nothing)
            UpdateContextHeader()
        End If
    End Sub

    ''' <summary>
    ''' The delete button is routed through the KeyDown handler with Delete, so clearing follows the
    ''' same confirmation rule. MarkDeleteButtonClick lets the Click that follows be swallowed by
    ''' ConsumeDeleteButtonClick. Otherwise a type lookup opens; choosing the current type or
    ''' cancelling changes nothing.
    ''' </summary>
    Private Sub EiadaTypeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Using frm As New FrmSearch
        frm.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType WHERE ISNULL(Del,0)<>1"
        frm.GridView1.Columns.ColumnByName("colName").Caption = "نـوع الـقـسـم"
        frm.ShowDialog()
        If frm.ReturnedNo = 0 OrElse OBJ.ToDec(EiadaTypeNo.Text, Nothing) = frm.ReturnedNo Then Exit Sub
        If Not ConfirmContextChange() Then Exit Sub
        ' Changing the type number blanks the department and doctor editors through
        ' EiadaTypeNo_TextChanged.
        EiadaTypeNo.Text = frm.ReturnedNo
        EiadaTypeName.Text = frm.ReturnedName
        End Using
    End Sub
    Private Sub EiadaTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaTypeName.KeyDown
        ' Enter on an empty editor, Up or Down opens the lookup. Back or Delete clears the value
        ' only when the editor is not in Standard text style and the user agrees to drop the
        ' selection.
        If (e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso
               EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard AndAlso ConfirmContextChange() Then
            EiadaTypeName.Text = ""
            EiadaTypeNo.Text = ""
        End If
    End Sub
    Private Sub EiadaTypeName_Click(sender As Object, e As EventArgs) Handles EiadaTypeName.Click
        ' A click on a non-typing editor opens the lookup, unless the click was the delete button
        ' already handled.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then EiadaTypeName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Not guarded by initializing, which is why Load writes the type before the other header
    ''' values.
    ''' </summary>
    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        EiadaNo.Text = ""
        EiadaName.Text = ""
        DocNo.Text = ""
        DocName.Text = ""
    End Sub

    ''' <summary>
    ''' Needs a nonzero type. Doctor users outside ServiceRequestMode get the departments linked to
    ''' their own doctor record, whatever the type; everyone else gets the departments of the chosen
    ''' type.
    ''' </summary>
    Private Sub EiadaName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If OBJ.ToDec(EiadaTypeNo.Text, Nothing) <> 0 Then
            Using frm As New FrmSearch
            Dim Qeury As String
            Dim Criteria As String = "WHERE ISNULL(Del,0)<>1 "
            Qeury = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada "
            If Not ServiceRequestMode AndAlso Not IsNothing(UserDr) AndAlso UserDr("IsDoctor") = 1 Then
                frm.Query = Qeury & Criteria & "AND EiadaNo IN (SELECT EiadaNo FROM TblDocEiada WHERE ISNULL(Del,0)<>1 AND DocNo=(SELECT TOP(1) DocNo FROM TblUser WHERE UserNo=" & User & "))"
            Else
                frm.Query = Qeury & Criteria & "AND EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text, Nothing)
            End If
            frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
            frm.ShowDialog()
            If frm.ReturnedNo = 0 Then Exit Sub
            ' Re-picking the same department retries LoadServices if the previous load failed,
            ' which is the retry the failure message points to.
            If OBJ.ToDec(EiadaNo.Text, Nothing) = frm.ReturnedNo Then
                If Not loadedSuccessfully Then LoadServices()
                Exit Sub
            End If
            If Not ConfirmContextChange() Then Exit Sub
            ' Setting EiadaNo fires EiadaNo_TextChanged, which clears the doctor and reloads
            ' services.
            EiadaNo.Text = frm.ReturnedNo
            EiadaName.Text = frm.ReturnedName
            End Using
        End If
    End Sub
    Private Sub EiadaName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaName.KeyDown
        ' Same key rules as the type editor: Enter on empty, Up or Down opens the lookup, and Back
        ' or Delete clears after confirmation.
        If (e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso
               EiadaName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard AndAlso ConfirmContextChange() Then
            EiadaName.Text = ""
            EiadaNo.Text = ""
        End If
    End Sub
    Private Sub EiadaName_Click(sender As Object, e As EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then EiadaName_ButtonClick(Nothing, Nothing)
    End Sub
    Private Sub EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged
        ' After Load in global mode the catalog is not tied to the editor department, so a change
        ' here is ignored. During Load it only blanks the doctor fields, and Load then fills them
        ' again.
        If GlobalCatalogMode AndAlso Not initializing Then Return
        ' Blanking DocNo fires DoctorChanged, which outside global mode also clears the selection.
        DocNo.Text = ""
        DocName.Text = ""
        If Not initializing Then UpdateContextHeader()
        If Not initializing Then LoadServices()
    End Sub

    ''' <summary>
    ''' In global mode this assigns an executor per department: the focused row's EiadaNo picks the
    ''' department, at least one selected service must belong to it, and the chosen doctor is stored
    ''' for every selected service of that department. Example: items 10 and 11 selected in
    ''' department 5 and item 20 in department 7, focus on 10, doctor 3 chosen; then 10 and 11 map
    ''' to doctor 3, and 20 keeps the default. Services selected later get no entry until chosen
    ''' again.
    ''' </summary>
    Private Sub DocName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DocName.ButtonClick
        If GlobalCatalogMode Then
            Dim clinicNo As Long
            Dim clinicDrAps As DataRow = GridView1.GetFocusedDataRow()
            If clinicDrAps Is Nothing Then
                XtraMessageBox.Show(Me, "حدد خدمة داخل القسم أولًا، ثم اختر الطبيب المرتبط بخدمات هذا القسم.",
                                    "تحديد الطبيب", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            clinicNo = CLng(clinicDrAps("EiadaNo"))
            If Not services.AsEnumerable().Any(Function(row) CLng(row("EiadaNo")) = clinicNo AndAlso selectedServices.Contains(CLng(row("ItemID")))) Then
                XtraMessageBox.Show(Me, "حدد خدمة واحدة على الأقل من هذا القسم، ثم اختر منفذها.",
                                    "تحديد المنفذ", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Using frm As New FrmSearch
                frm.Query = "SELECT a.DocNo AS i,a.DocNo AS no,d.DocName AS name " &
                            "FROM dbo.TblDocEiada a JOIN dbo.TblDoctor d ON d.DocNo=a.DocNo " &
                            "WHERE a.EiadaNo=" & clinicNo.ToString(Globalization.CultureInfo.InvariantCulture) &
                            " AND ISNULL(a.Del,0)<>1 AND ISNULL(d.Del,0)<>1 " &
                            "AND (ISNULL(d.PriceNo,0)>0 OR ISNULL(d.PriceExamNo,0)>0)"
                frm.ShowDialog(Me)
                If frm.ReturnedNo <= 0 Then Return
                For Each row As DataRow In services.Rows
                    Dim itemId = CLng(row("ItemID"))
                    If CLng(row("EiadaNo")) = clinicNo AndAlso selectedServices.Contains(itemId) Then selectedDoctors(itemId) = Tuple.Create(frm.ReturnedNo, frm.ReturnedName)
                Next
                WorkflowGuidance.Text = "المنفذ لخدمات " & Convert.ToString(clinicDrAps("EiadaName")) & ": " & frm.ReturnedName
                WorkflowGuidance.Visible = True
            End Using
            Return
        End If

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If OBJ.ToDec(EiadaNo.Text, Nothing) = 0 Then Exit Sub
        ' Counts every linked doctor first, so an empty priced list can be explained: none linked,
        ' or for example two linked but neither having PriceNo or PriceExamNo.
        Dim doctorCheckQuery = "SELECT COUNT(*) AS n FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo=b.DocNo" &
            " WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND a.EiadaNo=" & OBJ.ToDec(EiadaNo.Text, Nothing)
        Dim linkedDoctors = OBJ.ToDec(OBJ.GetValue(doctorCheckQuery, "n"), Nothing)
        If OBJ.ToDec(OBJ.GetValue(doctorCheckQuery & " AND (ISNULL(b.PriceNo,0)>0 OR ISNULL(b.PriceExamNo,0)>0)", "n"), Nothing) = 0 Then
            If linkedDoctors = 0 Then
                XtraMessageBox.Show(Me, "لا يوجد طبيب مرتبط بهذا القسم." & vbCrLf &
                                    "اربط الطبيب بالقسم من شاشة «الأطباء والأقسام» ثم أعد المحاولة.",
                                    "اختيار الطبيب", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                XtraMessageBox.Show(Me, "يوجد " & linkedDoctors & " طبيب مرتبط بهذا القسم لكن بلا فئة سعرية ولا قائمة أسعار، لذلك لا يظهر هنا." & vbCrLf &
                                    "حدد الفئة السعرية أو قائمة الأسعار من بطاقة الطبيب ثم أعد المحاولة.",
                                    "اختيار الطبيب", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Exit Sub
        End If
        Using frm2 As New FrmSearch
        Dim query = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo "
        Dim criteria = "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND (ISNULL(b.PriceNo,0)>0 OR ISNULL(b.PriceExamNo,0)>0) AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing)
        ' Doctor users outside ServiceRequestMode can pick only their own doctor record.
        If Not ServiceRequestMode AndAlso Not IsNothing(UserDr) AndAlso UserDr("IsDoctor") = 1 Then
            frm2.Query = query & criteria & "  AND a.DocNo =(SELECT TOP(1) DocNo FROM TblUser WHERE UserNo=" & User & ")"
        Else
            frm2.Query = query & criteria
        End If
        frm2.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـطـبـيـب"
        frm2.ShowDialog()
        ' Cancelling, picking the current doctor, or declining to drop the selection leaves the
        ' doctor unchanged. Setting DocNo fires DoctorChanged.
        If frm2.ReturnedNo = 0 OrElse OBJ.ToDec(DocNo.Text, Nothing) = frm2.ReturnedNo OrElse Not ConfirmContextChange() Then Exit Sub
        DocNo.Text = frm2.ReturnedNo
        DocName.Text = frm2.ReturnedName
        GridControl1.Select()
        End Using
    End Sub
    Private Sub DocName_KeyDown(sender As Object, e As KeyEventArgs) Handles DocName.KeyDown
        ' Same key rules as the other header editors, applied to the doctor fields.
        If (e.KeyCode = Keys.Enter And DocName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso
               DocName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard AndAlso ConfirmContextChange() Then
            DocName.Text = ""
            DocNo.Text = ""
        End If
    End Sub
    Private Sub DocName_Click(sender As Object, e As EventArgs) Handles DocName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If DocName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then DocName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The accept path, also reached with Nothing arguments from a double click and from the Add
    ''' button. Selected grid rows are merged into selectedServices; if the set is empty, the
    ''' focused row is used. Rows and, in global mode, SelectedLines are then built, the header
    ''' outputs are derived, and the form closes with accepted set.
    ''' </summary>
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            ' A pending debounced search is applied first, so the grid selection matches the text
            ' currently typed.
            If SearchDelay.Enabled Then ApplySearch()
            If Not loadedSuccessfully Then Exit Sub
            For Each rowHandle In GridView1.GetSelectedRows()
                If GridView1.IsDataRow(rowHandle) Then
                    Dim itemId As Long = OBJ.ToDec(GridView1.GetRowCellValue(rowHandle, colItemID), Nothing)
                    If itemId > 0 Then selectedServices.Add(itemId)
                End If
            Next
            ' Remembers the focused item added only as a fallback, so answering Yes to the doctor
            ' prompt can undo it without touching items the user selected.
            Dim fallbackItemId As Long = 0
            If selectedServices.Count = 0 Then
                If Not GridView1.IsDataRow(GridView1.FocusedRowHandle) Then Exit Sub
                Dim itemId As Long = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing)
                If itemId <= 0 Then Exit Sub
                selectedServices.Add(itemId)
                fallbackItemId = itemId
            End If
            If Not GlobalCatalogMode AndAlso PromptForOptionalDoctor AndAlso OBJ.ToDec(DocNo.Text, Nothing) = 0 Then
                If XtraMessageBox.Show("هل تريد إختيار طبيب أولاً ؟", "الـخـدمـات", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    If fallbackItemId > 0 Then selectedServices.Remove(fallbackItemId)
                    DocName_ButtonClick(Nothing, Nothing)
                    Exit Sub
                End If
            End If
            Rows = New Collections.ArrayList
            ' Walking services.Rows rather than the set keeps the loaded ORDER BY order. Any
            ' selected ItemID missing from the current table makes the counts differ below.
            For Each row As DataRow In services.Rows
                Dim itemId As Long = CLng(row("ItemID"))
                If selectedServices.Contains(itemId) Then
                    Rows.Add(itemId)
                    If GlobalCatalogMode Then
                        Dim clinicNo As Long = CLng(row("EiadaNo"))
                        Dim executor As Tuple(Of Long, String) = Nothing
                        selectedDoctors.TryGetValue(itemId, executor)
                        ' Executor resolution: an explicit per-item choice first; otherwise the
                        ' requester doctor when the service is in the requester's department;
                        ' otherwise 0. Example: requester department 5 and doctor 9; an unassigned
                        ' item in department 5 gets DocNo 9 and requesterDocName, and one in
                        ' department 7 gets 0 and the placeholder name.
                        Dim executorNo = If(executor IsNot Nothing, executor.Item1,
                                            If(clinicNo = requesterClinicNo, requesterDocNo, 0))
                        SelectedLines.Add(New MedicalServiceSelectionLine With {
                            .ItemID = itemId,
                            .EiadaNo = clinicNo,
                            .EiadaTypeNo = CLng(row("EiadaTypeNo")),
                            .DocNo = executorNo,
                            .EiadaTypeName = Convert.ToString(row("EiadaTypeName")),
                            .EiadaName = Convert.ToString(row("EiadaName")),
                            .DocName = If(executor IsNot Nothing, executor.Item2,
                                          If(executorNo > 0, requesterDocName, "بدون"))
                        })
                    End If
                End If
            Next
            ' All or nothing: if any selected service could not be matched, nothing is returned
            ' and the selection is cleared.
            If Rows.Count <> selectedServices.Count Then
                Rows = Nothing
                SelectedLines.Clear()
                ClearSelection()
                XtraMessageBox.Show(Me, "تعذر تجهيز جميع الخدمات المحددة. أعد تحديدها ثم حاول مجدداً؛ لم تُضف أي خدمة.", "اختيار الخدمات",
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If Rows.Count = 0 Then Exit Sub
            ' Outside global mode the editor numbers are returned, normalised through OBJ.ToDec.
            ' In global mode a field carries the shared value only when every line agrees,
            ' otherwise "0". Example: lines in departments 5 and 7 give SelectedEiadaNo "0".
            SelectedEiadaTypeNo = If(Not GlobalCatalogMode, Convert.ToString(OBJ.ToDec(EiadaTypeNo.Text, Nothing)),
                                     If(SelectedLines.Select(Function(line) line.EiadaTypeNo).Distinct().Count() = 1,
                                        SelectedLines(0).EiadaTypeNo.ToString(Globalization.CultureInfo.InvariantCulture), "0"))
            SelectedEiadaNo = If(Not GlobalCatalogMode, Convert.ToString(OBJ.ToDec(EiadaNo.Text, Nothing)),
                                 If(SelectedLines.Select(Function(line) line.EiadaNo).Distinct().Count() = 1,
                                    SelectedLines(0).EiadaNo.ToString(Globalization.CultureInfo.InvariantCulture), "0"))
            SelectedDocNo = If(Not GlobalCatalogMode, Convert.ToString(OBJ.ToDec(DocNo.Text, Nothing)),
                               If(SelectedLines.Select(Function(line) line.DocNo).Distinct().Count() = 1,
                                  SelectedLines(0).DocNo.ToString(Globalization.CultureInfo.InvariantCulture), "0"))
            ' When a global aggregate came out "0", the name falls back to the header editor text
            ' rather than to a line's name.
            SelectedEiadaTypeName = If(Not GlobalCatalogMode OrElse SelectedEiadaTypeNo = "0", EiadaTypeName.Text, SelectedLines(0).EiadaTypeName)
            SelectedEiadaName = If(Not GlobalCatalogMode OrElse SelectedEiadaNo = "0", EiadaName.Text, SelectedLines(0).EiadaName)
            If GlobalCatalogMode Then
                SelectedDocName = If(SelectedDocNo <> "0", SelectedLines(0).DocName, "بدون")
            Else
                SelectedDocName = If(DocName.Text.Trim <> "", DocName.Text, "بدون")
            End If
            accepted = True
            ' Marks the Enter key handled so it is not processed again by the grid as the form
            ' closes.
            If e IsNot Nothing Then
                e.Handled = True
                e.SuppressKeyPress = True
            End If
            Me.Close()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Double clicks on headers or empty space are ignored; arguments that carry no mouse position
    ''' skip the hit test.
    ''' </summary>
    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Dim mouseArgs = TryCast(e, MouseEventArgs)
        If mouseArgs IsNot Nothing Then
            Dim hit = GridView1.CalcHitInfo(mouseArgs.Location)
            If Not hit.InRow AndAlso Not hit.InRowCell Then Exit Sub
        End If
        If GridView1.IsDataRow(GridView1.FocusedRowHandle) Then GridView1_KeyDown(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A change to one row updates the set for that ItemID only; any other change, such as
    ''' select-all, rescans every data row in the grid. Deselecting also drops the item's executor.
    ''' With SelectedOnly checked, the debounce timer is restarted so deselected rows drop out of
    ''' view.
    ''' </summary>
    Private Sub GridView1_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles GridView1.SelectionChanged
        If synchronizing OrElse initializing Then Exit Sub
        If e IsNot Nothing AndAlso e.ControllerRow >= 0 AndAlso GridView1.IsDataRow(e.ControllerRow) Then
            Dim itemId As Long = OBJ.ToDec(GridView1.GetRowCellValue(e.ControllerRow, colItemID), Nothing)
            If itemId > 0 Then
                If GridView1.IsRowSelected(e.ControllerRow) Then
                    selectedServices.Add(itemId)
                Else
                    selectedServices.Remove(itemId)
                    selectedDoctors.Remove(itemId)
                End If
            End If
            UpdateSelectionCount()
            If SelectedOnly.Checked Then
                SearchDelay.Stop()
                SearchDelay.Start()
            End If
            Exit Sub
        End If
        ' The rescan covers only rows currently in the grid, so items hidden by the filter keep
        ' their selection.
        For handle As Integer = 0 To GridView1.DataRowCount - 1
            If GridView1.IsDataRow(handle) Then
                Dim itemId As Long = OBJ.ToDec(GridView1.GetRowCellValue(handle, colItemID), Nothing)
                If GridView1.IsRowSelected(handle) Then
                    selectedServices.Add(itemId)
                Else
                    selectedServices.Remove(itemId)
                    selectedDoctors.Remove(itemId)
                End If
            End If
        Next
        UpdateSelectionCount()
        If SelectedOnly.Checked Then
            SearchDelay.Stop()
            SearchDelay.Start()
        End If
    End Sub

    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        ' Rebinding or filtering can drop or shift grid selection, so it is reapplied from the
        ' set.
        If Not synchronizing AndAlso Not initializing Then RestoreSelection()
    End Sub

    Private Sub FrmSearchAlkhadamat_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Up or Down in the search box moves focus to the grid.
        If (e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down) AndAlso ServiceSearch.ContainsFocus Then
            GridControl1.Select()
            Exit Sub
        End If
        If e.KeyCode = Keys.Escape Then
            Query = ""
            Rows = Nothing
            ' Integer zero assigned to these String properties becomes "0". accepted stays False,
            ' so PickerClosing also resets the outputs.
            SelectedEiadaTypeNo = 0
            SelectedEiadaNo = 0
            SelectedDocNo = 0
            SelectedEiadaTypeName = ""
            SelectedEiadaName = ""
            SelectedDocName = ""
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns whether the caller may change the department or doctor. Global mode and an empty
    ''' selection pass without asking. Otherwise the user is asked, with No as the default, and the
    ''' selection is cleared on Yes.
    ''' </summary>
    Private Function ConfirmContextChange() As Boolean
        If GlobalCatalogMode Then Return True
        If selectedServices.Count = 0 Then Return True
        If XtraMessageBox.Show(Me, "تغيير القسم أو الطبيب يمسح الخدمات المحددة. هل تريد المتابعة؟",
                               "اختيار الخدمات", MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                               MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return False
        ClearSelection()
        Return True
    End Function

    ''' <summary>
    ''' Reloads the service table for the current mode. Outside global mode the selection is cleared
    ''' first, since it belongs to the old department; in global mode it is kept and reapplied after
    ''' binding. Clearing the search text and SelectedOnly while synchronizing is True keeps
    ''' SearchChanged from firing. With no department the method exits early, and the Finally block
    ''' still runs.
    ''' </summary>
    Private Sub LoadServices()
        SearchDelay.Stop()
        synchronizing = True
        loadedSuccessfully = False
        Try
            If Not GlobalCatalogMode Then selectedServices.Clear()
            GridControl1.DataSource = Nothing
            services = Nothing
            ServiceSearch.Text = ""
            SelectedOnly.Checked = False
            If Not GlobalCatalogMode AndAlso OBJ.ToDec(EiadaNo.Text, Nothing) <= 0 Then
                WorkflowGuidance.Text = If(AllowExecutingDepartmentSelection,
                                           "اختر القسم المنفذ لعرض خدماته.",
                                           "اختر القسم في الفاتورة أولاً.")
                Exit Sub
            End If
            Using connection As New SqlConnection(OBJ.SQLconn.ConnectionString)
                connection.Open()
                Dim hasItemCode As Boolean
                ' COL_LENGTH tells whether TblItem has an ItemCode column; when it lacks one, a
                ' typed NULL ItemCode is selected, so later code can read the column either way.
                Using codeCommand As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.TblItem','ItemCode') IS NULL THEN 0 ELSE 1 END", connection)
                    hasItemCode = Convert.ToInt32(codeCommand.ExecuteScalar()) = 1
                End Using
                If GlobalCatalogMode Then
                    ' The global query also flags items mapped in TblHospitalTemplateMap as
                    ' TemplateOwned, which MedicalServiceDisplayPolicy uses together with the
                    ' names, type name and LabMahlolNo to choose DisplayName.
                    Query = "SELECT i.ItemID,i.ExamNo,i.ItemName,i.ItemSecondName,i.LabMahlolNo,i.EiadaNo,e.EiadaTypeNo,e.EiadaName,t.EiadaTypeName," &
                        If(hasItemCode, "i.ItemCode", "CAST(NULL AS nvarchar(50)) AS ItemCode") &
                        ",CASE WHEN EXISTS(SELECT 1 FROM dbo.TblHospitalTemplateMap m WHERE m.EntityType=N'Item' AND m.TargetID=i.ItemID AND ISNULL(m.Del,0)<>1) THEN 1 ELSE 0 END AS TemplateOwned" &
                        " FROM dbo.TblItem i JOIN dbo.TblEiada e ON e.EiadaNo=i.EiadaNo" &
                        " JOIN dbo.TblEiadaType t ON t.EiadaTypeNo=e.EiadaTypeNo" &
                        " WHERE ISNULL(i.Del,0)<>1 AND ISNULL(e.Del,0)<>1 AND ISNULL(t.Del,0)<>1" &
                        " ORDER BY t.EiadaTypeName,e.EiadaName,i.ExamNo,i.ItemID"
                Else
                    Query = "SELECT ItemID,ExamNo,ItemName,ISNULL(ItemSecondName,N'') ItemSecondName," &
                        If(hasItemCode, "ItemCode", "CAST(NULL AS nvarchar(50)) AS ItemCode") &
                        " FROM dbo.TblItem WHERE EiadaNo=@clinic AND ISNULL(Del,0)<>1 ORDER BY ExamNo,ItemName,ItemID"
                End If
                Using command As New SqlCommand(Query, connection)
                    If Not GlobalCatalogMode Then
                        command.Parameters.Add("@clinic", SqlDbType.BigInt).Value = CLng(OBJ.ToDec(EiadaNo.Text, Nothing))
                    End If
                    Dim serviceSet As New DataTable
                    Using adapter As New SqlDataAdapter(command)
                        adapter.Fill(serviceSet)
                    End Using
                    If GlobalCatalogMode Then
                        serviceSet.Columns.Add("DisplayName", GetType(String))
                        For Each catalogRow As DataRow In serviceSet.Rows
                            catalogRow("DisplayName") = MedicalServiceDisplayPolicy.ResolveDisplayName(
                                Convert.ToString(catalogRow("ItemName")), Convert.ToString(catalogRow("ItemSecondName")),
                                Convert.ToString(catalogRow("EiadaTypeName")), CLng(OBJ.ToDec(catalogRow("LabMahlolNo"), Nothing)),
                                Convert.ToInt32(catalogRow("TemplateOwned")) = 1)
                        Next
                        colItemName.FieldName = "DisplayName"
                        ' The grid is regrouped by department name, with the type column hidden
                        ' and the group panel off.
                        colEiadaTypeName.GroupIndex = -1
                        colEiadaTypeName.Visible = False
                        colEiadaName.Visible = True
                        colEiadaName.GroupIndex = 0
                        GridView1.OptionsView.ShowGroupPanel = False
                    End If
                    If QuickSearch AndAlso Not GlobalCatalogMode Then
                        serviceSet.Columns.Add("DisplayName", GetType(String))
                        serviceSet.Columns.Add("SearchText", GetType(String))
                        For Each serviceRow As DataRow In serviceSet.Rows
                            Dim englishName = Convert.ToString(serviceRow("ItemName")).Trim
                            Dim arabicName = Convert.ToString(serviceRow("ItemSecondName")).Trim
                            Dim hasBothNames = arabicName.Length > 0 AndAlso englishName.Length > 0 AndAlso arabicName <> englishName
                            ' The order of the two names depends on the mode. Example: ItemName
                            ' "X" and ItemSecondName "Y" give "Y  —  X" in laboratory mode and "X
                            ' —  Y" otherwise. If the names are equal or one is blank, only the
                            ' non-blank name is shown.
                            serviceRow("DisplayName") = If(LaboratoryPickerMode,
                                                           If(hasBothNames, arabicName & "  —  " & englishName, If(arabicName.Length > 0, arabicName, englishName)),
                                                           If(hasBothNames, englishName & "  —  " & arabicName, If(englishName.Length > 0, englishName, arabicName)))
                            serviceRow("SearchText") = MedicalServiceSearchText.Build(
                                englishName, arabicName, serviceRow("ItemCode"), serviceRow("ExamNo"))
                        Next
                        colItemName.FieldName = "DisplayName"
                    End If
                    ' The default is set after the column is added, so existing rows are set to
                    ' True explicitly in the loop below.
                    serviceSet.Columns.Add("PickerVisible", GetType(Boolean)).DefaultValue = True
                    For Each serviceRow As DataRow In serviceSet.Rows
                        serviceRow("PickerVisible") = True
                    Next
                    services = serviceSet
                    ' Binding the DefaultView lets ApplySearch filter through RowFilter without
                    ' rebinding.
                    GridControl1.DataSource = services.DefaultView
                End Using
            End Using
            loadedSuccessfully = True
            WorkflowGuidance.Text = If(GlobalCatalogMode,
                                       "اكتب اسم الخدمة أو رقمها للبحث في كل الأقسام، ثم حدد الخدمات واضغط إضافة المحدد.",
                                       "")
        Catch ex As Exception
            ' The failure text invites re-picking the department; EiadaName_ButtonClick reloads
            ' when the same department is chosen after a failed load.
            Query = ""
            WorkflowGuidance.Text = "تعذر تحميل خدمات القسم. أعد اختيار القسم للمحاولة مجدداً."
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحميل خدمات القسم.", ex,
                                                        "FrmSearchAlkhadamat.LoadServices",
                                                        Me, "تعذر تحميل خدمات القسم: " & ex.Message,
                                                        MessageBoxIcon.Warning, "")
        Finally
            synchronizing = False
            SearchDelay.Stop()
            WorkflowGuidance.Visible = WorkflowGuidance.Text.Length > 0
            UpdateSelectionCount()
        End Try
        ' Runs after synchronizing is reset. The rebound grid has lost its selection, so it is
        ' restored, then the requester's department group is opened.
        If GlobalCatalogMode AndAlso loadedSuccessfully Then
            RestoreSelection()
            FocusClinicGroup(requesterClinicNo)
        End If
    End Sub

    ''' <summary>
    ''' Saves and restores synchronizing because it is called both during and after other
    ''' synchronised updates. If the department has no visible service, every group is expanded.
    ''' Otherwise all groups are collapsed, and only that department's group is expanded, focused
    ''' and scrolled to the top.
    ''' </summary>
    Private Sub FocusClinicGroup(clinicNo As Long)
        If GlobalCatalogMode AndAlso services IsNot Nothing Then
            Dim previousSynchronizing = synchronizing
            synchronizing = True
            Try
                If clinicNo <= 0 OrElse Not services.AsEnumerable().Any(Function(row) CLng(row("EiadaNo")) = clinicNo AndAlso CBool(row("PickerVisible"))) Then
                    GridView1.ExpandAllGroups()
                    Exit Sub
                End If
                GridView1.CollapseAllGroups()
                For rowHandle = 0 To GridView1.RowCount - 1
                    Dim groupHandle = GridView1.GetVisibleRowHandle(rowHandle)
                    If GridView1.IsGroupRow(groupHandle) Then
                        Dim groupedRow = GridView1.GetDataRow(GridView1.GetDataRowHandleByGroupRowHandle(groupHandle))
                        If groupedRow IsNot Nothing AndAlso CLng(groupedRow("EiadaNo")) = clinicNo Then
                            GridView1.ExpandGroupRow(groupHandle)
                            GridView1.FocusedRowHandle = groupHandle
                            GridView1.TopRowIndex = rowHandle
                            Exit Sub
                        End If
                    End If
                Next
            Finally
                synchronizing = previousSynchronizing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps every Unicode decimal digit to its ASCII digit, collapses runs of whitespace to one
    ''' space and trims. Example: "١٢  ab " becomes "12 ab".
    ''' </summary>
    Private Shared Function NormalizeSearch(value As String) As String
        Dim chars = If(value, "").ToCharArray()
        For index = 0 To chars.Length - 1
            If Char.IsDigit(chars(index)) Then chars(index) = ChrW(AscW("0"c) + CInt(Char.GetNumericValue(chars(index))))
        Next
        Return System.Text.RegularExpressions.Regex.Replace(New String(chars), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Digits-only input is treated as a number: NumberStyles.None allows no sign or spaces, and
    ''' the number must equal ExamNo exactly, so "12" matches 12 but not 120. Other input matches
    ''' ItemName substrings and, in quick mode, SearchText. In global mode the second name,
    ''' department and type substrings match for any input, and ItemCode matches on case-insensitive
    ''' equality. Empty input shows everything.
    ''' </summary>
    Private Sub ApplySearch()
        SearchDelay.Stop()
        If services Is Nothing Then Exit Sub
        Dim searching = NormalizeSearch(ServiceSearch.Text)
        Dim searchingNo As Long
        Dim numericSearch = Long.TryParse(searching, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, searchingNo)
        synchronizing = True
        GridView1.BeginDataUpdate()
        Try
            For Each service As DataRow In services.Rows
                Dim visible = searching.Length = 0 OrElse
                              (numericSearch AndAlso Not IsDBNull(service("ExamNo")) AndAlso OBJ.ToDec(service("ExamNo"), Nothing) = searchingNo) OrElse
                              (Not numericSearch AndAlso QuickSearch AndAlso services.Columns.Contains("SearchText") AndAlso
                               MedicalServiceSearchText.Matches(Convert.ToString(service("SearchText")), searching)) OrElse
                              (Not numericSearch AndAlso NormalizeSearch(Convert.ToString(service("ItemName"))).IndexOf(searching, StringComparison.OrdinalIgnoreCase) >= 0) OrElse
                              (GlobalCatalogMode AndAlso NormalizeSearch(Convert.ToString(service("ItemSecondName"))).IndexOf(searching, StringComparison.OrdinalIgnoreCase) >= 0) OrElse
                              (GlobalCatalogMode AndAlso NormalizeSearch(Convert.ToString(service("EiadaName"))).IndexOf(searching, StringComparison.OrdinalIgnoreCase) >= 0) OrElse
                              (GlobalCatalogMode AndAlso NormalizeSearch(Convert.ToString(service("EiadaTypeName"))).IndexOf(searching, StringComparison.OrdinalIgnoreCase) >= 0) OrElse
                              String.Equals(NormalizeSearch(Convert.ToString(service("ItemCode"))), searching, StringComparison.OrdinalIgnoreCase)
                ' The text match is combined with the SelectedOnly switch and, in global mode, the
                ' department filter.
                service("PickerVisible") = visible AndAlso
                    (Not SelectedOnly.Checked OrElse selectedServices.Contains(CLng(service("ItemID")))) AndAlso
                    (Not GlobalCatalogMode OrElse departmentFilterNo = 0 OrElse CLng(service("EiadaNo")) = departmentFilterNo)
            Next
            ' The filter is reassigned each time so the view re-evaluates the changed
            ' PickerVisible values; Begin and EndDataUpdate batch the grid refresh.
            services.DefaultView.RowFilter = "PickerVisible = True"
        Finally
            GridView1.EndDataUpdate()
            synchronizing = False
        End Try
        RestoreSelection()
        If GlobalCatalogMode Then
            ' While searching or showing selected items, every group is expanded so matches are
            ' visible; otherwise the focus returns to the filtered or requester department.
            If searching.Length > 0 OrElse SelectedOnly.Checked Then GridView1.ExpandAllGroups() _
                Else FocusClinicGroup(If(departmentFilterNo > 0, departmentFilterNo, requesterClinicNo))
        End If
    End Sub

    ''' <summary>
    ''' Runs under synchronizing; otherwise clearing the grid selection would fire SelectionChanged
    ''' and remove the visible items from the set.
    ''' </summary>
    Private Sub RestoreSelection()
        synchronizing = True
        Try
            GridView1.ClearSelection()
            For handle As Integer = 0 To GridView1.DataRowCount - 1
                If GridView1.IsDataRow(handle) AndAlso
                   selectedServices.Contains(OBJ.ToDec(GridView1.GetRowCellValue(handle, colItemID), Nothing)) Then
                    GridView1.SelectRow(handle)
                End If
            Next
        Finally
            synchronizing = False
        End Try
        UpdateSelectionCount()
    End Sub

    Private Sub UpdateSelectionCount()
        SelectionCount.Text = "المحدد: " & selectedServices.Count.ToString & SelectedNamesText()
        SelectionCount.ToolTip = If(QuickSearch, SelectionCount.Text, "")
        ' Add is enabled with an empty selection as long as rows are shown, because accepting
        ' falls back to the focused row.
        BtnAddSelected.Enabled = loadedSuccessfully AndAlso (selectedServices.Count > 0 OrElse GridView1.RowCount > 0)
        BtnClearSelection.Enabled = selectedServices.Count > 0
    End Sub

    ''' <summary>
    ''' Quick modes only: lists up to four selected names in table order, using the same language
    ''' preference as DisplayName. Example: six selected items give four names followed by an
    ''' ellipsis.
    ''' </summary>
    Private Function SelectedNamesText() As String
        If Not QuickSearch OrElse services Is Nothing OrElse selectedServices.Count = 0 OrElse
           Not services.Columns.Contains("ItemSecondName") Then Return ""
        Dim names As New Generic.List(Of String)
        For Each service As DataRow In services.Rows
            If selectedServices.Contains(CLng(service("ItemID"))) Then
                Dim arabicName = Convert.ToString(service("ItemSecondName")).Trim
                Dim englishName = Convert.ToString(service("ItemName")).Trim
                names.Add(If(LaboratoryPickerMode,
                             If(arabicName.Length > 0, arabicName, englishName),
                             If(englishName.Length > 0, englishName, arabicName)))
            End If
        Next
        If names.Count = 0 Then Return ""
        Return " — " & String.Join("، ", names.Take(4)) &
            If(names.Count > 4, "، …", "")
    End Function

    ''' <summary>
    ''' Executors are cleared with the selection. With SelectedOnly checked, re-filtering is needed,
    ''' since no row remains eligible.
    ''' </summary>
    Private Sub ClearSelection()
        selectedServices.Clear()
        selectedDoctors.Clear()
        RestoreSelection()
        If SelectedOnly.Checked Then ApplySearch()
    End Sub

    ''' <summary>
    ''' Debounce: each edit restarts SearchDelay, so ApplySearch runs once after its interval passes
    ''' without a further change.
    ''' </summary>
    Private Sub SearchChanged(sender As Object, e As EventArgs) Handles ServiceSearch.EditValueChanged, SelectedOnly.CheckedChanged
        If initializing OrElse synchronizing Then Exit Sub
        SearchDelay.Stop()
        SearchDelay.Start()
    End Sub

    Private Sub SearchDelayTick(sender As Object, e As EventArgs) Handles SearchDelay.Tick
        ApplySearch()
    End Sub

    Private Sub ClearSearchClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ServiceSearch.ButtonClick
        ServiceSearch.Text = ""
        ApplySearch()
        ServiceSearch.Select()
    End Sub

    ''' <summary>
    ''' Enter filters at once. In quick modes Ctrl+Enter accepts, while plain Enter toggles the
    ''' first visible service and selects the search text ready for the next term. Otherwise focus
    ''' moves to the grid.
    ''' </summary>
    Private Sub SearchKeyDown(sender As Object, e As KeyEventArgs) Handles ServiceSearch.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub
        ApplySearch()
        If QuickSearch AndAlso e.Control Then
            AddSelectedClick(Nothing, EventArgs.Empty)
        ElseIf QuickSearch Then
            ToggleFirstVisibleService()
            ServiceSearch.SelectAll()
        Else
            GridControl1.Select()
        End If
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

    ''' <summary>
    ''' Group rows are skipped, so the first visible data row is toggled. The set is updated
    ''' directly and the grid selection follows; the SelectionChanged event raised by SelectRow only
    ''' repeats the same change.
    ''' </summary>
    Friend Sub ToggleFirstVisibleService()
        For rowHandle As Integer = 0 To GridView1.RowCount - 1
            Dim visibleHandle = GridView1.GetVisibleRowHandle(rowHandle)
            If GridView1.IsDataRow(visibleHandle) Then
                Dim itemId As Long = OBJ.ToDec(GridView1.GetRowCellValue(visibleHandle, colItemID), Nothing)
                If itemId <= 0 Then Exit For
                If selectedServices.Contains(itemId) Then
                    selectedServices.Remove(itemId)
                    GridView1.UnselectRow(visibleHandle)
                Else
                    selectedServices.Add(itemId)
                    GridView1.SelectRow(visibleHandle)
                End If
                GridView1.FocusedRowHandle = visibleHandle
                UpdateSelectionCount()
                Exit For
            End If
        Next
    End Sub

    Private Sub AddSelectedClick(sender As Object, e As EventArgs) Handles BtnAddSelected.Click
        GridView1_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub ClearSelectedClick(sender As Object, e As EventArgs) Handles BtnClearSelection.Click
        ClearSelection()
    End Sub

    ''' <summary>
    ''' Any close without acceptance, including the window close button, resets every output, so the
    ''' caller sees a cancellation. Stopping the timer prevents a search tick from running on the
    ''' closing form.
    ''' </summary>
    Private Sub PickerClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SearchDelay.Stop()
        If accepted Then Exit Sub
        Rows = Nothing
        SelectedLines.Clear()
        SelectedEiadaTypeNo = "0"
        SelectedEiadaNo = "0"
        SelectedDocNo = "0"
        SelectedEiadaTypeName = ""
        SelectedEiadaName = ""
        SelectedDocName = ""
    End Sub
    Private Sub DoctorChanged(sender As Object, e As EventArgs) Handles DocNo.TextChanged
        ' Outside global mode a doctor change discards the selection; the assignments made during
        ' Load are ignored.
        If initializing OrElse GlobalCatalogMode Then Return
        ClearSelection()
        UpdateContextHeader()
    End Sub

    Private Sub SearchTyping_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GridView1.KeyPress
        ' Key presses typed on the grid are passed to SilaSearchTyping.Redirect together with the
        ' search editor.
        SilaSearchTyping.Redirect(GridView1, ServiceSearch, e)
    End Sub

End Class
