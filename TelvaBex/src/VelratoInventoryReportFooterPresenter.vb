' Builds and maintains a scrollable statistics strip under a DevExpress grid. The strip shows a
' footer model's lines as headings and as read-only caption/value pairs, sized to fit the
' available width. Attach creates or adopts the host, adds a right-to-left wrapping flow panel and
' subscribes to size, visibility and font events. SetModel rebuilds the controls from the model,
' and ApplyStatisticsHeight lays each pair out side by side or stacked before sizing the host.
' Values use a captured format snapshot once ConfigureCapturedNumbers has run after Attach, and
' the model's own decimal formatting otherwise.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Public NotInheritable Class VelratoInventoryReportFooterPresenter

    Private ReadOnly _view As GridView
    Private _host As XtraScrollableControl
    Private _content As FlowLayoutPanel
    Private _model As VelratoInventoryReportFooterModel
    ''' <summary>
    ''' Set by Attach and never reset here, so Attach does its setup only once per presenter.
    ''' </summary>
    Private _attached As Boolean
    ''' <summary>
    ''' Reentrancy flag: layout changes sizes and fonts, which raise the events routed back into
    ''' ApplyStatisticsHeight, so nested calls return at once.
    ''' </summary>
    Private _layingOut As Boolean
    ''' <summary>
    ''' Form found from the host during Attach. Its font drives the strip's font and its Activated
    ''' event refreshes numbers. It stays Nothing if the host was not on a form at that moment.
    ''' </summary>
    Private _fontOwner As Form
    ''' <summary>
    ''' Keeps at most one deferred parent layout pending at a time.
    ''' </summary>
    Private _parentLayoutQueued As Boolean
    ''' <summary>
    ''' Replaced only by same-source SettingsSaved updates. It is cleared together with the guard by
    ''' DetachNumberEvents, after which NumberText falls back.
    ''' </summary>
    Private _numberSnapshot As VelratoNumberFormat.Snapshot
    Private _numberSourceGuard As Func(Of Boolean)
    ''' <summary>
    ''' Subscriptions happen only the first time ConfigureCapturedNumbers runs, and
    ''' DetachNumberEvents removes them once.
    ''' </summary>
    Private _numberEventsAttached As Boolean
    ''' <summary>
    ''' Rebuilt by SetModel and walked by layout and refresh, so they always mirror the children of
    ''' _content.
    ''' </summary>
    Private ReadOnly _headings As New List(Of LabelControl)()
    Private ReadOnly _metrics As New List(Of MetricControls)()

    ''' <summary>
    ''' With no host given, Attach creates one docked at the bottom of the grid's parent.
    ''' </summary>
    Public Sub New(ByVal view As GridView)
        Me.New(view, Nothing)
    End Sub

    ''' <summary>
    ''' A supplied host is reused as is; Attach does not add it to any parent.
    ''' </summary>
    Public Sub New(ByVal view As GridView, ByVal statisticsHost As XtraScrollableControl)
        If view Is Nothing Then Throw New ArgumentNullException("view")
        _view = view
        _host = statisticsHost
    End Sub

    ''' <summary>
    ''' Throws unless Attach has already run with a live host. Later calls only swap the snapshot
    ''' and guard. The Activated hook is added only if a form was found during Attach.
    ''' </summary>
    Public Sub ConfigureCapturedNumbers(ByVal snapshot As VelratoNumberFormat.Snapshot, ByVal sourceGuard As Func(Of Boolean))
        If snapshot Is Nothing OrElse sourceGuard Is Nothing Then Throw New ArgumentNullException()
        If Not _attached OrElse _host Is Nothing OrElse _host.IsDisposed Then Throw New InvalidOperationException("FooterMustBeAttached")

        _numberSnapshot = snapshot
        _numberSourceGuard = sourceGuard
        If Not _numberEventsAttached Then
            AddHandler VelratoNumberFormat.SettingsSaved, AddressOf NumberSettingsSaved
            AddHandler _view.Disposed, AddressOf NumberOwnerDisposed
            If _fontOwner IsNot Nothing Then AddHandler _fontOwner.Activated, AddressOf NumberVisualsChanged
            _numberEventsAttached = True
        End If
        RefreshNumberVisuals()
    End Sub

    ''' <summary>
    ''' Snapshot text is used only when a snapshot and guard are set, the metric has a NumberKind,
    ''' the guard returns True and TryFormatValue succeeds. Every other path returns FormatDecimal
    ''' with metric.Format. For example, a metric with no NumberKind always gets the fallback.
    ''' </summary>
    Private Function NumberText(ByVal metric As SilaInventoryReportFooterMetric) As String
        Dim fallback As String = VelratoInventoryReportFooterModel.FormatDecimal(metric.Value, metric.Format)
        If _numberSnapshot Is Nothing OrElse Not metric.NumberKind.HasValue OrElse _numberSourceGuard Is Nothing Then Return fallback
        Try
            ' A guard that throws is treated like one returning False, so formatting never fails
            ' because of it.
            If Not _numberSourceGuard() Then Return fallback
        Catch
            Return fallback
        End Try

        Dim formatted As String = Nothing
        If _numberSnapshot.TryFormatValue(metric.NumberKind.Value, metric.Value, formatted) Then Return formatted
        Return fallback
    End Function

    ''' <summary>
    ''' Accepts only snapshots from the same source as the captured one; updates for other sources
    ''' or for a disposed host are ignored.
    ''' </summary>
    Private Sub NumberSettingsSaved(ByVal snapshot As VelratoNumberFormat.Snapshot)
        If _numberSnapshot Is Nothing OrElse snapshot Is Nothing OrElse Not _numberSnapshot.SameSourceAs(snapshot) _
            OrElse _host Is Nothing OrElse _host.IsDisposed OrElse _host.Disposing Then Return

        ' Off the UI thread, the call re-posts itself to the host's thread. Without a handle the
        ' update is dropped, and an InvalidOperationException from BeginInvoke is swallowed.
        If _host.InvokeRequired Then
            If _host.IsHandleCreated Then
                Try
                    _host.BeginInvoke(CType(Sub() NumberSettingsSaved(snapshot), MethodInvoker))
                Catch ex As InvalidOperationException
                End Try
            End If
            Return
        End If

        _numberSnapshot = snapshot
        RefreshNumberVisuals()
    End Sub

    Private Sub NumberVisualsChanged(ByVal sender As Object, ByVal e As EventArgs)
        RefreshNumberVisuals()
    End Sub

    ''' <summary>
    ''' The new tooltip and the Refresh make CustomDisplayText run NumberText again. Layout follows
    ''' because the value width may have changed.
    ''' </summary>
    Private Sub RefreshNumberVisuals()
        If _host Is Nothing OrElse _host.IsDisposed OrElse _host.Disposing Then Return
        For Each pair As MetricControls In _metrics
            pair.Editor.ToolTip = pair.Metric.Caption & ": " & NumberText(pair.Metric)
            pair.Editor.Refresh()
        Next
        ApplyStatisticsHeight()
    End Sub

    Private Sub NumberOwnerDisposed(ByVal sender As Object, ByVal e As EventArgs)
        DetachNumberEvents()
    End Sub

    ''' <summary>
    ''' Can run more than once: the flag limits handler removal to one time, while snapshot and
    ''' guard are cleared on every call.
    ''' </summary>
    Private Sub DetachNumberEvents()
        If _numberEventsAttached Then
            RemoveHandler VelratoNumberFormat.SettingsSaved, AddressOf NumberSettingsSaved
            RemoveHandler _view.Disposed, AddressOf NumberOwnerDisposed
            If _fontOwner IsNot Nothing Then RemoveHandler _fontOwner.Activated, AddressOf NumberVisualsChanged
            _numberEventsAttached = False
        End If
        _numberSnapshot = Nothing
        _numberSourceGuard = Nothing
    End Sub

    ''' <summary>
    ''' Has no effect after the first call. A created host starts hidden at height 48 and is added
    ''' to the grid control's parent only if both exist. The flow panel sizes itself, so its
    ''' PreferredSize height reflects the wrapped rows.
    ''' </summary>
    Public Sub Attach(ByVal anchorColumn As GridColumn)
        If _attached Then Return
        _attached = True
        If _host Is Nothing Then
            _host = New XtraScrollableControl() With {
                .Name = "ReportStatisticsHost", .Dock = DockStyle.Bottom, .Visible = False, .Height = 48
            }
            If _view.GridControl IsNot Nothing AndAlso _view.GridControl.Parent IsNot Nothing Then _view.GridControl.Parent.Controls.Add(_host)
        End If
        ' Lets content that is wider or taller than the host scroll instead of being clipped.
        _host.AutoScroll = True
        _content = New FlowLayoutPanel() With {
            .Name = "ReportStatistics", .Dock = DockStyle.Top, .AutoSize = True,
            .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = True,
            .FlowDirection = FlowDirection.LeftToRight, .RightToLeft = RightToLeft.Yes,
            .Padding = New Padding(4), .Margin = New Padding(0)
        }
        _host.Controls.Add(_content)
        ' Captured once; if the host is not yet on a form, later font and Activated changes on a
        ' form are not tracked.
        _fontOwner = _host.FindForm()
        If _fontOwner IsNot Nothing Then AddHandler _fontOwner.FontChanged, AddressOf StatisticsChanged
        AddHandler _host.SizeChanged, AddressOf StatisticsChanged
        AddHandler _host.VisibleChanged, AddressOf StatisticsChanged
        AddHandler _host.FontChanged, AddressOf StatisticsChanged
        AddHandler _content.FontChanged, AddressOf StatisticsChanged
        AddHandler _host.Disposed, AddressOf HostDisposed
        ' A grid resize can change the host width, so it triggers a relayout as well.
        If _view.GridControl IsNot Nothing Then AddHandler _view.GridControl.SizeChanged, AddressOf StatisticsChanged
        _view.OptionsView.ShowFooter = True
    End Sub
    Public ReadOnly Property Model As VelratoInventoryReportFooterModel
        Get
            Return _model
        End Get
    End Property

    ''' <summary>
    ''' Attaches with no anchor column if needed, then disposes every previous child control and
    ''' rebuilds. A Nothing model leaves the strip empty and hidden.
    ''' </summary>
    Public Sub SetModel(ByVal model As VelratoInventoryReportFooterModel)
        _model = model
        If Not _attached Then Attach(Nothing)
        ' Suspended so adding many controls does not trigger a layout per control.
        _content.SuspendLayout()
        Try
            _metrics.Clear()
            _headings.Clear()
            ' Removes the first child repeatedly and disposes each one, because removal alone
            ' leaves the control undisposed.
            Do While _content.Controls.Count > 0
                Dim current As Control = _content.Controls(0)
                _content.Controls.Remove(current)
                current.Dispose()
            Loop
            If _model IsNot Nothing Then
                For lineIndex As Integer = 0 To _model.Lines.Count - 1
                    Dim line As SilaInventoryReportFooterLine = _model.Lines(lineIndex)
                    ' A blank caption gives no heading, but that line's metrics are still shown.
                    ' The colon is added only when the line has metrics.
                    If Not String.IsNullOrWhiteSpace(line.Caption) Then
                        Dim heading As New LabelControl() With {
                            .Name = "StatisticsHeading" & lineIndex.ToString(Globalization.CultureInfo.InvariantCulture),
                            .Text = line.Caption & If(line.Metrics.Count > 0, ":", ""),
                            .AutoSizeMode = LabelAutoSizeMode.Horizontal,
                            .Margin = New Padding(4, 5, 4, 3)
                        }
                        heading.Appearance.TextOptions.WordWrap = WordWrap.Wrap
                        heading.Appearance.Options.UseTextOptions = True
                        _content.Controls.Add(heading)
                        ' The flow break after a heading pushes the following metrics onto a new
                        ' row.
                        _content.SetFlowBreak(heading, True)
                        _headings.Add(heading)
                    End If
                    For metricIndex As Integer = 0 To line.Metrics.Count - 1
                        Dim metric As SilaInventoryReportFooterMetric = line.Metrics(metricIndex)
                        ' AutoSize is off because ApplyStatisticsHeight sets this panel's rows,
                        ' columns and exact size.
                        Dim pair As New TableLayoutPanel() With {
                            .AutoSize = False,
                            .Margin = New Padding(3),
                            .Padding = New Padding(0),
                            .RightToLeft = RightToLeft.Yes
                        }
                        Dim caption As New LabelControl() With {
                            .Text = metric.Caption & ":",
                            .Dock = DockStyle.Fill,
                            .AutoSizeMode = LabelAutoSizeMode.Horizontal,
                            .Margin = New Padding(4, 3, 4, 3)
                        }
                        caption.Appearance.TextOptions.WordWrap = WordWrap.Wrap
                        caption.Appearance.Options.UseTextOptions = True
                        ' The name encodes both indexes; for example, the first metric of the
                        ' second line becomes StatisticValue_1_0.
                        Dim editor As New TextEdit() With {
                            .Name = "StatisticValue_" & lineIndex.ToString(Globalization.CultureInfo.InvariantCulture) & "_" & metricIndex.ToString(Globalization.CultureInfo.InvariantCulture),
                            .Dock = DockStyle.Fill,
                            .EditValue = metric.Value,
                            .Margin = New Padding(2),
                            .Tag = "SKIP_Save",
                            .ToolTip = metric.Caption & ": " & NumberText(metric)
                        }
                        ' The lambda captures this iteration's metric, so each repaint shows the
                        ' text for the current snapshot instead of the numeric DisplayFormat
                        ' result.
                        AddHandler editor.CustomDisplayText,
                            Sub(sender, args)
                                args.DisplayText = NumberText(metric)
                            End Sub
                        editor.Properties.ReadOnly = True
                        editor.Properties.AutoHeight = False
                        editor.Properties.DisplayFormat.FormatType = FormatType.Numeric
                        editor.Properties.DisplayFormat.FormatString = metric.Format
                        editor.Properties.Appearance.BackColor = Color.White
                        editor.Properties.Appearance.ForeColor = Color.Black
                        editor.Properties.Appearance.Options.UseBackColor = True
                        editor.Properties.Appearance.Options.UseForeColor = True
                        editor.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
                        pair.Controls.Add(caption)
                        pair.Controls.Add(editor)
                        _content.Controls.Add(pair)
                        _metrics.Add(New MetricControls() With {.Metric = metric, .Pair = pair, .Caption = caption, .Editor = editor})
                    Next
                Next
            End If
            ' Scrolls back to the top. The host is shown only when the model has at least one
            ' line.
            _host.AutoScrollPosition = Point.Empty
            _host.Visible = _model IsNot Nothing AndAlso _model.Lines.Count > 0
        Finally
            _content.ResumeLayout(True)
        End Try
        ' Called explicitly because Visible may not have changed. When the host is hidden, the
        ' call returns without doing anything.
        ApplyStatisticsHeight()
        _view.Invalidate()
    End Sub
    Public Sub Clear()
        SetModel(Nothing)
    End Sub
    ''' <summary>
    ''' Without a snapshot, this defers to the model's ToPrintText. With one, each line becomes the
    ''' caption, "  -  ", then the "caption: value" pieces joined by six spaces. Lines are separated
    ''' by a blank line. Blank captions are not skipped here.
    ''' </summary>
    Public Function FormatPrintFooter() As String
        If _model Is Nothing OrElse _model.Lines.Count = 0 Then Return String.Empty
        If _numberSnapshot Is Nothing Then Return _model.ToPrintText()
        Dim lines As New List(Of String)()
        For Each line As SilaInventoryReportFooterLine In _model.Lines
            lines.Add(line.Caption & "  -  " & String.Join("      ", line.Metrics.Select(Function(metric As SilaInventoryReportFooterMetric) metric.Caption & ": " & NumberText(metric)).ToArray()))
        Next
        Return String.Join(vbNewLine & vbNewLine, lines)
    End Function

    ''' <summary>
    ''' Nothing gives an empty string; any other metric goes through the same selection as the
    ''' on-screen values.
    ''' </summary>
    Public Function FormatMetric(ByVal metric As SilaInventoryReportFooterMetric) As String
        If metric Is Nothing Then Return String.Empty
        Return NumberText(metric)
    End Function

    Private Sub StatisticsChanged(ByVal sender As Object, ByVal e As EventArgs)
        ApplyStatisticsHeight()
    End Sub
    ''' <summary>
    ''' Scales a 96-DPI pixel value by DeviceDpiOf(_host) / 96, rounding up and never going below 1.
    ''' For example, 138 becomes 207 when that call returns 144.
    ''' </summary>
    Private Function Scaled(ByVal value As Integer) As Integer
        Return Math.Max(1, CInt(Math.Ceiling(CDbl(value) * DeviceDpiOf(_host) / 96.0R)))
    End Function

    ''' <summary>
    ''' Measures the natural single-line size, with no padding and with "&amp;" not treated as a
    ''' mnemonic prefix.
    ''' </summary>
    Private Function TextSize(ByVal text As String, ByVal font As Font) As Size
        Return TextRenderer.MeasureText(text, font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding)
    End Function
    ''' <summary>
    ''' Skipped before Attach, while hidden and while already running. It sets fonts, chooses a
    ''' layout for each pair, pins the content width and finally sizes the host.
    ''' </summary>
    Private Sub ApplyStatisticsHeight()
        If _layingOut OrElse _content Is Nothing OrElse _host Is Nothing OrElse _host.IsDisposed OrElse Not _host.Visible Then Return
        _layingOut = True
        _content.SuspendLayout()
        Dim availableWidth As Integer
        Dim labelWidth As Integer
        Dim packedWidth As Integer
        Try
            ' Room for a vertical scrollbar is subtracted whether or not one is shown.
            availableWidth = Math.Max(1, _host.ClientSize.Width - SystemInformation.VerticalScrollBarWidth)
            ' Width limit for a single pair. For example, at 96 DPI a 600-pixel client gives 583
            ' available, minus 8 padding and 6, which leaves 569.
            labelWidth = Math.Max(1, availableWidth - _content.Padding.Horizontal - Scaled(6))
            packedWidth = availableWidth
            Dim currentFont As Font = If(_fontOwner Is Nothing OrElse _fontOwner.IsDisposed, _host.Font, _fontOwner.Font)
            For Each heading As LabelControl In _headings
                heading.Font = currentFont
                heading.Appearance.Font = currentFont
                heading.Appearance.Options.UseFont = True
                ' Headings span the full row and wrap; their height is the word-wrapped text
                ' height plus 4 scaled pixels.
                heading.MaximumSize = New Size(Math.Max(1, availableWidth - _content.Padding.Horizontal - heading.Margin.Horizontal), 0)
                heading.Width = heading.MaximumSize.Width
                Dim headingSize As Size = TextRenderer.MeasureText(heading.Text, heading.Font, New Size(heading.Width, Integer.MaxValue), TextFormatFlags.NoPrefix Or TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding)
                heading.Height = headingSize.Height + Scaled(4)
            Next
            For Each pair As MetricControls In _metrics
                pair.Editor.Font = currentFont
                pair.Editor.Properties.Appearance.Font = currentFont
                pair.Editor.Properties.Appearance.Options.UseFont = True
                pair.Caption.Font = currentFont
                pair.Caption.Appearance.Font = currentFont
                pair.Caption.Appearance.Options.UseFont = True
                Dim valueText As String = NumberText(pair.Metric)
                Dim valueSize As Size = TextSize(valueText, pair.Editor.Font)
                Dim captionSize As Size = TextSize(pair.Caption.Text, pair.Caption.Font)
                ' The editor is at least 138 scaled pixels wide, or the value width plus 20 if
                ' that is larger.
                Dim editorWidth As Integer = Math.Max(Scaled(138), valueSize.Width + Scaled(20))
                Dim captionNaturalWidth As Integer = captionSize.Width + pair.Caption.Margin.Horizontal + Scaled(4)
                Dim naturalRowHeight As Integer = Math.Max(Scaled(28), Math.Max(valueSize.Height + Scaled(12), captionSize.Height + Scaled(8)))
                Dim naturalWidth As Integer = captionNaturalWidth + editorWidth + pair.Editor.Margin.Horizontal
                ' For example, at 96 DPI a 60-pixel caption gives 60+8+4=72, and a 138-pixel
                ' editor plus a 4-pixel margin gives 142. The total of 214 stacks only when
                ' labelWidth is below 214.
                Dim stacked As Boolean = naturalWidth > labelWidth
                ' A stacked pair is as wide as the editor column, or as wide as the caption capped
                ' at labelWidth so the caption wraps. With labelWidth 150, caption 200 and editor
                ' 142, the width is 150.
                Dim itemWidth As Integer = If(stacked, Math.Max(editorWidth + pair.Editor.Margin.Horizontal, Math.Min(captionNaturalWidth, labelWidth)), naturalWidth)
                pair.Pair.SuspendLayout()
                Try
                    pair.Pair.ColumnStyles.Clear()
                    pair.Pair.RowStyles.Clear()
                    pair.Pair.ColumnCount = If(stacked, 1, 2)
                    pair.Pair.RowCount = If(stacked, 2, 1)
                    If stacked Then
                        pair.Pair.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
                        Dim captionTextWidth As Integer = Math.Max(1, itemWidth - pair.Caption.Margin.Horizontal)
                        Dim captionTextHeight As Integer = TextRenderer.MeasureText(pair.Caption.Text, pair.Caption.Font, New Size(captionTextWidth, Integer.MaxValue), TextFormatFlags.NoPrefix Or TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding).Height
                        ' The caption row grows to fit the wrapped caption text but is never
                        ' shorter than the value row.
                        Dim captionHeight As Integer = Math.Max(naturalRowHeight, captionTextHeight + pair.Caption.Margin.Vertical + Scaled(4))
                        pair.Pair.RowStyles.Add(New RowStyle(SizeType.Absolute, captionHeight))
                        pair.Pair.RowStyles.Add(New RowStyle(SizeType.Absolute, naturalRowHeight))
                        pair.Pair.SetCellPosition(pair.Caption, New TableLayoutPanelCellPosition(0, 0))
                        pair.Pair.SetCellPosition(pair.Editor, New TableLayoutPanelCellPosition(0, 1))
                        pair.Pair.Size = New Size(itemWidth, captionHeight + naturalRowHeight)
                    Else
                        pair.Pair.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, captionNaturalWidth))
                        pair.Pair.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, editorWidth + pair.Editor.Margin.Horizontal))
                        pair.Pair.RowStyles.Add(New RowStyle(SizeType.Absolute, naturalRowHeight))
                        pair.Pair.SetCellPosition(pair.Caption, New TableLayoutPanelCellPosition(0, 0))
                        pair.Pair.SetCellPosition(pair.Editor, New TableLayoutPanelCellPosition(1, 0))
                        pair.Pair.Size = New Size(itemWidth, naturalRowHeight)
                    End If
                Finally
                    pair.Pair.ResumeLayout(True)
                End Try
                ' Starts at availableWidth and widens for any pair larger than that, so the host
                ' scrolls horizontally instead of clipping.
                packedWidth = Math.Max(packedWidth, itemWidth + pair.Pair.Margin.Horizontal + _content.Padding.Horizontal)
            Next
            ' Equal minimum and maximum widths fix the flow panel's width while AutoSize changes
            ' only its height, so rows wrap at this width.
            _content.MinimumSize = New Size(packedWidth, 0)
            _content.MaximumSize = New Size(packedWidth, 0)
        Finally
            _content.ResumeLayout(True)
            Try
                ' Forces layout so PreferredSize reflects the sizes just set.
                _content.PerformLayout()
                Dim maxHeight As Integer
                Dim parentForm As Form = _host.FindForm()
                If parentForm IsNot Nothing Then
                    ' The height is capped at a third of the form's client height, with at least
                    ' 56 scaled pixels. For example, a 600-pixel form caps it at 200, and a
                    ' content height of 90 gives max(42, 94)=94.
                    maxHeight = Math.Max(Scaled(56), parentForm.ClientSize.Height \ 3)
                Else
                    maxHeight = Scaled(180)
                End If
                Dim desired As Integer = Math.Min(maxHeight, Math.Max(Scaled(42), _content.PreferredSize.Height + Scaled(4)))
                ' The SizeChanged raised by this assignment re-enters while _layingOut is still
                ' True and returns at once.
                If _host.Height <> desired Then
                    _host.Height = desired
                    QueueParentDockLayout()
                End If
            Finally
                _layingOut = False
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Re-lays out the parent so docked siblings react to the new host height. With a handle, this
    ''' is deferred through BeginInvoke; without one, it runs immediately. The flag is cleared in
    ''' the callback, or at once if posting fails.
    ''' </summary>
    Private Sub QueueParentDockLayout()
        Dim parent As Control = _host.Parent
        If parent Is Nothing OrElse parent.IsDisposed OrElse _parentLayoutQueued Then Return
        If Not parent.IsHandleCreated Then
            parent.PerformLayout()
            Return
        End If
        _parentLayoutQueued = True
        Try
            parent.BeginInvoke(CType(Sub()
                                          _parentLayoutQueued = False
                                          If Not parent.IsDisposed Then parent.PerformLayout()
                                      End Sub, MethodInvoker))
        Catch ex As InvalidOperationException
            _parentLayoutQueued = False
        End Try
    End Sub

    ''' <summary>
    ''' Removes every handler this presenter added, including the number-format subscriptions.
    ''' </summary>
    Private Sub HostDisposed(ByVal sender As Object, ByVal e As EventArgs)
        DetachNumberEvents()
        If _fontOwner IsNot Nothing Then RemoveHandler _fontOwner.FontChanged, AddressOf StatisticsChanged
        If _view.GridControl IsNot Nothing Then RemoveHandler _view.GridControl.SizeChanged, AddressOf StatisticsChanged
        If _content IsNot Nothing Then RemoveHandler _content.FontChanged, AddressOf StatisticsChanged
        If _host IsNot Nothing Then
            RemoveHandler _host.SizeChanged, AddressOf StatisticsChanged
            RemoveHandler _host.VisibleChanged, AddressOf StatisticsChanged
            RemoveHandler _host.FontChanged, AddressOf StatisticsChanged
            RemoveHandler _host.Disposed, AddressOf HostDisposed
        End If
    End Sub

    ''' <summary>
    ''' Links each metric to its controls so layout and refresh can reach them without searching
    ''' _content.
    ''' </summary>
    Private NotInheritable Class MetricControls
        Public Property Metric As SilaInventoryReportFooterMetric
        Public Property Pair As TableLayoutPanel
        Public Property Caption As LabelControl
        Public Property Editor As TextEdit
    End Class

End Class
