' Runs a guided tour over a step definition, with one shared running instance, a 150 ms timer that
' re-resolves the current step's target on each tick, a dimming mask with a cut-out hole, a ring
' around that hole and a balloon with next, previous and end buttons. StartFor validates the
' definition and source and finishes any previous runner; Begin then hides the guide form, moves
' to the first eligible step and starts the timer. GoToStep recomputes which steps are eligible,
' picks the target step in the direction of travel and calls Refresh. Refresh resolves the window
' context, checks access and entry state, obtains a target lease and redraws the masks only when a
' layout signature changes. Finish tears down the timer, lease and forms and shows the guide
' again, while a lease callback advances the tour through a posted invoke.
Imports System.Drawing
Imports System.Globalization
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>Orchestrates the guided tour: masking, spotlight, balloon.</summary>
Public NotInheritable Class VelratoGuideTourRunner
    ''' <summary>
    ''' The one running tour. StartFor replaces it, and Finish clears it only while it still refers
    ''' to this instance.
    ''' </summary>
    Private Shared _current As VelratoGuideTourRunner
    ''' <summary>
    ''' Reset at the start of each StartFor, so a null or empty definition returns Nothing with this
    ''' left empty.
    ''' </summary>
    Private Shared _lastStartFailure As String = String.Empty

    Public Shared ReadOnly Property LastStartFailure As String
        Get
            Return _lastStartFailure
        End Get
    End Property

    Private ReadOnly _def As SilaGuideTourDef
    Private ReadOnly _guide As Form
    ''' <summary>
    ''' Each tick calls Refresh, so the spotlight follows targets that move, open or close. Finish
    ''' disposes the timer, so a finished runner cannot be restarted.
    ''' </summary>
    Private ReadOnly _timer As New Timer With {.Interval = 150}
    ''' <summary>
    ''' Stays -1 until the first step is chosen; Refresh and OnTargetDone do nothing while it is
    ''' negative.
    ''' </summary>
    Private _index As Integer = -1
    Private _dim As TourMaskForm
    Private _ring As TourMaskForm
    Private _balloon As TourBalloonForm
    Private _maskOwner As Form
    ''' <summary>
    ''' Native owner handle of the current masks; a change of this handle or of _maskOwner makes
    ''' ApplyMasks recreate both mask forms.
    ''' </summary>
    Private _maskNativeOwnerHandle As IntPtr
    ''' <summary>
    ''' Non-zero while the balloon is shown owned by a native popup surface; zero while it is owned
    ''' by a form.
    ''' </summary>
    Private _balloonPopupOwnerHandle As IntPtr
    ''' <summary>
    ''' Limits the ribbon-open attempt in Refresh to once per step; GoToStep resets it.
    ''' </summary>
    Private _openTried As Boolean
    Private _lease As VelratoGuideTourTargetLease
    Private _entryStateAccepted As Boolean
    ''' <summary>
    ''' Once the entry state is accepted, the context root is held weakly and SourceControl prefers
    ''' it; if that root is later collected or disposed, Refresh finishes the tour.
    ''' </summary>
    Private _acceptedContext As WeakReference
    Private ReadOnly _source As WeakReference
    ''' <summary>
    ''' Distinguishes "no source given" from "source collected or disposed"; Refresh finishes the
    ''' tour only in the second case.
    ''' </summary>
    Private ReadOnly _sourceProvided As Boolean
    ''' <summary>
    ''' Eligible step indices in ascending order, as RebuildEligible adds them in a forward loop.
    ''' </summary>
    Private ReadOnly _eligible As New List(Of Integer)
    ''' <summary>
    ''' Skip reasons keyed by step index. They persist across rebuilds and Refresh can add to them,
    ''' so SkippedSummary reports the latest reason per step.
    ''' </summary>
    Private ReadOnly _skipReasons As New Dictionary(Of Integer, String)
    Private _status As String = "NotStarted"
    Private _lastFailure As String = String.Empty
    ''' <summary>
    ''' Layout key built in Refresh; GoToStep and HideMasks empty it to force the next Refresh to
    ''' call ApplyMasks.
    ''' </summary>
    Private _signature As String = String.Empty
    ''' <summary>
    ''' Set by OnTargetDone so a second completion cannot post another advance before the first
    ''' NextStep runs; GoToStep clears it.
    ''' </summary>
    Private _advancing As Boolean
    Private _finished As Boolean

    Private Sub New(def As SilaGuideTourDef, guide As Form, source As Control)
        _def = def
        _guide = guide
        _source = New WeakReference(source)
        _sourceProvided = source IsNot Nothing
    End Sub

    Public Shared ReadOnly Property Current As VelratoGuideTourRunner
        Get
            Return _current
        End Get
    End Property

    ''' <summary>
    ''' Starts without a source control, so source-dependent checks receive Nothing.
    ''' </summary>
    Public Shared Function Start(def As SilaGuideTourDef, guide As Form) As VelratoGuideTourRunner
        Return StartFor(def, guide, Nothing)
    End Function

    ''' <summary>Start a tour with the source control captured at the call site.</summary>
    Public Shared Function StartFor(def As SilaGuideTourDef, guide As Form, source As Control) As VelratoGuideTourRunner
        _lastStartFailure = String.Empty
        If def Is Nothing OrElse def.Steps.Count = 0 Then Return Nothing
        ' The source-mode check runs first; the state check runs only if it passed, so only one
        ' failure reason is recorded.
        _lastStartFailure = SilaGuideTourTargets.SourceModeFailure(def, source)
        If _lastStartFailure = String.Empty Then _lastStartFailure = VelratoGuideTourState.StartFailure(def, source)
        If _lastStartFailure <> String.Empty Then Return Nothing
        ' The previous tour is finished only after validation passes, so a failed start leaves it
        ' running.
        If _current IsNot Nothing Then _current.Finish()
        Dim r As New VelratoGuideTourRunner(def, guide, source)
        _current = r
        ' Begin can finish the tour at once when no step is eligible, so the returned runner may
        ' already be Finished and Current Nothing.
        r.Begin()
        Return r
    End Function

    Public Shared Function ShowOne(formName As String, controlName As String,
                                   text As String, openBar As String,
                                   guide As Form) As VelratoGuideTourRunner
        ' Builds a one-step definition whose title equals the step text.
        Dim def As New SilaGuideTourDef() With {.Id = "show", .Title = text}
        def.Steps.Add(New SilaGuideTourStep() With {.FormName = formName,
                                                     .ControlName = controlName,
                                                     .Text = text, .OpenBar = openBar})
        Return Start(def, guide)
    End Function

    Private Sub Begin()
        Dim accent As Color = Color.FromArgb(31, 108, 190)
        ' Falls back to the fixed accent if reading the theme color throws.
        Try
            accent = VelratoWorkspaceThemeHelper.PrimaryColor
        Catch
        End Try
        _balloon = New TourBalloonForm(accent)
        AddHandler _balloon.BtnNext.Click, AddressOf OnNextClick
        AddHandler _balloon.BtnPrev.Click, AddressOf OnPrevClick
        AddHandler _balloon.BtnEnd.Click, AddressOf OnEndClick
        AddHandler _timer.Tick, AddressOf OnTick
        If _guide IsNot Nothing Then
            ' The guide stays hidden for the whole tour; Finish shows it again.
            If Not _guide.IsDisposed Then _guide.Hide()
        End If
        GoToStep(0)
        ' GoToStep(0) calls Finish when nothing is eligible, which disposes the timer, so starting
        ' it must be skipped.
        If _finished Then Exit Sub
        _timer.Start()
    End Sub

    Public ReadOnly Property StepIndex As Integer
        Get
            Return _index
        End Get
    End Property

    Public ReadOnly Property StepCount As Integer
        Get
            Return _def.Steps.Count
        End Get
    End Property

    Public ReadOnly Property EligibleStepCount As Integer
        Get
            Return _eligible.Count
        End Get
    End Property

    ''' <summary>
    ''' Derived as total minus eligible instead of counted from _skipReasons.
    ''' </summary>
    Public ReadOnly Property SkippedStepCount As Integer
        Get
            Return _def.Steps.Count - _eligible.Count
        End Get
    End Property

    Public ReadOnly Property EntryConditionsVerified As Boolean
        Get
            Return _entryStateAccepted
        End Get
    End Property

    Public ReadOnly Property VerifiedNativeFormType As Integer?
        Get
            Return SilaGuideTourTargets.NativeFormType(SourceControl())
        End Get
    End Property

    Public ReadOnly Property NativeContextVerified As Boolean
        Get
            Return _entryStateAccepted AndAlso
                   VelratoGuideTourState.ContextMatches(_def, SourceControl())
        End Get
    End Property

    Public ReadOnly Property SkippedSummary As String
        Get
            ' Entries sorted by step index and joined, e.g. reasons {3:"X", 1:"Y"} give "1:Y;3:X".
            Return String.Join(
                ";",
                _skipReasons.OrderBy(Function(p) p.Key).
                Select(Function(p) p.Key.ToString(CultureInfo.InvariantCulture) &
                                   ":" & p.Value))
        End Get
    End Property

    Public ReadOnly Property CurrentStatus As String
        Get
            Return _status
        End Get
    End Property

    Public ReadOnly Property CurrentSourceStepId As String
        Get
            If _index < 0 OrElse _index >= _def.Steps.Count Then
                Return String.Empty
            End If
            ' Uses the step Id, or the raw index as text when the Id is empty, e.g. "2".
            Return If(_def.Steps(_index).Id <> String.Empty,
                      _def.Steps(_index).Id,
                      _index.ToString(CultureInfo.InvariantCulture))
        End Get
    End Property

    Public ReadOnly Property LastFailure As String
        Get
            Return _lastFailure
        End Get
    End Property

    ''' <summary>
    ''' Refreshes first. It refuses to move, recording the status as the failure, when that refresh
    ''' finished the tour, skipped to another step, or left a status other than Ready or
    ''' Explanation.
    ''' </summary>
    Public Function AdvanceVerified() As Boolean
        If _finished Then Return False
        Dim before As Integer = _index
        Refresh()
        If _finished OrElse before <> _index OrElse
           (_status <> "Ready" AndAlso _status <> "Explanation") Then
            _lastFailure = _status
            Return False
        End If
        NextStep()
        Return True
    End Function

    Public ReadOnly Property Finished As Boolean
        Get
            Return _finished
        End Get
    End Property

    Public ReadOnly Property BalloonText As String
        Get
            Return If(_balloon IsNot Nothing, _balloon.BodyText, String.Empty)
        End Get
    End Property

    Public ReadOnly Property BalloonCounter As String
        Get
            Return If(_balloon IsNot Nothing, _balloon.CounterText, String.Empty)
        End Get
    End Property

    Public ReadOnly Property BalloonBounds As Rectangle
        Get
            If _balloon IsNot Nothing AndAlso Not _balloon.IsDisposed Then
                Return _balloon.Bounds
            End If
            Return Rectangle.Empty
        End Get
    End Property

    Private _hole As Rectangle
    Public ReadOnly Property HoleBounds As Rectangle
        Get
            Return _hole
        End Get
    End Property

    Public ReadOnly Property DimBounds As Rectangle
        Get
            If _dim IsNot Nothing AndAlso Not _dim.IsDisposed Then
                Return _dim.Bounds
            End If
            Return Rectangle.Empty
        End Get
    End Property

    Public Sub NextStep()
        GoToStep(_index + 1)
    End Sub

    Public Sub PreviousStep()
        ' At step 0 nothing happens; direction -1 makes GoToStep search backward for an eligible
        ' step.
        If _index > 0 Then
            GoToStep(_index - 1, -1)
        End If
    End Sub

    Public Sub Finish()
        If _finished Then Return
        ' Set before teardown so re-entrant calls during form closing, or a pending Refresh,
        ' return early.
        _finished = True
        _hole = Rectangle.Empty
        _status = "Finished"
        ' Teardown errors are swallowed so clearing _current and showing the guide still happen.
        Try
            _timer.Stop()
            _timer.Dispose()
            Unhook()
            ' The cast gives the array the type Form, covering the balloon and both mask forms.
            For Each f In {DirectCast(_balloon, Form), _ring, _dim}
                If f IsNot Nothing AndAlso Not f.IsDisposed Then
                    f.Close() : f.Dispose()
                End If
            Next
        Catch
        End Try
        If _current Is Me Then _current = Nothing

        Try
            If _guide IsNot Nothing AndAlso Not _guide.IsDisposed Then
                _guide.Show()
            End If
        Catch
        End Try
    End Sub

    Private Sub OnNextClick(sender As Object, e As EventArgs)
        NextStep()
    End Sub

    Private Sub OnPrevClick(sender As Object, e As EventArgs)
        PreviousStep()
    End Sub

    Private Sub OnEndClick(sender As Object, e As EventArgs)
        Finish()
    End Sub

    Private Function DefaultBar() As String
        ' The first non-empty OpenBar among the steps, or the definition's entry bar; passed to
        ' every access check.
        Dim first As SilaGuideTourStep =
                _def.Steps.FirstOrDefault(Function(st) st.OpenBar <> String.Empty)
        If first IsNot Nothing Then Return first.OpenBar
        Return _def.EntryOpenBar
    End Function

    ''' <summary>
    ''' Prefers the accepted context root and falls back to the original source; returns Nothing
    ''' when neither is alive and undisposed.
    ''' </summary>
    Private Function SourceControl() As Control
        Dim source = TryCast(If(_acceptedContext Is Nothing,
                              Nothing,
                              _acceptedContext.Target), Control)
        If source Is Nothing OrElse source.IsDisposed Then
            source = TryCast(_source.Target, Control)
        End If
        If source Is Nothing OrElse source.IsDisposed Then Return Nothing
        Return source
    End Function

    Private Function ContextFor(st As SilaGuideTourStep,
                                ByRef status As String) As VelratoGuideTourContext
        ' status is set to the failure reason, and empty means resolution continues; FindContext
        ' may overwrite it.
        status = SilaGuideTourTargets.SourceModeFailure(_def, SourceControl())
        If status <> String.Empty Then Return Nothing
        Dim step_form As String =
                If(st.FormName <> String.Empty,
                   st.FormName,
                   _def.Identity)
        ' When the identity has an "@" qualifier and there are no native form types or form text,
        ' a step naming only the part before "@" is widened to the full identity, e.g. identity
        ' "A@B" and FormName "A" give "A@B".
        If Not String.IsNullOrEmpty(_def.Identity) AndAlso
           _def.Identity.Contains("@") AndAlso
           _def.NativeFormTypes.Length = 0 AndAlso
           st.FormText = String.Empty AndAlso
           step_form = _def.Identity.Split("@"c)(0) Then
            step_form = _def.Identity
        End If
        ' Compares the parts before "@" case-insensitively; only a matching kind passes the native
        ' form types and caption to FindContext. An empty identity never matches.
        Dim same_context_kind As Boolean =
                _def.Identity <> String.Empty AndAlso
                String.Equals(step_form.Split("@"c)(0),
                              _def.Identity.Split("@"c)(0),
                              StringComparison.OrdinalIgnoreCase)
        Return SilaGuideTourTargets.FindContext(step_form, st.FormText,
                                                SourceControl(), _guide,
                                                status,
                                                If(same_context_kind, _def.NativeFormTypes, Array.Empty(Of Integer)()),
                                                If(same_context_kind, _def.NativeFormCaption, String.Empty))
    End Function

    ''' <summary>
    ''' Re-evaluates every step on each navigation, so eligibility follows the current window state.
    ''' Only the access check decides skipping; the context failure reason is discarded, and a
    ''' Nothing context is passed on to Check.
    ''' </summary>
    Private Sub RebuildEligible()
        _eligible.Clear()
        For i As Integer = 0 To _def.Steps.Count - 1
            Dim why As String = String.Empty
            Dim c As VelratoGuideTourContext =
                    ContextFor(_def.Steps(i), why)
            Dim reason As String =
                    VelratoGuideTourAccess.Check(_def.Steps(i), c,
                                              DefaultBar())
            If VelratoGuideTourAccess.IsSkip(reason) Then
                _skipReasons(i) = reason
            Else
                _eligible.Add(i)
                ' Drops a stale reason when a previously skipped step becomes eligible.
                _skipReasons.Remove(i)
            End If
        Next
    End Sub

    Private Sub GoToStep(index As Integer, Optional direction As Integer = 1)
        If _finished Then Return
        RebuildEligible()
        Dim target As List(Of Integer)
        ' Forward takes the first eligible index >= index; backward takes the nearest one <=
        ' index. With eligible {0,2,5}, GoToStep(3) lands on 5, and going back from 4 lands on 2.
        If direction > 0 Then
            target = _eligible.Where(Function(i) i >= index).ToList()
        Else
            target = _eligible.Where(Function(i) i <= index).Reverse().ToList()
        End If
        If target.Count = 0 Then
            ' No eligible step ahead ends the tour. Going back with none behind leaves the current
            ' step, unless nothing is eligible at all.
            If direction > 0 OrElse _eligible.Count = 0 Then Finish()
            Exit Sub
        End If
        ' Releases the previous step's lease before switching.
        Unhook()
        _index = target(0)
        _openTried = False
        _advancing = False
        _signature = String.Empty

        ' The counter uses the position among eligible steps, not the raw index. With eligible
        ' {0,2,5} and index 5, it shows position 3 of 3, Previous is enabled and the last-step
        ' label is used.
        Dim ePos As Integer = _eligible.IndexOf(_index)
        Dim isLast As Boolean = (ePos = _eligible.Count - 1)
        _balloon.SetContent(
                "خطوة " & (ePos + 1).ToString(CultureInfo.InvariantCulture) & " من " & _eligible.Count.ToString(CultureInfo.InvariantCulture) &
                "  |  " & _def.Title,
                _def.Steps(_index).Text,
                ePos > 0,
                If(isLast, "إنهاء الجولة", "التالي"))
        Refresh()
    End Sub

    ''' <summary>
    ''' An exception from Refresh becomes the status TargetResolutionError, with the exception type
    ''' name as the failure, and the masks are hidden; the timer keeps running, so the next tick
    ''' retries.
    ''' </summary>
    Private Sub OnTick(sender As Object, e As EventArgs)
        Try
            Refresh()
        Catch ex As Exception
            _status = "TargetResolutionError"
            _lastFailure = ex.GetType().Name
            HideMasks()
        End Try
    End Sub

