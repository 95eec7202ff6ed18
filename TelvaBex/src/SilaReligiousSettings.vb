Public NotInheritable Class SilaReligiousPackageHealth
    Public Property IsLoaded As Boolean
    Public Property SignatureValid As Boolean
    Public Property PackageId As String
    Public Property SourceName As String
    Public Property ValidFrom As Date
    Public Property ValidTo As Date
    Public Property DaysRemaining As Integer
    Public Property NeedsUpdate As Boolean
    Public Property IsCoverageExpired As Boolean
    Public Property LastError As String
End Class
''' <summary>
''' Everything the panel needs for one day. The list properties start empty, so they are non-null on
''' a new instance.
''' </summary>
Public NotInheritable Class SilaReligiousDaySnapshot
    Public Property IsAvailable As Boolean
    Public Property StatusMessage As String
    Public Property City As SilaReligiousCity
    Public Property GregorianDate As Date
    Public Property HijriDay As SilaReligiousHijriDay
    Public Property Times As SilaReligiousPrayerTimes
    Public Property NextPrayer As SilaReligiousNextPrayer
    ''' <summary>
    ''' Nullable, so a snapshot can carry no countdown.
    ''' </summary>
    Public Property Countdown As TimeSpan?
    Public Property DisplayPeriod As SilaReligiousDisplayPeriod
    Public Property DailyContent As SilaReligiousContentItem
    Public Property CarouselItems As New List(Of SilaReligiousContentItem)
    Public Property QuranCarouselItems As New List(Of SilaReligiousContentItem)
    Public Property DevotionalCarouselItems As New List(Of SilaReligiousContentItem)
    Public Property AdvanceReminders As New List(Of SilaReligiousAdvanceReminder)
    Public Property Occasions As New List(Of SilaReligiousOccasion)
    Public Property Health As New SilaReligiousPackageHealth
End Class
Public NotInheritable Class SilaWorkspaceFooterPlan
    Public ReadOnly Property Tier As SilaReligiousHorizontalLayoutTier
    Public ReadOnly Property CardSize As Size
    Public ReadOnly Property LogoSize As Size
    Public ReadOnly Property FooterHeight As Integer

    ''' <summary>
    ''' Only code inside this assembly can build a plan; outside code gets plans from
    ''' SilaReligiousPanelLayoutPolicy.GetWorkspaceFooterPlan, and every size is already in device
    ''' pixels.
    ''' </summary>
    Friend Sub New(tier As SilaReligiousHorizontalLayoutTier, cardSize As Size, logoSize As Size, footerHeight As Integer)
        Me.Tier = tier
        Me.CardSize = cardSize
        Me.LogoSize = logoSize
        Me.FooterHeight = footerHeight
    End Sub
