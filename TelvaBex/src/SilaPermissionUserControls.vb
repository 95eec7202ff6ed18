Imports System.Runtime.CompilerServices
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Controls
Imports DevExpress.XtraGrid

Public NotInheritable Class SilaPartyCardRouting
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Opens the creation card an operator asked for from the inline combos — the party
    ''' <em>register</em> when the target is a hidden Sub Ledger and <c>BarParty</c>
    ''' is unlocked, otherwise the plain account card — and resolves it to the AccountId a
    ''' line posts against.
    ''' </summary>
    ''' <returns>The posting account, or 0 when the operator has no permission or cancels
    ''' out of the card.</returns>
    Public Shared Function OpenCardOrParty(ByVal owner As Form, ByVal permission As String,
                                            ByVal parentTreeID As Long, ByVal initialName As String) As Long
        If Not FrmSearchTree.CanCreateAccountType(permission) Then Return 0L

        ' This branch always returns, so a hidden Sub Ledger never falls through to the plain
        ' account card.
        If VelratoPartyLinkService.SubLedgerHiddenCardItems().Contains(permission) Then
            ' Typing a hidden Sub Ledger's name IS creating the party — the party register
            ' is the front door, gated behind unlocking the identifier so only licensed
            ' operators reach it.
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarParty", True) Then
                Return 0L
            End If
            Dim pick = VelratoPartyLinkService.EligibleControls(TelvaBexModule.OBJ.SQLconn.ConnectionString, VelratoSubLedgerPickRole.General, "", "") _
                .Where(Function(c) SilaSubLedgerControlService.PartyTypePermission(c.PartyType) = permission).ToList()
            ' Prefer the group under the requested parent. Otherwise use the first eligible group,
            ' and with none return 0.
            Dim targetGroup = pick.FirstOrDefault(Function(c) c.TreeID = parentTreeID)
            If targetGroup Is Nothing Then targetGroup = pick.FirstOrDefault()
            If targetGroup Is Nothing Then Return 0L
            Using dlg As New FrmParty()
                dlg.PresetName = If(initialName, "")
                dlg.ReturnSavedPartyOnSave = True
                ' Cancelling, or closing without a saved party, yields 0, so no account is posted
                ' against.
                If dlg.ShowDialog(owner) <> DialogResult.OK OrElse dlg.SavedPartyID <= 0 Then Return 0L
                Return VelratoPartyLinkService.ResolvePostingAccount(TelvaBexModule.OBJ.SQLconn.ConnectionString,
                                                                  dlg.SavedPartyID, targetGroup.TreeID,
                                                                  targetGroup.PartyType, VelratoPartyLinkService.CurrentUserNumber())
            End Using
        End If

        ' The plain account card needs a real parent, so a non-positive parent gives 0 without
        ' showing a card.
        If parentTreeID <= 0 Then Return 0L
        Using dlg As FrmAccountCard = SilaAccountScreens.CreateCard(permission)
            dlg.TempParentTreeID = parentTreeID
            dlg.EntryLicensePermission = permission
            dlg.TempTreeName = If(initialName, "").Trim()
            Return SilaAccountScreens.ShowForCreation(dlg, owner)
        End Using
    End Function
End Class