#Region "data-driven refresh"

    Private Sub Refresh()
        If _finished OrElse _index < 0 Then Exit Sub

        Dim srcCtl = TryCast(_source.Target, Control)
        Dim acceptedControl = If(_acceptedContext Is Nothing,
                                 Nothing, TryCast(_acceptedContext.Target, Control))
        ' Ends the tour when a provided source or the accepted root is gone or disposed, or the
        ' balloon is gone.
        If (_sourceProvided AndAlso
            (srcCtl Is Nothing OrElse srcCtl.IsDisposed)) OrElse
           (_acceptedContext IsNot Nothing AndAlso
            (acceptedControl Is Nothing OrElse
             acceptedControl.IsDisposed)) OrElse
           _balloon Is Nothing OrElse _balloon.IsDisposed Then
            Finish()
            Exit Sub
        End If

        Dim st As SilaGuideTourStep = _def.Steps(_index)
        Dim whyCtx As String = String.Empty
        Dim ctx As VelratoGuideTourContext =
                ContextFor(st, whyCtx)
        Dim access As String =
                VelratoGuideTourAccess.Check(st, ctx,
                                          DefaultBar())
        ' A skip is recorded and the tour moves forward; GoToStep runs Refresh for the new step.
        If VelratoGuideTourAccess.IsSkip(access) Then
            _skipReasons(_index) = access
            GoToStep(_index + 1)
            Exit Sub
        End If
        ' Without a context, the status is the resolution reason and the balloon is centered on
        ' screen. A ribbon item is opened at most once per step, and not for reasons starting with
        ' "Wrong" or for the two native-entry statuses.
        If ctx Is Nothing Then
            Unhook()
            _status = whyCtx
            Dim st_bar As String =
                        If(st.OpenBar <> String.Empty,
                           st.OpenBar,
                           _def.EntryOpenBar)
            If Not _openTried AndAlso st_bar <> String.Empty AndAlso
               Not whyCtx.StartsWith("Wrong", StringComparison.Ordinal) AndAlso whyCtx <> "NativeModeUnknown" AndAlso whyCtx <> "NativeEntryRequired" Then
                _openTried = True
                Dim main As FrmMain =
                        System.Windows.Forms.Application.OpenForms _
                            .OfType(Of FrmMain)().FirstOrDefault()
                If main IsNot Nothing Then
                    Dim opened As Boolean =
                            main.OpenRibbonItemByName(st_bar)
                    ' OpenDenied lasts only until the next Refresh, which sets the status to the
                    ' resolution reason again without retrying the open.
                    If Not opened Then _status = "OpenDenied"
                End If
            End If
            HideMasks()
            SetBalloonOwner(System.Windows.Forms.Application.OpenForms _
                                .OfType(Of FrmMain)().FirstOrDefault())
            PlaceBalloon(Rectangle.Empty, Nothing)
            Exit Sub
        End If
        Dim host As Form = ctx.Window
        If host Is Nothing OrElse host.IsDisposed Then
            _status = "WaitingForForm"
            HideMasks()
            Exit Sub
        End If
        ' For an MDI child, the MDI parent owns the masks and balloon.
        Dim owner As Form = If(host.MdiParent, host)
        ' Keeps the popup surface only when the existing lease belongs to this same context root.
        SetBalloonOwner(owner,
                        If(_lease IsNot Nothing AndAlso
                           ReferenceEquals(_lease.ContextRoot, ctx.Root),
                           _lease.NativePopupSurface,
                           Nothing))
        ' With a hidden host or root, the lease is released and the balloon sits 40 px below the
        ' top of the owner's client area.
        If Not host.Visible OrElse Not ctx.Root.Visible Then
            _status = "WaitingForState"
            Unhook()
            HideMasks()
            PlaceBalloon(owner.RectangleToScreen(owner.ClientRectangle), Nothing)
            Exit Sub
        End If
        ' When minimized, the balloon is hidden entirely and the lease is kept.
        If owner.WindowState = FormWindowState.Minimized Then
            _status = "WaitingForState"
            HideMasks()
            _balloon.Hide()
            Exit Sub
        End If
        ' An access reason that is not a skip is shown as the status, without spotlighting.
        If access <> String.Empty Then
            _status = access
            Unhook()
            HideMasks()
            PlaceBalloon(ctx.Root.RectangleToScreen(ctx.Root.ClientRectangle), Nothing)
            Exit Sub
        End If
        ' Entry state is checked only until first accepted. A Nothing result means it cannot be
        ' determined, which gives a different status than a false result.
        If Not _entryStateAccepted Then
            Dim entry_state As Boolean? =
                    VelratoGuideTourState.Matches(
                        _def.EntryWhen, ctx.Root)
            If entry_state IsNot Nothing AndAlso entry_state.Value Then
                _entryStateAccepted = True
                _acceptedContext = New WeakReference(ctx.Root)
            Else
                _status = If(entry_state Is Nothing,
                             "ContextStateUnknown",
                             "WrongContextState")
                Unhook()
                HideMasks()
                PlaceBalloon(ctx.Root.RectangleToScreen(ctx.Root.ClientRectangle), Nothing)
                Exit Sub
            End If
        End If

        ' The native context is rechecked on every refresh, unlike the entry state.
        If Not VelratoGuideTourState.ContextMatches(_def, ctx.Root) Then
            _status = "WrongNativeContext"
            Unhook()
            HideMasks()
            PlaceBalloon(ctx.Root.RectangleToScreen(ctx.Root.ClientRectangle), Nothing)
            Exit Sub
        End If

        ' The lease is rebuilt when it is missing, belongs to another root, has lost its anchor or
        ' could not resolve; otherwise it is reused, so its completion callback stays attached.
        If _lease Is Nothing OrElse
           Not ReferenceEquals(_lease.ContextRoot, ctx.Root) OrElse
           _lease.AnchorControl Is Nothing OrElse
           _lease.AnchorControl.IsDisposed OrElse
           _lease.Status = "UnresolvedTarget" OrElse
           _lease.Status = "UnresolvedOwner" Then
            Unhook()
            _lease = New VelratoGuideTourTargetLease(ctx, st,
                                                  AddressOf OnTargetDone)
        End If

        Dim r As Rectangle = _lease.ScreenBounds()
        _status = _lease.Status
        Dim area As Rectangle = _lease.MaskArea
        SetBalloonOwner(owner,
                        If(r.IsEmpty, Nothing, _lease.NativePopupSurface))
        ' The target inflated by 6 px per side and clipped to the mask area, e.g. r
        ' (100,100,50,20) in area (0,0,800,600) gives (94,94,62,32).
        Dim holeRect As Rectangle =
                If(r.IsEmpty, Rectangle.Empty,
                   Rectangle.Intersect(area,
                       Rectangle.Inflate(r, 6, 6)))
        Dim popup = _lease.NativePopupSurface
        Dim hostHandle As IntPtr = If(popup Is Nothing,
                                      owner.Handle,
                                      popup.Handle)
        ' Any change in area, hole, step, owner or native host changes this key, and only then are
        ' the masks rebuilt.
        Dim sig As String = area.ToString() & "|" & holeRect.ToString() &
                            "|" &
                            _index.ToString(CultureInfo.InvariantCulture) &
                            "|" &
                            owner.GetHashCode().ToString(CultureInfo.InvariantCulture) &
                            "|" &
                            hostHandle.ToString()

        If sig <> _signature Then
            _signature = sig
            ApplyMasks(owner, area, holeRect, popup)
        End If
        ' Anchors the balloon below the hole when there is a target, otherwise near the top of the
        ' mask area.
        PlaceBalloon(If(holeRect.IsEmpty, area, holeRect),
                     If(holeRect.IsEmpty, Nothing, _lease.AnchorControl))
    End Sub

