' Attach turns a DevExpress button editor into an item picker. It keeps one PickerBinding per
' editor in a weak table and swaps only the actions when called again. The binding replaces the
' editor's buttons with Search and Delete, blocks typing and the native popup, and routes button
' presses, body clicks, F4, Alt+Down, Delete and Backspace to the select or clear action. Each
' button press leaves a mark in VelratoComboBoxEditDeleteSupport, which the editor's Click handler
' consumes so the same press is not also handled as a body click. A version counter, bumped on
' every value change and every clear, lets the guard from CaptureSelectionGuard detect that the
' editor changed after the guard was taken.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

''' <summary>
''' Turns a DevExpress button editor into an item picker that runs a select action or a clear action.
''' </summary>
Public NotInheritable Class VelratoItemPickerEditorSupport
    Private NotInheritable Class PickerBinding
        Private ReadOnly _editor As BaseEdit
        Private ReadOnly _properties As RepositoryItemButtonEdit
        Private ReadOnly _popupProperties As RepositoryItemPopupBase
        Private ReadOnly _clearButton As EditorButton
        Private _selectItem As Action
        Private _clearItem As Action
        ''' <summary>
        ''' This blocks re-entry: a key repeat or a nested event that fires while an action is still
        ''' running is ignored.
        ''' </summary>
        Private _running As Boolean
        ''' <summary>
        ''' The counter rises on every EditValueChanged and every clear action, and guards compare
        ''' it with the value they captured.
        ''' </summary>
        Public Property SelectionVersion As Long

        Public Sub New(editor As BaseEdit)
            _editor = editor
            _properties = TryCast(editor.Properties, RepositoryItemButtonEdit)
            ' Only button-based editors can carry the Search and Delete buttons, so any other
            ' editor is refused.
            If _properties Is Nothing Then
                Throw New ArgumentException("An item picker needs a button-based editor.", NameOf(editor))
            End If

            ' This is optional. The native popup is cancelled only for popup-based editors.
            _popupProperties = TryCast(editor.Properties, RepositoryItemPopupBase)
            ' The text box is hidden, so the value can change only through the select and clear
            ' actions.
            _properties.TextEditStyle = TextEditStyles.HideTextEditor
            ' Any buttons set in the designer are dropped, which leaves the editor with exactly
            ' the Search and Delete buttons.
            _properties.Buttons.Clear()
            _properties.Buttons.Add(New EditorButton(ButtonPredefines.Search) With {
                .ToolTip = "البحث عن صنف",
                .Tag = "SelectItem"
            })
            _clearButton = New EditorButton(ButtonPredefines.Delete) With {.ToolTip = "مسح الصنف المحدد", .Tag = "ClearItem"}
            _properties.Buttons.Add(_clearButton)

            ' An existing accessible name is kept, but the keyboard-help description is always
            ' overwritten.
            If String.IsNullOrWhiteSpace(editor.AccessibleName) Then editor.AccessibleName = "اختيار الصنف"
            editor.AccessibleDescription = "F4 أو Alt+Down لاختيار صنف، وDelete أو Backspace لمسح الاختيار"
            editor.TabStop = True

            AddHandler _properties.ButtonClick, AddressOf ButtonClicked
            AddHandler editor.Click, AddressOf EditorClicked
            AddHandler editor.MouseDown, AddressOf EditorMouseDown
            AddHandler editor.KeyDown, AddressOf EditorKeyDown
            AddHandler editor.EditValueChanged, AddressOf ValueChanged
            AddHandler editor.Disposed, AddressOf EditorDisposed
            If _popupProperties IsNot Nothing Then AddHandler _popupProperties.QueryPopUp, AddressOf CancelNativePopup
            ' The Delete button's initial enabled state matches the editor's current text.
            UpdateClearButton()
        End Sub

        ''' <summary>
        ''' A repeated Attach lands here, replacing the actions without adding the handlers a second
        ''' time.
        ''' </summary>
        Public Sub SetActions(selectItem As Action, clearItem As Action)
            _selectItem = selectItem
            _clearItem = clearItem
        End Sub

        Private Sub CancelNativePopup(sender As Object, e As CancelEventArgs)
            e.Cancel = True
        End Sub

        Private Sub EditorMouseDown(sender As Object, e As MouseEventArgs)
            ' Any leftover mark from an earlier press is discarded, so a new body click is not
            ' mistaken for a button press. The return value is ignored.
            VelratoComboBoxEditDeleteSupport.ConsumeEditorButtonClick(_editor)
        End Sub

        Private Sub ButtonClicked(sender As Object, e As ButtonPressedEventArgs)
            If e Is Nothing OrElse e.Button Is Nothing Then Return
            If e.Button.Kind = ButtonPredefines.Search OrElse e.Button.Kind = ButtonPredefines.Delete Then
                Try
                    InvokeAction(e.Button.Kind = ButtonPredefines.Delete)
                Finally
                    ' The mark is set in Finally so that it is recorded even if the action throws.
                    ' The Click that follows this press then returns early.
                    VelratoComboBoxEditDeleteSupport.MarkEditorButtonClick(_editor)
                End Try
            End If
        End Sub

        Private Sub EditorClicked(sender As Object, e As EventArgs)
            ' A fresh mark means this click belongs to a button press that has already been
            ' handled.
            If VelratoComboBoxEditDeleteSupport.ConsumeEditorButtonClick(_editor) Then Return
            Dim pointerPosition = _editor.PointToClient(Control.MousePosition)
            ' A click over a button area that left no mark is also ignored, so only a click on the
            ' editor body runs select.
            If VelratoComboBoxEditDeleteSupport.IsEditorButtonAtPoint(_editor, pointerPosition, ButtonPredefines.Search) OrElse
               VelratoComboBoxEditDeleteSupport.IsEditorButtonAtPoint(_editor, pointerPosition, ButtonPredefines.Delete) Then Return
            InvokeAction(False)
        End Sub

        Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
            ' AndAlso binds tighter than OrElse, so this means F4 alone, or Alt together with
            ' Down.
            Dim openRequested = e.KeyCode = Keys.F4 OrElse e.Alt AndAlso e.KeyCode = Keys.Down
            ' Shift is still allowed with Delete or Backspace. Only Alt and Ctrl block the clear.
            Dim clearRequested = Not e.Alt AndAlso Not e.Control AndAlso (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back)
            If openRequested OrElse clearRequested Then
                ' Marking the key handled and suppressed stops it from reaching the editor itself.
                e.Handled = True
                e.SuppressKeyPress = True
                InvokeAction(clearRequested)
            End If
        End Sub

        Private Sub InvokeAction(clear As Boolean)
            ' Actions do not run while another action is running, or when the editor is disposed,
            ' disabled or read-only.
            If _running OrElse _editor.IsDisposed OrElse Not _editor.Enabled OrElse _properties.ReadOnly Then Return
            Dim handler = If(clear, _clearItem, _selectItem)
            If handler Is Nothing Then Return
            _running = True
            Try
                ' Bumping the version before a clear makes older guards fail even if clearing
                ' leaves the text unchanged.
                If clear Then SelectionVersion += 1
                handler()
            Finally
                _running = False
                ' The action may have changed the text, so the Delete button is refreshed. This is
                ' skipped if the action disposed the editor.
                If Not _editor.IsDisposed Then UpdateClearButton()
            End Try
        End Sub

        Private Sub ValueChanged(sender As Object, e As EventArgs)
            SelectionVersion += 1
            UpdateClearButton()
        End Sub

        Private Sub UpdateClearButton()
            ' The Delete button is enabled only while the displayed text is not blank.
            _clearButton.Enabled = Not String.IsNullOrWhiteSpace(_editor.Text)
        End Sub

        Private Sub EditorDisposed(sender As Object, e As EventArgs)
            RemoveHandler _properties.ButtonClick, AddressOf ButtonClicked
            RemoveHandler _editor.Click, AddressOf EditorClicked
            RemoveHandler _editor.MouseDown, AddressOf EditorMouseDown
            RemoveHandler _editor.KeyDown, AddressOf EditorKeyDown
            RemoveHandler _editor.EditValueChanged, AddressOf ValueChanged
            RemoveHandler _editor.Disposed, AddressOf EditorDisposed
            If _popupProperties IsNot Nothing Then RemoveHandler _popupProperties.QueryPopUp, AddressOf CancelNativePopup
            ' With the entry gone, the weak table no longer maps the disposed editor to this
            ' binding.
            Bindings.Remove(_editor)
        End Sub
    End Class

    ''' <summary>
    ''' The editor is the weak key, so this table never keeps an editor alive, and each binding
    ''' lives as long as its editor.
    ''' </summary>
    Private Shared ReadOnly Bindings As New ConditionalWeakTable(Of BaseEdit, PickerBinding)()

    Private Sub New()
    End Sub

    Public Shared Sub Attach(editor As BaseEdit, selectItem As Action, clearItem As Action)
        If editor Is Nothing Then Throw New ArgumentNullException(NameOf(editor))
        If selectItem Is Nothing Then Throw New ArgumentNullException(NameOf(selectItem))
        If clearItem Is Nothing Then Throw New ArgumentNullException(NameOf(clearItem))
        ' Disposed editors never get a binding. The argument checks above still run first.
        If editor.IsDisposed Then Return
        ' GetValue builds the binding only on the first call for an editor. Later calls just
        ' replace its actions.
        Bindings.GetValue(editor, Function(boundEditor) New PickerBinding(boundEditor)).SetActions(selectItem, clearItem)
    End Sub

    Public Shared Function CaptureSelectionGuard(editor As BaseEdit, isCurrentScope As Func(Of Boolean), ParamArray relatedControls() As Control) As Func(Of Boolean)
        If editor Is Nothing Then Throw New ArgumentNullException(NameOf(editor))
        If isCurrentScope Is Nothing Then Throw New ArgumentNullException(NameOf(isCurrentScope))

        Dim binding As PickerBinding = Nothing
        Bindings.TryGetValue(editor, binding)
        ' An editor with no binding captures version 0 and skips the version check later.
        Dim selectionVersion = If(binding Is Nothing, 0L, binding.SelectionVersion)
        Dim editorText = editor.Text
        Dim relatedSnapshot As New List(Of String)
        ' Snapshot entries keep the same index as relatedControls, and null controls keep their
        ' slot as Nothing.
        For Each relatedControl In relatedControls
            relatedSnapshot.Add(If(relatedControl Is Nothing, Nothing, relatedControl.Text))
        Next

        Return Function()
                   ' Every check in this lambda runs when the guard is invoked, not when it is
                   ' captured.
                   If editor.IsDisposed OrElse editor.Disposing OrElse Not editor.Enabled OrElse editor.Properties.ReadOnly Then Return False
                   If binding IsNot Nothing AndAlso binding.SelectionVersion <> selectionVersion Then Return False
                   If Not String.Equals(editor.Text, editorText, StringComparison.Ordinal) Then Return False
                   For index = 0 To relatedControls.Length - 1
                       Dim relatedControl = relatedControls(index)
                       If relatedControl Is Nothing Then Continue For
                       ' Example: the guard is taken while the editor shows A and a related box
                       ' shows 5. If the box becomes 6 before the guard is called, it returns
                       ' False. A disposed related control also fails the guard.
                       If relatedControl.IsDisposed OrElse Not String.Equals(relatedControl.Text, relatedSnapshot(index), StringComparison.Ordinal) Then Return False
                   Next
                   ' The caller's scope check runs last, and only after every snapshot still
                   ' matches.
                   Return isCurrentScope()
               End Function
    End Function
End Class
