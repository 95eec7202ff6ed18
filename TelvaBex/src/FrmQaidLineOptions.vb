' Dialog that edits one journal line's extra dimensions: cost centre, work order with its movement
' type, project with its item, and note, with the branch shown read-only. The caller must set Line
' and the permission flags before showing it, because Load reads them to fill the editors and lock
' fields. Hidden ID text boxes hold the chosen keys. Each picker writes both the ID and the
' display text. SaveClick reads the IDs back, checks them and only then copies everything into
' Line. It reports success through Saved and DialogResult.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

''' <summary>
''' حوار «الخيارات الإضافية» لسطر القيد: مركز التكلفة، أمر العمل ونوع حركته، المشروع وبنده،
''' الفرع (للعرض)، البيان.
''' </summary>
Partial Public Class FrmQaidLineOptions

    ''' <summary>السطر المطلوب تحريره (مرجعه، تُكتب فيه الخيارات فقط عند الحفظ).</summary>
    Friend Property Line As VelratoQaidLineDraft
    ''' <summary>إمكانية التعديل.</summary>
    Public Property CanEditLine As Boolean
    ''' <summary>هل مركز التكلفة مسموح.</summary>
    Public Property AllowCostCenter As Boolean = True
    ''' <summary>هل أمر العمل مسموح.</summary>
    Public Property AllowWorkOrder As Boolean = True
    ''' <summary>هل صف المشروع ظاهر.</summary>
    Public Property ShowProject As Boolean
    ''' <summary>هل يمكن اختيار المشروع لهذا السطر.</summary>
    Public Property AllowProject As Boolean
    ''' <summary>نص الفرع للعرض (فرع الرأس؛ القيد كله من فرع واحد، لا يُغيَّر من السطر).</summary>
    Public Property BranchText As String = ""
    ''' <summary>حُفظت البيانات (نتيجة مفيدة للمستدعي).</summary>
    Public Property Saved As Boolean
    ''' <summary>حالة أمر العمل المختار من البحث في هذا الحوار.</summary>
    Private pickedWorkOrderState As Integer?

    ''' <summary>محرّر اختيار بزرّي حذف واختيار، بلا كتابة مباشرة.</summary>
    Private Shared Sub ConfigurePicker(ByVal editor As ComboBoxEdit, ByVal name As String, ByVal hint As String)
        SilaLabChrome.ConfigureEditor(editor, name, "")
        editor.Properties.Buttons.Clear()
        ' The editor's buttons are replaced by exactly two. The ButtonClick handlers below tell
        ' them apart with IsDeleteButton.
        editor.Properties.Buttons.AddRange(New EditorButton() {New EditorButton(CType(-5, ButtonPredefines)), New EditorButton(CType(2, ButtonPredefines))})
        ' With the text box hidden the user cannot type a value, so the text changes only through
        ' the pickers or the delete button.
        editor.Properties.TextEditStyle = TextEditStyles.HideTextEditor
        editor.ToolTip = hint
    End Sub

    ''' <summary>حقل معرّف مخفي للقراءة فقط.</summary>
    Private Shared Sub ConfigureHiddenId(ByVal editor As TextEdit, ByVal name As String)
        editor.Name = name
        ' Keeping these out of the tab order and read-only means only code sets the IDs that
        ' SaveClick reads.
        editor.TabStop = False
        editor.Properties.ReadOnly = True
    End Sub

    Private Sub LineOptionsLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Saved = False
        If Line Is Nothing Then
            ' Without a line there is nothing to edit, so Close is posted to run after Load
            ' returns rather than called inside it.
            BeginInvoke(Sub() Close())
            Return
        End If

        ' عرض السطر.
        TreeCostID.Text = IdText(Line.TreeCostID)
        TreeCostName.Text = Line.TreeCostName
        GarmetraAmalID.Text = IdText(Line.GarmetraAmalID)
        GarmetraAmalName.Text = Line.GarmetraAmalName
        ' حركة أمر العمل: صرف مواد/تحميل عمل/تكاليف صنع إضافية/أول المدة.
        GarmetraAmalHarakaType.SelectedIndex = If(Line.GarmetraAmalID > 0, Math.Max(-1, Math.Min(3, Line.GarmetraAmalHarakaType)), -1)
        ' معرّف البند مع المشروع فقط، ثم العرض المدمج.
        ProjectItemID.Text = If(Line.ProjectID > 0, IdText(Line.ProjectItemID), "")
        ProjectID.Text = IdText(Line.ProjectID)
        ' SaveClick recovers both names from this display text through SilaDimensionUi.ProjectPart
        ' and ItemPart, so the two must stay in step.
        ProjectName.Text = If(Line.ProjectID > 0 AndAlso Line.ProjectItemID > 0 AndAlso Line.ProjectItemName.Trim.Length > 0, Line.ProjectName & " ◂ " & Line.ProjectItemName, Line.ProjectName)
        ' If() guards against a Nothing BranchText.
        BranchName.Text = If(BranchText, "")
        Note.Text = Line.Note

        ' طي صفي المشروع والفرع إن لم يظهرا.
        CollapseRow(rowIndex:=3, shown:=ShowProject, label:=ProjectLabel, editor:=ProjectName)
        CollapseRow(rowIndex:=4, shown:=BranchName.Text.Trim.Length > 0, label:=BranchLabel, editor:=BranchName)

        ' قفل كل مجال خارج نطاق النوع ونوع الحركة، وإلا فالقيد للعرض فقط.
        TreeCostName.Enabled = CanEditLine AndAlso AllowCostCenter
        GarmetraAmalName.Enabled = CanEditLine AndAlso AllowWorkOrder
        ' The movement type starts locked when no order is loaded. PickWorkOrder enables it once
        ' an order is chosen.
        GarmetraAmalHarakaType.Enabled = CanEditLine AndAlso AllowWorkOrder AndAlso Line.GarmetraAmalID > 0
        ProjectName.Enabled = CanEditLine AndAlso AllowProject
        Note.Properties.ReadOnly = Not CanEditLine
        ' Hiding Save also disables F10, because LineOptionsKeyDown checks BtnSave.Visible.
        BtnSave.Visible = CanEditLine

        ' A GridIndex of 4 gives "سطر رقم 4", while 0 or less marks a new line. The invariant
        ' culture keeps the digits fixed.
        Dim position As String = If(Line.GridIndex > 0, "سطر رقم " & Line.GridIndex.ToString(Globalization.CultureInfo.InvariantCulture), "سطر جديد")
        StatusLabel.Text = If(CanEditLine, position & " — " & If(Line.TreeName.Trim.Length > 0, Line.TreeName, "بلا حساب بعد") & ". «حفظ» (F10) يحفظ السطر.", "القيد غير قابل للتعديل؛ الخيارات للعرض فقط.")
    End Sub

    ''' <summary>إخفاء صف التسمية والمحرّر معاً وإعادة الفراغ لهما.</summary>
    Private Sub CollapseRow(ByVal rowIndex As Integer, ByVal shown As Boolean, ByVal label As Control, ByVal editor As Control)
        label.Visible = shown
        editor.Visible = shown
        If Not shown Then
            ' The row's height is read before it is zeroed and the form shrinks by that amount. A
            ' second call for the same row subtracts 0.
            Dim rowHeight As Single = Editors.RowStyles(rowIndex).Height
            Editors.RowStyles(rowIndex).Height = 0F
            Height -= CInt(rowHeight)
        End If
    End Sub

    Private Shared Function IdText(ByVal value As Long) As String
        Return If(value > 0, value.ToString(Globalization.CultureInfo.InvariantCulture), "")
    End Function

    ''' <summary>نقل الحقول إلى نموذج السطر والحفظ.</summary>
    Private Sub SaveClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSave.Click
        ' This guard also covers the F10 path, which goes through PerformClick.
        If Not CanEditLine OrElse Line Is Nothing Then
            Return
        End If

        ' نوع حركة أمر العمل إلزامي بعد اختيار الأمر.
        Dim selectedWorkOrderID As Long = SilaDimensionTags.ToId(GarmetraAmalID.Text)
        If selectedWorkOrderID > 0 AndAlso GarmetraAmalHarakaType.SelectedIndex < 0 Then
            StatusLabel.Text = "اختر نوع حركة أمر العمل."
            GarmetraAmalHarakaType.Select()
            Return
        End If

        Line.TreeCostID = SilaDimensionTags.ToId(TreeCostID.Text)
        ' Names are cleared whenever their ID is 0, so no name survives without its key.
        Line.TreeCostName = If(Line.TreeCostID > 0, TreeCostName.Text.Trim, "")
        Line.GarmetraAmalID = selectedWorkOrderID
        Line.GarmetraAmalName = If(selectedWorkOrderID > 0, GarmetraAmalName.Text.Trim, "")
        ' The work-order state is reset when the order is removed and taken from the search when
        ' an order was picked here; otherwise its stored value is kept.
        If selectedWorkOrderID = 0 Then
            Line.GarmetraAmalState = 0
        ElseIf pickedWorkOrderState.HasValue Then
            Line.GarmetraAmalState = pickedWorkOrderState.Value
        End If
        ' A line with no order stores -1, the same value Load maps back to no selection.
        Line.GarmetraAmalHarakaType = If(selectedWorkOrderID > 0, GarmetraAmalHarakaType.SelectedIndex, -1)
        ' البند يُحفظ مع المشروع فقط.
        Dim selectedProjectID As Long = SilaDimensionTags.ToId(ProjectID.Text)
        ' Without a project the item is forced to 0 even if its hidden field still holds a value.
        Dim selectedProjectItemID As Long = If(selectedProjectID > 0, SilaDimensionTags.ToId(ProjectItemID.Text), 0)
        Line.ProjectID = selectedProjectID
        Line.ProjectName = If(selectedProjectID > 0, SilaDimensionUi.ProjectPart(ProjectName.Text), "")
        Line.ProjectItemID = selectedProjectItemID
        Line.ProjectItemName = If(selectedProjectItemID > 0, SilaDimensionUi.ItemPart(ProjectName.Text), "")
        Line.Note = Note.Text.Trim

        ' Saved and DialogResult OK are set only here. Closing any other way leaves both unset and
        ' Line untouched.
        Saved = True
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>F10 للحفظ، Esc للإغلاق.</summary>
    Private Sub LineOptionsKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                ' Escape closes without copying anything back, because only SaveClick writes to
                ' Line.
                e.Handled = True
                Close()
            Case Keys.F10
                e.Handled = True
                If BtnSave.Visible Then
                    BtnSave.PerformClick()
                End If
        End Select
    End Sub

    ' ===================== منتقيات الأبعاد =====================

    Private Sub TreeCostButton(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' The mark is consumed by TreeCostClick, so the same click does not reopen the picker
            ' right after clearing.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostID.Text = ""
            TreeCostName.Text = ""
            Return
        End If
        PickCostCenter()
    End Sub

    Private Sub TreeCostClick(ByVal sender As Object, ByVal e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        PickCostCenter()
    End Sub

    Private Sub PickCostCenter()
        ' Both click paths reach this method, so a locked cost centre is checked here once.
        If TreeCostName.Enabled = False Then
            Return
        End If
        Using treeForm As New FrmTreeCost
            treeForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            treeForm.ShowDialog(Me)
            ' A result of 0 or less leaves the previous ID and name as they were.
            If treeForm.ReturnedNo <= 0 Then
                Return
            End If
            TreeCostID.Text = treeForm.ReturnedNo.ToString(Globalization.CultureInfo.InvariantCulture)
            TreeCostName.Text = treeForm.ReturnedName
        End Using
    End Sub

    Private Sub WorkOrderButton(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles GarmetraAmalName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            GarmetraAmalID.Text = ""
            GarmetraAmalName.Text = ""
            ' Clearing the order also clears and locks its movement type, matching SaveClick,
            ' which requires a type only when an order is set.
            GarmetraAmalHarakaType.SelectedIndex = -1
            GarmetraAmalHarakaType.Enabled = False
            Return
        End If
        PickWorkOrder()
    End Sub

    Private Sub WorkOrderClick(ByVal sender As Object, ByVal e As EventArgs) Handles GarmetraAmalName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        PickWorkOrder()
    End Sub

    Private Sub PickWorkOrder()
        If GarmetraAmalName.Enabled = False Then
            Return
        End If
        Using garmetraAmalForm As New FrmSearchGarmetraAmal
            garmetraAmalForm.DocumentTypeNumber = 7777
            garmetraAmalForm.ShowDialog(Me)
            If garmetraAmalForm.TempGarmetraAmalID <= 0 Then
                Return
            End If
            ' An order in state 3 is rejected with a warning. The previous selection and
            ' pickedWorkOrderState stay unchanged.
            If garmetraAmalForm.TempGarmetraAmalState = 3 Then
                XtraMessageBox.Show(Me, "أمر العمل هذا موقوف، الرجاء التأكد.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            GarmetraAmalID.Text = garmetraAmalForm.TempGarmetraAmalID.ToString(Globalization.CultureInfo.InvariantCulture)
            ' The state is remembered so SaveClick can copy it to Line. Without a pick here, Line
            ' keeps its stored state.
            pickedWorkOrderState = garmetraAmalForm.TempGarmetraAmalState
            ' The display text is the ID, " - " and the name, and SaveClick stores this text as
            ' the order's name.
            GarmetraAmalName.Text = garmetraAmalForm.TempGarmetraAmalID & " - " & garmetraAmalForm.TempGarmetraAmalName
            ' Index 1 is applied only when no type was chosen, so an earlier choice survives
            ' picking another order.
            If GarmetraAmalHarakaType.SelectedIndex < 0 Then
                GarmetraAmalHarakaType.SelectedIndex = 1
            End If
            GarmetraAmalHarakaType.Enabled = True
        End Using
    End Sub

    Private Sub ProjectButton(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles ProjectName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' ClearProject receives the project ID, the display editor and the item ID, so all
            ' three are cleared together.
            SilaDimensionUi.ClearProject(ProjectID, ProjectName, ProjectItemID)
            Return
        End If
        ' The Enabled check is made here because the project picker has no wrapper method like the
        ' other two.
        If ProjectName.Enabled Then
            SilaDimensionUi.PickProjectAndItem(ProjectID, ProjectName, ProjectItemID)
        End If
    End Sub

    Private Sub ProjectClick(ByVal sender As Object, ByVal e As EventArgs) Handles ProjectName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        If ProjectName.Enabled Then
            SilaDimensionUi.PickProjectAndItem(ProjectID, ProjectName, ProjectItemID)
        End If
    End Sub

End Class
