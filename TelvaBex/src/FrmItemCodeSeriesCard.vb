' Provides a modal card for creating or editing one item-code numbering series, with a live
' preview of the next code it would produce. EditSeries builds the form, calls Prepare to fill it
' from an existing series or with defaults for a new one, shows it, and returns SavedSeriesID to
' the caller. Save validates the prefix, suffix, digit count and next number through
' VelratoItemMasterDataService, writes the series, records a user-history entry and closes with
' OK. System series open read-only, and Save then only returns their ID. The _isBinding flag stops
' the preview from refreshing while the fields are being filled.
Imports DevExpress.XtraEditors

Public Class FrmItemCodeSeriesCard
    Private _connectionString As String = ""
    Private _saveUser As Long
    Private _isBinding As Boolean
    Private _isProtected As Boolean
    ''' <summary>
    ''' Stays 0 unless a save succeeds or a protected series is confirmed, so a cancelled dialog
    ''' makes EditSeries return 0.
    ''' </summary>
    Private _savedSeriesID As Long

    ''' <summary>
    ''' Prepare runs before ShowDialog, so the fields are filled before the form is shown; the form
    ''' is disposed after SavedSeriesID is read.
    ''' </summary>
    Public Shared Function EditSeries(owner As IWin32Window, connectionString As String,
                                      saveUser As Long, seriesID As Long) As Long
        Using frm As New FrmItemCodeSeriesCard()
            frm.Prepare(connectionString, saveUser, seriesID)
            If owner Is Nothing Then
                frm.ShowDialog()
            Else
                frm.ShowDialog(owner)
            End If

            Return frm.SavedSeriesID
        End Using
    End Function

    Public ReadOnly Property SavedSeriesID As Long
        Get
            Return _savedSeriesID
        End Get
    End Property

    ''' <summary>
    ''' Finds the series by ID in the list returned by LoadCodeSeries. An ID of zero or less, or an
    ''' ID with no match, opens an empty new series instead; for example, seriesID 0 calls BeginNew.
    ''' </summary>
    Public Sub Prepare(connectionString As String, saveUser As Long, seriesID As Long)
        Dim currentSeriesID As Long = seriesID
        _connectionString = If(connectionString, "")
        _saveUser = saveUser

        Dim value As VelratoItemCodeSeriesLookup = Nothing
        If currentSeriesID > 0 Then
            value = VelratoItemMasterDataService.LoadCodeSeries(_connectionString, True).
                FirstOrDefault(Function(s) s.SeriesID = currentSeriesID)
        End If

        If value Is Nothing Then
            BeginNew()
        Else
            LoadSeries(value)
        End If
    End Sub

    Private Sub LoadSeries(value As VelratoItemCodeSeriesLookup)
        Using SaveStatus.BeginLoading()
            ' While set, Preview_EditValueChanged ignores each field change, and the preview is
            ' refreshed once after all fields hold their loaded values.
            _isBinding = True
            Try
                TxtSeriesID.Text = value.SeriesID.ToString()
                TxtSeriesCode.Text = value.SeriesCode
                TxtSeriesName.Text = value.SeriesName
                TxtSeriesPrefix.Text = value.Prefix
                TxtSeriesSuffix.Text = value.Suffix
                SpnSeriesDigitCount.EditValue = value.DigitCount
                ' A stored next number below 1 is shown as 1; for example, 0 becomes 1.
                SpnSeriesNextNumber.EditValue = Math.Max(1L, value.NextNumber)
                ChkSeriesDefault.Checked = value.IsDefault
                ChkSeriesAllowManual.Checked = value.AllowManual
            Finally
                _isBinding = False
            End Try

            ' Set after binding so that ApplyProtection and the hint text match the loaded series.
            _isProtected = value.IsSystem
            ApplyProtection()
            UpdatePreview()
        End Using
        ' Called only after the loading scope above is disposed.
        SaveStatus.ReportLoaded()
    End Sub

    Private Sub BeginNew()
        Using SaveStatus.BeginLoading()
            _isBinding = True
            Try
                TxtSeriesID.Text = "0"
                ' This can call the service, which is why BtnNew_Click wraps BeginNew in
                ' Try/Catch.
                TxtSeriesCode.Text = VelratoItemMasterDataService.ProposeCodeSeriesCode(_connectionString)
                TxtSeriesName.Text = ""
                TxtSeriesPrefix.Text = ""
                TxtSeriesSuffix.Text = ""
                SpnSeriesDigitCount.EditValue = 6
                SpnSeriesNextNumber.EditValue = 1L
                ChkSeriesDefault.Checked = False
                ChkSeriesAllowManual.Checked = True
            Finally
                _isBinding = False
            End Try

            _isProtected = False
            ApplyProtection()
            UpdatePreview()
        End Using
        SaveStatus.ReportNew()

        ' During Prepare the window handle may not exist yet; in that case the Shown handler sets
        ' the focus.
        If IsHandleCreated Then
            TxtSeriesName.Focus()
        End If
    End Sub

    ''' <summary>
    ''' TxtSeriesCode and TxtSeriesID are not in this list, so their read-only state is not changed
    ''' here.
    ''' </summary>
    Private Sub ApplyProtection()
        Dim editor As DevExpress.XtraEditors.BaseEdit() = {
            TxtSeriesName, TxtSeriesPrefix, TxtSeriesSuffix,
            SpnSeriesDigitCount, SpnSeriesNextNumber, ChkSeriesDefault,
            ChkSeriesAllowManual
        }

        For Each control In editor
            control.Properties.ReadOnly = _isProtected
        Next

        LblHint.Text = If(_isProtected,
                          "هذا هو التسلسل الافتراضي للنظام ولا يُعدَّل. اضغط حفظ لاختياره، أو جديد لإنشاء تسلسل آخر.",
                          "التسلسل يحدد أكواد الأصناف الجديدة فقط؛ أكواد الأصناف الموجودة لا تتغير.")
    End Sub

    Private Sub FrmItemCodeSeriesCard_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Not _isProtected Then TxtSeriesName.Focus()
    End Sub

    Private Sub Preview_EditValueChanged(sender As Object, e As EventArgs) Handles TxtSeriesPrefix.EditValueChanged,
        TxtSeriesSuffix.EditValueChanged, SpnSeriesDigitCount.EditValueChanged, SpnSeriesNextNumber.EditValueChanged
        ' Skips the many events raised while LoadSeries or BeginNew fills the fields.
        If _isBinding Then Return
        UpdatePreview()
    End Sub

    ''' <summary>
    ''' Validates the trimmed prefix and suffix with the current numbers. When they are valid, the
    ''' label shows the formatted next code; otherwise it shows the translated validation message in
    ''' red.
    ''' </summary>
    Private Sub UpdatePreview()
        Dim digitCount As Integer = ReadInteger(SpnSeriesDigitCount.EditValue)
        Dim nextNumber As Long = ReadLong(SpnSeriesNextNumber.EditValue)
        Dim result = VelratoItemMasterDataService.ValidateCodeSeries(
            TxtSeriesPrefix.Text.Trim(), TxtSeriesSuffix.Text.Trim(), digitCount, nextNumber)

        If result.IsValid Then
            VelratoWorkspaceThemeHelper.ApplySemanticForeground(LblSeriesPreview, Color.FromArgb(3, 125, 68))
            LblSeriesPreview.Text = "كود الصنف التالي: " & SilaItemMasterCore.FormatSeriesCode(
                TxtSeriesPrefix.Text.Trim(), nextNumber, digitCount, TxtSeriesSuffix.Text.Trim())
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticForeground(LblSeriesPreview, Color.Firebrick)
            LblSeriesPreview.Text = "المعاينة: " & UcItemMasterManagement.TranslateServiceMessage(result.Message)
        End If
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' A new series has "0" here, so seriesID is 0 and the service treats the record as new.
        Dim seriesID As Long = ReadLong(TxtSeriesID.Text)

        ' Protected series are never written; confirming one just returns its ID as the chosen
        ' series.
        If _isProtected Then
            _savedSeriesID = seriesID
            DialogResult = DialogResult.OK
            Return
        End If

        Dim digitCount As Integer = ReadInteger(SpnSeriesDigitCount.EditValue)
        Dim nextNumber As Long = ReadLong(SpnSeriesNextNumber.EditValue)
        Dim validation = VelratoItemMasterDataService.ValidateCodeSeries(
            TxtSeriesPrefix.Text.Trim(), TxtSeriesSuffix.Text.Trim(), digitCount, nextNumber)

        If Not validation.IsValid Then
            ShowServiceError(validation.Message)
            Return
        End If

        Dim value As New VelratoItemCodeSeriesLookup() With {
            .SeriesID = seriesID,
            .SeriesCode = TxtSeriesCode.Text,
            .SeriesName = TxtSeriesName.Text,
            .Prefix = TxtSeriesPrefix.Text,
            .Suffix = TxtSeriesSuffix.Text,
            .DigitCount = digitCount,
            .NextNumber = nextNumber,
            .IsDefault = ChkSeriesDefault.Checked,
            .AllowManual = ChkSeriesAllowManual.Checked,
            .IsActive = True
        }

        ' The operation handle is passed to ReportSaved only on success; a failed result returns
        ' before reporting.
        Dim opts As SilaSaveStatusOperation = SaveStatus.BeginOperation()
        Try
            Dim result = VelratoItemMasterDataService.SaveCodeSeries(value, _connectionString, _saveUser)
            If result Is Nothing OrElse Not result.IsSuccess Then
                ShowServiceError(If(result Is Nothing, "تعذر إكمال الحفظ؛ لم تُرجع الخدمة نتيجة.", result.Message))
                Return
            End If

            _savedSeriesID = result.EntityID
            ' The text box takes the ID the service returned, so a new series now shows its
            ' assigned ID.
            TxtSeriesID.Text = result.EntityID.ToString()
            SaveStatus.ReportSaved(opts, "تم الحفظ")
            ' The original seriesID decides the history wording: 0 or less records an add,
            ' anything else an edit.
            SetUserHistory(0&, 0&, If(seriesID <= 0, "إضافة تسلسل أرقام", "تعديل تسلسل أرقام"),
                           (If(seriesID <= 0, "إضافة", "تعديل") & " تسلسل أرقام الأصناف [ " & TxtSeriesName.Text.Trim() & " ] " & " عند الساعة: " & Now() & " "))
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ' Exceptions from saving or from writing history are shown in the error dialog, and
            ' the form stays open.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر حفظ تسلسل الأرقام.", ex, NameOf(FrmItemCodeSeriesCard) & "." & NameOf(BtnSave_Click), Me, "تعذر حفظ تسلسل الأرقام." & Environment.NewLine & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        Try
            BeginNew()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر اقتراح كود تسلسل جديد.", ex, NameOf(FrmItemCodeSeriesCard) & "." & NameOf(BtnNew_Click), Me, "تعذر اقتراح كود تسلسل جديد." & Environment.NewLine & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    Private Sub FrmItemCodeSeriesCard_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                e.Handled = True
                ' PerformClick routes the shortcuts through the button handlers, so they get the
                ' same validation and error handling.
                BtnNew.PerformClick()
            Case Keys.F10
                e.Handled = True
                BtnSave.PerformClick()
            Case Keys.Escape
                ' Esc with Ctrl, Shift or Alt is left to other handlers. A plain Esc closes only
                ' if VelratoEscClose allows it.
                If e.Modifiers <> Keys.None Then Exit Select
                If VelratoEscClose.ShouldClose(Me) Then
                    e.Handled = True
                    DialogResult = DialogResult.Cancel
                    Close()
                End If
        End Select
    End Sub

    Private Shared Sub ShowServiceError(messageCode As String)
        XtraMessageBox.Show(
            UcItemMasterManagement.TranslateServiceMessage(messageCode),
            "تنبيه",
            MessageBoxButtons.OK,
            MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Null and DBNull give 0. Text is trimmed and parsed first, so " 42 " gives 42. Anything else
    ''' goes to Convert.ToInt64, which rounds a decimal 6.7 to 7. Text such as "abc", or a value out
    ''' of range, gives 0.
    ''' </summary>
    Private Shared Function ReadLong(value As Object) As Long
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Dim result As Long
        If Long.TryParse(Convert.ToString(value).Trim(), result) Then Return result
        Try
            Return Convert.ToInt64(value)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as ReadLong for Integer; a value beyond the Integer range makes
    ''' Convert.ToInt32 throw, so it returns 0.
    ''' </summary>
    Private Shared Function ReadInteger(value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Dim result As Integer
        If Integer.TryParse(Convert.ToString(value).Trim(), result) Then Return result
        Try
            Return Convert.ToInt32(value)
        Catch
            Return 0
        End Try
    End Function
End Class