Public NotInheritable Class SilaSearchTyping
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Routes typing aimed at <paramref name="searchBox"/> into it from each wired view's
    ''' data rows. Use this when the view has no grid Find Panel; otherwise
    ''' <see cref="AttachFindPanel"/> is the simpler route.
    ''' Several views can share one box — wire each once.
    ''' </summary>
    Public Shared Sub Attach(ByVal searchBox As TextEdit, ByVal ParamArray views() As GridView)
        If searchBox Is Nothing OrElse views Is Nothing Then Return
        For Each v As GridView In views
            If v IsNot Nothing Then
                ' Wiring a view twice adds a second handler. That handler sees Handled already set
                ' by the first and does nothing.
                AddHandler CType(v, DevExpress.XtraGrid.Views.Base.BaseView).KeyPress,
                    Sub(sender, e) Redirect(v, searchBox, e)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Routes any typing on a focus-free grid into the view's own Find Panel.
    ''' Several views can share one panel.
    ''' </summary>
    Public Shared Sub AttachFindPanel(ByVal ParamArray views() As GridView)
        If views Is Nothing Then Return
        For Each v As GridView In views
            If v IsNot Nothing Then
                AddHandler CType(v, DevExpress.XtraGrid.Views.Base.BaseView).KeyPress,
                    Sub(sender, e)
                        If ShouldRedirect(v, e) Then
                            ' The panel is shown before its FindControl is looked up. If none is
                            ' found, the keystroke stays unhandled and reaches the grid.
                            v.ShowFindPanel()
                            Dim gridControl As GridControl = CType(v, DevExpress.XtraGrid.Views.Base.BaseView).GridControl
                            Dim findControl As FindControl = If(gridControl Is Nothing, Nothing, gridControl.Controls.OfType(Of FindControl).FirstOrDefault())
                            If findControl IsNot Nothing AndAlso findControl.FindEdit IsNot Nothing Then
                                ReplaceWith(findControl.FindEdit, e)
                            End If
                        End If
                    End Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' The per-view redirect: when the keystroke would have reached the focus-free grid
    ''' (<see cref="ShouldRedirect"/>), the character replaces the box's content and its
    ''' caret lands at the end.
    ''' </summary>
    Public Shared Sub Redirect(ByVal view As GridView, ByVal searchBox As TextEdit, ByVal e As KeyPressEventArgs)
        ' A disposed, disabled or hidden box leaves the keystroke to the grid.
        If searchBox Is Nothing OrElse
           searchBox.IsDisposed OrElse Not searchBox.Enabled OrElse Not searchBox.Visible Then Return
        If Not ShouldRedirect(view, e) Then Return
        ReplaceWith(searchBox, e)
    End Sub

    ''' <summary>
    ''' True when the keystroke may be routed: a live printable character, in a grid that is
    ''' not editing a cell and not on its auto-filter row.
    ''' </summary>
    Friend Shared Function ShouldRedirect(ByVal view As GridView, ByVal e As KeyPressEventArgs) As Boolean
        If e Is Nothing OrElse e.Handled Then Return False
        ' e.KeyChar, not Char.ConvertFromUtf32(e.KeyChar) — a non-BMP Unicode keyboard event
        ' carries a lone UTF-16 surrogate here, which ConvertFromUtf32 throws on.
        If Char.IsControl(e.KeyChar) OrElse e.KeyChar = " "c Then Return False
        ' Chords are shortcuts, not search input.
        If (Control.ModifierKeys And Keys.Control) <> 0 OrElse (Control.ModifierKeys And Keys.Alt) <> 0 Then Return False
        If view IsNot Nothing Then
            ' While a cell is being edited, the character belongs to the cell editor.
            If view.IsEditing Then Return False
            ' The auto-filter row is an editor, not a data row.
            If view.FocusedRowHandle = GridControl.AutoFilterRowHandle Then Return False
        End If
        Return True
    End Function

    Private Shared Sub ReplaceWith(ByVal box As TextEdit, ByVal e As KeyPressEventArgs)
        ' Marking the key handled first keeps the grid from acting on the same character.
        e.Handled = True
        box.Focus()
        ' Select-all then SelectedText replaces the whole content. For example, "abc" plus a typed
        ' "x" becomes "x".
        box.SelectAll()
        box.SelectedText = e.KeyChar.ToString()
        ' Each keystroke replaces the content, so the caret goes to the end of the text.
        box.SelectionStart = (If(box.Text, String.Empty)).Length
        box.SelectionLength = 0
    End Sub
End Class

Public NotInheritable Class SilaPartyFilterUi
    Private Shared ReadOnly Wired As New ConditionalWeakTable(Of Control, Object)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Hides the party filter row (id box + name box + its layout item) when <c>BarParty</c>
    ''' is locked — legacy behaviour — and otherwise opens <see cref="FrmSearch"/> on a party name
    ''' click, button or Enter, mapping the picked PartyID onto <paramref name="idEdit"/> (read back
    ''' through the existing numeric path). <paramref name="selected"/> fires after a pick so the host
    ''' can auto-load. Returns <c>True</c> while active so the host skips its locked default.
    ''' </summary>
    Public Shared Function ApplyPartyLayoutFilter(ByVal idEdit As Control, ByVal nameEdit As ButtonEdit,
                                                  ByVal item As DevExpress.XtraLayout.LayoutControlItem,
                                                  Optional ByVal selected As Action = Nothing) As Boolean
        Dim isActive As Boolean = VelratoPartyLinkService.Active()
        nameEdit.Visible = isActive
        SilaReportDimensions.ApplyLayoutItem(item, isActive)
        ' Clearing both boxes stops the host from reading a stale party id while the filter is
        ' hidden.
        If Not isActive Then
            idEdit.Text = ""
            nameEdit.Text = ""
            Return False
        End If

        Dim storedId As Object = Nothing
        If Wired.TryGetValue(nameEdit, storedId) Then Return True

        ' The weak table marks this name box as wired, so calling again for the same box returns
        ' early instead of stacking a second set of handlers. It does not keep the box alive.
        Wired.Add(nameEdit, idEdit)
        Dim openLookup As Action =
            Sub()
                ' The lock is checked again at click time, because BarParty can be locked after
                ' the handlers were wired.
                If Not VelratoPartyLinkService.Active() Then Return
                Using frm As New FrmSearch
                    frm.Query = "SELECT PartyID AS i,PartyID AS no,PartyName AS name FROM dbo.TblParty WHERE Del=0"
                    frm.ShowDialog(nameEdit.FindForm())
                    ' A non-positive result means nothing was picked, and the current id and name
                    ' are left as they were.
                    If frm.ReturnedNo <= 0 Then Return
                    ' Invariant culture keeps the id digits free of locale grouping when the
                    ' numeric path reads them back.
                    idEdit.Text = Convert.ToString(frm.ReturnedNo, System.Globalization.CultureInfo.InvariantCulture)
                    nameEdit.Text = frm.ReturnedName
                    If selected IsNot Nothing Then selected.Invoke()
                End Using
            End Sub
        AddHandler nameEdit.ButtonClick,
            Sub(sender, e)
                If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
                    VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
                    idEdit.Text = ""
                    nameEdit.Text = ""
                Else
                    openLookup()
                    ' Marked after the dialog closes, so the Click of the same press still finds it.
                    VelratoComboBoxEditDeleteSupport.MarkEditorButtonClick(sender)
                End If
            End Sub
        AddHandler nameEdit.Click,
            Sub(sender, e)
                ' Each button marks its press in ButtonClick. This consumes the mark, so
                ' a button press does not also open the lookup.
                If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
                openLookup()
            End Sub
        AddHandler nameEdit.KeyDown,
            Sub(sender, e)
                If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
                    idEdit.Text = ""
                    nameEdit.Text = ""
                    e.Handled = True
                ElseIf e.KeyCode = Keys.Enter Then
                    openLookup()
                    e.Handled = True
                End If
            End Sub
        Return True
    End Function
