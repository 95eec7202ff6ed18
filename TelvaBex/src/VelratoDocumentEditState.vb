' Puts a form's editors, editor buttons and grid views into a non-editable state while a
' caller-supplied predicate returns True, puts their earlier settings back when it returns False,
' and tells the user why an edit attempt was refused. AttachWithHint stores per-form state in a
' weak table and walks the control tree once to hook key, mouse and grid events. Those events all
' lead to NotifyAttempt. The predicate is re-checked when watched controls change text or
' visibility and when the form is shown. The refusal sentence comes from the caller's hint
' function, or else from HintSentence, and Deliver shows it in a SilaSaveStatusBar when the form
' has one, otherwise in a modal notice.
Imports System.Runtime.CompilerServices

Public NotInheritable Class VelratoDocumentEditState

    Public Const HintPosted As String = "المستند مرحّل؛ علّقه بزر «تعليق المستند» قبل تعديله."
    Public Const HintLocked As String = "المستند مقفل؛ افتح قفله من شارة «مقفل» ثم علّقه قبل تعديله."
    Public Const HintNoEditRight As String = "لا تملك صلاحية تعديل هذا النوع من المستندات؛ المستند نفسه غير مقفل."
    Public Const HintDeleted As String = "المستند محذوف ولا يُعدَّل."
    Public Const HintMemoApproved As String = "المذكرة معتمدة؛ علّقها بزر «تعليق» قبل تعديلها."
    Public Const HintWorkOrderClosed As String = "أمر العمل منجز أو موقوف ولا يُعدَّل."
    Public Const NoticeCaption As String = "المستند"

    ''' <summary>
    ''' When set, receives each sentence Deliver is about to show, before the status bar or dialog
    ''' gets it.
    ''' </summary>
    Public Shared TestObserver As Action(Of String)

    ''' <summary>
    ''' Editors whose control name is in this set stay writable when Walk locks the form.
    ''' </summary>
    Private Shared ReadOnly UnlockedWhenPosted As New HashSet(Of String)(StringComparer.Ordinal) From {
        "ReportFatoraType"
    }

    ''' <summary>
    ''' Keyed weakly by form, so a collected form drops its entry. A newer AttachWithHint replaces
    ''' the entry, which turns the older registration's handlers inert through IsCurrent.
    ''' </summary>
    Private Shared ReadOnly Infos As New ConditionalWeakTable(Of Form, EditInfo)()

    ''' <summary>
    ''' Searched in this order when the caller gives no key function; the Text of the first control
    ''' found anywhere in the tree becomes the document key.
    ''' </summary>
    Private Shared ReadOnly KeyNames As String() = {"FatoraID", "EsalID", "QaidID", "GarmetraAmalID", "SessionID"}

    ''' <summary>
    ''' Holds state only for forms that call ShowRefusal without being attached, so their repeated
    ''' refusals are still deduplicated.
    ''' </summary>
    Private Shared ReadOnly Standalone As New ConditionalWeakTable(Of Form, EditInfo)()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A missing edit right outranks any state word. Either of the two compared locked words picks
    ''' HintLocked and the deleted word picks HintDeleted. Any other word, including an empty one,
    ''' falls back to HintPosted.
    ''' </summary>
    Public Shared Function HintSentence(word As String, noEditRight As Boolean) As String
        If noEditRight Then
            Return HintNoEditRight
        End If
        If word = "مقفل" OrElse word = "مرحل ومقفل" Then
            Return HintLocked
        End If
        If word = "محذوف" Then
            Return HintDeleted
        End If
        Return HintPosted
    End Function

    ''' <summary>
    ''' False for null, disposed or unattached forms. Otherwise it asks the predicate at call time
    ''' rather than the last applied lock state.
    ''' </summary>
    Public Shared Function IsLocked(owner As Form) As Boolean
        Dim info As EditInfo = Nothing
        If owner Is Nothing OrElse owner.IsDisposed OrElse Not Infos.TryGetValue(owner, info) Then
            Return False
        End If
        Return info.ReadOnlyState()
    End Function

    ''' <summary>
    ''' True tells the caller to abandon its edit. NotifyAttempt may still stay silent because of
    ''' its own deduplication.
    ''' </summary>
    Public Shared Function BlockIfLocked(owner As Form) As Boolean
        If Not IsLocked(owner) Then Return False
        NotifyAttempt(owner)
        Return True
    End Function

    ''' <summary>
    ''' An empty result means the form is not attached, and NotifyAttempt then shows nothing. A
    ''' non-empty caller hint wins over the derived sentence.
    ''' </summary>
    Public Shared Function CurrentHint(owner As Form) As String
        Dim info As EditInfo = Nothing
        If owner Is Nothing OrElse Not Infos.TryGetValue(owner, info) Then
            Return ""
        End If
        Dim provided As String = If(info.HintText Is Nothing, "", info.HintText())
        If Not String.IsNullOrEmpty(provided) Then
            Return provided
        End If
        Return HintSentence(
            VelratoDocumentStateMark.CurrentDocumentWord(owner),
            VelratoDocumentStateMark.IsNoEditRight(owner))
    End Function

    ''' <summary>
    ''' Stays silent while this form's modal notice is open and when the document key plus sentence
    ''' match the last one shown. For example, after showing "15|sentence", further keystrokes on
    ''' document 15 show nothing until the key or sentence changes or an unlock clears LastKey.
    ''' </summary>
    Public Shared Sub NotifyAttempt(owner As Form)
        Dim info As EditInfo = Nothing
        If owner Is Nothing OrElse owner.IsDisposed OrElse Not Infos.TryGetValue(owner, info) _
           OrElse info.Showing OrElse Not info.ReadOnlyState() Then Return
        Dim sentence As String = CurrentHint(owner)
        If sentence = "" Then Return
        Dim key As String = DocumentKeyOf(owner, info) & "|" & sentence
        If info.LastKey = key Then Return
        info.LastKey = key
        Deliver(owner, info, sentence)
    End Sub

    ''' <summary>
    ''' The status-bar path returns without setting Showing because it does not block. The dialog
    ''' path sets Showing so that attempts raised while it is open are dropped, and Finally clears
    ''' it even if the dialog throws.
    ''' </summary>
    Private Shared Sub Deliver(owner As Form, info As EditInfo, text As String)
        If TestObserver IsNot Nothing Then TestObserver(text)
        Dim bar As SilaSaveStatusBar = FindStatusBar(owner)
        If bar IsNot Nothing Then
            bar.ShowHint(text)
            Return
        End If
        info.Showing = True
        Try
            VelratoOfflineDialogs.NoticeOne(owner, NoticeCaption, text, VelratoOfflineDialogs.DialogIcon.Information)
        Finally
            info.Showing = False
        End Try
    End Sub

    ''' <summary>
    ''' For refusals decided by the caller. Unlike NotifyAttempt it does not consult the predicate,
    ''' and it takes the document key as given. Unattached forms get a Standalone entry created on
    ''' first use.
    ''' </summary>
    Public Shared Sub ShowRefusal(owner As Form, sentence As String, documentKey As String)
        If owner Is Nothing OrElse owner.IsDisposed OrElse String.IsNullOrEmpty(sentence) Then Return
        Dim info As EditInfo = Nothing
        If Not Infos.TryGetValue(owner, info) Then info = Standalone.GetValue(owner, Function(f) New EditInfo())
        Dim key As String = documentKey & "|" & sentence
        If info.Showing OrElse info.LastKey = key Then Return
        info.LastKey = key
        Deliver(owner, info, sentence)
    End Sub

    ''' <summary>
    ''' Invokes the action on any editing key and on every double-click, with no lock check of its
    ''' own; the action decides.
    ''' </summary>
    Public Shared Sub WatchGridAttempts(grid As DevExpress.XtraGrid.GridControl, attempt As Action)
        If grid Is Nothing OrElse attempt Is Nothing Then Return
        AddHandler grid.KeyDown, Sub(sender, e)
                                     If IsEditingKey(e) Then attempt()
                                 End Sub
        AddHandler grid.DoubleClick, Sub(sender, e) attempt()
    End Sub

    ''' <summary>
    ''' With no key function and no matching control the key is empty, so every document on that
    ''' form shares one deduplication prefix.
    ''' </summary>
    Private Shared Function DocumentKeyOf(owner As Form, info As EditInfo) As String
        If info.DocumentKey IsNot Nothing Then
            Return info.DocumentKey()
        End If
        For Each keyName As String In KeyNames
            Dim hits As Control() = owner.Controls.Find(keyName, True)
            If hits.Length > 0 Then Return hits(0).Text
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Depth-first in Controls order; the first status bar found wins.
    ''' </summary>
    Private Shared Function FindStatusBar(parent As Control) As SilaSaveStatusBar
        For Each ctrl As Control In parent.Controls
            Dim bar As SilaSaveStatusBar = TryCast(ctrl, SilaSaveStatusBar)
            If bar IsNot Nothing Then Return bar
            bar = FindStatusBar(ctrl)
            If bar IsNot Nothing Then Return bar
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Alt combinations never count, and with Ctrl only paste and cut do, so Ctrl+C stays allowed.
    ''' Otherwise digits, letters, numpad keys up to Divide, the OEM punctuation range, Delete,
    ''' Backspace and Space count. Arrows, Enter, Tab and function keys do not.
    ''' </summary>
    Private Shared Function IsEditingKey(e As KeyEventArgs) As Boolean
        If e.Alt Then Return False
        Dim key As Keys = e.KeyCode
        If e.Control Then
            Return key = Keys.V OrElse key = Keys.X
        End If
        Return key = Keys.Delete OrElse key = Keys.Back OrElse key = Keys.Space _
            OrElse (key >= Keys.D0 AndAlso key <= Keys.Z) _
            OrElse (key >= Keys.NumPad0 AndAlso key <= Keys.Divide) _
            OrElse (key >= Keys.OemSemicolon AndAlso key <= Keys.OemBackslash)
    End Function

    ''' <summary>
    ''' Compares by reference, so handlers from an earlier registration on the same form stop acting
    ''' once a newer one replaces the entry.
    ''' </summary>
    Private Shared Function IsCurrent(owner As Form, info As EditInfo) As Boolean
        Dim current As EditInfo = Nothing
        Return Infos.TryGetValue(owner, current) AndAlso current Is info
    End Function

    Public Shared Sub Attach(owner As Form,
                             readOnlyState As Func(Of Boolean),
                             ParamArray watched As Control())
        AttachWithHint(owner, readOnlyState, Nothing, Nothing, watched)
    End Sub

    Public Shared Sub AttachWithHint(owner As Form,
                                     readOnlyState As Func(Of Boolean),
                                     hintText As Func(Of String),
                                     documentKey As Func(Of String),
                                     ParamArray watched As Control())
        ' The old entry is removed first because ConditionalWeakTable.Add throws when the key
        ' already exists.
        Dim info As New EditInfo() With {.ReadOnlyState = readOnlyState, .HintText = hintText, .DocumentKey = documentKey}
        Infos.Remove(owner)
        Infos.Add(owner, info)

        ' Filled by Walk with each item's value from before locking and read back on unlock.
        ' Membership in editeds also marks which editors this code locked.
        Dim editeds As New Dictionary(Of DevExpress.XtraEditors.BaseEdit, Boolean)()
        Dim grids As New Dictionary(Of DevExpress.XtraGrid.Views.Grid.GridView, Boolean)()
        Dim buttons As New Dictionary(Of DevExpress.XtraEditors.Controls.EditorButton, Boolean)()
        ' applying is set while this code itself changes ReadOnly, so relock ignores the
        ' PropertiesChanged that change raises. lastLocked starts False so the first True
        ' evaluation runs Walk.
        Dim applying As Boolean = False
        Dim lastLocked As Boolean = False

        ' If other code makes a locked editor writable while the lock holds, this sets it back to
        ' read-only. The remembered original becomes False, so unlocking leaves the editor
        ' writable as that outside change intended.
        Dim relock As Action(Of DevExpress.XtraEditors.BaseEdit) =
            Sub(editor As DevExpress.XtraEditors.BaseEdit)
                If applying OrElse Not lastLocked OrElse editor.IsDisposed _
                   OrElse Not editeds.ContainsKey(editor) OrElse Not IsCurrent(owner, info) Then Return
                If editor.Properties.ReadOnly Then Return
                editeds(editor) = False
                applying = True
                Try
                    editor.Properties.ReadOnly = True
                Finally
                    applying = False
                End Try
            End Sub

        ' Declared first so the lambda can call itself for child controls. It runs once at attach
        ' time, so controls added later get no handlers. Editor handlers act only on editors
        ' present in editeds, which skips the excluded key and search fields.
        Dim wire As Action(Of Control) = Nothing
        wire = Sub(parent)
                   For Each ctrl As Control In parent.Controls
                       Dim editor As DevExpress.XtraEditors.BaseEdit = TryCast(ctrl, DevExpress.XtraEditors.BaseEdit)
                       If editor IsNot Nothing Then
                           AddHandler editor.Properties.PropertiesChanged, Sub() relock(editor)
                           AddHandler editor.KeyDown, Sub(se, ke)
                                                          If lastLocked AndAlso editeds.ContainsKey(editor) _
                                                             AndAlso IsEditingKey(ke) Then
                                                              NotifyAttempt(owner)
                                                          End If
                                                      End Sub
                           AddHandler editor.MouseDown, Sub(se, me2)
                                                            ' A click notifies only when a status bar exists, so
                                                            ' clicking into a locked editor never opens a modal
                                                            ' dialog.
                                                            If lastLocked AndAlso me2.Button = MouseButtons.Left _
                                                               AndAlso editeds.ContainsKey(editor) _
                                                               AndAlso FindStatusBar(owner) IsNot Nothing Then
                                                                NotifyAttempt(owner)
                                                            End If
                                                        End Sub
                       End If

                       Dim gridCtrl As DevExpress.XtraGrid.GridControl = TryCast(ctrl, DevExpress.XtraGrid.GridControl)
                       If gridCtrl IsNot Nothing Then
                           AddHandler gridCtrl.KeyDown, Sub(se, ke)
                                                            If lastLocked AndAlso readOnlyState() AndAlso IsEditingKey(ke) Then NotifyAttempt(owner)
                                                        End Sub
                           For Each view As DevExpress.XtraGrid.Views.Base.BaseView In gridCtrl.ViewCollection
                               Dim gv As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(view, DevExpress.XtraGrid.Views.Grid.GridView)
                               If gv IsNot Nothing Then
                                   ' Cancels in-cell editing by asking the predicate directly, not
                                   ' lastLocked, so grids are protected even before the first
                                   ' re-evaluation.
                                   AddHandler gv.ShowingEditor, Sub(se, ce)
                                                                    If IsCurrent(owner, info) AndAlso readOnlyState() Then
                                                                        ce.Cancel = True
                                                                        NotifyAttempt(owner)
                                                                    End If
                                                                End Sub
                                   AddHandler gv.DoubleClick, Sub(se, ev)
                                                                  If lastLocked AndAlso readOnlyState() Then NotifyAttempt(owner)
                                                              End Sub
                               End If
                           Next
                       End If

                       wire(ctrl)
                   Next
               End Sub
        wire(owner)

        ' Returns when the result is unchanged, so lock and restore strictly alternate and the
        ' saved originals are never overwritten by locked values. The early Return in the lock
        ' branch still runs Finally.
        Dim reevaluate As Action =
            Sub()
                If owner.IsDisposed OrElse Not IsCurrent(owner, info) Then Return
                Dim locked As Boolean = readOnlyState()
                If locked = lastLocked Then Return
                lastLocked = locked
                applying = True
                Try
                    If locked Then
                        Walk(owner, editeds, grids, buttons)
                        Return
                    End If
                    ' Disposed editors and grids whose control is gone are skipped. Clearing
                    ' afterwards lets the next lock capture fresh values. Resetting LastKey lets
                    ' the same sentence show again after the next lock.
                    For Each pair In editeds
                        If Not pair.Key.IsDisposed Then pair.Key.Properties.ReadOnly = pair.Value
                    Next
                    For Each pair In grids
                        If pair.Key.GridControl IsNot Nothing AndAlso Not pair.Key.GridControl.IsDisposed Then
                            pair.Key.OptionsBehavior.Editable = pair.Value
                        End If
                    Next
                    For Each pair In buttons
                        pair.Key.Enabled = pair.Value
                    Next
                    editeds.Clear()
                    grids.Clear()
                    buttons.Clear()
                    info.LastKey = ""
                    Dim bar As SilaSaveStatusBar = FindStatusBar(owner)
                    If bar IsNot Nothing Then bar.ClearHint()
                Finally
                    applying = False
                End Try
            End Sub

        ' Text or visibility changes on these controls, plus the form's Shown event, are the only
        ' triggers for re-evaluation.
        For Each ctrl As Control In watched
            AddHandler ctrl.TextChanged, Sub() reevaluate()
            AddHandler ctrl.VisibleChanged, Sub() reevaluate()
        Next

        AddHandler owner.Shown, Sub() reevaluate()
    End Sub

    ''' <summary>
    ''' Records each item's current setting, then disables it. Key fields, TxtSearch and the names
    ''' in UnlockedWhenPosted are left writable, but their child controls are still walked. A
    ''' ButtonEdit also has each of its buttons disabled.
    ''' </summary>
    Private Shared Sub Walk(parent As Control,
                            editors As Dictionary(Of DevExpress.XtraEditors.BaseEdit, Boolean),
                            grids As Dictionary(Of DevExpress.XtraGrid.Views.Grid.GridView, Boolean),
                            buttons As Dictionary(Of DevExpress.XtraEditors.Controls.EditorButton, Boolean))
        For Each ctrl As Control In parent.Controls
            Dim editor As DevExpress.XtraEditors.BaseEdit = TryCast(ctrl, DevExpress.XtraEditors.BaseEdit)
            If editor IsNot Nothing AndAlso
               ctrl.Name <> "FatoraID" AndAlso ctrl.Name <> "EsalID" AndAlso
               ctrl.Name <> "QaidID" AndAlso ctrl.Name <> "GarmetraAmalID" AndAlso
               ctrl.Name <> "SessionID" AndAlso ctrl.Name <> "TxtSearch" AndAlso
               Not UnlockedWhenPosted.Contains(ctrl.Name) Then
                editors(editor) = editor.Properties.ReadOnly
                editor.Properties.ReadOnly = True
                Dim buttonEdit As DevExpress.XtraEditors.ButtonEdit = TryCast(editor, DevExpress.XtraEditors.ButtonEdit)
                If buttonEdit IsNot Nothing Then
                    For Each btn As DevExpress.XtraEditors.Controls.EditorButton In buttonEdit.Properties.Buttons
                        buttons(btn) = btn.Enabled
                        btn.Enabled = False
                    Next
                End If
            End If

            Dim gridCtrl As DevExpress.XtraGrid.GridControl = TryCast(ctrl, DevExpress.XtraGrid.GridControl)
            If gridCtrl IsNot Nothing Then
                For Each view As DevExpress.XtraGrid.Views.Base.BaseView In gridCtrl.ViewCollection
                    Dim gv As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(view, DevExpress.XtraGrid.Views.Grid.GridView)
                    If gv IsNot Nothing Then
                        grids(gv) = gv.OptionsBehavior.Editable
                        gv.OptionsBehavior.Editable = False
                    End If
                Next
            End If

            Walk(ctrl, editors, grids, buttons)
        Next
    End Sub

    ''' <summary>
    ''' The three function fields come from the caller, and LastKey and Showing are owned by the
    ''' delivery methods; LastKey starts empty so the first sentence always shows.
    ''' </summary>
    Private NotInheritable Class EditInfo
        Public ReadOnlyState As Func(Of Boolean)
        Public HintText As Func(Of String)
        Public DocumentKey As Func(Of String)
        Public LastKey As String = ""
        Public Showing As Boolean
    End Class

End Class
