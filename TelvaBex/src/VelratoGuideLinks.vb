''' <summary>
''' Parses and performs the live links a guide topic may carry.
''' Every link is checked against the user's permissions first; a link the user
''' cannot execute simply reports it.
'''
''' Recognized targets:
'''   <c>open:Bar</c> — opens the screen behind a ribbon item, by its name.
'''   <c>show:Table/Field</c> — points at one field's control.
'''   <c>tour:Id</c> — starts the named guided tour.
''' </summary>
Public NotInheritable Class VelratoGuideLinks

    Private Sub New()
    End Sub

    ''' <summary>True when a link is one of the live-control forms.</summary>
    Public Shared Function IsLiveLink(url As String) As Boolean
        Return Not String.IsNullOrEmpty(url) AndAlso
            (url.StartsWith("open:", StringComparison.OrdinalIgnoreCase) OrElse
             url.StartsWith("show:", StringComparison.OrdinalIgnoreCase) OrElse
             url.StartsWith("tour:", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Performs a live link and returns the user-facing report string. The guide
    ''' form is passed on to the element highlight and the tour.
    ''' </summary>
    Public Shared Function Handle(url As String, guide As Form) As String
        If Not IsLiveLink(url) Then
            Return String.Empty
        End If

        ' IsLiveLink guarantees a colon, so the separator is always found. The keyword is
        ' lowercased, so "OPEN:" is accepted.
        Dim separator = url.IndexOf(":"c)
        Dim keyword = url.Substring(0, separator).ToLowerInvariant()
        ' Target values keep their Arabic, case, and hyphens exactly.
        Dim value = Uri.UnescapeDataString(url.Substring(separator + 1)).Trim("/"c, " "c)

        Select Case keyword
            Case "open"
                Return OpenScreen(value)
            Case "show"
                Return ShowElement(value, guide)
            Case "tour"
                Return StartTour(value, guide)
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Returns null when no main window is open, and OpenScreen then reports the screen as
    ''' unavailable.
    ''' </summary>
    Private Shared Function MainWindow() As FrmMain
        Return Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault()
    End Function

    Private Shared Function Allowed(bar As String) As Boolean
        ' Elements without a bar name are always allowed.
        If String.IsNullOrWhiteSpace(bar) Then
            Return True
        End If

        ' The same permission evaluator decides for every surface.
        Try
            ' Any exception from the evaluator denies the element.
            Return SilaPermissionEvaluator.CanExecuteLegacyField(bar, False)
        Catch
            Return False
        End Try
    End Function

    Private Shared Function OpenScreen(bar As String) As String
        Dim main = MainWindow()
        ' Permission is checked before any attempt to open. A missing window, a denial and a
        ' failed open all give the same message.
        If main Is Nothing OrElse Not Allowed(bar) OrElse Not main.OpenRibbonItemByName(bar) Then
            Return "هذه الشاشة غير متاحة لحسابك، أو تعذّر فتحها من هنا."
        End If
        Return "فُتحت الشاشة. الدليل ما زال مفتوحًا لتتابع منه."
    End Function

    Private Shared Function ShowElement(arg As String, guide As Form) As String
        Dim slash = arg.IndexOf("/"c)
        ' A slash at the start or end is rejected, as is no slash at all. Only the first slash
        ' splits, so "A/B/C" gives the field "B/C".
        If slash <= 0 OrElse slash = arg.Length - 1 Then
            Return "رابط «أرني» غير مكتمل."
        End If
        Dim tableName = arg.Substring(0, slash)
        Dim fieldName = arg.Substring(slash + 1)

        ' An undocumented field still gets a generic title.
        Dim title = String.Empty
        Dim bar = String.Empty
        If Not VelratoGuideTourCatalog.Element(tableName, fieldName, title, bar) Then
            title = "هذه هي الخانة التي يشرحها الدليل."
        End If
        ' An element the catalog does not know keeps an empty bar, and Allowed then passes it.
        If Not Allowed(bar) Then
            Return "هذه الشاشة غير متاحة لحسابك."
        End If
        VelratoGuideTourRunner.ShowOne(tableName, fieldName, title, bar, guide)
        Return "أرني: " & title
    End Function

    Private Shared Function StartTour(id As String, guide As Form) As String
        Dim tour = VelratoGuideTourCatalog.Find(id)
        If tour Is Nothing Then
            Return "هذه الجولة غير متاحة في هذا الإصدار."
        End If
        ' Only the first step's bar is checked here. Later steps are left to the runner.
        If Not Allowed(tour.Steps(0).OpenBar) Then
            Return "هذه الجولة تحتاج شاشة غير متاحة لحسابك."
        End If
        ' The tour starts from the screen the guide was opened for, when known.
        Dim userGuide = TryCast(guide, FrmUserGuide)
        ' Context stays null when the guide form is not a FrmUserGuide.
        Dim context As Control = If(userGuide Is Nothing, Nothing, userGuide.SourceContext)
        Dim started = VelratoGuideTourRunner.StartFor(tour, guide, context)
        ' A null result together with a recorded failure means the screen does not match. Any
        ' other null, or zero eligible steps, gets the permissions message.
        If started Is Nothing AndAlso VelratoGuideTourRunner.LastStartFailure <> String.Empty Then
            Return "هذه الجولة لا تطابق نوع الشاشة أو حالتها الحالية. افتح المستند المطلوب بحالته، أو اختر جولته."
        End If
        If started Is Nothing OrElse started.EligibleStepCount = 0 Then
            Return "هذه الجولة غير متاحة للنشاط أو الصلاحيات الحالية."
        End If
        Return "بدأت الجولة: " & tour.Title
    End Function

End Class
