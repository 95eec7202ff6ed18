' Lets the user browse the guide topics and read them. The topics are filtered by audience and
' search text into a tree grouped by app. The chosen topic's markdown is rendered to HTML, written
' to a temp file and shown in the browser control, and that control's custom topic:, tour: and
' live links are intercepted. _visible feeds the tree, the app overview pages and topic-link
' lookup. _current drives the open button and _tourId drives the tour button. ShowTopic may arrive
' before Load, so the request is parked in _pending and applied only after the first Reload.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Nodes

Public Class FrmUserGuide

    ''' <summary>
    ''' Starts as an empty list, so it is never Nothing before the first Reload replaces it.
    ''' </summary>
    Private _all As IReadOnlyList(Of VelratoGuideTopic) = New List(Of VelratoGuideTopic)
    ''' <summary>
    ''' Holds the audience-filtered topics plus any requested topic that ApplyPending had to add.
    ''' Search filtering is applied on top of this in BuildTree and never stored here.
    ''' </summary>
    Private _visible As New List(Of VelratoGuideTopic)
    Private _showAll As Boolean
    ''' <summary>
    ''' Is Nothing while the welcome page or an app overview is shown, which makes OpenableBar
    ''' return empty for BtnOpen.
    ''' </summary>
    Private _current As VelratoGuideTopic
    Private _pending As VelratoGuideTopic
    Private _pendingNotFound As Boolean
    ''' <summary>
    ''' Becomes True only after Load has run Reload. Until then ShowTopic just stores the request.
    ''' </summary>
    Private _loaded As Boolean
    ''' <summary>
    ''' True while BuildTree clears and refills the tree, so FocusedNodeChanged ignores the focus
    ''' changes that the rebuild itself causes.
    ''' </summary>
    Private _selecting As Boolean
    ''' <summary>
    ''' Holds the tour that BtnTour runs. Empty means no tour and keeps the button disabled.
    ''' </summary>
    Private _tourId As String = String.Empty

    ' Search text is filtered 250 ms after the user stops typing, so the tree never
    ' rebuilds on every keystroke.
    Private ReadOnly _searchTimer As New Timer With {.Interval = 250}

    ''' <summary>
    ''' Holds one HTML file per page name, overwritten on each visit.
    ''' </summary>
    Private ReadOnly _pageDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "VelratoGuide")
    ''' <summary>
    ''' Held weakly so the guide does not keep the screen it was opened from alive.
    ''' </summary>
    Private _sourceContext As WeakReference

    Public Sub New()
        InitializeComponent()
        AddHandler _searchTimer.Tick, AddressOf SearchTimer_Tick
    End Sub

    ''' <summary>The screen the user pressed help from.</summary>
    Friend Sub SetSourceContext(source As Control)
        _sourceContext = New WeakReference(source)
    End Sub

    ''' <summary>
    ''' Returns Nothing when no source was set, when it has been collected or when it is disposed.
    ''' </summary>
    Friend ReadOnly Property SourceContext As Control
        Get
            If _sourceContext Is Nothing Then Return Nothing
            Dim c = TryCast(_sourceContext.Target, Control)
            Return If(c IsNot Nothing AndAlso Not c.IsDisposed, c, Nothing)
        End Get
    End Property

    ''' <summary>Opens on a specific page. Honours a request made before the form has shown.</summary>
    Friend Sub ShowTopic(topic As VelratoGuideTopic, notFound As Boolean)
        ' Only one request is kept, so a later call replaces an earlier one that was not yet
        ' applied.
        _pending = topic
        _pendingNotFound = notFound
        If _loaded Then ApplyPending()
    End Sub

    Private Sub FrmUserGuide_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BtnAll.Visible = SilaGuideRuntime.IsAdministrator()
        Reload()
        _loaded = True
        ApplyPending()
        ' ApplyPending clears _pending, so this tests only whether a topic ended up displayed. A
        ' not-found request has already shown the welcome page plus its status text.
        If _current Is Nothing AndAlso _pending Is Nothing Then ShowWelcome()
    End Sub

    Private Sub FrmUserGuide_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        _searchTimer.Stop()
        ' The timer is created in code rather than by the designer, so it is stopped and disposed
        ' here.
        _searchTimer.Dispose()
    End Sub

    Private Sub Reload()
        ' Rebuilding _visible drops any topic ApplyPending added earlier. The current search text
        ' is kept for the new tree.
        _all = VelratoGuideCatalog.Load(Nothing)
        _visible = VelratoGuideCatalog.Visible(_all, SilaGuideRuntime.CurrentAudience(_showAll))
        BuildTree(SearchBox.Text)
    End Sub

    Private Sub ApplyPending()
        If _pending IsNot Nothing Then
            ' A requested topic outside the user's audience is still added, so help pressed from a
            ' screen always reaches its page.
            If _visible.Contains(_pending) = False Then
                _visible.Add(_pending)
                BuildTree(SearchBox.Text)
            End If
            SelectTopicNode(_pending)
            _pending = Nothing
        ElseIf _pendingNotFound Then
            ShowWelcome()
            StatusLabel.Text = "لا يوجد دليل لهذه الشاشة بعد. اختر من القائمة موضوعًا قريبًا من عملك."
        End If
        ' Reset on every path, so the flag never leaks into a later request.
        _pendingNotFound = False
    End Sub