End Class
''' <summary>
''' Turns available device pixels into a Compact, Medium or Wide tier and into sizes. It converts
''' device pixels to 96-DPI logical units, compares them with the breakpoints, then scales the
''' tier's fixed logical sizes back to device pixels.
''' </summary>
Public NotInheritable Class SilaReligiousPanelLayoutPolicy

    ''' <summary>
    ''' Breakpoints are in logical pixels. At 144 DPI, a width of 2400 device pixels gives 1600
    ''' logical pixels, which is Wide. A width of 2399 floors to 1599, which is Medium.
    ''' </summary>
    Public Const WideLogicalBreakpoint As Integer = 1600
    Public Const MediumLogicalBreakpoint As Integer = 1200
    Public Const BottomRightMargin As Integer = 8
    ''' <summary>
    ''' The footer may take at most this share of the available logical height.
    ''' </summary>
    Public Const WorkspaceFooterHeightRatio As Double = 0.21R
    Public Const WorkspaceLogoAspectRatio As Double = 2.0350877192982457R

    Private Sub New()
    End Sub

    Public Shared Function GetHorizontalLayoutTier(control As Control, availableDeviceWidth As Integer) As SilaReligiousHorizontalLayoutTier
        Dim width = GetLogicalWidth(control, availableDeviceWidth)
        If width >= WideLogicalBreakpoint Then Return SilaReligiousHorizontalLayoutTier.Wide
        If width >= MediumLogicalBreakpoint Then Return SilaReligiousHorizontalLayoutTier.Medium
        Return SilaReligiousHorizontalLayoutTier.Compact
    End Function

    Public Shared Function GetHorizontalCardSize(control As Control, availableDeviceWidth As Integer) As Size
        Dim base = CardLogicalSize(GetHorizontalLayoutTier(control, availableDeviceWidth))
        Return New Size(ScaleLogical(control, base.Width), ScaleLogical(control, base.Height))
    End Function

    Public Shared Function GetWorkspaceLogoSize(control As Control, availableDeviceWidth As Integer) As Size
        Dim base = LogoLogicalSize(GetHorizontalLayoutTier(control, availableDeviceWidth))
        Return New Size(ScaleLogical(control, base.Width), ScaleLogical(control, base.Height))
    End Function

    ''' <summary>
    ''' The footer height is the tier's preferred height, capped at 21% of the logical height and
    ''' never below the Compact height (120). At 96 DPI with 1700×800 the tier is Wide and the
    ''' preferred height is 184. The cap is 168, which is below the Medium height of 180, so the
    ''' tier drops to Compact and the footer keeps 168. At 1700×900 the cap is 189, so Wide is kept
    ''' at 184.
    ''' </summary>
    Public Shared Function GetWorkspaceFooterPlan(control As Control, availableDeviceWidth As Integer, availableDeviceHeight As Integer) As SilaWorkspaceFooterPlan
        Dim preferredTier = GetHorizontalLayoutTier(control, availableDeviceWidth)
        Dim preferredHeight = FooterLogicalHeight(preferredTier)
        Dim availableHeight = CInt(GetLogicalLength(control, availableDeviceHeight) * WorkspaceFooterHeightRatio)
        Dim logicalHeight = Math.Max(FooterLogicalHeight(SilaReligiousHorizontalLayoutTier.Compact),
                                     Math.Min(preferredHeight, availableHeight))
        ' Compact is used unless the capped height reaches the Medium height. Otherwise the
        ' preferred tier is kept and the height snaps back to that tier's exact value. If the
        ' preferred tier is Compact, this step resets the height to 120.
        Dim tier = SilaReligiousHorizontalLayoutTier.Compact
        If logicalHeight >= FooterLogicalHeight(SilaReligiousHorizontalLayoutTier.Medium) Then
            tier = preferredTier
            logicalHeight = FooterLogicalHeight(tier)
        End If
        Dim cardBase = CardLogicalSize(tier)
        ' Here the logo height matches the card height and its width comes from the aspect ratio,
        ' not from LogoLogicalSize. For Compact, 104 × 2.0351 ≈ 211.6, which CInt rounds to 212.
        Dim logoLogicalHeight = cardBase.Height
        Dim logoLogicalWidth = CInt(logoLogicalHeight * WorkspaceLogoAspectRatio)
        Dim cardSize = New Size(ScaleLogical(control, cardBase.Width), ScaleLogical(control, cardBase.Height))
        Dim logoSize = New Size(ScaleLogical(control, logoLogicalWidth), ScaleLogical(control, logoLogicalHeight))
        Dim footerHeight = ScaleLogical(control, logicalHeight)
        Return New SilaWorkspaceFooterPlan(tier, cardSize, logoSize, footerHeight)
    End Function

    ''' <summary>
    ''' Logical card sizes per tier. Any tier other than Medium or Wide falls to the Compact size.
    ''' </summary>
    Private Shared Function CardLogicalSize(tier As SilaReligiousHorizontalLayoutTier) As Size
        Select Case tier
            Case SilaReligiousHorizontalLayoutTier.Medium
                Return New Size(410, 164)
            Case SilaReligiousHorizontalLayoutTier.Wide
                Return New Size(480, 168)
            Case Else
                Return New Size(370, 104)
        End Select
    End Function

    Private Shared Function LogoLogicalSize(tier As SilaReligiousHorizontalLayoutTier) As Size
        Select Case tier
            Case SilaReligiousHorizontalLayoutTier.Medium
                Return New Size(300, 146)
            Case SilaReligiousHorizontalLayoutTier.Wide
                Return New Size(340, 166)
            Case Else
                Return New Size(240, 118)
        End Select
    End Function

    ''' <summary>
    ''' Footer height is the card height plus 16 logical pixels, giving 120, 180 and 184 for
    ''' Compact, Medium and Wide. The tier demotion in GetWorkspaceFooterPlan depends on this order.
    ''' </summary>
    Private Shared Function FooterLogicalHeight(tier As SilaReligiousHorizontalLayoutTier) As Integer
        Return CardLogicalSize(tier).Height + 16
    End Function

    Public Shared Function GetBottomRightMargin(control As Control) As Integer
        Return ScaleLogical(control, BottomRightMargin)
    End Function

    ''' <summary>
    ''' Rounds up so scaled sizes are never short, and returns at least 1 even for zero or negative
    ''' input. At 120 DPI, 370 × 1.25 = 462.5 becomes 463.
    ''' </summary>
    Public Shared Function ScaleLogical(control As Control, value As Integer) As Integer
        Return Math.Max(1, CInt(Math.Ceiling(value * (GetDpi(control) / 96R))))
    End Function

    ''' <summary>
    ''' Clamps the device width to at least 1 and floors the result, so a tier is picked only when
    ''' the breakpoint is fully reached.
    ''' </summary>
    Private Shared Function GetLogicalWidth(control As Control, availableDeviceWidth As Integer) As Integer
        Return CInt(Math.Floor(Math.Max(1, availableDeviceWidth) * 96R / GetDpi(control)))
    End Function

    Private Shared Function GetLogicalLength(control As Control, deviceLength As Integer) As Integer
        Return CInt(Math.Floor(Math.Max(1, deviceLength) * 96R / GetDpi(control)))
    End Function

    ''' <summary>
    ''' A missing control or a non-positive DPI reading falls back to 96. Values below 96 are raised
    ''' to 96, so logical sizes are never scaled down.
    ''' </summary>
    Private Shared Function GetDpi(control As Control) As Integer
        If control Is Nothing OrElse DeviceDpiOf(control) <= 0 Then Return 96
        Return Math.Max(96, DeviceDpiOf(control))
    End Function
