' Lists laboratory report groups in a grid and edits one at a time. When the form is first shown,
' it checks lab-configuration permission (closing on failure) and then fills the grid. Focusing a
' row copies its fields into the editors, New clears them, and Save sends them to the service,
' then reloads the grid and refocuses the saved row. selectedId links these steps.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports System.Windows.Forms

Public Class FrmLabReportGroups
    Public Property ConnectionString As String = ""
    ''' <summary>
    ''' Set from the focused row, reset to 0 by NewGroup, and replaced by the ID that SaveGroup
    ''' returns.
    ''' </summary>
    Private selectedId As Long

    Private Sub LoadGroups(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            ' Throwing here lets the permission refusal share the catch below, which reports it
            ' and closes the form.
            If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then Throw New UnauthorizedAccessException("لا توجد صلاحية إعداد المختبر.")
            ReloadGroups()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabReportGroups.LoadGroups", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Me.Close()
        End Try
    End Sub

    Private Sub ReloadGroups()
        Grid.DataSource = LabReportGroupService.ReadGroups(ConnectionString, True)
    End Sub

    Private Sub SelectGroup(sender As Object, e As FocusedRowChangedEventArgs) Handles View.FocusedRowChanged
        Dim row = View.GetFocusedDataRow()
        ' With no focused row, such as an empty grid, the editors and selectedId keep their
        ' current values.
        If row Is Nothing Then Return

        selectedId = CLng(row("IDNumber"))
        NameEditor.Text = CStr(row("GroupName"))
        OrderEditor.Value = CInt(row("DisplayOrder"))
        ActiveEditor.Checked = CBool(row("IsActive"))
        ' A missing PrintNote column and a null value both show as empty text.
        NoteEditor.Text = If(row.Table.Columns.Contains("PrintNote") AndAlso Not row.IsNull("PrintNote"), CStr(row("PrintNote")), "")
    End Sub

    Private Sub NewGroup(sender As Object, e As EventArgs) Handles BtnNew.Click
        selectedId = 0
        NameEditor.Text = ""
        OrderEditor.Value = 100
        ActiveEditor.Checked = True
        NoteEditor.Text = ""
        SilaLabChrome.SetGuidance(StatusLabel, "أدخل اسم المجموعة وترتيبها ثم «حفظ».", LabGuidanceKind.Normal)
        NameEditor.Focus()
    End Sub

    Private Sub SaveGroup(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            selectedId = LabReportGroupService.SaveGroup(ConnectionString, selectedId, NameEditor.Text, CInt(OrderEditor.Value), ActiveEditor.Checked, MedicalClinicalSql.UserNo(), NoteEditor.Text)
            ' Kept apart because rebinding the grid can fire SelectGroup, which overwrites
            ' selectedId and the editors.
            Dim savedId = selectedId
            Dim savedName = NameEditor.Text.Trim()

            ReloadGroups()
            View.FocusedRowHandle = View.LocateByValue("IDNumber", savedId)
            View.MakeRowVisible(View.FocusedRowHandle)
            SilaLabChrome.SetGuidance(StatusLabel, "حُفظت المجموعة «" & savedName & "».", LabGuidanceKind.Success)
        Catch ex As Exception
            ' If SaveGroup throws, selectedId keeps its previous value.
            SilaLabChrome.SetGuidance(StatusLabel, ex.Message, LabGuidanceKind.Danger)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabReportGroups.SaveGroup", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
