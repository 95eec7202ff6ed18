' Lets a user's permitted branches, beyond their home branch, be ticked in a grid and saved. When
' the form is shown, the user's branch rows are loaded into a DataTable, the home branch row is
' forced to Allowed, and that state is accepted as the baseline. The editor-showing handler then
' keeps that row from being edited. Saving collects the other ticked BranchIDs, hands them to the
' branch service, invalidates the branch scope and writes a history entry. A save whose outcome is
' unknown sets a flag that blocks further saves on this form instance.
Imports System.ComponentModel
Imports System.Globalization

Public Class FrmUserBranches

    Private ReadOnly targetUserNo As Long
    Private ReadOnly homeBranchId As Long
    Private table As DataTable
    ''' <summary>
    ''' Set only when SaveUserBranches throws the outcome-unknown exception. Once it is true,
    ''' SaveClick refuses to save again until the form is reopened.
    ''' </summary>
    Private _branchSaveUnknown As Boolean

    Public Sub New(userNo As Long, userName As String, homeBranch As Long)
        InitializeComponent()
        targetUserNo = userNo
        homeBranchId = homeBranch
        ' The lambda reads targetUserNo each time it runs. An unsaved user (number zero or less)
        ' yields an empty identity.
        SaveStatus.RecordIdentity = Function() If(targetUserNo <= 0, "", targetUserNo.ToString(CultureInfo.InvariantCulture))
        Text = "الإعدادات | الفروع المسموحة - " & If(userName, "").Trim()
    End Sub

    Private Shared Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
    End Function

    Private Sub UserBranchesShown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Using SaveStatus.BeginLoading()
                If Not VelratoBranchService.SchemaReady(Cs()) Then
                    Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإتاحة الفروع.")
                End If
                ' A user number of zero or less means the user record does not exist yet, so there
                ' is nothing to attach branches to.
                If targetUserNo <= 0 Then
                    Throw New InvalidOperationException("احفظ المستخدم أولًا ثم حدّد فروعه.")
                End If
                table = VelratoBranchService.ReadUserBranches(Cs(), targetUserNo)
                For Each row As DataRow In table.Rows
                    ' ذو الفرع الأصلي دائمًا يعمل فيه: مؤشَّر ولا يُعطَّل
                    If Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture) = homeBranchId Then
                        row("Allowed") = True
                    End If
                Next
                ' Accepting changes makes the forced Allowed value part of the loaded baseline
                ' rather than a pending edit.
                table.AcceptChanges()
                Grid.DataSource = table
                ' An empty table takes priority, so the no-home-branch note appears only when
                ' branches exist.
                If table.Rows.Count = 0 Then
                    StatusLabel.Text = "لا توجد فروع بعد. أنشئ الفروع من «الإعدادات | الفروع» أولًا."
                ElseIf homeBranchId <= 0 Then
                    StatusLabel.Text =
                        "لا فرع أصلي لهذا المستخدم: يعمل في الفروع المؤشَّرة فقط، وإن لم تؤشّر شيئًا يعمل في الفرع الرئيسي."
                End If
            End Using
            SaveStatus.ReportLoaded()
            If _branchSaveUnknown Then
                SaveStatus.ReportSaveUnknown(SaveStatus.BeginOperation())
            End If
        Catch ex As Exception
            ' Any load failure, including both guard exceptions, is reported and then closes the
            ' form, so the grid is never left partly loaded.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmUserBranches.UserBranchesShown",
                Me,
                ex.Message,
                MessageBoxIcon.Exclamation,
                "")
            Close()
        End Try
    End Sub

    Private Sub BranchEditorShowing(sender As Object, e As CancelEventArgs) Handles View.ShowingEditor
        Dim row As DataRow = View.GetFocusedDataRow()
        ' Without a home branch, every row stays editable.
        If row Is Nothing OrElse homeBranchId <= 0 Then Return
        If Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture) <> homeBranchId Then Return

        ' Cancelling the editor keeps the home branch ticked. SaveClick skips that row anyway.
        e.Cancel = True
        StatusLabel.Text =
            "«" & Convert.ToString(row("BranchName"), CultureInfo.InvariantCulture) &
            "» هو الفرع الأصلي للمستخدم؛ غيّره من بطاقة المستخدم."
    End Sub

    Private Sub SaveClick(sender As Object, e As EventArgs) Handles BtnSave.Click
        Dim saveStep As SilaSaveStatusOperation = Nothing
        Try
            If _branchSaveUnknown Then
                StatusLabel.Text = "تعذر تأكيد الحفظ السابق. أغلق الشاشة وأعد فتح إعدادات المستخدم قبل المحاولة."
                Return
            End If
            ' Closing the editor and updating the row push a checkbox still being edited into the
            ' DataTable. Without this, the last click could be missing from the saved list.
            View.CloseEditor()
            View.UpdateCurrentRow()
            If table Is Nothing Then Return

            Dim allowedIDs As New List(Of Long)
            For Each row As DataRow In table.Rows
                Dim id As Long = Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture)
                ' The home branch is never sent even though it shows ticked. For example, with
                ' branch 1 as home, branch 2 ticked and branch 3 unticked, allowedIDs is [2].
                If id = homeBranchId Then Continue For
                ' A DBNull Allowed value counts as not allowed.
                If Not IsDBNull(row("Allowed")) AndAlso
                   Convert.ToBoolean(row("Allowed"), CultureInfo.InvariantCulture) Then
                    allowedIDs.Add(id)
                End If
            Next

            ' The operation starts right before the database write, so the status covers only that
            ' call.
            saveStep = SaveStatus.BeginOperation()
            Dim changes As Integer = VelratoBranchService.SaveUserBranches(Cs(), targetUserNo, allowedIDs,
                                                                        MedicalClinicalSql.UserNo())
            SaveStatus.ReportSaved(
                saveStep,
                If(changes = 0, "لا تغيير في الفروع المسموحة", "تم الحفظ"))
            ' Runs only after SaveUserBranches returns without throwing.
            VelratoBranchScope.Invalidate()
            TelvaBexModule.SetUserHistory(0, targetUserNo, "الفروع المسموحة",
                                            "تعديل الفروع المسموحة للمستخدم [ " & targetUserNo &
                                            " ] (" & allowedIDs.Count & " فرع) عند الساعة: " & Now & " ")
            StatusLabel.Text =
                If(changes = 0, "لا تغيير في الفروع المسموحة.", "حُفظت الفروع المسموحة.")
            DialogResult = DialogResult.OK
            Close()
        Catch ex As VelratoUserBranchSaveOutcomeUnknownException
            ' The flag stays set for this instance. Reopening the form gives a fresh instance that
            ' can re-read the stored state before another attempt.
            _branchSaveUnknown = True
            SaveStatus.ReportSaveUnknown(saveStep)
            StatusLabel.Text = "تعذر تأكيد حفظ الفروع المسموحة. أغلق الشاشة وأعد فتح إعدادات المستخدم وتحقق قبل المحاولة."
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                StatusLabel.Text,
                ex,
                "FrmUserBranches.SaveClick",
                Me,
                "",
                MessageBoxIcon.Exclamation,
                "")
        Catch ex As Exception
            ' CustomerMessage receives the raw exception message together with the fallback text.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmUserBranches.SaveClick",
                Me,
                ex.Message,
                MessageBoxIcon.Exclamation,
                "")
        End Try
    End Sub

    Private Sub UserBranchesKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Close()
        ElseIf e.KeyCode = Keys.F10 Then
            e.Handled = True
            ' F10 goes through the same SaveClick path, including the unknown-save guard.
            BtnSave.PerformClick()
        End If
    End Sub

End Class
