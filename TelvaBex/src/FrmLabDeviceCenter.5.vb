Partial Public Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ' --- Layout persistence ----------------------------------------------
    ' Only the message<->result split is saved.

    Private Sub ShowSupersededChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ShowSupersededCheck.CheckedChanged
        ' Skipped while the form is loading or before a database is set.
        If Not loading AndAlso Not String.IsNullOrEmpty(ConnectionString) Then ScheduleDetails(False)
    End Sub

    Private Sub DisplayStatus(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) _
            Handles MessageView.CustomColumnDisplayText, ResultView.CustomColumnDisplayText
        If e.Column.FieldName <> "Status" Then Return

        ' Statuses not listed keep their raw value as display text.
        Select Case (Convert.ToString(e.Value, Globalization.CultureInfo.InvariantCulture))
            Case "Received" : e.DisplayText = "مستلمة"
            Case "Parsed" : e.DisplayText = "بانتظار المراجعة"
            Case "Quarantine" : e.DisplayText = "تحتاج تدخلاً"
            Case "Applied" : e.DisplayText = "طُبقت"
            Case "QC" : e.DisplayText = "ضبط جودة"
            Case "Ignored" : e.DisplayText = "متجاهلة"
            Case "Error" : e.DisplayText = "غير مقروءة"
            ' Pending and Parsed show the same text, so users cannot tell them apart here.
            Case "Pending" : e.DisplayText = "بانتظار المراجعة"
            Case "Unrequested" : e.DisplayText = "غير مطلوب"
            Case "Superseded" : e.DisplayText = "استُبدلت"
        End Select
    End Sub

    Private Sub MessageRowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles MessageView.RowStyle
        If Not MessageView.IsDataRow(e.RowHandle) Then Return

        Dim row As System.Data.DataRow = MessageView.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return

        Dim tone As Color
        Select Case Convert.ToString(row("Status"), Globalization.CultureInfo.InvariantCulture)
            Case "Parsed" : tone = VelratoWorkspaceThemeHelper.WarningColor
            Case "Quarantine", "Error" : tone = VelratoWorkspaceThemeHelper.DangerColor
            Case "Applied" : tone = VelratoWorkspaceThemeHelper.SuccessColor
            ' Other statuses keep the grid's default background.
            Case Else : Return
        End Select

        ' Soft row tint rather than the full severity colour.
        e.Appearance.BackColor = FrmLabWorklist.RowTint(tone)
        e.Appearance.Options.UseBackColor = True
        ' Lets the row tint win over column-level appearance settings.
        e.HighPriority = True
    End Sub

    Private Sub SetStatus(ByVal message As String, Optional ByVal isError As Boolean = False)
        SilaLabChrome.SetGuidance(StatusLabel, message, If(isError, LabGuidanceKind.Danger, LabGuidanceKind.Information))
        StatusLabel.ToolTip = message
    End Sub

    Private Function LayoutKey() As String
        Return If(String.IsNullOrWhiteSpace(ConnectionString), "", SilaLabRequestViewPreferences.CreateKey(ConnectionString, CurrentUser) & "|inbox-split")
    End Function

    ' Capture the saved split and apply it now if the inbox is the visible
    ' tab. When a case tab is open, the split position is held until the user
    ' comes back to the inbox; positioning a splitter inside a hidden page
    ' leaves it un-laid-out and the saved position silently fails to apply.
    Private Sub RestoreLayout()
        Dim saved As Integer = DeviceCenterLayout.Read(LayoutKey())
        ' wantedSplit uses 0 for nothing pending, -1 for the default proportion and a positive
        ' value for a saved distance.
        wantedSplit = If(saved > 0, saved, -1)
        If Tabs.SelectedTabPage Is InboxPage Then ApplySplitter()
    End Sub

    ' One-shot: applies the pending split if the inbox has become visible. If
    ' the layout is not measurable yet (the page is hidden), wantedSplit stays
    ' set so a later attempt can retry.
    Private Sub ApplySplitter()
        If wantedSplit = 0 Then Return
        Dim maxDistance As Integer = InboxSplit.Height - InboxSplit.Panel2MinSize - InboxSplit.SplitterWidth
        ' Returning here keeps wantedSplit nonzero, so the next call retries once the page has a
        ' real size.
        If maxDistance <= InboxSplit.Panel1MinSize Then Return
        ' With no saved split, -1 falls back to 45% of the height; a 400-pixel split gets 180,
        ' then clamped between Panel1MinSize and maxDistance.
        Dim desired As Integer = If(wantedSplit < 0, CInt(InboxSplit.Height * 0.45), wantedSplit)
        ' Programmatic moves raise SplitterMoved too; this flag keeps them from counting as user
        ' drags.
        applyingSplit = True
        Try
            InboxSplit.SplitterDistance = Math.Max(InboxSplit.Panel1MinSize, Math.Min(desired, maxDistance))
            ' Cleared only after a successful assignment; either caught exception leaves the split
            ' pending.
            wantedSplit = 0
        Catch ex As InvalidOperationException
        Catch ex As ArgumentOutOfRangeException
        Finally
            applyingSplit = False
        End Try
    End Sub

    Private Sub SplitMovedByUser(ByVal sender As Object, ByVal e As SplitterEventArgs) Handles InboxSplit.SplitterMoved
        If Not applyingSplit Then splitMoved = True
    End Sub

    Private Sub SaveLayout()
        ' Only a user drag is saved, so the default or restored position is never written back as
        ' a preference.
        If Not splitMoved Then Return
        DeviceCenterLayout.Write(LayoutKey(), InboxSplit.SplitterDistance)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
