' Lets the user decide whether each file in a batch of archive entries gets content preparation or
' is only saved. Every entry starts out unprepared. An optional probe, run in the background once
' the form is shown, decides whether the preparation controls are enabled. Closing through either
' button marks every entry's choice as made.
Imports DevExpress.Utils

Public Class FrmArchivePrepareBatch
    Private ReadOnly batch As List(Of SilaArchiveEntry)
    Private contentProbe As Func(Of Boolean)

    Public Sub New(files As List(Of SilaArchiveEntry))
        InitializeComponent()
        batch = files
        BatchGrid.DataSource = batch
        ' Clears any earlier choice, so save-only is the default for each entry.
        For Each f In batch : f.PrepareContent = False : Next
        BatchCaption.Text = batch.Count.ToString & " ملف  •  الافتراضي حفظ الملفات فقط. التجهيز محلي ويعمل لاحقًا."
    End Sub

    ' Preparation stays disabled until the probe reports that content search is available;
    ' saving the files only remains possible in every case.
    Public Sub New(files As List(Of SilaArchiveEntry), probe As Func(Of Boolean))
        Me.New(files)
        contentProbe = probe
        SetPreparationAvailable(False, "جارٍ التحقق من إتاحة بحث المحتوى؛ يمكنك اختيار حفظ الملفات فقط.")
    End Sub

    Private Sub SetPreparationAvailable(available As Boolean, caption As String)
        PrepareSelected.Enabled = available
        SelectAll.Enabled = available
        BatchView.Columns("PrepareContent").OptionsColumn.AllowEdit = available
        BatchCaption.Text = caption
        ' Withdrawing the option also clears ticks that are already set, so no entry keeps
        ' PrepareContent once preparation is unavailable.
        If Not available Then
            For Each f In batch : f.PrepareContent = False : Next
            BatchGrid.RefreshDataSource()
        End If
    End Sub

    Private Sub FinishChoice(sender As Object, e As EventArgs) Handles SaveOnly.Click, PrepareSelected.Click
        ' Commits any pending checkbox edit in the grid before the flags are read.
        BatchView.CloseEditor()
        BatchView.UpdateCurrentRow()
        ' Save-only overrides all ticks, so only PrepareSelected keeps the per-file choices.
        If sender Is SaveOnly Then
            For Each f In batch : f.PrepareContent = False : Next
        End If
        For Each f In batch : f.PreparationChosen = True : Next
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub ChooseAll(sender As Object, e As EventArgs) Handles SelectAll.CheckedChanged
        For Each f In batch : f.PrepareContent = SelectAll.Checked : Next
        BatchGrid.RefreshDataSource()
    End Sub

    Private Async Sub CheckPreparation(sender As Object, e As EventArgs) Handles MyBase.Shown
        If contentProbe Is Nothing Then Return
        Dim available As Boolean
        Try
            ' A probe that throws is treated as content search being unavailable.
            available = Await Task.Run(contentProbe)
        Catch
            available = False
        End Try
        ' The form may have closed while the probe ran, and its controls must not be touched then.
        If IsDisposed OrElse Disposing Then Return
        SetPreparationAvailable(available,
            If(available, batch.Count.ToString & " ملف  •  الافتراضي حفظ الملفات فقط. التجهيز محلي ويعمل لاحقًا.",
               "بحث المحتوى غير متاح حاليًا. احفظ الملفات الآن؛ يمكنك طلب تجهيزها لاحقًا من الأرشيف الكامل."))
    End Sub
End Class
