Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Shared account quick-actions menu. One menu builder feeds read-only
''' account name editors and account grids, so the action set, the
''' permission gates and the documents opened stay consistent everywhere.
''' Account grids are wired through <see cref="AttachGrid"/>. Account
''' resolution is injected as a delegate.
''' </summary>
Public NotInheritable Class SilaAccountQuickActions

    ''' <summary>Account-statement license module key.</summary>
    Public Const KeyStatement As String = "BarTreeHaraka"

    ''' <summary>Financial-voucher license module key.</summary>
    Public Const KeyVoucher As String = "BarFinancialTxn"

    ''' <summary>Receipt-in license module key.</summary>
    Public Const KeyReceiptIn As String = "BarEsalQabd"

    ''' <summary>Receipt-out license module key.</summary>
    Public Const KeyReceiptOut As String = "BarEsalSarf"

    ''' <summary>Chart-of-accounts license module key.</summary>
    Public Const KeyAccountCard As String = "BarTree"

    ''' <summary>Sub-ledger card license module key.</summary>
    Public Const KeyPartyCard As String = "BarParty"

    ''' <summary>Account balance license module key.</summary>
    Public Const KeyBalance As String = "BarTreeMelsavel"

    ''' <summary>License module key for the account-info copy item.</summary>
    Public Const KeyCopy As String = "Copy"

    ''' <summary>The label shown for the command.</summary>
    Public Const CaptionStatement As String = "كشف حساب"

    ''' <summary>The label shown for the command.</summary>
    Public Const CaptionVoucher As String = "سند مالي لهذا الحساب"

    ''' <summary>The label shown for the command.</summary>
    Public Const CaptionReceiptIn As String = "إيصال قبض لهذا الحساب"

    ''' <summary>The label shown for the command.</summary>
    Public Const CaptionReceiptOut As String = "إيصال دفع لهذا الحساب"

    ''' <summary>The label shown for the command.</summary>
    Public Const CaptionAccountCard As String = "بطاقة الحساب"

    ''' <summary>The label shown for the command.</summary>
    Public Const CaptionPartyCard As String = "بطاقة الأستاذ المساعد"

    ''' <summary>The label shown for the command.</summary>
    Public Const CaptionBalance As String = "عرض الرصيد"

    ''' <summary>The label shown for the command.</summary>
    Public Const CaptionCopy As String = "نسخ الاسم والرقم"

    Private Const MessageTitle As String = "رسـالة"

    ''' <summary>FrmEsal FormType 8: receipt-in.</summary>
    Public Const ReceiptInFormType As Integer = 8

    ''' <summary>FrmEsal FormType 9: receipt-out.</summary>
    Public Const ReceiptOutFormType As Integer = 9

    ''' <summary>
    ''' Loaded once under IconLock and never reset, so a failed or partial load stays as it is for
    ''' the process lifetime.
    ''' </summary>
    Private Shared _icons As Dictionary(Of String, SvgImage)
    ''' <summary>
    ''' Items built here carry this exact object, and RemoveOwnItems matches it by reference, so no
    ''' caption or other tag can collide with it.
    ''' </summary>
    Private Shared ReadOnly ItemTag As New Object()
    ''' <summary>
    ''' Keys are held weakly, so a disposed editor and its state can be collected without a detach
    ''' call.
    ''' </summary>
    Private Shared ReadOnly Editors As New ConditionalWeakTable(Of Control, EditorState)()
    Private Shared ReadOnly Views As New ConditionalWeakTable(Of GridView, GridState)()
    Private Shared ReadOnly IconLock As New Object()

    ' A throwaway empty strip: assigning one to an editor suppresses the
    ' standard Cut/Copy/Paste menu on the right button without disturbing
    ' the ordinary text shortcuts.
    Private Shared ReadOnly EmptyMenu As New ContextMenuStrip()

    Private NotInheritable Class EditorState
        Public Resolve As Func(Of SilaAccountQuickActionContext)
        Public IdEditor As TextEdit
        Public Hide As String()
    End Class

    Private NotInheritable Class GridState
        Public Resolve As Func(Of Integer, SilaAccountQuickActionContext)
        Public TreeIdField As String
        Public TreeNameField As String
        Public Hide As String()
    End Class

    ''' <summary>
    ''' An account-card layout: the company column holding its category root,
    ''' the permission that opens it and its caption.
    ''' </summary>
    Friend NotInheritable Class AccountCardKind
        Public Property RootColumn As String
        Public Property Permission As String
        Public Property Caption As String
    End Class

    ''' <summary>
    ''' Order matters when two kinds share a root: ResolveAccountCard keeps the first.
    ''' </summary>
    Friend Shared ReadOnly CardKinds As AccountCardKind() = New AccountCardKind() {
        New AccountCardKind() With {.RootColumn = "TreeID_Customer", .Permission = "BarCustomer", .Caption = "بطاقة عميل"},
        New AccountCardKind() With {.RootColumn = "TreeID_Supplier", .Permission = "BarSupplier", .Caption = "بطاقة مورد"},
        New AccountCardKind() With {.RootColumn = "TreeID_Employee", .Permission = "BarEmployee", .Caption = "بطاقة موظف"},
        New AccountCardKind() With {.RootColumn = "TreeID_Mandob", .Permission = "BarMandob", .Caption = "بطاقة مندوب"},
        New AccountCardKind() With {.RootColumn = "TreeID_OtherMaden", .Permission = "BarOtherMaden", .Caption = "مدينون آخرون"},
        New AccountCardKind() With {.RootColumn = "TreeID_OtherDaen", .Permission = "BarOtherDaen", .Caption = "دائنون مختلفون"},
        New AccountCardKind() With {.RootColumn = "TreeID_Masrof", .Permission = "BarMasrof", .Caption = "بطاقة مصروف"},
        New AccountCardKind() With {.RootColumn = "TreeID_Khazena", .Permission = "BarKhazena", .Caption = "بطاقة خزينة"},
        New AccountCardKind() With {.RootColumn = "TreeID_Bank", .Permission = "BarBank", .Caption = "بطاقة مصرف"}
    }

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Nothing becomes an empty array and blank keys are dropped, so a stored Hide is never
    ''' Nothing. BuildItems compares the keys case-insensitively.
    ''' </summary>
    Private Shared Function HideList(ByVal hide As IEnumerable(Of String)) As String()
        If hide Is Nothing Then
            Return New String() {}
        End If
        Return hide.Where(Function(key) Not String.IsNullOrWhiteSpace(key)).ToArray()
    End Function

    ''' <summary>
    ''' Attaches the right-click quick-actions menu to a read-only account
    ''' name editor. The menu opens only on the right button; the editor's
    ''' existing shortcuts are left untouched. <paramref name="resolve"/> is called
    ''' on demand and returns the account of the moment, or Nothing.
    ''' </summary>
    Public Shared Sub Attach(ByVal nameEditor As Control,
                             ByVal idEditor As TextEdit,
                             ByVal resolve As Func(Of SilaAccountQuickActionContext),
                             Optional ByVal hide As IEnumerable(Of String) = Nothing)
        ' Attaching again to the same editor only replaces its state. Handlers are added once, so
        ' repeated calls never duplicate the menu.
        If nameEditor Is Nothing OrElse resolve Is Nothing Then Return
        Dim state As EditorState = Nothing
        If Editors.TryGetValue(nameEditor, state) Then
            state.Resolve = resolve
            state.IdEditor = idEditor
            state.Hide = HideList(hide)
            Return
        End If
        Editors.Add(nameEditor, New EditorState With {.Resolve = resolve, .IdEditor = idEditor, .Hide = HideList(hide)})
        AddHandler nameEditor.MouseUp, AddressOf EditorMouseUp
        AddHandler nameEditor.KeyDown, AddressOf EditorKeyDown
        SuppressSystemEditMenu(nameEditor)
    End Sub

    ''' <summary>
    ''' Replaces the framework's own Cut/Copy/Paste strip of a read-only or
    ''' non-standard button editor with an empty shared strip, so it never
    ''' shows on the right button. A caller that set its own strip is never
    ''' overridden.
    ''' </summary>
    Private Shared Sub SuppressSystemEditMenu(ByVal editor As Control)
        Dim textEditor As TextEdit = TryCast(editor, TextEdit)
        ' Only TextEdit controls are touched. A strip or ContextMenu the caller set stays in
        ' place.
        If textEditor Is Nothing OrElse editor.ContextMenuStrip IsNot Nothing _
             OrElse editor.ContextMenu IsNot Nothing Then Return
        Dim button As RepositoryItemButtonEdit = TryCast(textEditor.Properties, RepositoryItemButtonEdit)
        ' An editable Standard-style editor keeps the framework menu. Only read-only editors, or
        ' button editors in another style, get the empty strip.
        If (button IsNot Nothing AndAlso Not button.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard) _
             OrElse textEditor.Properties.ReadOnly Then
            editor.ContextMenuStrip = EmptyMenu
        End If
    End Sub

    Private Shared Sub EditorMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e Is Nothing OrElse Not e.Button = MouseButtons.Right Then Return
        Dim editor As Control = TryCast(sender, Control)
        If editor Is Nothing Then Return
        ShowAt(editor, e.Location)
    End Sub

    Private Shared Sub EditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e Is Nothing Then Return
        ' Shift+F10 and the Apps key are the Windows keyboard gestures for a context menu.
        Dim shifted As Boolean = e.KeyCode = Keys.F10 AndAlso e.Shift
        If Not (e.KeyCode = Keys.Apps OrElse shifted) Then Return
        Dim editor As Control = TryCast(sender, Control)
        ' The menu anchors at the editor's bottom centre; a 200×20 editor gives (100, 20). The key
        ' is consumed only when a menu actually opened.
        If editor Is Nothing OrElse Not ShowAt(editor, New Point(editor.Width \ 2, editor.Height)) Then Return
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

    ''' <summary>Opens the account quick-actions menu of an attached editor from the host's own input dispatcher.</summary>
    Public Shared Function ShowFor(ByVal nameEditor As Control) As Boolean
        If nameEditor Is Nothing Then Return False
        ' Returns False when nothing was shown, so the host can pass the key on.
        Return ShowAt(nameEditor, New Point(nameEditor.Width \ 2, nameEditor.Height))
    End Function

    Friend Shared Function ItemsFor(ByVal nameEditor As Control) As List(Of DXMenuItem)
        Dim hide As String() = Nothing
        Dim ctx As SilaAccountQuickActionContext = ContextFor(nameEditor, hide)
        If ctx Is Nothing Then Return New List(Of DXMenuItem)()
        Return BuildItems(ctx, AddressOf DefaultCan, hide)
    End Function

    Private Shared Function ContextFor(ByVal nameEditor As Control, ByRef hide As String()) As SilaAccountQuickActionContext
        Dim state As EditorState = Nothing
        If nameEditor Is Nothing OrElse Not Editors.TryGetValue(nameEditor, state) Then Return Nothing
        hide = state.Hide
        Dim ctx As SilaAccountQuickActionContext = ResolveSafely(state.Resolve)
        If ctx Is Nothing Then Return Nothing
        ' Values from the resolver win. The ID editor, the name editor's text and the host form
        ' fill only the gaps. The fill-ins are written into the object the resolver returned.
        If ctx.TreeID <= 0 AndAlso state.IdEditor IsNot Nothing Then
            ctx.TreeID = ToLong(state.IdEditor.Text)
        End If
        If String.IsNullOrWhiteSpace(ctx.TreeName) Then
            ctx.TreeName = If(nameEditor.Text, String.Empty).Trim()
        End If
        If ctx.Owner Is Nothing Then
            ctx.Owner = nameEditor.FindForm()
        End If
        Return ctx
    End Function

    Private Shared Function ShowAt(ByVal editor As Control, ByVal location As Point) As Boolean
        Try
            Dim hide As String() = Nothing
            Dim ctx As SilaAccountQuickActionContext = ContextFor(editor, hide)
            If ctx Is Nothing Then Return False
            Dim items As List(Of DXMenuItem) = BuildItems(ctx, AddressOf DefaultCan, hide)
            ' With no allowed item, nothing opens and False is returned.
            If items.Count = 0 Then Return False
            Dim menu As New DXPopupMenu()
            For Each item As DXMenuItem In items
                menu.Items.Add(item)
            Next
            MenuManagerHelper.ShowMenu(menu, LookAndFeelOf(editor), Nothing, editor, location)
            Return True
        Catch ex As Exception
            ' Failures while resolving or building show as a warning over the host form.
            ShowMessage(OwnerOf(editor), ex.Message)
            Return False
        End Try
    End Function

    Private Shared Function OwnerOf(ByVal editor As Control) As Form
        If editor IsNot Nothing Then Return editor.FindForm()
        Return Nothing
    End Function

    ''' <summary>
    ''' The skin comes from the editor, then from an XtraForm host, then from the default.
    ''' </summary>
    Private Shared Function LookAndFeelOf(ByVal ctl As Control) As DevExpress.LookAndFeel.UserLookAndFeel
        Dim baseEditor As BaseControl = TryCast(ctl, BaseControl)
        If baseEditor IsNot Nothing AndAlso baseEditor.LookAndFeel IsNot Nothing Then Return baseEditor.LookAndFeel
        Dim hostForm As XtraForm = TryCast(If(ctl Is Nothing, Nothing, ctl.FindForm()), XtraForm)
        If hostForm IsNot Nothing AndAlso hostForm.LookAndFeel IsNot Nothing Then Return hostForm.LookAndFeel
        Return DevExpress.LookAndFeel.UserLookAndFeel.Default
    End Function

    ''' <summary>
    ''' Wires the right-click quick-actions menu into an account grid.
    ''' <paramref name="resolve"/> receives the row handle of the
    ''' clicked row and returns the account of that moment, or Nothing.
    ''' </summary>
    Public Shared Sub AttachGrid(ByVal view As GridView,
                                 ByVal treeIdField As String,
                                 ByVal treeNameField As String,
                                 ByVal resolve As Func(Of Integer, SilaAccountQuickActionContext),
                                 Optional ByVal hide As IEnumerable(Of String) = Nothing)
        If view Is Nothing OrElse resolve Is Nothing Then Return
        Dim state As GridState = Nothing
        If Views.TryGetValue(view, state) Then
            state.Resolve = resolve
            state.TreeIdField = treeIdField
            state.TreeNameField = treeNameField
            state.Hide = HideList(hide)
            Return
        End If
        Views.Add(view, New GridState With {
            .Resolve = resolve, .TreeIdField = treeIdField, .TreeNameField = treeNameField, .Hide = HideList(hide)})
        AddHandler view.PopupMenuShowing, AddressOf GridPopupMenuShowing
    End Sub

    Private Shared Sub GridPopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs)
        Try
            Dim view As GridView = TryCast(sender, GridView)
            If view Is Nothing OrElse e Is Nothing OrElse e.Menu Is Nothing Then Return
            ' Own items are stripped before the row check, so items from an earlier showing never
            ' stay on a header, group or empty-area menu.
            RemoveOwnItems(e.Menu)
            ' Only data rows qualify. Group rows and other special rows have negative handles.
            If Not e.MenuType = GridMenuType.Row OrElse e.HitInfo Is Nothing OrElse Not e.HitInfo.InRow _
                OrElse e.HitInfo.RowHandle < 0 Then Return
            Dim state As GridState = Nothing
            If Not Views.TryGetValue(view, state) Then Return
            Dim rowHandle As Integer = e.HitInfo.RowHandle
            ' The clicked row is focused first, so the focused row is the one the actions act on.
            view.FocusedRowHandle = rowHandle
            ' Exceptions from the resolver count as no account.
            Dim ctx As SilaAccountQuickActionContext = ResolveSafely(Function() state.Resolve(rowHandle))
            If ctx Is Nothing Then Return
            If ctx.TreeID <= 0 AndAlso Not String.IsNullOrWhiteSpace(state.TreeIdField) Then
                ' Values from the resolver win. Grid cells fill only a missing number or name; the
                ' name uses the cell's display text.
                ctx.TreeID = ToLong(view.GetRowCellValue(rowHandle, state.TreeIdField))
            End If
            If String.IsNullOrWhiteSpace(ctx.TreeName) AndAlso Not String.IsNullOrWhiteSpace(state.TreeNameField) Then
                ctx.TreeName = If(view.GetRowCellDisplayText(rowHandle, state.TreeNameField), String.Empty).Trim()
            End If
            If ctx.Owner Is Nothing AndAlso view.GridControl IsNot Nothing Then
                ctx.Owner = view.GridControl.FindForm()
            End If
            ' The grid closes its inline editor, if one is active, before the
            ' routed command runs.
            ctx.BeforeRun = Sub()
                                Try
                                    view.CloseEditor()
                                Catch
                                End Try
                            End Sub
            Dim items As List(Of DXMenuItem) = BuildItems(ctx, AddressOf DefaultCan, state.Hide)
            If items.Count = 0 Then Return
            ' The first own item opens a group, which separates it from the grid's built-in items.
            items(0).BeginGroup = True
            For Each item As DXMenuItem In items
                e.Menu.Items.Add(item)
            Next
        Catch
            ' The right-click menu must never break the grid.
        End Try
    End Sub

    Private Shared Sub RemoveOwnItems(ByVal menu As DXPopupMenu)
        If menu Is Nothing Then Return
        For i As Integer = menu.Items.Count - 1 To 0 Step -1
            If menu.Items(i).Tag Is ItemTag Then
                menu.Items.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the shared context-menu items: it filters them by the can gate
    ''' and by Hide, never gates the copy item, and under reference mode keeps
    ''' only the statement, balance and copy items.
    ''' </summary>
    Public Shared Function BuildItems(ByVal ctx As SilaAccountQuickActionContext,
                                      ByVal can As Func(Of String, Boolean),
                                      Optional ByVal hide As IEnumerable(Of String) = Nothing) As List(Of DXMenuItem)
        Dim items As New List(Of DXMenuItem)()
        ' An account number of zero or less yields an empty list; even the copy item needs a
        ' positive number.
        If ctx Is Nothing OrElse ctx.TreeID <= 0 Then Return items
        Dim hideSet As New HashSet(Of String)(If(hide, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        ' first puts a separator only on the first item after a group boundary, and only when an
        ' earlier group added something. No separator ever leads the menu, and an empty group
        ' leaves no double separator. Example: if only the account card and copy are allowed, the
        ' card starts the menu with no separator and copy gets one.
        Dim first As Boolean = False

        Dim add As Action(Of String, String, Action(Of SilaAccountQuickActionContext)) =
            Sub(caption As String, iconKey As String, work As Action(Of SilaAccountQuickActionContext))
                Dim item As New DXMenuItem(caption, Sub() RunLater(ctx, work))
                item.SvgImage = IconOf(iconKey)
                item.Tag = ItemTag
                item.BeginGroup = first
                first = False
                items.Add(item)
            End Sub

        Dim allow As Func(Of String, Boolean) =
            Function(key As String) As Boolean
                ' Order matters here. Hide beats every key, copy included. Reference mode comes
                ' next. Copy then bypasses the gate. A Nothing gate, or one that throws, denies
                ' every gated key.
                If hideSet.Contains(key) Then Return False
                ' Reference mode keeps only the statement, balance and copy items.
                If SilaReferenceMode.Active AndAlso Not key = KeyStatement _
                     AndAlso Not key = KeyBalance AndAlso Not key = KeyCopy Then Return False
                If key = KeyCopy Then Return True
                If can Is Nothing Then Return False
                Try
                    Return can(key)
                Catch
                    Return False
                End Try
            End Function

        If allow(KeyStatement) Then
            add(CaptionStatement, "StatementSvg", AddressOf OpenStatement)
        End If
        If allow(KeyVoucher) Then
            add(CaptionVoucher, "VoucherSvg", AddressOf OpenVoucher)
        End If
        If allow(KeyReceiptIn) Then
            add(CaptionReceiptIn, "ReceiptInSvg", Sub(c As SilaAccountQuickActionContext) OpenReceipt(c, ReceiptInFormType))
        End If
        If allow(KeyReceiptOut) Then
            add(CaptionReceiptOut, "ReceiptOutSvg", Sub(c As SilaAccountQuickActionContext) OpenReceipt(c, ReceiptOutFormType))
        End If
        ' Receipts end the first group; the account and sub-ledger cards form the second.
        first = items.Count > 0
        If allow(KeyAccountCard) Then
            add(CaptionAccountCard, "AccountCardSvg", AddressOf OpenAccountCard)
        End If
        If allow(KeyPartyCard) Then
            add(CaptionPartyCard, "PartyCardSvg", AddressOf OpenPartyCard)
        End If
        first = items.Count > 0
        If allow(KeyBalance) Then
            add(CaptionBalance, "BalanceSvg", AddressOf ShowBalance)
        End If
        If allow(KeyCopy) Then
            add(CaptionCopy, "CopySvg", AddressOf CopyNameAndNumber)
        End If
        Return items
    End Function

    ''' <summary>
    ''' The default can gate: the license module key and the user's
    ''' permissions, evaluated at call time so permission changes take
    ''' effect at once.
    ''' </summary>
    Public Shared Function DefaultCan(ByVal key As String) As Boolean
        ' The gate is evaluated at every menu build. Any exception denies the key.
        Try
            Select Case key
                Case KeyStatement
                    Return SilaPermissionEvaluator.CanExecuteLegacyField(KeyStatement, False) AndAlso
                            SilaAccountStatementSelectionPolicy.CanChooseGeneralForCurrentUser()
                Case KeyVoucher
                    ' The voucher needs its license module plus the session's
                    ' Access and Create rights.
                    If Not VelratoModuleAccessService.PermissionLicenseAllowed(KeyVoucher, False) Then Return False
                    Dim rights As SilaFinancialTxnRights = SilaFinancialTxnRights.FromCurrentSession()
                    Return rights.Access AndAlso rights.Create
                Case KeyPartyCard
                    Return SilaSubLedgerDisplay.IsEnabledCached() AndAlso
                            VelratoModuleAccessService.ScopeAvailable("AccountCards") AndAlso
                            SilaPermissionEvaluator.CanExecuteLegacyField(KeyPartyCard, False)
                Case KeyCopy
                    Return True
                Case KeyAccountCard
                    If SilaPermissionEvaluator.CanExecuteLegacyField(KeyAccountCard, False) Then Return True
                    ' The item shows when the chart permission or any category-card permission
                    ' holds. OpenAccountCard decides at open time which one is used.
                    Return CardKinds.Any(Function(kind) SilaPermissionEvaluator.CanExecuteLegacyField(kind.Permission, False))
                Case Else
                    ' This branch covers the receipts, balance and any other key.
                    Return SilaPermissionEvaluator.CanExecuteLegacyField(key, False)
            End Select
        Catch
            Return False
        End Try
    End Function

    Private Shared Sub RunLater(ByVal ctx As SilaAccountQuickActionContext,
                                ByVal work As Action(Of SilaAccountQuickActionContext))
        If ctx Is Nothing OrElse work Is Nothing Then Return
        Dim runner As New Action(Sub()
                                     Try
                                         If ctx.BeforeRun IsNot Nothing Then ctx.BeforeRun.Invoke()
                                         work(ctx)
                                     Catch ex As Exception
                                         ' ShowBalance is an Async Sub and returns to this point
                                         ' at its first Await. Its later failures are handled
                                         ' inside it, not here.
                                         ShowMessage(ctx.Owner, ex.Message)
                                     End Try
                                 End Sub)
        Dim owner As Form = ctx.Owner
        ' BeginInvoke queues the work on the owner's message loop, so it runs after the menu has
        ' closed and the click handler has returned. With no live handle, the work runs inline on
        ' the calling thread.
        If owner IsNot Nothing AndAlso owner.IsHandleCreated AndAlso Not owner.IsDisposed Then
            owner.BeginInvoke(runner)
        Else
            runner.Invoke()
        End If
    End Sub

    Private Shared Sub ShowMessage(ByVal owner As Form, ByVal message As String)
        Try
            If owner IsNot Nothing AndAlso Not owner.IsDisposed Then
                XtraMessageBox.Show(owner, message, MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                XtraMessageBox.Show(message, MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch
        End Try
    End Sub

    Private Shared Sub OpenStatement(ByVal ctx As SilaAccountQuickActionContext)
        ' Using disposes the form after the modal dialog closes. AfterClose runs only after that.
        Using frm As New FrmTreeHaraka()
            frm.SelectedTreeID = ctx.TreeID
            frm.SelectedCurrID = ctx.CurrID
            frm.SelectedCurrName = If(ctx.CurrName, String.Empty)
            frm.TempGarmetraAmalID = ctx.WorkOrderID
            frm.TempGarmetraAmalDocumentType = ctx.WorkOrderDocumentType
            frm.MinimizeBox = False
            If ctx.Owner IsNot Nothing Then
                frm.ShowDialog(ctx.Owner)
            Else
                frm.ShowDialog()
            End If
        End Using
        If ctx.AfterClose IsNot Nothing Then
            ctx.AfterClose.Invoke()
        End If
    End Sub

    Private Shared Sub OpenVoucher(ByVal ctx As SilaAccountQuickActionContext)
        FrmFinancialVoucher.OpenForAccount(ctx.Owner, ctx.TreeID, ctx.TreeName)
    End Sub

    Private Shared Sub OpenReceipt(ByVal ctx As SilaAccountQuickActionContext, ByVal formType As Integer)
        ' The main window opens the receipt when one exists. Otherwise the receipt opens as a
        ' modeless form; a modeless form disposes itself on close, so no Using is needed.
        Dim main As FrmMain = Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault()
        If main IsNot Nothing Then
            ' The main window opens the receipt when it is available.
            main.OpenEsalForAccount(formType, ctx.TreeID)
            Return
        End If

        Dim frm As New FrmEsal() With {.FormType_Number = formType, .TempTreeID = ctx.TreeID}
        frm.Text = ""
        If ctx.Owner IsNot Nothing Then
            VelratoFormPlacement.CenterOnOwner(frm, ctx.Owner, False)
            frm.Show(ctx.Owner)
        Else
            frm.Show()
        End If
    End Sub

    ''' <summary>
    ''' The account-card layout <paramref name="treeId"/> resolves to, and
    ''' <paramref name="directParent"/> - the account's direct parent. The
    ''' ancestor chain is read once, deepest row first, and serves both the
    ''' root lookup and the preselected parent. When the chain cannot be read
    ''' the parent stays 0. The matched root is exact: no layout is guessed.
    ''' </summary>
    Friend Shared Function ResolveAccountCard(ByVal treeId As Long, ByRef kind As AccountCardKind, ByRef directParent As Long) As Boolean
        ' Outputs are reset first, so a False result always leaves kind Nothing and parent 0.
        kind = Nothing
        directParent = 0
        If treeId <= 0 OrElse TelvaBexModule.TreeDr Is Nothing Then Return False

        Dim byRoot As New Dictionary(Of Long, AccountCardKind)()
        For Each card As AccountCardKind In CardKinds
            Try
                ' A missing column or an unreadable value skips only that kind. Root IDs of zero
                ' or less are ignored. When two kinds share a root, the earlier entry in CardKinds
                ' wins.
                If Not TelvaBexModule.TreeDr.Table.Columns.Contains(card.RootColumn) Then Continue For
                Dim rootId As Long = CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.TreeDr(card.RootColumn), Nothing))
                If rootId > 0 AndAlso Not byRoot.ContainsKey(rootId) Then byRoot.Add(rootId, card)
            Catch
            End Try
        Next
        ' With no registered root, no query is sent.
        If byRoot.Count = 0 Then Return False

        ' Use the card-parent override when the database has it, otherwise
        ' the built-in parent alone.
        Dim parentExpr As String = If(SilaAccountCardMembership.IsAvailable(TelvaBexModule.OBJ.SQLconn.ConnectionString), "COALESCE(t.CardParentOverrideID,t.TreeParentID,0)", "ISNULL(t.TreeParentID,0)")
        ' One ancestor query serves both the root lookup and the preselected
        ' parent. The cap keeps a corrupt parent cycle from spinning the
        ' recursive CTE forever.
        Dim dt As DataTable = TelvaBexModule.OBJ.GetDataTable(
            "WITH a AS (SELECT t.TreeID," & parentExpr & " AS TreeParentID,0 AS Depth" &
            " FROM dbo.TblTree t WHERE t.TreeID=" & treeId.ToString(CultureInfo.InvariantCulture) &
            " UNION ALL SELECT t.TreeID," & parentExpr & ",a.Depth+1 FROM dbo.TblTree t JOIN a ON t.TreeID=a.TreeParentID" &
            " WHERE a.Depth<64 AND a.TreeParentID<>0) SELECT TreeID,TreeParentID,Depth FROM a ORDER BY Depth OPTION(MAXRECURSION 64)")
        ' An unknown account returns False with the parent still 0.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return False

        ' The nearest registered ancestor decides the card kind.
        directParent = CLng(TelvaBexModule.OBJ.ToDec(dt.Rows(0)("TreeParentID"), Nothing))
        ' Rows come nearest first, so an account that is itself a registered root resolves to its
        ' own kind. A nearer registered ancestor beats a farther one. Example: chain 500 → 120 →
        ' 12, where 12 is the customer root: the rows are 500, 120, 12, the kind is customer and
        ' directParent is 120.
        For Each dr As System.Data.DataRow In dt.Rows
            Dim id As Long = CLng(TelvaBexModule.OBJ.ToDec(dr("TreeID"), Nothing))
            If byRoot.ContainsKey(id) Then
                kind = byRoot(id)
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Sub OpenAccountCard(ByVal ctx As SilaAccountQuickActionContext)
        ' The right-clicked account opens in its own category card when that
        ' card is known and permitted, otherwise in the chart of accounts.
        ' The card preselects the account's direct parent as the new
        ' account's parent.
        Dim directParent As Long = 0
        Dim kind As AccountCardKind = Nothing
        Dim cardView As Boolean = ResolveAccountCard(ctx.TreeID, kind, directParent)
        ' The card permission is checked again at open time. kind is set whenever cardView is
        ' True.
        Dim cardEntry As Boolean = cardView AndAlso _
            SilaPermissionEvaluator.CanExecuteLegacyField(kind.Permission, False)
        Dim chartEntry As Boolean = SilaPermissionEvaluator.CanExecuteLegacyField(KeyAccountCard, False)
        ' The message tells a known but denied card apart from an account outside every category.
        If Not cardEntry AndAlso Not chartEntry Then
            ShowMessage(ctx.Owner,
                If(cardView,
                   "ليس لديك صلاحية «" & kind.Caption & "». اطلبها من مسؤول الصلاحيات.",
                   "هذا الحساب ليس من بطاقات العملاء أو الموردين أو غيرها؛ فتحه يحتاج صلاحية «دليل الحسابات»."))
            Return
        End If
        Using card As VelratoAccountEditorForm =
            If(cardEntry, SilaAccountScreens.CreateCard(kind.Permission), SilaAccountScreens.CreateChart())
            card.MinimizeBox = False
            If cardEntry Then
                Dim currentCat As Decimal = If(TelvaBexModule.ProgDr Is Nothing, 0D,
                    CDec(TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("TreeType"), Nothing)))
                Dim rootId As Long = SilaAccountScreens.RootId(kind)
                ' A TreeType of 2 in ProgDr always preselects the category root. Otherwise the
                ' direct parent is preselected, or the root when the parent is 0. A missing ProgDr
                ' reads as 0.
                card.TempParentTreeID =
                    If(currentCat = 2D, rootId,
                       If(directParent > 0, directParent, rootId))
                ' EntryLicensePermission is set only for the customer and supplier cards.
                If kind.Permission = "BarCustomer" OrElse kind.Permission = "BarSupplier" Then
                    card.EntryLicensePermission = kind.Permission
                End If
            End If
            ' Runs once the dialog is on screen. A failure here shows over the card and leaves the
            ' card open.
            AddHandler card.Shown, Sub()
                                       Try
                                           card.ShowAllTree.Checked = True
                                           card.OpenArchiveRecord(ctx.TreeID)
                                       Catch ex As Exception
                                           ShowMessage(card, ex.Message)
                                       End Try
                                   End Sub

            If ctx.Owner IsNot Nothing Then
                card.ShowDialog(ctx.Owner)
            Else
                card.ShowDialog()
            End If
        End Using
        ' The caller may refresh its account lookups after the card closes.
        If ctx.AfterClose IsNot Nothing Then
            ctx.AfterClose.Invoke()
        End If
    End Sub

    Private Shared Sub OpenPartyCard(ByVal ctx As SilaAccountQuickActionContext)
        Using frm As New FrmParty()
            frm.OpenForAccount(ctx.TreeID)
            If ctx.Owner IsNot Nothing Then
                frm.ShowDialog(ctx.Owner)
            Else
                frm.ShowDialog()
            End If
        End Using
        ' As with the account card, the caller may refresh its account
        ' lookups when the party card closes.
        If ctx.AfterClose IsNot Nothing Then
            ctx.AfterClose.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' Reads the balance lines for one account in every currency within the
    ''' user's current scope, against the given base currency.
    ''' </summary>
    Friend Shared Function BalanceLinesAsync(ByVal connectionString As String,
                                             ByVal treeId As Long,
                                             ByVal baseCurrencyID As Long) As Task(Of DataTable)
        Return SilaScopedAccountBalance.ReadCurrentCurrenciesAsync(connectionString, treeId, baseCurrencyID)
    End Function

    Private Shared Async Sub ShowBalance(ByVal ctx As SilaAccountQuickActionContext)
        If ctx Is Nothing OrElse ctx.TreeID <= 0 Then Return
        ' The connection string names the company in force at this read;
        ' the capture below pins the rest of the read's circumstances.
        Dim connection As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
        ' Capture the user, branch and permission source in force at this
        ' read; it must be the same when the result returns.
        Dim userNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim branchNumber As Long = TelvaBexModule.CurrentBranchID
        Dim permissionIdentity As String = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        Dim treeID As Long = ctx.TreeID
        Dim accountName As String = ctx.TreeName
        Try
            ' The base currency is read before the Await. The captured user, branch, permission
            ' identity and company are compared after it. Any change, or a disposed owner, drops
            ' the result without a message.
            Using dt As DataTable = Await BalanceLinesAsync(connection, treeID, CLng(TelvaBexModule.SysCurrID))
                If userNumber <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() _
                     OrElse branchNumber <> TelvaBexModule.CurrentBranchID _
                     OrElse Not permissionIdentity = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() _
                     OrElse Not String.Equals(connection, VelratoReadOnlyDataLoader.CaptureCompanySource(), StringComparison.Ordinal) _
                     OrElse (ctx.Owner IsNot Nothing AndAlso (ctx.Owner.IsDisposed OrElse ctx.Owner.Disposing)) Then Return
                Dim sb As New System.Text.StringBuilder()
                ' Nothing means no balance in the current scope. An empty table means no posted
                ' movements in it.
                If dt Is Nothing Then
                    sb.Append("الرصيد غير متاح ضمن نطاقك الحالي.")
                Else
                    ' A missing ScopeLabel property gives an empty first line.
                    sb.AppendLine(Convert.ToString(dt.ExtendedProperties(CObj("ScopeLabel")), CultureInfo.CurrentCulture))
                    sb.AppendLine("حساب «" & If(accountName, String.Empty) & "» (" & treeID.ToString(CultureInfo.InvariantCulture) & "):")
                    If dt.Rows.Count = 0 Then
                        sb.AppendLine("لا حركات مرحّلة على هذا الحساب ضمن هذا النطاق.")
                    Else
                        For Each dr As System.Data.DataRow In dt.Rows
                            ' CurrMelsavel is read with the invariant culture and shown with three
                            ' decimals in the current culture; 1234.5 prints as 1,234.500 under
                            ' en-US.
                            sb.AppendLine(Convert.ToString(dr("CurrName"), CultureInfo.CurrentCulture) & " : " & _
                                          Convert.ToDecimal(dr("CurrMelsavel"), CultureInfo.InvariantCulture).ToString("n3", CultureInfo.CurrentCulture))
                        Next
                    End If
                End If
                If ctx.Owner IsNot Nothing Then
                    XtraMessageBox.Show(CType(ctx.Owner, IWin32Window), sb.ToString().TrimEnd(), MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    XtraMessageBox.Show(sb.ToString().TrimEnd(), MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End Using
        Catch ex As Exception
            ' Failures are recorded, not shown.
            VelratoFailureDiagnostics.Capture(ex, "AccountQuickActions.ScopedBalance", "", Nothing)
        End Try
    End Sub

    Private Shared Sub CopyNameAndNumber(ByVal ctx As SilaAccountQuickActionContext)
        ' copy=True keeps the text after the application exits. A busy clipboard is retried 5
        ' times, 100 ms apart. A final failure reaches RunLater's warning.
        Clipboard.SetDataObject(CopyText(ctx), True, 5, 100)
    End Sub

    ''' <summary>The exact text the copy item places on the clipboard: the number, a space, a hyphen, a space and the account name.</summary>
    Public Shared Function CopyText(ByVal ctx As SilaAccountQuickActionContext) As String
        If ctx Is Nothing Then Return String.Empty
        ' Example: number 1205 and name " Cash " give "1205 - Cash". The invariant culture adds no
        ' group separators.
        Return ctx.TreeID.ToString(CultureInfo.InvariantCulture) & " - " & If(ctx.TreeName, String.Empty).Trim()
    End Function

    ''' <summary>Exposes one icon for surfaces that host a command directly instead of the shared menu.</summary>
    Public Shared Function IconOf(ByVal key As String) As SvgImage
        If String.IsNullOrWhiteSpace(key) Then Return Nothing
        SyncLock IconLock
            ' Icons load once on first use. An unknown key returns Nothing.
            If _icons Is Nothing Then _icons = LoadIcons()
            Dim image As SvgImage = Nothing
            _icons.TryGetValue(key, image)
            Return image
        End SyncLock
    End Function

    ''' <summary>The SVG resource names of the commands.</summary>
    Public Shared ReadOnly Property IconKeys() As IEnumerable(Of String)
        Get
            Return New String() {
                "StatementSvg", "VoucherSvg", "ReceiptInSvg", "ReceiptOutSvg",
                "AccountCardSvg", "PartyCardSvg", "BalanceSvg", "CopySvg"}
        End Get
    End Property

    ''' <summary>
    ''' Icons are read from this class's resources. Blank markup or a failing resource skips only
    ''' that icon.
    ''' </summary>
    Private Shared Function LoadIcons() As Dictionary(Of String, SvgImage)
        Dim result As New Dictionary(Of String, SvgImage)(StringComparer.Ordinal)
        Try
            Dim resources As New ComponentResourceManager(GetType(SilaAccountQuickActions))
            For Each resourceName As String In IconKeys
                Try
                    Dim markup As String = resources.GetString(resourceName)
                    If String.IsNullOrWhiteSpace(markup) Then Continue For
                    Using ms As New System.IO.MemoryStream(Encoding.UTF8.GetBytes(markup))
                        result(resourceName) = SvgImage.FromStream(ms)
                    End Using
                Catch
                End Try
            Next
        Catch
        End Try
        Return result
    End Function

    Private Shared Function ResolveSafely(ByVal resolve As Func(Of SilaAccountQuickActionContext)) As SilaAccountQuickActionContext
        If resolve Is Nothing Then Return Nothing
        Try
            Return resolve()
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Function ToLong(ByVal value As Object) As Long
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Dim s As String = Convert.ToString(value, CultureInfo.InvariantCulture)
        If String.IsNullOrWhiteSpace(s) Then Return 0
        Dim number As Decimal
        ' The invariant culture is tried first, then the current one. NumberStyles.Any accepts
        ' separators, signs and parentheses: "(15)" gives -15. Truncation goes toward zero, so
        ' "12.9" gives 12 and "-3.7" gives -3. Unparsable text gives 0, and a value beyond Long
        ' range throws OverflowException.
        If Decimal.TryParse(s.Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, number) Then
            Return Convert.ToInt64(Math.Truncate(number))
        End If
        If Decimal.TryParse(s.Trim(), NumberStyles.Any, CultureInfo.CurrentCulture, number) Then
            Return Convert.ToInt64(Math.Truncate(number))
        End If
        Return 0
    End Function
End Class