End Class
Public NotInheritable Class SilaReligiousNextPrayer
    Public Property Prayer As SilaReligiousPrayerName
    ''' <summary>
    ''' Carries an offset, so comparisons work across a day boundary. When IsTomorrow is set, this
    ''' is the next day's time.
    ''' </summary>
    Public Property OccursAt As DateTimeOffset
    Public Property IsTomorrow As Boolean
    Public Property DisplayCaption As String
End Class
''' <summary>
''' Describes the current event and the next one, each with its own time and caption. Mode and
''' DisplayDuration control how the period is shown.
''' </summary>
Public NotInheritable Class SilaReligiousDisplayPeriod
    Public Property CurrentEvent As SilaReligiousPrayerName
    Public Property CurrentOccursAt As DateTimeOffset
    Public Property NextEvent As SilaReligiousPrayerName
    Public Property NextOccursAt As DateTimeOffset
    Public Property CurrentCaption As String
    Public Property NextCaption As String
    Public Property Mode As SilaReligiousDisplayPeriodMode
    Public Property DisplayDuration As TimeSpan
End Class
Public NotInheritable Class SilaReligiousCalendarDay
    Public Property CityCode As String
    Public Property GregorianDate As Date
    Public Property Times As SilaReligiousPrayerTimes
End Class
''' <summary>
''' Times are offsets from the day's midnight. Imsak and Keroob are optional and may be absent.
''' </summary>
Public NotInheritable Class SilaReligiousPrayerTimes
    Public Property Fajr As TimeSpan
    Public Property Sunrise As TimeSpan
    Public Property Dhuhr As TimeSpan
    Public Property Asr As TimeSpan
    Public Property Maghrib As TimeSpan
    Public Property Isha As TimeSpan
    Public Property Imsak As TimeSpan?
    Public Property Keroob As TimeSpan?

    ''' <summary>
    ''' Only the six required times can be looked up. Any other name, including ones for Imsak or
    ''' Keroob, throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Function GetValue(prayer As SilaReligiousPrayerName) As TimeSpan
        Select Case prayer
            Case SilaReligiousPrayerName.Fajr : Return Fajr
            Case SilaReligiousPrayerName.Sunrise : Return Sunrise
            Case SilaReligiousPrayerName.Dhuhr : Return Dhuhr
            Case SilaReligiousPrayerName.Asr : Return Asr
            Case SilaReligiousPrayerName.Maghrib : Return Maghrib
            Case SilaReligiousPrayerName.Isha : Return Isha
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(prayer))
        End Select
    End Function
End Class
Public NotInheritable Class SilaReligiousOccasion
    Public Property Id As String
    Public Property CaptionAr As String
    Public Property Status As SilaReligiousHijriStatus
    ''' <summary>
    ''' Separate from Status, so an occasion can be listed without allowing a definitive
    ''' notification.
    ''' </summary>
    Public Property CanSendDefinitiveNotification As Boolean
    Public Property Priority As Integer
End Class
Public NotInheritable Class SilaReligiousAdvanceReminder
    Public Property RuleId As String
    Public Property CaptionAr As String
    Public Property TargetDate As Date
    ''' <summary>
    ''' StartsAt and EndsAt bound the window for the reminder of the event on TargetDate. CanNotify
    ''' and IsExpected are stored on their own and are not derived here.
    ''' </summary>
    Public Property StartsAt As DateTimeOffset
    Public Property EndsAt As DateTimeOffset
    Public Property CanNotify As Boolean
    Public Property IsExpected As Boolean
    Public Property Priority As Integer
End Class
