' Drives two DevExpress ribbon status-bar buttons: a status caption linked first on the bar and a
' sync button linked second, which stays hidden except in always-local mode. The public Show
' methods set shared mode flags and texts, then Paint rebuilds the caption, hint and colour from
' that state plus a timed notice and a reconcile warning. In local or lost mode, a bar paint whose
' caption doesn't fit queues one deferred check. That check first switches to short captions and,
' if the caption still doesn't fit, hides a fixed set of technical links until the bar resizes or
' ShowOnline runs.
Imports System
Imports System.Drawing
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars.Ribbon.ViewInfo

Public NotInheritable Class VelratoBranchStatusItems
    Implements IDisposable

    ''' <summary>
    ''' A notice stays active this long after ShowNotice; one shown at 10:00:00 UTC expires at
    ''' 10:01:30.
    ''' </summary>
    Public Const NoticeSeconds As Integer = 90

    ''' <summary>
    ''' Paint appends this to the caption whenever SilaBranchMode.LicenceNoticeLine returns text,
    ''' and puts the full line in the hint.
    ''' </summary>
    Private Const LicenceWarning As String = "الترخيص قارب الانتهاء"

    Public Const Separator As String = " · "
    Public Const ReturnHint As String = " — اضغط للعودة"
    ''' <summary>
    ''' Used instead of DarkOrange when SilaBranchFallback.IsStale reports the last refresh as
    ''' stale.
    ''' </summary>
    Public Shared ReadOnly StaleColor As Color = Color.FromArgb(180, 83, 9)

    Public ReadOnly Status As BarButtonItem
    Public ReadOnly SyncItem As BarButtonItem

    Private ReadOnly _bar As RibbonStatusBar
    ''' <summary>
    ''' Links hidden by the fold step, kept so RestoreTechnicalLinks can make exactly these visible
    ''' again.
    ''' </summary>
    Private ReadOnly _folded As New List(Of BarItemLink)
    ''' <summary>
    ''' Paint reads _onLocal, _lost, _alwaysLocal and _returnReady together. ShowReturn only sets
    ''' _returnReady while _onLocal is true.
    ''' </summary>
    Private _alwaysLocal As Boolean
    Private _alwaysText As String = String.Empty
    Private _alwaysHint As String = String.Empty
    Private _returnReady As Boolean
    Private _onLocal As Boolean
    Private _lost As Boolean
    Private _localText As String = String.Empty
    Private _localHint As String = String.Empty
    Private _localColor As Color = Color.DarkOrange
    Private _warning As String = String.Empty
    Private _warningTip As String = String.Empty
    Private _notice As String = String.Empty
    ''' <summary>
    ''' Starting at MinValue keeps NoticeActive false until the first ShowNotice.
    ''' </summary>
    Private _noticeUntilUtc As Date = Date.MinValue
    ''' <summary>
    ''' Set after a failed fit check to force short captions; BarSizeChanged clears it.
    ''' </summary>
    Private _compactByBounds As Boolean
    ''' <summary>
    ''' Once links are folded, no further fold attempts run until RestoreTechnicalLinks clears this.
    ''' </summary>
    Private _foldAttempted As Boolean
    ''' <summary>
    ''' Keeps repeated paint events from queuing more than one deferred layout check.
    ''' </summary>
    Private _layoutQueued As Boolean

    ''' <summary>
    ''' Both items are registered with the ribbon and linked to the bar, then the handlers are
    ''' hooked and ShowOnline paints the initial online state.
    ''' </summary>
    Public Sub New(ribbon As RibbonControl, bar As RibbonStatusBar)
        If ribbon Is Nothing Then Throw New ArgumentNullException(NameOf(ribbon))
        If bar Is Nothing Then Throw New ArgumentNullException(NameOf(bar))
        _bar = bar

        Status = New BarButtonItem With {
            .Caption = Embed("متصل بالشركة"),
            .PaintStyle = BarItemPaintStyle.Caption,
            .Name = "BranchFallbackStatus"
        }
        ribbon.Items.Add(Status)
        ' Index 0 puts the status first, so SyncItem inserted at 1 sits right after it.
        bar.ItemLinks.Insert(0, Status)

        SyncItem = New BarButtonItem With {
            .Caption = Embed("مزامنة"),
            .Hint = Embed("يرسل عمل هذا الفرع إلى الشركة ويستلم منها آخر البيانات"),
            .PaintStyle = BarItemPaintStyle.Caption,
            .Name = "BranchSyncItem",
            .Visibility = BarItemVisibility.Never
        }
        ribbon.Items.Add(SyncItem)
        bar.ItemLinks.Insert(1, SyncItem)
        ' Dispose removes both handlers, so the bar keeps no reference back to this object.
        AddHandler bar.SizeChanged, AddressOf BarSizeChanged
        AddHandler bar.Paint, AddressOf BarPainted
        ShowOnline()
    End Sub

    ''' <summary>
    ''' U+202B (right-to-left embedding) and U+202C (pop directional formatting) keep the Arabic
    ''' text in right-to-left order inside the bar. Paint compares Status.Caption against the
    ''' embedded text, so every caption must pass through here.
    ''' </summary>
    Friend Shared Function Embed(text As String) As String
        Return ChrW(&H202B) & text & ChrW(&H202C)
    End Function

    Public ReadOnly Property ReturnReady As Boolean
        Get
            Return _returnReady
        End Get
    End Property

    ''' <summary>
    ''' Enters always-local mode and clears lost and return-ready. The waiting text is built only
    ''' when pending is above zero; with pending 0 the caption stops after the last-sync text, and
    ''' the hint shows a fixed line in place of the waiting count.
    ''' </summary>
    Public Sub ShowAlwaysLocal(lastSyncUtc As Date?, lastRefreshUtc As Date?, pending As Long, nowUtc As Date,
                               Optional inCloud As Long = 0)
        _onLocal = True
        _lost = False
        _returnReady = False
        _alwaysLocal = True
        Dim waiting = If(pending > 0, SilaBranchFallback.WaitingWords(pending, inCloud), String.Empty)
        _alwaysText = "يعمل على الفرع · " & VelratoBranchSync.LastSyncText(lastSyncUtc, nowUtc) &
            If(waiting.Length > 0, Separator & waiting, String.Empty)
        _alwaysHint = "يعمل على نسخة الفرع طوال اليوم" & ControlChars.CrLf &
            VelratoBranchSync.LastSyncText(lastSyncUtc, nowUtc) & ControlChars.CrLf &
            SilaBranchFallback.DataAsOfText(lastRefreshUtc) & ControlChars.CrLf &
            If(pending > 0, waiting, "لا مستندات تنتظر الإرسال") & ControlChars.CrLf &
            "اضغط «مزامنة» لإرسال عملك واستلام بيانات الشركة."
        _localColor = If(SilaBranchFallback.IsStale(lastRefreshUtc, nowUtc), StaleColor, Color.DarkOrange)
        ' Only this method shows the sync button; HideAlwaysLocal hides it again.
        SyncItem.Visibility = BarItemVisibility.Always
        Paint()
    End Sub

    Public Sub ShowOnline()
        _onLocal = False
        _lost = False
        _returnReady = False
        HideAlwaysLocal()
        RestoreTechnicalLinks()
        Paint()
    End Sub

    Public Sub SetReconcile(text As String, tip As String)
        _warning = If(text, String.Empty)
        _warningTip = If(tip, String.Empty)
        Paint()
    End Sub

    Public Sub ShowNotice(text As String)
        If String.IsNullOrWhiteSpace(text) Then Return
        _notice = text
        _noticeUntilUtc = Date.UtcNow.AddSeconds(NoticeSeconds)
        Paint()
    End Sub

    Public ReadOnly Property NoticeActive As Boolean
        Get
            Return _notice.Length > 0 AndAlso Date.UtcNow < _noticeUntilUtc
        End Get
    End Property

    Private Sub HideAlwaysLocal()
        _alwaysLocal = False
        ' The visibility is checked first, so it is only assigned when it actually changes.
        If SyncItem.Visibility <> BarItemVisibility.Never Then _
            SyncItem.Visibility = BarItemVisibility.Never
    End Sub

    Public Sub ShowLost()
        _onLocal = False
        _lost = True
        _returnReady = False
        HideAlwaysLocal()
        Paint()
    End Sub

    ''' <summary>
    ''' Unlike the other Show methods, this leaves _returnReady as it was. A negative pending is
    ''' clamped to zero, so -3 produces the nothing-waiting text.
    ''' </summary>
    Public Sub ShowLocal(lastRefreshUtc As Date?, pending As Long, nowUtc As Date, Optional inCloud As Long = 0)
        HideAlwaysLocal()
        _onLocal = True
        _lost = False
        _localText = CompactLocalText(Math.Max(0L, pending), lastRefreshUtc, nowUtc, inCloud)
        _localHint = SilaBranchFallback.StatusText(True, Math.Max(0L, pending), inCloud) & " — " _
            & SilaBranchFallback.DataAsOfText(lastRefreshUtc)
        _localColor = If(SilaBranchFallback.IsStale(lastRefreshUtc, nowUtc), StaleColor, Color.DarkOrange)
        Paint()
    End Sub

    Public Sub ShowReturn(visible As Boolean)
        ' A call made while online or lost leaves the flag false.
        _returnReady = visible AndAlso _onLocal
        Paint()
    End Sub

    ''' <summary>
    ''' The state part picks one of three phrases: pending 0 or less; inCloud at least pending
    ''' (pending 4 with inCloud 4 gives the cloud phrase and 4); otherwise the waiting phrase and
    ''' the count. SpecifyKind treats both dates as UTC whatever their Kind. The refresh time shows
    ''' only HH:mm when it falls on the same local day as nowUtc, and the full date otherwise. A
    ''' null refresh date gives the unknown text.
    ''' </summary>
    Friend Shared Function CompactLocalText(pending As Long, lastRefreshUtc As Date?, nowUtc As Date,
                                            Optional inCloud As Long = 0) As String
        Dim state = If(pending <= 0, "لا شيء ينتظر الإرسال",
            If(inCloud >= pending, "في سحابة سيلا: ", "ينتظر الإرسال: ") &
            pending.ToString(Globalization.CultureInfo.InvariantCulture))
        Dim data = "غير معروف"
        If lastRefreshUtc.HasValue Then
            Dim asOf = Date.SpecifyKind(lastRefreshUtc.Value, DateTimeKind.Utc).ToLocalTime()
            Dim today = Date.SpecifyKind(nowUtc, DateTimeKind.Utc).ToLocalTime().Date
            data = asOf.ToString(If(asOf.Date = today, "HH:mm", "yyyy/MM/dd HH:mm"),
                                 Globalization.CultureInfo.InvariantCulture)
        End If
        Return "يعمل دون اتصال · " & state & " · بيانات الشركة حتى " & data
    End Function

    Private Sub Paint()
        ' A bar whose font height is 15 goes compact below 870 pixels.
        Dim Compact = _compactByBounds OrElse _bar.ClientSize.Width < 58 * _bar.Font.Height
        Dim shown = "متصل بالشركة"
        Dim tip = shown
        Dim fore = Color.ForestGreen
        ' Each later step overrides the earlier one: local text, then always-local text, then the
        ' green return prompt. The licence suffix is added last.
        If _onLocal Then
            shown = If(Compact, "يعمل دون اتصال", _localText)
            tip = _localHint
            fore = _localColor
            If _alwaysLocal Then
                shown = If(Compact, "يعمل على الفرع", _alwaysText)
                tip = _alwaysHint
            End If
            If _returnReady Then
                shown = If(Compact, "عاد الاتصال بالشركة", "عاد الاتصال بالشركة — اضغط للعودة")
                tip = "عاد الاتصال بالشركة — اضغط للعودة" & ControlChars.CrLf & tip
                fore = Color.ForestGreen
            End If
            Dim licence = SilaBranchMode.LicenceNoticeLine()
            If licence.Length > 0 Then
                shown &= " · " & LicenceWarning
                tip &= ControlChars.CrLf & licence
            End If
        ElseIf _lost Then
            shown = If(Compact, "انقطع الاتصال بالشركة",
                             "انقطع الاتصال بالشركة — اضغط للعمل على الفرع")
            tip = "انقطع الاتصال بالشركة — اضغط للعمل على الفرع"
            fore = Color.DarkOrange
        End If
        If _warning.Length > 0 OrElse NoticeActive Then
            ' While lost or return-ready, the caption gets no suffix, but the hint still gets the
            ' warning and notice lines.
            If Not _lost AndAlso Not _returnReady Then
                ' The notice is put in front of the caption only when online, not compact, and the
                ' combined text measures 380 pixels or less. Otherwise a suffix is used: the
                ' warning itself when no notice is active, it has at most 25 characters and the
                ' bar isn't compact, or else a generic label.
                If NoticeActive AndAlso Not _onLocal AndAlso Not Compact AndAlso
                   TextRenderer.MeasureText(_notice & Separator & shown,
                                            _bar.Font).Width <= 380 Then
                    shown = _notice & Separator & shown
                Else
                    Dim warn = If(Not NoticeActive AndAlso _warning.Length <= 25 AndAlso Not Compact,
                        _warning, "تنبيه الفرع")
                    shown &= Separator & warn
                End If
                fore = Color.DarkOrange
            End If
            If _warning.Length > 0 Then tip &= ControlChars.CrLf & _warning
            ' This skips a tip that repeats the warning line already added.
            If _warningTip.Length > 0 AndAlso _warningTip <> _warning Then tip &= ControlChars.CrLf & _warningTip
            If NoticeActive Then tip &= ControlChars.CrLf & _notice
        End If
        Dim caption = Embed(shown)
        ' Each property is assigned only when its value differs.
        If Status.Caption <> caption Then Status.Caption = caption
        If Status.Hint <> tip Then Status.Hint = tip
        If Status.ItemAppearance.Normal.ForeColor <> fore Then Status.ItemAppearance.Normal.ForeColor = fore
    End Sub

    Private Sub BarSizeChanged(sender As Object, e As EventArgs)
        ' A new size restarts the fit escalation: compact mode is cleared and folded links come
        ' back before repainting.
        _compactByBounds = False
        RestoreTechnicalLinks()
        Paint()
    End Sub

    ''' <summary>
    ''' Returns false when the link is 20 pixels wide or less, has no height, or isn't fully inside
    ''' the bar on screen. Otherwise it compares the caption area's width with the measured width of
    ''' the current caption.
    ''' </summary>
    Private Function StatusFits() As Boolean
        ' Links(0) needs at least one link; both callers check Links.Count first.
        Dim link = Status.Links(0)
        Dim bounds = link.ScreenBounds
        If bounds.Width <= 20 OrElse bounds.Height <= 0 OrElse
           Not _bar.RectangleToScreen(_bar.ClientRectangle).Contains(bounds) Then Return False
        Dim view = TryCast(_bar.ViewInfo.Items(link), RibbonItemViewInfo)
        If view Is Nothing OrElse view.CaptionBounds.Width <= 0 Then Return False
        Using graphics = _bar.CreateGraphics()
            Using cache As New GraphicsCache(graphics)
                Return view.CaptionBounds.Width >=
                    view.ItemCalculator.CalcLineTextSize(cache, view, Status.Caption).Width
            End Using
        End Using
    End Function

    Private Sub BarPainted(sender As Object, e As PaintEventArgs)
        If Not _onLocal AndAlso Not _lost Then Return
        ' The check runs only when nothing is queued, no fold has been done, the bar is live and
        ' visible, and the caption doesn't fit.
        If _layoutQueued OrElse _foldAttempted OrElse _bar.IsDisposed OrElse Not _bar.IsHandleCreated OrElse
           Not _bar.Visible OrElse Status.Links.Count = 0 OrElse StatusFits() Then Return
        _layoutQueued = True
        ' BeginInvoke runs this after the current paint. The state is checked again because the
        ' mode may have changed in between.
        _bar.BeginInvoke(CType(Sub()
            If _bar.IsDisposed OrElse (Not _onLocal AndAlso Not _lost) OrElse Status.Links.Count = 0 Then
                _layoutQueued = False
                Return
            End If
            ' The layout is recalculated and flushed so that StatusFits measures the updated
            ' layout.
            _bar.LayoutChanged()
            _bar.Update()
            _layoutQueued = False
            If StatusFits() Then Return
            ' The escalation has two stages: the first failure switches to short captions, and a
            ' later failure hides the technical links.
            If Not _compactByBounds Then
                _compactByBounds = True
                Paint()
            Else
                _foldAttempted = True
                For Each link As BarItemLink In _bar.ItemLinks
                    Select Case link.Item.Name
                        Case "TxtServerName", "TxtDataBaseName", "TxtProgVersion",
                             "BarStaticItem2", "BarStaticItem4", "BarStaticItem5",
                             "BarSysCompanyName", "TxtUserName"
                            ' Only links that are visible now are collected, so a restore never
                            ' shows links that were hidden beforehand.
                            If link.Visible Then _folded.Add(link)
                    End Select
                Next
                For Each link As BarItemLink In _folded
                    link.Visible = False
                Next
            End If
            _bar.LayoutChanged()
        End Sub, MethodInvoker))
    End Sub

    ''' <summary>
    ''' Clears the fold flag so a later fit failure can fold again.
    ''' </summary>
    Private Sub RestoreTechnicalLinks()
        _foldAttempted = False
        For Each link As BarItemLink In _folded
            link.Visible = True
        Next
        _folded.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler _bar.Paint, AddressOf BarPainted
        RemoveHandler _bar.SizeChanged, AddressOf BarSizeChanged
        RestoreTechnicalLinks()
        ' Handlers are removed and links restored before the items themselves are disposed.
        Status.Dispose()
        SyncItem.Dispose()
    End Sub
End Class
