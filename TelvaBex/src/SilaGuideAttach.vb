Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Public NotInheritable Class SilaGuideAttach
    Private Sub New()
    End Sub

    Private Shared _installed As Boolean
    Private Shared _keyFilter As GuideKeyFilter
    ' Forms already settled, either skipped for good or attached once.
    Private Shared ReadOnly Attached As New ConditionalWeakTable(Of Form, Object)()
    ' Forms we touched at least once but whose host wasn't ready yet. The idle
    ' scan re-tries these until either the host shows or the pending tick budget
    ' runs out.
    Private Shared ReadOnly Pending As New ConditionalWeakTable(Of Form, Object)()
    ''' <summary>
    ''' -1 never equals a real count, so the first idle event always scans.
    ''' </summary>
    Private Shared _lastCount As Integer = -1
    Private Shared _lastScan As Date = Date.MinValue

    ''' <summary>
    ''' Forms that are NOT part of the guide rollout, matched by type-name prefix.
    ''' </summary>
    Friend Shared ReadOnly ExcludedPrefixes() As String = {
        "FrmMain",
        "FrmLogin",
        "FrmChoseCombany", "FrmChooceCombany",
        "FrmUserGuide",
        "FrmMessage", "FrmSearch", "FrmWait",    ' utility / transient
        "FrmSplash", "FrmNotification",
        "frmAd",
        "AboutUs"
    }

    ''' <summary>
    ''' Wires the foreground idle scan plus a window-scope Ctrl+F1 message filter so the
    ''' global guide works across every concrete form. Idempotent.
    ''' </summary>
    Public Shared Sub Install()
        If _installed Then Return
        _installed = True
        AddHandler Application.Idle, AddressOf OnIdle
        _keyFilter = New GuideKeyFilter()
        Application.AddMessageFilter(_keyFilter)
    End Sub

    ''' <summary>
    ''' Removes the idle scan and the Ctrl+F1 filter. Idempotent.
    ''' </summary>
    Public Shared Sub Uninstall()
        If Not _installed Then Return
        _installed = False
        RemoveHandler Application.Idle, AddressOf OnIdle
        If _keyFilter IsNot Nothing Then Application.RemoveMessageFilter(_keyFilter)
        _keyFilter = Nothing
    End Sub

    Private Shared Sub OnIdle(sender As Object, e As EventArgs)
        Dim count = Application.OpenForms.Count
        ' Rescans immediately when the form count changes, and otherwise at most once every 1500
        ' ms.
        If count = _lastCount AndAlso (DateTime.UtcNow - _lastScan).TotalMilliseconds < 1500 Then
            Return
        End If
        _lastCount = count
        _lastScan = DateTime.UtcNow
        ' A snapshot keeps the loop stable if OpenForms changes while forms are attached.
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            Try
                TryAttach(form)
            Catch
                ' One broken form must not stop the sweep for everyone else.
            End Try
        Next
    End Sub

    ''' <summary>
    ''' True when this form is in scope for the guide: a live XtraForm (not a RibbonForm)
    ''' from this assembly whose type name matches none of the excluded prefixes.
    ''' </summary>
    Friend Shared Function IsEligible(form As Form) As Boolean
        If form Is Nothing OrElse form.IsDisposed OrElse Not form.IsHandleCreated Then Return False
        ' RibbonForm and plain Form are NOT in scope.
        If Not TypeOf form Is DevExpress.XtraEditors.XtraForm Then Return False
        If TypeOf form Is DevExpress.XtraBars.Ribbon.RibbonForm Then Return False
        ' Only forms compiled into this assembly.
        If Not ReferenceEquals(form.GetType().Assembly, GetType(SilaGuideAttach).Assembly) Then Return False
        Dim t = form.GetType().Name
        For Each prefix In ExcludedPrefixes
            If t.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then Return False
        Next
        Return True
    End Function

    Private Shared Sub TryAttach(form As Form)
        If form Is Nothing OrElse form.IsDisposed Then Return
        Dim existing As Object = Nothing
        ' Forms in the Attached lookup are never checked again. `Pending` counts
        ' the scans of forms whose host hasn't resolved yet; once the count reaches
        ' PendingTickBudget the form is skipped for good.
        If Attached.TryGetValue(form, existing) Then Return

        Const PendingTickBudget As Integer = 4
        If Not IsEligible(form) Then
            ' An ineligible form without a handle is not recorded, so it is checked again once its
            ' handle exists.
            If Not form.IsHandleCreated Then Return
            Attached.Add(form, "skip")
            Return
        End If

        ' Only mark "done" when the runtime actually resolves a host.
        Dim host = SilaGuideRuntime.Resolve(form)
        If host Is Nothing Then
            Dim pendingCount = 0
            Dim prior As Object = Nothing
            If Pending.TryGetValue(form, prior) Then pendingCount = CInt(prior)
            pendingCount += 1
            ' With a budget of 4, counts 1 to 3 are kept in Pending, and the fourth unresolved
            ' scan records "skip".
            If pendingCount >= PendingTickBudget Then
                Attached.Add(form, "skip")
            Else
                ' ConditionalWeakTable.Add throws on an existing key, so the old count is removed
                ' first.
                Pending.Remove(form)
                Pending.Add(form, pendingCount)
            End If
            Return
        End If
        ' Recording before attaching means a form is attached at most once, even if attaching
        ' throws.
        Attached.Add(form, "done")
        ' MaximizeBox and MinimizeBox False means no title boxes; enable Help only.
        If Not form.MaximizeBox AndAlso Not form.MinimizeBox Then AttachHelpButton(form)
    End Sub

    Private Shared Sub AttachHelpButton(form As Form)
        AddHandler form.HelpButtonClicked, AddressOf OnHelpButtonClicked
        form.HelpButton = True
    End Sub

    Private Shared Sub OnHelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs)
        ' Cancelling stops WinForms from switching to the help cursor.
        e.Cancel = True
        SilaGuideRuntime.OpenFor(TryCast(sender, Form))
    End Sub

    ''' <summary>
    ''' Window-scope IMessageFilter — fires before any control's KeyPreview/ProcessCmdKey,
    ''' so the global guide triggers regardless of what's focused and which widgets the
    ''' form author forgot to hook.
    ''' </summary>
    Private NotInheritable Class GuideKeyFilter
        Implements IMessageFilter
        Private Const WM_KEYDOWN As Integer = &H100
        Private Const WM_SYSKEYDOWN As Integer = &H104
        Private Const VK_F1 As Integer = &H70

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If (m.Msg = WM_KEYDOWN OrElse m.Msg = WM_SYSKEYDOWN) AndAlso m.WParam.ToInt32() = VK_F1 Then
                Dim mods = Control.ModifierKeys
                ' Only plain Ctrl+F1 matches. With Shift or Alt also held, the key passes through.
                If (mods And Keys.Control) = Keys.Control AndAlso (mods And (Keys.Shift Or Keys.Alt)) = 0 Then
                    Dim form = SilaGuideRuntime.ActiveWorkForm()
                    ' Ctrl+F1 inside the guide form itself is not consumed.
                    If form IsNot Nothing AndAlso Not TypeOf form Is FrmUserGuide Then
                        SilaGuideRuntime.OpenFor(form)
                        ' True swallows the keystroke, so the focused control never sees it.
                        Return True
                    End If
                End If
            End If
            Return False
        End Function
    End Class
End Class
