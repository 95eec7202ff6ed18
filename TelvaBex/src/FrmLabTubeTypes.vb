' Lists laboratory tube types in a grid and edits one type at a time through the editors beside
' it. When the form is shown, it checks laboratory-configuration permission and, if allowed, loads
' the types. Focusing a grid row copies that row into the editors, and New clears them. Save sends
' the editors to LabTubeTypeService and then reloads the grid. The selectedId field links these
' steps: it holds the id the next save sends.
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' FrmLabTubeTypes — «أنواع أنابيب المختبر».
''' كل قالب تحليل يختار «نوع أنبوبه» هنا: الاسم واللون والنوع يظهرون على ملصق الأنبوب، والتحاليل
''' التي تشترك في النوع نفسه تُجمَّع في أنبوب واحد بدلًا من أنبوب مستقل لكل تحليل. لا يُحذف نوع؛ يُعطَّل.
''' </summary>
Public Class FrmLabTubeTypes

    ''' <summary>
    ''' The caller must set this before the form is shown, because every load and save passes it to
    ''' LabTubeTypeService.
    ''' </summary>
    Public Property ConnectionString As String = ""
    ''' <summary>
    ''' Holds the focused row's IDNumber. New resets it to 0, and a successful save replaces it with
    ''' the id that SaveType returns.
    ''' </summary>
    Private selectedId As Long

    Private Sub LoadTypes(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' The denial is thrown so that it goes through the same catch as a load failure, which
            ' shows the error and then closes the form.
            If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
                Throw New UnauthorizedAccessException("لا توجد صلاحية إعداد المختبر.")
            End If
            ReloadTypes()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabTubeTypes.LoadTypes", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Close()
        End Try
    End Sub

    Private Sub ReloadTypes()
        Grid.DataSource = LabTubeTypeService.ReadTypes(ConnectionString, True)
    End Sub

    Private Sub SelectType(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles View.FocusedRowChanged
        Dim row = View.GetFocusedDataRow()
        If row Is Nothing Then Return
        selectedId = CLng(row!IDNumber)
        NameEditor.Text = CStr(row!TubeName)
        KindEditor.Text = CStr(row!TubeKind)
        ColorEditor.Text = CStr(row!ColorName)
        OrderEditor.Value = CInt(row!DisplayOrder)
        ActiveEditor.Checked = CBool(row!IsActive)
    End Sub

    Private Sub NewType(sender As Object, e As EventArgs) Handles BtnNew.Click
        selectedId = 0
        NameEditor.Text = ""
        KindEditor.Text = ""
        ColorEditor.Text = ""
        OrderEditor.Value = 100
        ActiveEditor.Checked = True
        SilaLabChrome.SetGuidance(StatusLabel, "أدخل اسم النوع ولونه ثم «حفظ».", LabGuidanceKind.Normal)
        NameEditor.Focus()
    End Sub

    Private Sub SaveType(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            selectedId = LabTubeTypeService.SaveType(ConnectionString, selectedId, NameEditor.Text, KindEditor.Text, ColorEditor.Text, Convert.ToInt32(OrderEditor.Value), ActiveEditor.Checked, MedicalClinicalSql.UserNo())
            ' The id and name are captured before the reload. Replacing the grid's data source can
            ' move focus and fire SelectType, which overwrites selectedId and the editors.
            Dim id = selectedId
            Dim savedName = NameEditor.Text.Trim()
            ReloadTypes()
            ' LocateByValue finds the reloaded row whose IDNumber matches the saved id. Focusing
            ' it fires SelectType, which refills the editors from the stored values.
            View.FocusedRowHandle = View.LocateByValue("IDNumber", id)
            View.MakeRowVisible(View.FocusedRowHandle)
            SilaLabChrome.SetGuidance(StatusLabel, "حُفظ النوع «" & savedName & "». اختره لكل قالب من رأس شاشة القوالب.", LabGuidanceKind.Success)
        Catch ex As Exception
            ' The message goes to the status label before the blocking dialog opens, so it stays
            ' visible after the dialog closes.
            SilaLabChrome.SetGuidance(StatusLabel, ex.Message, LabGuidanceKind.Danger)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabTubeTypes.SaveType", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
