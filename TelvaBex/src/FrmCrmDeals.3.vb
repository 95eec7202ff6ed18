' Runs the deals board screen's interaction layer: stage context menus, deal and stage moves, the
' details panel, dialogs for creating and editing records, toolbar buttons, theming and keyboard
' shortcuts. Most handlers share `snapshot`, `selectedRow`, `collapsed` and `boardVersion`.
' Changes go to `service` first and then call `Reload`, so the board is redrawn from fresh data
' rather than patched in place. Folded stage columns are stored as an XML preference. Its
' `RowVersion` is kept in `boardVersion` and passed back on each save.
Partial Public Class FrmCrmDeals
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Builds a new right-to-left menu each time a stage header is clicked. `First` throws if
    ''' `stageId` is not in the snapshot's Stages table.
    ''' </summary>
    Private Sub Board_StageMenuRequested(stageId As Long, screenPoint As Point) Handles Board.StageMenuRequested
        Dim stage = snapshot.Tables("Stages").AsEnumerable().First(Function(s) AsLong(s("ID")) = stageId)
        Dim stageMenu As New ContextMenuStrip() With {
            .RightToLeft = RightToLeft.Yes,
            .Font = New Font("Segoe UI", 10)
        }
        stageMenu.Items.Add("فرصة جديدة في هذه المرحلة", Nothing, Sub() NewRecord("Deal", stageId))
        ' The label follows the current `collapsed` state. `ToggleColumn` rethrows when saving
        ' fails, so it runs inside `SafeRun`.
        stageMenu.Items.Add(If(collapsed.Contains(stageId), "توسيع المرحلة", "طي المرحلة"), Nothing, Sub() SafeRun(Sub() ToggleColumn(stageId)))
        stageMenu.Items.Add(New ToolStripSeparator())
        stageMenu.Items.Add("تعديل الاسم واللون", Nothing, Sub() EditStage(stageId))
        ' Offset -1 moves the stage one place earlier in the SortOrder sequence, and +1 moves it
        ' one place later.
        stageMenu.Items.Add("نقل يمينًا", Nothing, Sub() MoveStage(stageId, -1))
        stageMenu.Items.Add("نقل يسارًا", Nothing, Sub() MoveStage(stageId, +1))
        stageMenu.Items.Add("أرشفة المرحلة", Nothing, Sub() ConfirmAndArchive("مرحلة دورة الحياة", "Stage", stageId, AddressOf Reload))
        ' When the menu closes, the board selection is cleared. Disposal is posted with
        ' `BeginInvoke` so the menu is not disposed while its own `Closed` event is still running.
        ' The font is created here, so it is disposed separately.
        AddHandler stageMenu.Closed, Sub()
                                         Board.ClearSelection()
                                         BeginInvoke(Sub()
                                                         Dim menuFont = stageMenu.Font
                                                         stageMenu.Dispose()
                                                         menuFont.Dispose()
                                                     End Sub)
                                     End Sub
        stageMenu.Show(screenPoint)
    End Sub

    ''' <summary>
    ''' `version` is passed unchanged to the service with the move. Both paths call `Reload`, so
    ''' after a failure the card returns to the stage stored by the service and the exception text
    ''' appears in the status bar.
    ''' </summary>
    Friend Sub MoveDeal(dealId As Long, version As Byte(), stageId As Long)
        Try
            service.MoveOpportunity(dealId, version, stageId)
            Reload()
            StatusLabel.Text = "حُفظت المرحلة الجديدة وسُجّل التغيير في سجل العميل."
        Catch ex As Exception
            Reload()
            StatusLabel.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The panel is hidden when there is no row or while the analysis tab is selected. In the
    ''' second case the fields are still filled, so they are current once the panel is shown again.
    ''' </summary>
    Private Sub ShowDetails(row As DataRow)
        Details.Visible = (row IsNot Nothing AndAlso Tabs.SelectedTabPage IsNot AnalysisPage)
        If row Is Nothing Then Return
        DetailTitle.Text = CStr(row("Name"))
        DetailCustomer.Text = Convert.ToString(row("CustomerName"))
        Dim stage = snapshot.Tables("Stages").AsEnumerable().FirstOrDefault(Function(s) AsLong(s("ID")) = AsLong(row("StageId")))
        DetailStage.Text = If(stage Is Nothing, "—", CStr(stage("Name"))) &
            If(CStr(row("Status")) = "Deferred", " (مؤجلة)", "")
        ' The expected value needs both the `canAmounts` permission and an `ExpectedValue` column
        ' in the row's table. If either is missing, the caption and value are hidden together.
        Dim showValue = canAmounts AndAlso row.Table.Columns.Contains("ExpectedValue")
        DetailValueCaption.Visible = showValue
        DetailValue.Visible = showValue
        If showValue Then
            DetailValue.Text = If(IsDBNull(row("ExpectedValue")), "لم تُحدد",
                                  Convert.ToDecimal(row("ExpectedValue")).ToString("N2") & " " & Convert.ToString(row("CurrName")))
        End If
        DetailOwner.Text = Convert.ToString(row("OwnerName"))
        If IsDBNull(row("NextDue")) Then
            DetailNext.Text = "لا توجد — حدّد الخطوة التالية بزر «متابعة جديدة»"
        Else
            ' `NextDue` is read as UTC and shown in local time. For example, 09:00 stored on a
            ' machine at UTC+3 shows as 12:00. It is marked late when that local time is before
            ' now.
            Dim dueAt = DateTime.SpecifyKind(CDate(row("NextDue")), DateTimeKind.Utc).ToLocalTime()
            DetailNext.Text = dueAt.ToString("dddd yyyy/MM/dd HH:mm") &
                If(dueAt < DateTime.Now, "  (متأخرة)", "")
        End If
        ' `TagName` may be missing from the table or DBNull. In either case both tag controls are
        ' hidden.
        Dim hasTag = row.Table.Columns.Contains("TagName") AndAlso Not IsDBNull(row("TagName"))
        DetailTagCaption.Visible = hasTag
        DetailTag.Visible = hasTag
        If hasTag Then DetailTag.Text = CStr(row("TagName"))
        ' `ApplyDetailsTheme` colours the next-step line from `selectedRow`, not from `row`.
        ApplyDetailsTheme()
    End Sub

    Private Sub DetailsClose_Click(sender As Object, e As EventArgs) Handles DetailsClose.Click
        ' Clearing `selectedRow` makes the selection-dependent buttons and the double-click do
        ' nothing until another deal is focused.
        selectedRow = Nothing
        Board.ClearSelection()
        Details.Visible = False
    End Sub

    Private Sub DealsView_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles DealsView.FocusedRowChanged
        Dim row = DealsView.GetFocusedDataRow()
        If row Is Nothing OrElse snapshot Is Nothing Then Return
        ' The grid's row is matched back to the snapshot's Deals table by ID, so `selectedRow`
        ' always refers to a snapshot row. If no match is found, the result is Nothing and the
        ' panel is hidden.
        selectedRow = snapshot.Tables("Deals").AsEnumerable().FirstOrDefault(Function(r) AsLong(r("ID")) = AsLong(row("ID")))
        ShowDetails(selectedRow)
    End Sub

    Private Sub DealsGrid_DoubleClick(sender As Object, e As EventArgs) Handles DealsGrid.DoubleClick
        If selectedRow IsNot Nothing Then SafeRun(Sub() EditRecord("Deal", CLng(selectedRow("ID"))))
    End Sub

    Private Sub LoadPreferences()
        ApplyPreferences(service.Preferences("Board"))
    End Sub

    ''' <summary>
    ''' Expects a row named "Columns" whose Value is XML such as
    ''' `&lt;Columns&gt;&lt;Stage&gt;3&lt;/Stage&gt;&lt;/Columns&gt;`. `collapsed` and
    ''' `boardVersion` are reset first, so when that row is absent every stage is expanded and the
    ''' next save sends Nothing as the version. Non-numeric ids and ids of zero or less are skipped.
    ''' Malformed XML makes `XElement.Parse` throw.
    ''' </summary>
    Private Sub ApplyPreferences(state As DataTable)
        Dim columns = state.AsEnumerable().FirstOrDefault(Function(r) CStr(r("Name")) = "Columns")
        collapsed.Clear()
        boardVersion = Nothing
        If columns IsNot Nothing Then
            boardVersion = CType(columns("RowVersion"), Byte())
            For Each stage In XElement.Parse(CStr(columns("Value"))).Elements("Stage")
                Dim id As Long
                If Long.TryParse(stage.Value, id) AndAlso id > 0 Then collapsed.Add(id)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Flips the stage in `collapsed` before saving. For example, {3, 7} with 7 toggled saves
    ''' `&lt;Columns&gt;&lt;Stage&gt;3&lt;/Stage&gt;&lt;/Columns&gt;`. The preferences are then
    ''' reread to pick up the new `RowVersion` for the next save. The board is folded only after all
    ''' of this succeeds.
    ''' </summary>
    Friend Sub ToggleColumn(id As Long)
        Dim wasCollapsed = collapsed.Contains(id)
        If wasCollapsed Then collapsed.Remove(id) Else collapsed.Add(id)
        Try
            Dim value = New XElement("Columns", collapsed.Select(Function(x) New XElement("Stage", x))).ToString()
            service.SavePreference("Board", "Columns", value, boardVersion)
            boardVersion = CType(service.Preferences("Board").Select("Name='Columns'")(0)("RowVersion"), Byte())
        Catch
            ' On any failure the set is restored and the exception rethrown, so `collapsed`, the
            ' stored preference and the board stay consistent.
            If wasCollapsed Then collapsed.Add(id) Else collapsed.Remove(id)
            Throw
        End Try
        Board.SetFolded(id, Not wasCollapsed)
    End Sub

    ''' <summary>
    ''' Only managers can reorder, and dropping a stage on itself does nothing. The dragged stage is
    ''' removed before the target is looked up, so inserting at the target's index puts it just
    ''' before the target. For example, dropping D on B in A,B,C,D gives A,D,B,C.
    ''' </summary>
    Private Sub DropStage(id As Long, targetId As Long)
        If isManager AndAlso id <> targetId Then
            Dim order = snapshot.Tables("Stages").Select("Archived=False", "SortOrder ASC, ID ASC").ToList()
            Dim moved = order.FirstOrDefault(Function(r) AsLong(r("ID")) = id)
            If moved IsNot Nothing Then
                order.Remove(moved)
                Dim targetPos = order.FindIndex(Function(r) AsLong(r("ID")) = targetId)
                If targetPos >= 0 Then
                    order.Insert(targetPos, moved)
                    ' `Clone` copies only the schema. The new sequence is carried solely by row
                    ' order in `result`, because the SortOrder values are imported unchanged.
                    Dim result = snapshot.Tables("Stages").Clone()
                    For Each row In order
                        result.ImportRow(row)
                    Next
                    service.ReorderStages(result)
                    Reload()
                End If
            End If
        End If
    End Sub

    Private Sub EditStage(id As Long)
        Using editor As New FrmCrmEditor(service, "Lookup", id, 0, 0, 0, 0)
            editor.InitialValues("Kind") = "Stage"
            editor.InitialValues("ColorKey") = "Primary"
            ' The default SortOrder puts a new stage after all existing ones. With 4 stages it is
            ' 4 * 10 + 10 = 50, and 10 when there is no snapshot.
            editor.InitialValues("SortOrder") = If(snapshot Is Nothing, 10, snapshot.Tables("Stages").Rows.Count * 10 + 10)
            editor.ShowDialog(Me)
        End Using
        Reload()
    End Sub

    ''' <summary>
    ''' Swaps the stage with its neighbour in the SortOrder, ID sequence of unarchived stages. For
    ''' A,B,C, moving C by -1 gives index 2 and neighbour 1, so the result is A,C,B. A move past
    ''' either end, or an unknown id, changes nothing.
    ''' </summary>
    Private Sub MoveStage(id As Long, offset As Integer)
        Dim order = snapshot.Tables("Stages").Select("Archived=False", "SortOrder ASC, ID ASC").ToList()
        Dim index = order.FindIndex(Function(r) AsLong(r("ID")) = id)
        Dim neighbor = index + offset
        If index >= 0 AndAlso neighbor >= 0 AndAlso neighbor < order.Count Then
            Dim moved = order(index)
            order.RemoveAt(index)
            order.Insert(neighbor, moved)
            Dim result = snapshot.Tables("Stages").Clone()
            For Each row In order
                result.ImportRow(row)
            Next
            service.ReorderStages(result)
            Reload()
        End If
    End Sub

    ''' <summary>
    ''' A deal needs a party. When none exists, a party editor opens first. If the list is still
    ''' empty afterwards, the method stops without opening the record editor. `stageId` 0 means no
    ''' preset stage.
    ''' </summary>
    Private Sub NewRecord(kind As String, Optional stageId As Long = 0)
        If service.List("Party", 0, False, "").Rows.Count = 0 Then
            Using setup As New FrmCrmEditor(service, "Party", 0, 0, 0, 0, 0)
                setup.ShowDialog(Me)
            End Using
            If service.List("Party", 0, False, "").Rows.Count = 0 Then Return
        End If
        Using editor As New FrmCrmEditor(service, kind, 0, 0, 0, 0, stageId)
            editor.ShowDialog(Me)
        End Using
        Reload()
    End Sub

    Private Sub EditRecord(kind As String, id As Long)
        Using editor As New FrmCrmEditor(service, kind, id, 0, 0, 0, 0)
            editor.ShowDialog(Me)
        End Using
        Reload()
    End Sub

    Private Sub QuickFollowup(row As DataRow)
        ' Passes the deal's party and deal ids so the new activity is preset for both.
        Using editor As New FrmCrmEditor(service, "Activity", 0, CLng(row("PartyId")), CLng(row("ID")), 0, 0)
            editor.ShowDialog(Me)
        End Using
        Reload()
    End Sub

    Private Sub OpenCustomerFile()
        If selectedRow IsNot Nothing Then
            Dim party = service.Read("Party", CLng(selectedRow("PartyId")))
            ' `PartyID` comes from the read record, and DBNull counts as 0. A positive id opens
            ' the customer file. Otherwise the party editor opens for the deal's `PartyId`.
            Dim partyId As Long = If(IsDBNull(party("PartyID")), 0L, CLng(party("PartyID")))
            If partyId > 0 Then
                FrmCrmCustomerFile.OpenForParty(Me, partyId)
            Else
                Using editor As New FrmCrmEditor(service, "Party", CLng(selectedRow("PartyId")), 0, 0, 0, 0)
                    editor.ShowDialog(Me)
                End Using
            End If
            Reload()
        End If
    End Sub

    Private Sub NewQuotation()
        If selectedRow IsNot Nothing Then
            ' Does not reload. The status text says the link to the deal is made when the
            ' quotation is saved.
            SilaCrmDesktop.NewQuotation(Me, service, CLng(selectedRow("ID")))
            StatusLabel.Text = "فُتح عرض سعر للفرصة المحددة؛ يُربط المستند بالفرصة عند حفظه."
        End If
    End Sub

    Private Sub BtnNewDeal_Click(sender As Object, e As EventArgs) Handles BtnNewDeal.Click
        SafeRun(Sub() NewRecord("Deal"))
    End Sub

    Private Sub BtnOpen_Click(sender As Object, e As EventArgs) Handles BtnOpen.Click
        If selectedRow IsNot Nothing Then SafeRun(Sub() EditRecord("Deal", CLng(selectedRow("ID"))))
    End Sub

    Private Sub BtnFollowup_Click(sender As Object, e As EventArgs) Handles BtnFollowup.Click
        If selectedRow IsNot Nothing Then SafeRun(Sub() QuickFollowup(selectedRow))
    End Sub

    Private Sub BtnAssign_Click(sender As Object, e As EventArgs) Handles BtnAssign.Click
        If selectedRow IsNot Nothing Then SafeRun(Sub()
                                                      Using form As New FrmCrmAssign(service, {CLng(selectedRow("PartyId"))}, CLng(selectedRow("ID")), 0, "")
                                                          VelratoFormPlacement.CenterOnOwner(form, Me, False)
                                                          ' `Exit Sub` inside `Using` still disposes the form,
                                                          ' and it skips both the reload and the status
                                                          ' message when the dialog is not confirmed.
                                                          If form.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                                                      End Using
                                                      Reload()
                                                      StatusLabel.Text = "أُسندت خطوة للفرصة «" & CStr(selectedRow("Name")) &
                                                          "»؛ تجدها في تبويب «كلفتُ بها» في شاشة عملي اليوم."
                                                  End Sub)
    End Sub

    Private Sub BtnQuotation_Click(sender As Object, e As EventArgs) Handles BtnQuotation.Click
        SafeRun(AddressOf NewQuotation)
    End Sub

    Private Sub BtnFile_Click(sender As Object, e As EventArgs) Handles BtnFile.Click
        SafeRun(AddressOf OpenCustomerFile)
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        SafeRun(AddressOf Reload)
    End Sub

    Private Sub BtnExport_Click(sender As Object, e As EventArgs) Handles BtnExport.Click
        SafeRun(Sub()
                    ' `DemandExport` is called before the dialog and again just before writing.
                    ' The file contains the grid's displayed rows, not the full snapshot.
                    service.DemandExport()
                    Using dialog As New SaveFileDialog() With {.Filter = "Excel (*.xlsx)|*.xlsx", .FileName = "الفرص.xlsx"}
                        If dialog.ShowDialog(Me) = DialogResult.OK Then
                            service.DemandExport()
                            DealsGrid.ExportToXlsx(dialog.FileName)
                            StatusLabel.Text = "صُدّرت الفرص المعروضة إلى " & IO.Path.GetFileName(dialog.FileName) &
                                "؛ القيم المتوقعة ليست إيرادًا محاسبيًا."
                        End If
                    End Using
                End Sub)
    End Sub

    Private Sub ApplyBoardTheme()
        Board.Invalidate()
        ApplyDetailsTheme()
        For Each chart In {FunnelChart, SourcesChart, OwnersChart}
            VelratoWorkspaceThemeHelper.ApplyChart(chart)
        Next
        For Each value In {OpenValueLabel, DeferredValueLabel, NoNextValueLabel, WinRateValueLabel, OverdueValueLabel}
            ' All five summary values get the primary accent first. The overdue value is then
            ' overridden with the danger colour, so this order must be kept.
            value.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(VelratoWorkspaceThemeHelper.ControlColor, VelratoWorkspaceThemeHelper.PrimaryColor)
            value.Appearance.Options.UseForeColor = True
        Next
        OverdueValueLabel.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(
            VelratoWorkspaceThemeHelper.ControlColor, VelratoWorkspaceThemeHelper.DangerColor)
    End Sub

    Private Sub ApplyDetailsTheme()
        ' The panel colour is a 0.6 blend of the control and window colours. All caption and
        ' next-step colours are computed against this colour.
        Dim panelColor = VelratoWorkspaceThemeHelper.Blend(
            VelratoWorkspaceThemeHelper.ControlColor, VelratoWorkspaceThemeHelper.WindowColor, 0.6F)
        Details.Appearance.BackColor = panelColor
        Details.Appearance.Options.UseBackColor = True
        For Each caption In {DetailStageCaption, DetailValueCaption, DetailOwnerCaption,
                             DetailNextCaption, DetailTagCaption, DetailCustomer}
            caption.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(panelColor)
            caption.Appearance.Options.UseForeColor = True
        Next
        ' The raw `NextDue` value is compared with `UtcNow`, matching how `ShowDetails` treats the
        ' stored value as UTC.
        DetailNext.Appearance.ForeColor =
            If(selectedRow IsNot Nothing AndAlso Not IsDBNull(selectedRow("NextDue")) AndAlso
               CDate(selectedRow("NextDue")) < DateTime.UtcNow,
               VelratoWorkspaceThemeHelper.GetAccentTextColor(panelColor, VelratoWorkspaceThemeHelper.DangerColor),
               VelratoWorkspaceThemeHelper.GetTextColor(panelColor))
        DetailNext.Appearance.Options.UseForeColor = True
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Escape
                ' The first Escape closes the details panel, and a second Escape closes the form.
                ' Returning True stops the key from reaching the focused control.
                If Details.Visible Then DetailsClose.PerformClick() Else Close()
                Return True
            Case Keys.F5
                SafeRun(AddressOf Reload)
                Return True
            Case Keys.Control Or Keys.N
                SafeRun(Sub() NewRecord("Deal"))
                Return True
            Case Keys.Control Or Keys.F
                SearchEdit.Focus()
                Return True
        End Select
        ' Any other key falls through to normal handling.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