#End Region

    ''' <summary>
    ''' A visible popup with a handle makes the balloon re-show owned by that popup, but only when
    ''' the handle changes. Otherwise it leaves popup mode and sets the form owner. Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub SetBalloonOwner(owner As Form,
                                Optional popup As Control = Nothing)
        If owner Is Nothing OrElse owner.IsDisposed Then Exit Sub
        Try
            If popup IsNot Nothing AndAlso Not popup.IsDisposed AndAlso
               popup.Visible AndAlso popup.IsHandleCreated Then
                If _balloonPopupOwnerHandle <> popup.Handle Then
                    _balloon.Hide()
                    _balloon.Owner = Nothing
                    _balloon.Show(popup)
                    _balloonPopupOwnerHandle = popup.Handle
                End If
                Exit Sub
            End If
            ' Leaving popup mode hides the balloon; a later PlaceBalloon call shows it again.
            If _balloonPopupOwnerHandle <> IntPtr.Zero Then
                _balloon.Hide()
                _balloonPopupOwnerHandle = IntPtr.Zero
            End If
            If Not ReferenceEquals(_balloon.Owner, owner) Then _balloon.Owner = owner
        Catch
        End Try
    End Sub

#Region "masking and spotlight"

    ''' <summary>
    ''' Mask forms are recreated only when the owner form or native owner handle changes. The dim
    ''' region is the whole area minus the hole, and the ring is the hole minus an inner rectangle
    ''' inset by 4 px.
    ''' </summary>
    Private Sub ApplyMasks(host As Form, area As Rectangle, holeRect As Rectangle, Optional popup As Control = Nothing)
        Dim native_owner As IWin32Window = If(popup IsNot Nothing,
                                              DirectCast(popup, IWin32Window),
                                              host)
        If _dim Is Nothing OrElse _dim.IsDisposed OrElse
           Not ReferenceEquals(_maskOwner, host) OrElse
           _maskNativeOwnerHandle <> native_owner.Handle Then
            HideMasks(True)
            _dim = New TourMaskForm(Color.Black, 0.42)
            Dim ring As Color = DirectCast(_balloon, Form).BackColor
            _ring = New TourMaskForm(ring, 1.0)
            _maskOwner = host
            _maskNativeOwnerHandle = native_owner.Handle
            _dim.Show(native_owner)
            _ring.Show(native_owner)
        End If

        _dim.Bounds = area

        Using rg As New Region(New Rectangle(0, 0, area.Width, area.Height))
            If Not holeRect.IsEmpty Then
                ' Converts the hole to mask-local coordinates, e.g. hole (94,94) in an area at
                ' (10,20) becomes (84,74).
                rg.Exclude(New Rectangle(holeRect.X - area.X, holeRect.Y - area.Y,
                                         holeRect.Width, holeRect.Height))
            End If
            ' Assigns a copy built from region data, so disposing rg at the end of Using leaves
            ' the form's region intact.
            _dim.Region = New Region(rg.GetRegionData())
        End Using

        _hole = holeRect

        If holeRect.IsEmpty Then
            _ring.Hide()
        Else
            _ring.Bounds = holeRect
            Using rg As New Region(New Rectangle(0, 0, holeRect.Width, holeRect.Height))
                ' Leaves a 4 px frame; Math.Max keeps the inner rectangle at least 1 px for tiny
                ' holes, e.g. hole 62x32 gives inner (4,4,54,24).
                Dim f As New Rectangle(4, 4, Math.Max(1, holeRect.Width - 8), Math.Max(1, holeRect.Height - 8))
                rg.Exclude(f)
                _ring.Region = New Region(rg.GetRegionData())
            End Using
            If Not _ring.Visible Then _ring.Show(native_owner)
        End If
        If Not _dim.Visible Then _dim.Show(native_owner)

        ' Keeps the balloon above the freshly shown masks.
        _balloon.BringToFront()
    End Sub

    ''' <summary>
    ''' Clearing the hole and signature forces the next Refresh to reapply masks. Disposing also
    ''' forgets the owner, so ApplyMasks recreates the forms.
    ''' </summary>
    Private Sub HideMasks(Optional dispose As Boolean = False)
        _hole = Rectangle.Empty
        _signature = String.Empty
        For Each f In {_dim, _ring}
            If f IsNot Nothing AndAlso Not f.IsDisposed Then
                If dispose Then
                    f.Close() : f.Dispose()
                Else
                    f.Hide()
                End If
            End If
        Next
        If dispose Then
            _dim = Nothing
            _ring = Nothing
            _maskOwner = Nothing
        End If
    End Sub


