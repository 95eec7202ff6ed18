''' <summary>
''' مُحرِّر درجة السرية: زر يُحرِّر درجة سرية المستند. والتفويض يحدد الحدّ
''' الأقصى والقدرة على التغيير.
''' </summary>
Public Class VelratoDocumentClassificationEditor

    ''' <summary>يُطلق عند اختيار المستخدم لدرجة سرية جديدة.</summary>
    Public Event LevelEdited As EventHandler

    ''' <summary>يُطلق بعد توقف الاختيار فترةً، أو عند تغيير الدرجة برمجياً
    ''' واختيارٌ معلَّق: اكتب السمة الآن.</summary>
    Public Event CommitRequested As EventHandler

    ''' <summary>يُطلق مرة واحدة حين تكون الدرجة أشد سرية من الاختصاص.</summary>
    Public Event LoadedAboveClearance As EventHandler

#Region "الحالة"

    Private configuring As Boolean
    Private clearance As SilaDocumentClassificationLevel
    Private applied As Boolean
    Private enabledByLabel As Boolean
    Private editable As Boolean
    Private readOnlyText As String = ""
    Private aboveRaised As Boolean
    Private pending As Boolean
    Private pendingTarget As SilaDocumentClassificationLevel
    Private committed As SilaDocumentClassificationLevel