End Class

''' <summary>
''' Generic deleted-row presentation for module grids. A deleted record must remain available
''' for review and report selection, but must not provide operational actions or data-entry UI.
''' </summary>
''' <remarks>
''' Form-owned UI state is kept in a weak table keyed by the host Form, so it goes away with the
''' form instance and never grows without bound.
''' </remarks>
Friend NotInheritable Class SilaDeletedDocumentUi
    Private Shared ReadOnly States As New ConditionalWeakTable(Of Form, ReadState)

    Private NotInheritable Class ReadState
        Public ReadOnly Editors As New Dictionary(Of BaseEdit, Boolean)()
        Public ReadOnly Buttons As New Dictionary(Of EditorButton, Boolean)()
        Public ReadOnly Views As New Dictionary(Of ColumnView, Boolean)()
    End Class

    Public Shared Sub Apply(ByVal form As Form, ByVal deleted As Boolean)
        Dim state As ReadState = Nothing
        If Not deleted Then
            If States.TryGetValue(form, state) Then
                For Each pair In state.Editors
                    ' Disposed editors are skipped. A grid whose control is gone is skipped below
                    ' as well.
                    If Not pair.Key.IsDisposed Then pair.Key.Properties.ReadOnly = pair.Value
                Next
                For Each pair In state.Buttons
                    pair.Key.Enabled = pair.Value
                Next
                For Each pair In state.Views
                    If pair.Key.GridControl IsNot Nothing AndAlso Not pair.Key.GridControl.IsDisposed Then
                        pair.Key.OptionsBehavior.Editable = pair.Value
                    End If
                Next
                ' Removing the state means the next deleted = True records fresh originals. A
                ' restore with no recorded state does nothing.
                States.Remove(form)
            End If
            Return
        End If

        ' A repeated Apply with deleted = True gets the existing state back. The ContainsKey
        ' guards in Protect then keep the values first recorded, so a restore never brings back
        ' the forced read-only values.
        state = States.GetOrCreateValue(form)
        Protect(form, state)
    End Sub

    Private Shared Sub Protect(ByVal control As Control, ByVal state As ReadState)
        Dim editor As BaseEdit = TryCast(control, BaseEdit)
        If editor IsNot Nothing Then
            ' Record only the first seen value. On a second pass the editor is already read-only,
            ' and recording that would make it stay read-only after restore.
            If Not state.Editors.ContainsKey(editor) Then state.Editors.Add(editor, editor.Properties.ReadOnly)
            editor.Properties.ReadOnly = True
            Dim buttonEdit As ButtonEdit = TryCast(editor, ButtonEdit)
            If buttonEdit IsNot Nothing Then
                For Each button As EditorButton In buttonEdit.Properties.Buttons
                    If Not state.Buttons.ContainsKey(button) Then state.Buttons.Add(button, button.Enabled)
                    button.Enabled = False
                Next
            End If
        End If

        Dim gridControl As GridControl = TryCast(control, GridControl)
        If gridControl IsNot Nothing Then
            For Each view As BaseView In gridControl.ViewCollection
                Dim columnView As ColumnView = TryCast(view, ColumnView)
                If columnView IsNot Nothing Then
                    If Not state.Views.ContainsKey(columnView) Then state.Views.Add(columnView, columnView.OptionsBehavior.Editable)
                    columnView.OptionsBehavior.Editable = False
                End If
            Next
        End If

        ' Recursion reaches editors and grids nested in panels and layout controls. Controls added
        ' after Apply are not covered.
        For Each child As Control In control.Controls
            Protect(child, state)
        Next
    End Sub
End Class