#End Region

    ''' <summary>
    ''' With no anchor, the balloon is centered horizontally a third of the way down the working
    ''' area. With no control, it goes 40 px below the anchor's top. With a control, it goes 12 px
    ''' below the anchor. The result is then clamped 4 px inside the working area.
    ''' </summary>
    Private Sub PlaceBalloon(anchor As Rectangle, ctl As Control)
        Dim wa As Rectangle =
                Screen.FromRectangle(If(anchor.IsEmpty,
                                        Screen.PrimaryScreen.Bounds,
                                        anchor)).WorkingArea
        Dim w As Integer = _balloon.Width
        Dim h As Integer = _balloon.Height

        Dim x As Integer
        Dim y As Integer
        If anchor.IsEmpty Then
            x = wa.X + (wa.Width - w) \ 2
            y = wa.Y + (wa.Height - h) \ 3
        ElseIf ctl Is Nothing Then
            x = anchor.X + (anchor.Width - w) \ 2
            y = anchor.Y + 40
        Else
            x = anchor.X + (anchor.Width - w) \ 2
            y = anchor.Bottom + 12
            ' Flips above the anchor on overflow, e.g. working-area bottom 1040, anchor bottom
            ' 1000 and h 120 give y 1012, which overflows, so y becomes anchor.Y - 132.
            If y + h > wa.Bottom Then y = anchor.Y - h - 12
            If y < wa.Y Then y = Math.Min(wa.Bottom - h, anchor.Bottom - h - 8)
        End If
        x = Math.Max(wa.X + 4, Math.Min(wa.Right - w - 4, x))
        y = Math.Max(wa.Y + 4, Math.Min(wa.Bottom - h - 4, y))
        ' Moves the balloon only when its position changes, so steady ticks do not reposition it.
        If _balloon.Location <> New Point(x, y) Then _balloon.Location = New Point(x, y)
        If Not _balloon.Visible Then _balloon.Show()
    End Sub

#Region "event management"

    ''' <summary>
    ''' Disposes the current lease and detaches it from the runner.
    ''' </summary>
    Private Sub Unhook()
        If _lease IsNot Nothing Then
            _lease.Dispose()
            _lease = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Called by the lease when the target is done. It re-verifies context and access, and
    ''' refreshes instead of advancing if either fails. NextStep is posted through the balloon so it
    ''' runs after the current event; _advancing blocks duplicates, and a failed post clears it.
    ''' </summary>
    Private Sub OnTargetDone()
        If _advancing OrElse _finished OrElse _index < 0 Then Exit Sub
        Dim why As String = String.Empty
        Dim ctx As VelratoGuideTourContext =
                ContextFor(_def.Steps(_index), why)
        If ctx Is Nothing OrElse VelratoGuideTourAccess.Check(_def.Steps(_index), ctx, DefaultBar()) <> String.Empty Then
            Refresh()
            Exit Sub
        End If

        _advancing = True

        Try
            _balloon.BeginInvoke(New MethodInvoker(AddressOf NextStep))
        Catch
            _advancing = False
        End Try
    End Sub

#End Region
End Class
''' <summary>
''' Resolved location of a step: the root control and the form that contains it.
''' </summary>
Friend NotInheritable Class VelratoGuideTourContext
    Public Property Root As Control
    Public Property Window As Form
End Class