#End Region

    Public Sub New()
        InitializeComponent()
        ' Editable is still False here, so the tooltip omits the change hint.
        ShowLevelIcon()
    End Sub

    ''' <summary>درجة السرية، بما فيها اختيار لم يُكتَب بعد.
    ''' عند كتابتها برمجياً يُطلَب أولاً حفظ أي اختيار معلَّق.</summary>
    Public Property Level As SilaDocumentClassificationLevel
        Get
            ' No selection (-1) reads as level 0.
            Return SilaDocumentClassification.Parse(Math.Max(0, DocumentClassification.SelectedIndex))
        End Get
        Set(ByVal value As SilaDocumentClassificationLevel)
            ' The parsed result is discarded; this runs before any state changes.
            SilaDocumentClassification.Parse(CInt(CByte(value)))
            ' A pending choice is handed out for writing before it is overwritten. Handlers still
            ' see it in Level and PendingLevel, because the index has not changed yet.
            If pending Then
                CommitTimer.Stop()
                RaiseEvent CommitRequested(Me, EventArgs.Empty)
            End If
            ' Stops CarrierChanged from treating this set as an outside change, which would commit
            ' and reset a second time.
            configuring = True
            Try
                DocumentClassification.SelectedIndex = CByte(value)
            Finally
                configuring = False
            End Try
            CommitTimer.Stop()
            pending = False
            committed = value
            ShowLevelIcon()
            CheckLoadedAbove()
        End Set
    End Property

    ''' <summary>آخر درجة أُقِرَّت.</summary>
    Public ReadOnly Property CommittedLevel As SilaDocumentClassificationLevel
        Get
            Return committed
        End Get
    End Property

    ''' <summary>هل ثمة اختيار لم يُؤكَّد بعد.</summary>
    Public ReadOnly Property HasPendingCommit As Boolean
        Get
            Return pending
        End Get
    End Property

    ''' <summary>الاختيار المُعلَّق الذي لم يُكتَب بعد.</summary>
    Public ReadOnly Property PendingLevel As SilaDocumentClassificationLevel
        Get
            Return pendingTarget
        End Get
    End Property

    ''' <summary>هل الدرجة المخزونة أشدّ من الاختصاص الحالي.</summary>
    Public ReadOnly Property IsAboveClearance As Boolean
        Get
            ' Compares Level, which includes a pending choice.
            Return CByte(Level) > CByte(clearance)
        End Get
    End Property

    ''' <summary>هل يُسمح للمستخدم بتغيير الدرجة.</summary>
    Public ReadOnly Property CanEditLevel As Boolean
        Get
            Return editable
        End Get
    End Property

#Region "التفويض"

    ''' <summary>يُطبَّق التفويض: درجة الاطلاع العليا والقدرة على تغيير
    ''' درجة السرية. من لا يملك الاطلاع على السري لا يُغيّر درجة مستند.</summary>
    Public Sub ApplyAccess(ByVal enabled As Boolean, ByVal maximum As SilaDocumentClassificationLevel, ByVal canEdit As Boolean)
        ApplyAccess(enabled, maximum, canEdit, "")
    End Sub

    ''' <summary>ومع نص يفسِّر في النصيحة سبب تعذّر التغيير.</summary>
    Public Sub ApplyAccess(ByVal enabled As Boolean, ByVal maximum As SilaDocumentClassificationLevel, ByVal canEdit As Boolean,
                           ByVal readOnlyReason As String)
        SilaDocumentClassification.Parse(CInt(CByte(maximum)))
        clearance = maximum
        applied = True
        enabledByLabel = enabled
        MyBase.Visible = enabled
        ' Clearance 0 never allows editing, even when canEdit is True.
        editable = canEdit AndAlso CByte(maximum) <> 0
        readOnlyText = If(readOnlyReason, "").Trim()
        ' A default reason is only filled in when the control is shown and the caller gave none.
        If Not editable AndAlso readOnlyText = "" AndAlso enabled Then
            readOnlyText = If(CByte(maximum) = 0,
                               "لا تملك صلاحية المستندات السرية.", "لا يمكن تغيير درجة السرية هنا.")
        End If
        DocumentClassification.Properties.ReadOnly = Not editable
        ShowLevelIcon()
        CheckLoadedAbove()
    End Sub

    ''' <summary>يجبر كتابة اختيار معلَّق بلا انتظار المؤقت،
    ''' برفع <c>CommitRequested</c>.</summary>
    Public Sub FlushPending()
        If Not pending Then Exit Sub
        CommitTimer.Stop()
        RaiseEvent CommitRequested(Me, EventArgs.Empty)
    End Sub

    ''' <summary>يُقبَل الاختيار بعد كتابته.</summary>
    Public Sub AcceptCommitted(ByVal stored As SilaDocumentClassificationLevel)
        CommitTimer.Stop()
        pending = False
        ' Pending is cleared first, so the Level setter does not raise CommitRequested again for
        ' the choice just stored.
        Level = stored
    End Sub

    ''' <summary>يتراجع عن اختيار رُفضت كتابته،
    ''' لتبقى السمة والزر على ما كان.</summary>
    Public Sub RevertPending()
        CommitTimer.Stop()
        pending = False
        ' Pending is cleared first, so the rejected choice is not requested for writing again.
        Level = committed
    End Sub

    ''' <summary>Returns the button to its normal state after a menu elsewhere closes: a shown note is hidden and the focus leaves the button.</summary>
    Public Sub FocusNormal()
        NoteTips.HideHint()
        If LevelButton.Focused AndAlso Parent IsNot Nothing Then Parent.SelectNextControl(Me, True, True, True, True)
    End Sub

    ''' <summary>يسقط اختياراً معلقاً بلا كتابته.</summary>
    Public Sub DropPending()
        CommitTimer.Stop()
        pending = False
    End Sub

    ''' <summary>يعرض نصيحة على الزر؛ خطأ العرض لا يُسقط النافذة.</summary>
    Public Sub ShowNote(ByVal text As String)
        ' PointToScreen needs a handle, and a hidden control has nowhere to show the hint.
        If String.IsNullOrWhiteSpace(text) OrElse Not IsHandleCreated OrElse Not Visible Then Exit Sub
        Try
            NoteTips.HideHint()
            Dim tips As New DevExpress.Utils.ToolTipControllerShowEventArgs() With {
                .ToolTip = text, .ToolTipType = DevExpress.Utils.ToolTipType.Standard,
                .ToolTipLocation = DevExpress.Utils.ToolTipLocation.BottomLeft, .AutoHide = True}
            NoteTips.ShowHint(tips, LevelButton.PointToScreen(New Point(0, LevelButton.Height)))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
    End Sub

    ''' <summary>الدرجة التالية ضمن حدّ الصلاحية: النقر يرقّي ويعود إلى الأدنى
    ''' إذا بلغ الحدّ.</summary>
    Public Function NextLevel(ByVal current As SilaDocumentClassificationLevel) As SilaDocumentClassificationLevel
        Dim top As Integer = CByte(clearance)
        ' Clearance 0 cannot cycle, so the level stays as it is.
        If top <= 0 Then Return current
        ' Steps up and wraps back to 0 past the clearance. With clearance 2: 0→1→2→0. With
        ' clearance 1: 0→1→0. A level above the clearance also wraps: 2 with clearance 1 gives
        ' (2+1) mod 2 = 1.
        Return SilaDocumentClassification.Parse((CByte(current) + 1) Mod (top + 1))
    End Function

    ''' <summary>يختار الدرجة كما يفعل النقر أو القائمة، ويُؤكَّد الاختيار
    ''' بانتهاء المؤقت.</summary>
    Public Sub PerformUserChoice(ByVal level As SilaDocumentClassificationLevel)
        ChooseByUser(level)
    End Sub

#End Region

