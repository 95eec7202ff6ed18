Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Public NotInheritable Class VelratoOfflineDialogs

    ' Offline work popups.

    Public Const AcknowledgeTitle As String = "العمل دون اتصال"
    Public Const AcknowledgeAccept As String = "أوافق وأفعّل"
    Public Const AcknowledgeCancel As String = "إلغاء"
    Public Const AcknowledgeAuditType As String = "تفعيل العمل دون اتصال"
    Public Const AcknowledgeText As String =
        "العمل دون اتصال يجعل الفروع تسجّل المبيعات والمقبوضات على أجهزتها ثم ترسلها عند عودة الاتصال." & ControlChars.Lf &
        "يجب أن تعلم:" & ControlChars.Lf &
        "• تغيير الأسعار والصلاحيات والإعدادات يصل إلى الجهاز عند المزامنة فقط." & ControlChars.Lf &
        "• الأرصدة والمخزون على الجهاز حسب آخر مزامنة، وليست لحظية." & ControlChars.Lf &
        "• المستند الذي يخالف المخزون أو حد العميل أو السعر يُحفظ بانتظار مراجعتك." & ControlChars.Lf &
        "بتفعيلك هذه الميزة تقبل ذلك."

    ' Test hook: replaces the real acknowledge popup.
    Public Shared TestAcknowledge As Func(Of String, Boolean)
    ' Test hook: replaces the real continue-offline question.
    Public Shared TestAsk As Func(Of String, Boolean)

    ''' <summary>
    ''' AskOne's optional caption defaults repeat these literals; if a constant changes alone, calls
    ''' using the defaults stop matching and default to Back.
    ''' </summary>
    Public Const ContinueText As String = "متابعة"
    Public Const BackText As String = "رجوع"
    Public Const NoticeButtonText As String = "موافق"

    ' Test hook: replaces the real single-question popup (tests have no UI).
    Public Shared TestAskOne As Func(Of String, String, Boolean)

    ' Test hook for NoticeOne: when set, NoticeOne calls this instead of
    ' the real popup, which tests can neither show nor dismiss.
    Public Shared TestNoticeOne As Action(Of String, String)

    ' SVG icon text read from the embedded resources.
    Private Shared ReadOnly WarningSvg As String = ReadIcon("WarningSvg")
    ''' <summary>
    ''' Read once at type initialization; a missing resource key leaves the field Nothing, and the
    ''' box then shows without an icon.
    ''' </summary>
    Private Shared ReadOnly QuestionSvg As String = ReadIcon("QuestionSvg")
    Private Shared ReadOnly InfoSvg As String = ReadIcon("InfoSvg")

    Public Enum DialogIcon
        Warning
        Question
        Information
    End Enum

    ''' <summary>
    ''' Shared members only; no instances.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared Function ReadIcon(ByVal key As String) As String
        Return New System.ComponentModel.ComponentResourceManager(GetType(VelratoOfflineDialogs)).GetString(key)
    End Function

    Private Shared Function IconOf(ByVal icon As DialogIcon) As DevExpress.Utils.Svg.SvgImage
        Dim svgString As String
        Select Case icon
            Case VelratoOfflineDialogs.DialogIcon.Information
                svgString = InfoSvg
            Case VelratoOfflineDialogs.DialogIcon.Question
                svgString = QuestionSvg
            Case Else
                svgString = WarningSvg
        End Select
        ' A missing icon is not an error; the box just shows no image.
        If String.IsNullOrEmpty(svgString) Then Return Nothing
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(svgString)))
    End Function

    ' Marks every non-empty text line with an RTL mark at both ends so that
    ' lines starting with neutral characters (the • bullets) keep the
    ' right-to-left layout of the rest of the text.
    Friend Shared Function RightToLeftLines(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        Const rlm As Char = ChrW(&H200F)
        ' CRLF is folded to LF first so no stray CR stays at line ends; the result is always
        ' joined with LF.
        Dim lines As String() = text.Replace(vbCrLf, vbLf).Split(New Char() {ControlChars.Lf})
        For index As Integer = 0 To lines.Length - 1
            ' Blank or whitespace-only lines get no marks.
            If lines(index).Trim().Length > 0 Then lines(index) = rlm & lines(index) & rlm
        Next

        Return String.Join(vbLf, lines)
    End Function

    Private Shared Function BuildArgs(ByVal owner As IWin32Window, ByVal caption As String, ByVal text As String, ByVal icon As DialogIcon) As XtraMessageBoxArgs
        Dim args As New XtraMessageBoxArgs With {
            .Owner = owner,
            .Caption = caption,
            .Text = RightToLeftLines(text),
            .Buttons = {DialogResult.OK},
            .DefaultButtonIndex = 0,
            .AllowHtmlText = DefaultBoolean.False
        }
        Dim iconSvg As DevExpress.Utils.Svg.SvgImage = IconOf(icon)
        If Not iconSvg Is Nothing Then
            args.ImageOptions.SvgImage = iconSvg
            args.ImageOptions.SvgImageSize = New System.Drawing.Size(32, 32)
        End If
        ' AskOne and NoticeOne add their own Showing handlers after this one, so RTL layout and
        ' custom captions both apply.
        AddHandler args.Showing, Sub(sender, e) e.MessageBoxForm.RightToLeft = RightToLeft.Yes
        Return args
    End Function

    ''' <summary>
    ''' One-question popup: Continue / Back => True / False.
    ''' The default button is Continue when defaultIsContinue is set or when
    ''' both captions are the standard ones; otherwise it is Back.
    ''' </summary>
    Public Shared Function AskOne(ByVal owner As IWin32Window, ByVal caption As String, ByVal text As String, Optional ByVal continueCaption As String = "متابعة", Optional ByVal backCaption As String = "رجوع", Optional ByVal defaultIsContinue As Boolean = False, Optional ByVal icon As DialogIcon = DialogIcon.Warning) As Boolean
        ' The hook gets only caption and text; custom captions, default button and icon are not
        ' passed to it.
        If Not TestAskOne Is Nothing Then Return TestAskOne.Invoke(caption, text)

        Dim args As XtraMessageBoxArgs = BuildArgs(owner, caption, text, icon)
        ' Replaces the single OK from BuildArgs; Yes stands for Continue and No for Back.
        args.Buttons = {DialogResult.Yes, DialogResult.No}
        ' Example: Acknowledge and AskContinueOffline pass their own captions with
        ' defaultIsContinue False, so Back (index 1) is the default there.
        args.DefaultButtonIndex = If(defaultIsContinue OrElse (continueCaption = ContinueText AndAlso backCaption = BackText), 0, 1)
        AddHandler args.Showing, Sub(sender, e)
                                     e.Buttons(DialogResult.Yes).Text = continueCaption
                                     e.Buttons(DialogResult.No).Text = backCaption
                                 End Sub

        ' Any result other than Yes, such as closing the box, counts as Back and returns False.
        Return XtraMessageBox.Show(args) = DialogResult.Yes
    End Function

    ''' <summary>
    ''' Notice with a single OK button.
    ''' </summary>
    Public Shared Sub NoticeOne(ByVal owner As IWin32Window, ByVal caption As String, ByVal text As String, Optional ByVal icon As DialogIcon = DialogIcon.Information)
        If Not TestNoticeOne Is Nothing Then
            TestNoticeOne.Invoke(caption, text)
            Return
        End If
        Dim args As XtraMessageBoxArgs = BuildArgs(owner, caption, text, icon)
        AddHandler args.Showing, Sub(sender, e) e.Buttons(DialogResult.OK).Text = NoticeButtonText
        XtraMessageBox.Show(args)
    End Sub

    ''' <summary>
    ''' Offline acknowledge popup (titled "العمل دون اتصال"): the text explains
    ''' what offline work implies. "أوافق وأفعّل" => True, "إلغاء" => False.
    ''' </summary>
    Public Shared Function Acknowledge(ByVal owner As IWin32Window) As Boolean
        ' This hook is checked before AskOne's, so when both are set TestAcknowledge decides.
        If Not TestAcknowledge Is Nothing Then Return TestAcknowledge.Invoke(AcknowledgeText)
        Return AskOne(owner, AcknowledgeTitle, AcknowledgeText, AcknowledgeAccept, AcknowledgeCancel, False, DialogIcon.Warning)
    End Function

    ''' <summary>
    ''' Asks whether to continue working offline after the server link is lost.
    ''' "متابعة دون اتصال" => True, "انتظار الاتصال" => False.
    ''' </summary>
    Public Shared Function AskContinueOffline(ByVal owner As IWin32Window) As Boolean
        ' The hook receives the same question text that the real box shows.
        If Not TestAsk Is Nothing Then Return TestAsk.Invoke("انقطع الاتصال بالخادم. هل تريد متابعة العمل دون اتصال؟ تُرسل مستنداتك تلقائيًا عند عودة الاتصال.")
        Dim caption As String = AcknowledgeTitle
        Return AskOne(owner, caption, "انقطع الاتصال بالخادم. هل تريد متابعة العمل دون اتصال؟ تُرسل مستنداتك تلقائيًا عند عودة الاتصال.", "متابعة دون اتصال", "انتظار الاتصال", False, DialogIcon.Warning)
    End Function

    ''' <summary>
    ''' Records the offline acknowledgement in the users history. The built-in
    ''' administrator is named as such, any other user by number.
    ''' Returns the result of adding the row.
    ''' </summary>
    Public Shared Function RecordAcceptance(ByVal dao As SilaDataAccess, ByVal userNo As Long, ByVal computerName As String, ByVal versionText As String) As String
        ' Nothing is written without data access; the caller gets this text instead.
        If dao Is Nothing Then Return "no connection"
        ' Read once so the date, time, day name and message text all agree.
        Dim [when] As Date = System.DateTime.Now
        ' Invariant culture keeps the user number in Western digits whatever the UI culture.
        Dim whoWord As String = If(SilaOfflineActor.IsSilaAdministrator(userNo), "المستخدم Administrator", "المستخدم رقم " & userNo.ToString(System.Globalization.CultureInfo.InvariantCulture))
        ' The time is cut to whole seconds; the day name follows the current culture, and the
        ' timestamp in the message uses the invariant culture. A null computer name or version
        ' becomes empty.
        Return dao.AddUserHistoryRow(0, 0, AcknowledgeAuditType, [when].Date, New System.TimeSpan([when].Hour, [when].Minute, [when].Second), [when].ToString("dddd", System.Globalization.CultureInfo.CurrentCulture), "وافق " & whoWord & " على شروط العمل دون اتصال وفعّله عند الساعة: " & [when].ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), userNo, If(computerName, String.Empty), If(versionText, String.Empty))
    End Function

End Class