#Region "Tree"

    Private Sub BuildTree(query As String)
        Dim filtering = Not String.IsNullOrWhiteSpace(query)
        ' Set before Nodes.Clear, because clearing and appending move the focus.
        _selecting = True
        Try
            TopicTree.BeginUnboundLoad()
            TopicTree.Nodes.Clear()

            Dim matched = _visible.Where(Function(t) Not filtering OrElse VelratoGuideCatalog.Matches(t, query, Nothing)).ToList()
            ' Groups are ordered by AppOrder, and ties by app key. Topics inside a group keep
            ' their order in _visible.
            For Each group In matched.GroupBy(Function(t) t.App).OrderBy(Function(g) VelratoGuideCatalog.AppOrder(g.Key)).ThenBy(Function(g) g.Key)
                Dim appNode = TopicTree.AppendNode(New Object() {VelratoGuideCatalog.AppCaption(group.Key)}, Nothing)
                ' App nodes carry the app key string and leaf nodes carry the topic object.
                ' ShowNode tells them apart by type.
                appNode.Tag = group.Key
                For Each topic In group
                    TopicTree.AppendNode(New Object() {topic.Title}, appNode).Tag = topic
                Next
            Next
            TopicTree.EndUnboundLoad()
            ' Expands everything only while searching, so every match is on screen.
            If filtering Then TopicTree.ExpandAll()

            If matched.Count = 0 Then
                StatusLabel.Text = If(filtering, "لا توجد نتيجة لهذه الكلمة. جرّب كلمة أخرى.", "لا توجد مواضيع لنشاطك بعد.")
            Else
                ' The invariant culture keeps the count in plain digits. The admin suffix appears
                ' only while _showAll is on.
                StatusLabel.Text = "المواضيع: " & matched.Count.ToString(Global.System.Globalization.CultureInfo.InvariantCulture) & If(_showAll, "  |  يظهر لك كل شيء بصفتك المدير", String.Empty)
            End If
        Finally
            ' Restored in Finally, so a failing catalog call cannot leave focus handling switched
            ' off.
            _selecting = False
        End Try
    End Sub

    ''' <summary>
    ''' Matches by reference, so the topic must be the same instance held in _visible.
    ''' </summary>
    Private Sub SelectTopicNode(topic As VelratoGuideTopic)
        For Each appNode As TreeListNode In TopicTree.Nodes
            For Each child As TreeListNode In appNode.Nodes
                If ReferenceEquals(child.Tag, topic) Then
                    appNode.Expanded = True
                    TopicTree.FocusedNode = child
                    ShowNode(child)
                    Return
                End If
            Next
        Next
        ' Not visible under the current filter: clear the search and try again.
        If SearchBox.Text <> String.Empty Then
            SearchBox.Text = String.Empty
            _searchTimer.Stop()
            BuildTree(String.Empty)
            SelectTopicNode(topic)
        End If
    End Sub

    Private Sub TopicTree_FocusedNodeChanged(sender As Object, e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles TopicTree.FocusedNodeChanged
        If _selecting OrElse e.Node Is Nothing Then Return
        ShowNode(e.Node)
    End Sub

    Private Sub ShowNode(node As TreeListNode)
        Dim topic = TryCast(node.Tag, VelratoGuideTopic)
        If topic IsNot Nothing Then
            ShowPage(topic)
            Return
        End If
        Dim app = TryCast(node.Tag, String)
        If app IsNot Nothing Then ShowAppOverview(app)
    End Sub

#End Region

#Region "Pages"

    Private Sub ShowPage(topic As VelratoGuideTopic)
        _current = topic
        Dim markdown = VelratoGuideCatalog.ReadTopicText(topic, Nothing)

        ' Offer to run the on-screen tour of this topic: of the screen the user came
        ' from when it documents it, otherwise of the topic's own screen.
        Dim currentContext = SilaGuideRuntime.IdentityFor(SourceContext)
        Dim tour As SilaGuideTourDef = Nothing
        ' The tour tied to the source screen wins. The topic's own tour is a fallback only when
        ' the source screen is not in topic.Forms. For example, a topic that documents that screen
        ' but has no context tour gets no tour.
        tour = VelratoGuideTourCatalog.FindForContext(topic.Id, SourceContext)
        If tour Is Nothing AndAlso Not topic.Forms.Contains(currentContext, StringComparer.OrdinalIgnoreCase) Then tour = VelratoGuideTourCatalog.FindForTopic(topic.Id)
        Dim available = VelratoGuideTourCatalog.AvailableForContext(topic.Id, SourceContext)
        If available.Count = 0 AndAlso Not topic.Forms.Contains(currentContext, StringComparer.OrdinalIgnoreCase) Then available = VelratoGuideTourCatalog.TopicEntryChoices(topic.Id)
        Dim tourLinks As New System.Text.StringBuilder
        If tour IsNot Nothing Then tourLinks.AppendLine("[ابدأ جولة هذه الشاشة](tour:" & Uri.EscapeDataString(tour.Id) & ")")
        ' Skips the primary tour, so it is not listed twice.
        For Each extra In available.Where(Function(c) tour Is Nothing OrElse c.Id <> tour.Id)
            tourLinks.AppendLine("- [" & extra.Title & "](tour:" & Uri.EscapeDataString(extra.Id) & ")")
        Next
        ' The tour links go above the topic text.
        If tourLinks.Length > 0 Then markdown = tourLinks.ToString() & vbLf & markdown

        ' Prefers the primary tour and otherwise takes the first listed choice.
        _tourId = If(tour IsNot Nothing, tour.Id, If(available.Count > 0, available(0).Id, String.Empty))
        BtnTour.Enabled = _tourId <> String.Empty

        ' Gives the renderer the topic file's folder so relative image paths resolve.
        Dim baseDirectory = IO.Path.GetDirectoryName(IO.Path.Combine(VelratoGuideCatalog.DefaultRoot(), topic.RelativeFile))
        ' Tour links are already prepended, so this placeholder appears only when there is neither
        ' text nor a tour.
        If String.IsNullOrWhiteSpace(markdown) Then markdown = "# " & topic.Title & vbLf & vbLf & "هذا الموضوع غير متاح الآن."

        NavigateHtml(SilaGuideMarkdown.ToHtml(markdown, baseDirectory, topic.Title, BackCss(), ForeCss(), AccentCss()), topic.Id)
        BtnOpen.Enabled = OpenableBar(topic) <> String.Empty
        StatusLabel.Text = VelratoGuideCatalog.AppCaption(topic.App) & "  ›  " & topic.Title
    End Sub

    ''' <summary>An app node shows the list of its subjects as a linked table of contents.</summary>
    Private Sub ShowAppOverview(appKey As String)
        _current = Nothing
        Dim lines As New System.Text.StringBuilder()
        lines.AppendLine("# " & VelratoGuideCatalog.AppCaption(appKey))
        lines.AppendLine()
        lines.AppendLine("اختر الموضوع الذي تريده:")
        lines.AppendLine()
        ' Lists every visible topic of the app regardless of search text. Its topic: links are
        ' resolved in GuideBrowser_Navigating.
        For Each topic In _visible.Where(Function(t) String.Equals(t.App, appKey, StringComparison.OrdinalIgnoreCase))
            lines.AppendLine("- [" & topic.Title & "](topic:" & topic.Id & ")")
        Next
        ' The "app-" prefix keeps overview files apart from topic files of the same id.
        NavigateHtml(SilaGuideMarkdown.ToHtml(lines.ToString(), String.Empty, VelratoGuideCatalog.AppCaption(appKey), BackCss(), ForeCss(), AccentCss()), "app-" & appKey)
        BtnOpen.Enabled = False
        _tourId = String.Empty
        BtnTour.Enabled = False
    End Sub

    Private Sub ShowWelcome()
        _current = Nothing
        Dim welcome As New System.Text.StringBuilder()
        welcome.AppendLine("# دليل المستخدم")
        welcome.AppendLine()
        welcome.AppendLine("هنا تجد طريقة العمل في alronor بالخطوات والصور، بأسماء الشاشات والأزرار كما تراها أمامك.")
        welcome.AppendLine()
        welcome.AppendLine("- اختر تطبيقك من القائمة على اليمين ثم الموضوع.")
        welcome.AppendLine("- أو اكتب كلمة في خانة البحث، مثل «فاتورة» أو «إيصال».")
        welcome.AppendLine("- من أي شاشة اضغط **Ctrl+F1** أو علامة «؟» لتصل إلى موضوعها مباشرة.")
        NavigateHtml(SilaGuideMarkdown.ToHtml(welcome.ToString(), String.Empty, "دليل المستخدم", BackCss(), ForeCss(), AccentCss()), "welcome")
        BtnOpen.Enabled = False
        _tourId = String.Empty
        BtnTour.Enabled = False
    End Sub

    Private Sub NavigateHtml(html As String, name As String)
        Try
            IO.Directory.CreateDirectory(_pageDir)
            ' Any character other than a letter, digit or hyphen becomes an underscore, so
            ' "app-a/b" is written as "app-a_b.html".
            Dim file = IO.Path.Combine(_pageDir, New String(name.Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse c = "-"c, c, "_"c)).ToArray()) & ".html")
            ' Writes UTF-8 without a byte-order mark.
            IO.File.WriteAllText(file, html, New System.Text.UTF8Encoding(False))
            GuideBrowser.Navigate(New Uri(file).AbsoluteUri)
        Catch ex As Exception
            ' Any failure to write or navigate shows an inline message instead.
            GuideBrowser.DocumentText = "<html dir='rtl'><body>تعذّر عرض الموضوع.</body></html>"
        End Try
    End Sub

    Private Sub GuideBrowser_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles GuideBrowser.Navigating
        ' OriginalString keeps custom schemes exactly as written in the page.
        Dim link = e.Url.OriginalString

        If link.StartsWith("topic:", StringComparison.OrdinalIgnoreCase) Then
            e.Cancel = True
            ' Strips the six-character "topic:" prefix and any slashes, so "topic:abc/" looks up
            ' "abc" among the visible topics only.
            Dim id = link.Substring(6).Trim("/"c)
            Dim target = _visible.FirstOrDefault(Function(t) String.Equals(t.Id, id, StringComparison.OrdinalIgnoreCase))
            If target IsNot Nothing Then SelectTopicNode(target)
            Return
        End If

        If VelratoGuideLinks.IsLiveLink(link) Then
            e.Cancel = True
            ' The link is handled after Navigating returns. The status shows the text that Handle
            ' returns.
            BeginInvoke(New MethodInvoker(Sub() StatusLabel.Text = VelratoGuideLinks.Handle(link, Me)))
            Return
        End If

        ' Our own rendered pages load as local HTML; everything else is external.
        If Not String.Equals(e.Url.Scheme, "file", StringComparison.OrdinalIgnoreCase) AndAlso
           link.StartsWith("about:", StringComparison.OrdinalIgnoreCase) = False Then
            ' Only local files and about: pages may load.
            e.Cancel = True
        End If
    End Sub