#Region "الأزرار"

    Private Sub LevelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LevelButton.Click
        If Not enabledByLabel Then Exit Sub
        If Not editable Then
            ShowNote(readOnlyText)
            Exit Sub
        End If
        ChooseByUser(NextLevel(Level))
    End Sub

    Private Sub LevelButton_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles LevelButton.MouseUp
        If e.Button <> MouseButtons.Right OrElse Not enabledByLabel Then Exit Sub
        If Not editable Then
            ShowNote(readOnlyText)
            Exit Sub
        End If
        Dim popup As New DevExpress.Utils.Menu.DXPopupMenu(CType(Nothing, DevExpress.Utils.DPI.ScaleHelper))
        ' Fixed at three levels, matching the three combo items and icons.
        For idx As Integer = 0 To 2
            Dim level As SilaDocumentClassificationLevel = SilaDocumentClassification.Parse(idx)
            Dim item As DevExpress.Utils.Menu.DXMenuCheckItem = New DevExpress.Utils.Menu.DXMenuCheckItem(SilaDocumentClassification.Caption(level))
            item.Checked = (level = Me.Level)
            ' level is declared inside the loop, so each item's handler keeps its own level.
            AddHandler item.Click, Sub() ChooseByUser(level)
            item.SvgImage = ClassificationIcons(idx)
            ' Levels above the clearance are shown but disabled. ChooseByUser rejects them as
            ' well.
            item.Enabled = idx <= CByte(clearance)
            popup.Items.Add(item)
        Next idx
        DevExpress.Utils.Menu.MenuManagerHelper.ShowMenu(popup, LookAndFeel, Nothing, LevelButton, e.Location)
    End Sub

    ''' <summary>اختيار المستخدم يُؤكَّد بعد توقف قصير، فلا يُكتَب كل ضغطة.</summary>
    Private Sub ChooseByUser(ByVal target As SilaDocumentClassificationLevel)
        ' Choosing the current level is ignored, so the timer is not restarted and no edit is
        ' raised.
        If Not enabledByLabel OrElse Not editable OrElse CByte(target) > CByte(clearance) OrElse target = Level Then Exit Sub
        configuring = True
        Try
            DocumentClassification.SelectedIndex = CByte(target)
        Finally
            configuring = False
        End Try
        pending = True
        pendingTarget = target
        ShowLevelIcon()
        RaiseEvent LevelEdited(Me, EventArgs.Empty)
        CommitTimer.Stop()
        ' Stop then Start restarts the 500 ms wait. A run of clicks is written once, 500 ms after
        ' the last one.
        CommitTimer.Start()
    End Sub

    Private Sub CommitTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles CommitTimer.Tick
        ' Stopped first, so each wait raises at most one commit.
        CommitTimer.Stop()
        If pending Then RaiseEvent CommitRequested(Me, EventArgs.Empty)
    End Sub

    ''' <summary>تغيير من الخارج: اكتب الاختيار المعلَّق، وثبّت درجة معروفة.</summary>
    Private Sub CarrierChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DocumentClassification.SelectedIndexChanged
        If configuring Then Exit Sub
        If pending Then
            CommitTimer.Stop()
            RaiseEvent CommitRequested(Me, EventArgs.Empty)
        End If
        ' A cleared selection is forced to 0, so it matches what the Level getter reports.
        If DocumentClassification.SelectedIndex < 0 Then
            configuring = True
            Try
                DocumentClassification.SelectedIndex = 0
            Finally
                configuring = False
            End Try
        End If
        CommitTimer.Stop()
        pending = False
        ' An outside change counts as already stored.
        committed = Level
        ShowLevelIcon()
        CheckLoadedAbove()
    End Sub

#End Region

#Region "الرسم"

    Private Sub ShowLevelIcon()
        Dim level As SilaDocumentClassificationLevel = Me.Level
        Dim idx As Integer = CByte(level)
        If ClassificationIcons.Count > idx Then LevelButton.ImageOptions.SvgImage = ClassificationIcons(idx)
        Dim caption As String = "درجة السرية: " & SilaDocumentClassification.Caption(level)
        If editable Then caption &= " — اضغط للتغيير، أو بالزر الأيمن للاختيار"
        LevelButton.ToolTip = caption
        LevelButton.AccessibleName = caption
    End Sub

    ''' <summary>تنبيه واحد لكل صعود فوق الحدّ، لا مع كل اختيار.</summary>
    Private Sub CheckLoadedAbove()
        ' Nothing is raised before ApplyAccess has set a clearance.
        If Not applied OrElse Not enabledByLabel Then Exit Sub
        If CByte(Level) > CByte(clearance) Then
            ' Raised once per rise above the clearance. The flag re-arms only when the level comes
            ' back within it.
            If Not aboveRaised Then
                aboveRaised = True
                RaiseEvent LoadedAboveClearance(Me, EventArgs.Empty)
            End If
        Else
            aboveRaised = False
        End If
    End Sub

#End Region

End Class
