' A dialog that adds a custom sub-ledger account type, renames an existing one or hides it. The
' constructor fills the class list from VelratoAccountClassifier codes. On Shown, the custom types
' are loaded through SilaSubLedgerControlService and listed after a leading new-type entry, and
' ApplySelectedType switches the editors between new mode and rename mode. Save and Hide both
' check the same permission, call the service, record user history, set CreatedType, TypesChanged
' and ChangeDescription for the caller, and close with OK.
Imports System.ComponentModel
Imports DevExpress.XtraEditors

Public Class FrmSubLedgerTypeNew

    ''' <summary>
    ''' Kept in the same order as ClassEditor items, shifted by one because item 0 is the no-class
    ''' entry.
    ''' </summary>
    Private ReadOnly _classCodes As List(Of String)
    ''' <summary>
    ''' TypeEditor item i corresponds to _customTypes(i - 1), since item 0 is the new-type entry.
    ''' </summary>
    Private ReadOnly _customTypes As New List(Of SilaSubLedgerTypeInfo)
    ''' <summary>
    ''' Starts True so index changes during construction and list refills do not trigger
    ''' ApplySelectedType.
    ''' </summary>
    Private _loadingTypes As Boolean = True

    ''' <summary>سلسلة الاتصال بقاعدة بيانات الشركة.</summary>
    Public Property ConnectionString As String = ""

    ''' <summary>النوع المحفوظ بعد نجاح الحفظ.</summary>
    Public Property CreatedType As SilaSubLedgerTypeInfo

    ''' <summary>صحيح إذا كان للنافذة أثر في إعداد الأنواع.</summary>
    Public Property TypesChanged As Boolean

    ''' <summary>وصف التغيير بعد نجاح الحفظ أو الإخفاء.</summary>
    Public Property ChangeDescription As String = ""

    Public Sub New()
        InitializeComponent()
        _classCodes = VelratoAccountClassifier.Codes.ToList()
        ClassEditor.Properties.Items.Clear()
        ClassEditor.Properties.Items.Add("بدون تصنيف")
        For Each classCode As String In _classCodes
            ClassEditor.Properties.Items.Add(VelratoAccountClassifier.Caption(classCode))
        Next
        ClassEditor.SelectedIndex = 0
        NatureEditor.SelectedIndex = 0
        _loadingTypes = False
    End Sub

    Private Sub FormShown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Try
            ' Suppresses TypeChanged while the list is rebuilt. The Finally block always resets
            ' the flag, and ApplySelectedType then runs once.
            _loadingTypes = True
            _customTypes.Clear()
            _customTypes.AddRange(SilaSubLedgerControlService.LoadCustomTypes(ConnectionString))
            TypeEditor.Properties.Items.Clear()
            TypeEditor.Properties.Items.Add("نوع جديد")
            For Each customType As SilaSubLedgerTypeInfo In _customTypes
                TypeEditor.Properties.Items.Add(customType.Caption)
            Next
            TypeEditor.SelectedIndex = 0
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSubLedgerTypeNew.FormShown", ex.Message)
            ' The form stays open after a load failure, but saving is disabled. The type list may
            ' be empty or partly filled.
            BtnSave.Enabled = False
        Finally
            _loadingTypes = False
        End Try

        ' Runs even when loading failed, so the editors still end up in a consistent new or
        ' existing state.
        ApplySelectedType()
        NameEditor.Focus()
    End Sub

    Private Function SelectedCustomType() As SilaSubLedgerTypeInfo
        ' SelectedIndex 0 gives -1, which means a new type; 3 gives _customTypes(2); no selection
        ' (-1) gives -2 and returns Nothing.
        Dim typeIndex As Integer = TypeEditor.SelectedIndex - 1
        If typeIndex >= 0 AndAlso typeIndex < _customTypes.Count Then Return _customTypes(typeIndex)
        Return Nothing
    End Function

    Private Sub TypeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TypeEditor.SelectedIndexChanged
        If _loadingTypes Then Return
        ApplySelectedType()
    End Sub

    Private Sub ApplySelectedType()
        Dim customType As SilaSubLedgerTypeInfo = SelectedCustomType()
        ' The programmatic edits happen inside the BeginLoading scope, which is disposed before
        ' ReportLoaded or ReportNew is called.
        Using SaveStatus.BeginLoading()
            NameEditor.Text = If(customType Is Nothing, "", customType.Caption)
            ' Index 0 is debit and index 1 is credit; a new type defaults to debit.
            NatureEditor.SelectedIndex = If(customType Is Nothing OrElse customType.IsDebit, 0, 1)
            ' A class code not in _classCodes gives IndexOf = -1, so the no-class item 0 is
            ' selected. A code at position 2 selects item 3.
            ClassEditor.SelectedIndex = If(customType Is Nothing, 0, _classCodes.IndexOf(customType.ClassCode) + 1)

            ' An existing type allows only a name change, so its nature and class are locked and
            ' hiding is enabled.
            NatureEditor.Properties.ReadOnly = customType IsNot Nothing
            ClassEditor.Properties.ReadOnly = customType IsNot Nothing
            BtnHide.Enabled = customType IsNot Nothing
            BtnSave.Text = If(customType Is Nothing, "حفظ", "تعديل الاسم")
            BtnSave.ToolTip = If(customType Is Nothing, "حفظ النوع الجديد", "حفظ اسم النوع فقط مع بقاء طبيعته وتصنيفه وروابطه")
            StatusLabel.Text = If(customType Is Nothing,
                "اكتب اسم النوع، واختر طبيعته، ثم احفظ.",
                "يمكن تعديل الاسم فقط. يُرفض الإخفاء إذا استُعمل النوع في إعداد الحسابات الإجمالية.")
        End Using

        If customType IsNot Nothing Then
            SaveStatus.ReportLoaded()
        Else
            SaveStatus.ReportNew()
        End If
    End Sub

    Private Sub SaveType(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSave.Click
        Try
            ' Throwing sends a refusal through the same catch path, which shows the message and
            ' keeps the form open.
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSubLedgerSetup", True) Then
                Throw New UnauthorizedAccessException("ليس لديك صلاحية إعداد الأستاذ المساعد.")
            End If

            Dim selectedClassIndex As Integer = ClassEditor.SelectedIndex
            ' Reverses the +1 mapping: index 0 or an out-of-range index gives an empty code, and
            ' index 2 gives _classCodes(1).
            Dim classCode As String = If(selectedClassIndex <= 0 OrElse selectedClassIndex > _classCodes.Count, "", _classCodes(selectedClassIndex - 1))
            Dim selected As SilaSubLedgerTypeInfo = SelectedCustomType()
            ' Begun before the service call; if the add or update throws, ReportSaved is never
            ' reached for this operation.
            Dim operation As SilaSaveStatusOperation = SaveStatus.BeginOperation()
            Dim row As SilaSubLedgerTypeInfo
            If selected Is Nothing Then
                ' Nature is debit unless the credit entry (index 1) is selected. The user value is
                ' converted through OBJ.ToDec to a Long.
                row = SilaSubLedgerControlService.AddCustomType(ConnectionString, NameEditor.Text,
                    NatureEditor.SelectedIndex <> 1, classCode, CLng(OBJ.ToDec(User, Nothing)))
            Else
                ' Only the code, the new name and the user are passed, so the stored nature and
                ' class are left as they were.
                row = SilaSubLedgerControlService.UpdateCustomType(ConnectionString, selected.Code, NameEditor.Text,
                    CLng(OBJ.ToDec(User, Nothing)))
            End If
            SaveStatus.ReportSaved(operation, "تم الحفظ")

            ' The caller reads these properties after the dialog returns OK.
            CreatedType = row
            TypesChanged = True
            ChangeDescription = If(selected Is Nothing,
                "أُضيف النوع «" & row.Caption & "». اختره في «نوع الحسابات» ثم احفظ الإعداد.",
                "عُدّل اسم النوع إلى «" & row.Caption & "» مع بقاء روابطه وطبيعته وتصنيفه.")
            ' The history detail joins the saved caption and its nature, taken from the returned
            ' row rather than from the editors.
            SetUserHistory(0, 0, If(selected Is Nothing, "نوع حسابات تحليلية جديد", "تعديل اسم نوع حسابات تحليلية"), row.Caption & " | " & If(row.IsDebit, "مدين", "دائن"))
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' The error appears both in the status label and in a details dialog, and the form
            ' stays open so the user can retry.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex, "FrmSubLedgerTypeNew.SaveType", Me, ex.Message,
                MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub HideType(ByVal sender As Object, ByVal e As EventArgs) Handles BtnHide.Click
        Try
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSubLedgerSetup", True) Then
                Throw New UnauthorizedAccessException("ليس لديك صلاحية إعداد الأستاذ المساعد.")
            End If

            Dim selected As SilaSubLedgerTypeInfo = SelectedCustomType()
            ' Hide is enabled only for existing types, but this guard also covers the new-type
            ' entry. Declining the confirmation returns without changes.
            If selected Is Nothing Then Return
            If DevExpress.XtraEditors.XtraMessageBox.Show(
                Me, "إخفاء النوع «" & selected.Caption & "» من القائمة؟", Text,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

            SilaSubLedgerControlService.HideCustomType(ConnectionString, selected.Code, CLng(OBJ.ToDec(User, Nothing)))
            TypesChanged = True
            ' Cleared because a hidden type cannot be selected by the caller.
            CreatedType = Nothing
            ChangeDescription = "أُخفي النوع «" & selected.Caption & "» من القائمة. لم يُحذف أي حساب أو حركة."
            SetUserHistory(0, 0, "إخفاء نوع حسابات تحليلية", selected.Caption)
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex, "FrmSubLedgerTypeNew.HideType", Me, ex.Message,
                MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub FrmSubLedgerTypeNew_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        ' Closes only on a plain Escape with no modifiers, and only when
        ' VelratoEscClose.ShouldClose agrees.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            DialogResult = DialogResult.Cancel
            Close()
        End If
    End Sub
End Class