#End Region

    Private Sub SearchBox_EditValueChanged(sender As Object, e As EventArgs) Handles SearchBox.EditValueChanged
        ' Restarting on each change means the search fires 250 ms after the last keystroke.
        _searchTimer.Stop()
        _searchTimer.Start()
    End Sub

    Private Sub SearchTimer_Tick(sender As Object, e As EventArgs)
        ' Stopped first, so each pause in typing filters once.
        _searchTimer.Stop()
        BuildTree(SearchBox.Text)
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Try
            GuideBrowser.ShowPrintDialog()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, NameOf(FrmUserGuide) & "." & NameOf(BtnPrint_Click), "تعذّرت الطباعة: " & ex.Message)
        End Try
    End Sub

    Private Sub BtnAll_Click(sender As Object, e As EventArgs) Handles BtnAll.Click
        ' The audience flag flips before Reload, so CurrentAudience sees the new value.
        _showAll = Not _showAll
        BtnAll.Text = If(_showAll, "مواضيعي", "كل الموضوعات")
        Reload()
    End Sub

    Private Sub FrmUserGuide_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Esc closes the guide.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            DialogResult = DialogResult.Cancel
            Close()
        End If
    End Sub

    ''' <summary>The first bar the current user is allowed to open, for the open button.</summary>
    Private Function OpenableBar(topic As VelratoGuideTopic) As String
        If topic Is Nothing Then Return String.Empty
        For Each name As String In topic.BarNames()
            Try
                ' A permission check that throws counts as not allowed, and the next bar name is
                ' tried.
                If SilaPermissionEvaluator.CanExecuteLegacyField(name, False) Then Return name
            Catch
            End Try
        Next
        Return String.Empty
    End Function

    Private Sub BtnTour_Click(sender As Object, e As EventArgs) Handles BtnTour.Click
        If _tourId = String.Empty Then
            StatusLabel.Text = "لا توجد جولة لهذا الموضوع بعد."
            Return
        End If
        ' Builds the same escaped tour: link the page links use, so both paths share one handler.
        StatusLabel.Text = VelratoGuideLinks.Handle("tour:" & Uri.EscapeDataString(_tourId), Me)
    End Sub

    Private Sub BtnOpen_Click(sender As Object, e As EventArgs) Handles BtnOpen.Click
        Dim bar = OpenableBar(_current)
        If bar = String.Empty Then
            StatusLabel.Text = "هذه الشاشة غير متاحة لحسابك."
            Return
        End If
        ' Opens through the first open FrmMain. A missing main form or a refused ribbon item shows
        ' a fallback status instead.
        Dim main = Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault()
        If main Is Nothing OrElse main.OpenRibbonItemByName(bar) = False Then StatusLabel.Text = "تعذّر فتح الشاشة من هنا. افتحها من الشريط الرئيسي."
    End Sub

    Private Shared Function BackCss() As String
        ' The theme colours are turned into HTML colour strings for styling the rendered pages.
        Return Drawing.ColorTranslator.ToHtml(VelratoWorkspaceThemeHelper.WindowColor)
    End Function

    Private Shared Function ForeCss() As String
        Return Drawing.ColorTranslator.ToHtml(VelratoWorkspaceThemeHelper.WindowTextColor)
    End Function

    Private Shared Function AccentCss() As String
        Return Drawing.ColorTranslator.ToHtml(VelratoWorkspaceThemeHelper.PrimaryColor)
    End Function

End Class
