' Produces a fixed catalogue of help text in three forms: a short multi-line message, a longer
' fallback text, and a five-column table report whose rows come from a list of guide items. Every
' visible string is kept as a Base64 literal and turned back into text by B, which decodes it as
' UTF-8 on each call, so nothing is cached between calls. All three builders follow one rule: when
' the caller is authenticated and supplies a non-blank user name, they add a line carrying that
' trimmed name. BuildReport calls AddGuideColumns, then BuildItems, then AddGuideRow once per
' item, so columns exist before rows and each row's cells line up with them by position. Every
' call builds new objects, and the class keeps no shared state.
Option Strict On
Option Explicit On

''' <summary>
''' Holds only shared members and no fields, so every result depends only on the arguments and on
''' the literals in the code. NotInheritable and the private constructor together mean callers can
''' only use it through the class name.
''' </summary>
Public NotInheritable Class VelratoBotUsageGuideCatalog

    ''' <summary>
    ''' Private and empty so no instance can be created; every member is Shared and would not use
    ''' one anyway.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' BuildReport reads this for both the report Title and its Caption, so changing the literal
    ''' changes both at once.
    ''' </summary>
    Public Shared ReadOnly Property GuideTitle As String
        Get
            ' B runs on every Get, so each access decodes the literal again and returns a new
            ' string; callers that read it often pay that cost each time.
            Return B("2K7Yt9mI2KfYsSDYo9mI2KfZhdixINmI2KrYs9is2YrZhNin2Kog2KfZhNio2YjYqiDYp9mE2YPYp9mF2YTYqQ==")
        End Get
    End Property

    ''' <summary>
    ''' BuildReport uses this as the report's FileName. It is separate from GuideTitle, so renaming
    ''' the saved file does not change the heading and the other way round.
    ''' </summary>
    Public Shared ReadOnly Property GuideFileName As String
        Get
            ' Decoded on every access like GuideTitle; a malformed literal here would throw from
            ' the getter, not at type load.
            Return B("2K/ZhNmK2YQg2K7Yt9mI2KfYqiDYp9mE2KjZiNiqINin2YTYp9i52KrZitin2K/ZitipLnhsc3g=")
        End Get
    End Property

    ''' <summary>
    ''' Returns a compact multi-line message. It has the same two parameters as BuildFallbackText
    ''' and BuildReport and applies the same user-name rule, but it builds its text from a List
    ''' joined at the end instead of a StringBuilder.
    ''' </summary>
    Public Shared Function BuildShortMessage(isAuthenticated As Boolean, sessionUserName As String) As String
        ' The list starts with three decoded entries in fixed order. Index 1 sits between the
        ' first and second of them, which is where the optional user-name line is inserted below.
        Dim lines As New List(Of String) From {
            B("2YfYsNinINiv2YTZitmEINin2LPYqtiu2K/Yp9mFINio2YjYqiDYs9mK2YTYpyDYp9mE2YPYp9mF2YTYjCDYo9ix2LPZhNiqINmE2YMg2YXZhNmB2YvYpyDZhdmG2LPZgtmL2Kcg2YrYrdiq2YjZiiDYo9mF2KvZhNipINmD2KvZitix2Kkg2YjZhdio2LPYt9ipLg=="),
            B("2KfZhNiv2YTZitmEINmF2YLYs9mFINit2LPYqCDYo9is2LLYp9ihINin2YTYqNmI2Ko6INin2YTYr9iu2YjZhNiMINin2YTYqtmC2KfYsdmK2LHYjCDYp9mE2YHZiNin2KrZitix2Iwg2KfZhNmF2K7YstmI2YbYjCDYp9mE2KXZiti12KfZhNin2KrYjCDYp9mE2YLZitmI2K/YjCDYp9mE2K3Zgdi42Iwg2KfZhNi12YjYqtiMINmI2KfZhNij2K7Yt9in2KEg2KfZhNi02KfYpti52Kku"),
            B("")
        }

        ' IsNullOrWhiteSpace returns True for Nothing, an empty string and whitespace-only input,
        ' so any of those skips the user line even when isAuthenticated is True. A real name with
        ' isAuthenticated False is also ignored; both conditions must hold.
        If isAuthenticated AndAlso Not String.IsNullOrWhiteSpace(sessionUserName) Then
            ' Insert(1, …) pushes the original second and third entries down, giving order: first
            ' entry, user line, then the rest. The name is trimmed before it is concatenated, so "
            ' user01  " becomes the decoded label followed directly by "user01", with no outer
            ' spaces.
            lines.Insert(1, B("2KfYs9mFINin2YTZhdiz2KrYrtiv2YUg2KfZhNit2KfZhNmKOiA=") & sessionUserName.Trim())
        End If

        ' Join puts Environment.NewLine between entries but not after the last. The outer Trim
        ' then strips whitespace and line breaks at both ends of the whole message, while breaks
        ' between entries stay.
        Return String.Join(Environment.NewLine, lines).Trim()
    End Function

    ''' <summary>
    ''' Builds a longer plain-text version of the guide line by line. The header always comes first,
    ''' the optional user line second, then five fixed lines in the order written.
    ''' </summary>
    Public Shared Function BuildFallbackText(isAuthenticated As Boolean, sessionUserName As String) As String
        ' Text.StringBuilder resolves to System.Text.StringBuilder through the project's imports,
        ' because the class is not in a Text namespace of its own.
        Dim builder As New Text.StringBuilder()
        ' AppendLine writes Environment.NewLine after each piece, so every appended line,
        ' including the last, ends in a line break until the final Trim.
        builder.AppendLine(B("2KrYudiw2LEg2KrZiNmE2YrYryDZhdmE2YEg2KfZhNiv2YTZitmEINin2YTZg9in2YXZhNiMINmI2YfYsNinINmF2YTYrti1INiz2LHZiti5INmE2LfYsdmK2YLYqSDYp9mE2KfYs9iq2K7Yr9in2YU6"))

        ' Same check as BuildShortMessage: authenticated and a name that is not Nothing or
        ' whitespace. A blank name with a True flag adds no line.
        If isAuthenticated AndAlso Not String.IsNullOrWhiteSpace(sessionUserName) Then
            ' Uses the same label literal as BuildShortMessage, so both texts label the user
            ' identically; editing the label means editing both occurrences.
            builder.AppendLine(B("2KfYs9mFINin2YTZhdiz2KrYrtiv2YUg2KfZhNit2KfZhNmKOiA=") & sessionUserName.Trim())
        End If

        ' The five fixed lines from here on always appear in this order whether or not the user
        ' line was written. Inserting a line between them changes the text for every caller.
        builder.AppendLine(B("2KfZg9iq2Kgg2YbZiNi5INin2YTYt9mE2Kgg2KjZiNi22YjYrdiMINmF2KvZhDog2KrZgtix2YrYsdiMINit2LHZg9ip2Iwg2KfYt9io2LnYjCDYo9mG2LTYptiMINiz2KzZhNiMINij2Ygg2KfYudix2LYu"))
        builder.AppendLine(B("2KrYrNix2KjYqSDYqtmI2LbZiti5INmE2YQg2KLZhNmK2Kkg2KfZhNiq2LXZhti12YrZgdmK2Kkg2YjYp9mE2KfZhdiq2K/Yp9ivINmJ2YjYrNiv Kg=="))
        builder.AppendLine(B("2KXYsNinINmH2Kcg2KfZhNiu2LfYo9iMINmG2K3YsSDZitmF2YPZhtmG2Kcg2KfYs9iq2KfYsdipINmG2K3Ysdmr2KfZhSDYn9mK2YXZg9mG2YbZiiDYo9mK2LbZi9inINin2LPYqtmD2YXYp9mEINin2YTZgtiz2YUg2LfYsdmK2YLYqSDZhdmC2LHZiNik2Kkg2KfZhNix2YLZhSDYp9mE2YXYr9it2YjYrS4="))
        builder.AppendLine(B("2KXYsNinINmD2KfZhiDYp9mE2LfZhNioINi62YrYsSDZiNin2LbYrdiMINiz2YrYudix2LYg2KfZhNio2YjYqiDYo9iy2LHYp9ixINin2K7YqtmK2KfYsS4g2YjYpdiw2Kcg2YPYp9mGINin2YTYt9mE2Kgg2YrYrdmB2Lgg2KjZitin2YbYp9iq2Iwg2LPZiti32YTYqCDYqtij2YPZitiv2YvYpyDZgtio2YQg2KfZhNit2YHYuC4="))
        builder.AppendLine(B("2KPYudivINil2LHYs9in2YQg2LnZhNin2YXYqSDYp9mE2KfYs9iq2YHZh9in2YUg2KjYudivINmC2YTZitmEINmE2YTYrdi12YjZhCDYudmE2Ykg2KfZhNmF2YTZgSDYp9mE2YPYp9mF2YQu"))

        ' Trim removes the line break that the last AppendLine left at the end, along with any
        ' whitespace at the start. Line breaks between lines are kept.
        Return builder.ToString().Trim()
    End Function

    ''' <summary>
    ''' Builds the table form of the guide. It creates the report header, adds optional and fixed
    ''' metadata lines, defines five columns, adds one row per catalogue item and records the row
    ''' count.
    ''' </summary>
    Public Shared Function BuildReport(isAuthenticated As Boolean, sessionUserName As String) As SilaGenericTableReport
        ' Title and Caption both come from GuideTitle and FileName from GuideFileName.
        ' SuppressFooter and UseGrayHeader are set to True here, and this method never changes
        ' them later.
        Dim report As New SilaGenericTableReport() With {
            .Title = GuideTitle,
            .Caption = GuideTitle,
            .FileName = GuideFileName,
            .ExecutedAt = DateTime.Now,
            .SuppressFooter = True,
            .UseGrayHeader = True
        }

        ' Same authentication-and-name rule as the two text builders. Because it runs before the
        ' fixed lines are added, a present user line is always the first metadata line.
        If isAuthenticated AndAlso Not String.IsNullOrWhiteSpace(sessionUserName) Then
            ' This label is a different literal from the one the two text builders use for the
            ' user line, so the report's label can differ from theirs and must be edited on its
            ' own.
            report.MetadataLines.Add(B("2KfZhNmF2LPYqtiu2K/ZhSDYp9mE2K3Yp9mE2Yo6IA==") & sessionUserName.Trim())
        End If
        ' The two fixed metadata lines are added in every case and always after the optional user
        ' line, so their positions are 1 and 2 with a user line and 0 and 1 without.
        report.MetadataLines.Add(B("2YjYp9mE2K3Yp9mE2Kkg2YfZhtinOiDZhdiz2KzZhCDYr9iu2YjZhCDZhdmF2YrYstmK2KfZiy4g2LHYs9in2YTYqSDYqNmI2Kog2K7Yp9it2KjYqSAtINi52LHYtiDZhdi0INiv2LHYr9iériDZiNil2LHYrNin2LnYp9iqINmF2K3YstmGLg=="))
        report.MetadataLines.Add(B("2KfYs9mFINmF2YTZgSDYppiMINio2K/ZiNivINin2LPZhSBTaGVldDE="))

        ' Columns are defined before any row is added. AddGuideRow fills cells by position, so
        ' this order is what gives each cell its meaning.
        AddGuideColumns(report)

        ' BuildItems returns its items in the order they were added, and each becomes one row
        ' here, so row order in the report is exactly the order of the AddItem calls.
        For Each item In BuildItems(isAuthenticated)
            AddGuideRow(report, item)
        Next

        ' Taken after the loop, so SourceRowCount equals the number of items BuildItems returned.
        ' Any rows added to the report after this point would not be counted.
        report.SourceRowCount = report.Rows.Count
        Return report
    End Function

    ''' <summary>
    ''' Makes a new list on every call and fills it with one item per AddItem call, in the order
    ''' written. Each call decodes every literal again. If any one literal is not valid Base64,
    ''' FormatException propagates and neither this method nor BuildReport returns a partial result.
    ''' </summary>
    Public Shared Function BuildItems(isAuthenticated As Boolean) As List(Of VelratoBotUsageGuideItem)
        Dim items As New List(Of VelratoBotUsageGuideItem)()

        ' Arguments to AddItem are positional: section, question, examples, expected output,
        ' notes. They end up in the report's section, question, examples, output and notes
        ' columns, so changing their order moves text into the wrong columns.
        AddItem(items,
                B(""),
                B("2YPZitmBINij2KjYr9ijINin2LPYqtiu2K/Yp9mFINin2YTYqNmI2KrYnw=="),
                Lines(B("2YXYsdit2KjYpw=="), B("2KfYqNiv2KM="), B("2KrYs9is2YrZhCDYr9iu2YjZhA==")),
                B("2YrYudix2LYg2KfZhNio2YjYqiDYp9iu2KrZitin2LEg2KfZhNmF2LPYqtiu2K/ZhSDYo9mIINmK2LfZhNioINmD2YTZhdipINin2YTZhdix2YjYsSDYrdiz2Kgg2K3Yp9mE2KrZgy4="),
                B("2YPZhCDZhdiz2KrYrtiv2YUg2YrYudmF2YQg2KjYtdmE2KfYrdmK2KfYqtmHINin2YTZhdmI2KzZiNiv2Kkg2YHZiiDYp9mE2YbYuNin2YUu"))

        ' The examples argument is built with Lines, which joins its decoded parts with
        ' Environment.NewLine, so a two-part call produces one cell holding two lines rather than
        ' two cells.
        AddItem(items,
                B(""),
                B("2YXYp9iw2Kcg2YrYrdiv2Ksg2KXYsNinINij2LHYs9mE2Kog2LfZhNio2YvYpyDZgtio2YQg2KrYs9is2YrZhCDYp9mE2K/YrtmI2YTYnw=="),
                Lines(B("2KrZgtin2LHZitixINin2YTZhdiu2LLZiNmG"), B("")),
                B(""),
                B("2YTYpyDYqtit2YHYuCDZg9mE2YXYqSDYp9mE2YXYsdmI2LEg2YPYt9mE2KjYjCDZiNmE2Kcg2YrYudin2K8g2KrZhtmB2YrYsNmH2Kcu"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LPYrNmEINin2YTYr9iu2YjZhNif"),
                Lines(B("2KfYrtiq2LEg2KfYs9mF2Yog2YXZhiDYp9mE2KPYstix2KfYsQ=="), B("")),
                B("2KjYudivINin2K7YqtmK2KfYsSDYp9mE2YXYs9iq2K7Yr9mFINmI2KXYr9iu2KfZhCDZg9mE2YXYqSDYp9mE2YXYsdmI2LEg2KfZhNi12K3Zitit2Kkg2KrYtdio2K0g2KfZhNis2YTYs9ipINis2KfZh9iy2Kku"),
                B("2YTYpyDYqtix2LPZhCDZg9mE2YXYqSDYp9mE2YXYsdmI2LEg2K/Yp9iu2YQg2LfZhNioINi32YjZitmELg=="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LnYsdmBINin2YTZhdiz2KrYrtiv2YUg2KfZhNit2KfZhNmK2J8="),
                Lines(B("2KPYsdiz2YQg2LnZhNin2YXYqSDYp9mE2KfYs9iq2YHZh9in2YU="), B("")),
                B(""),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2K7YsdisINmF2YYg2KfZhNis2YTYs9ip2J8="),
                Lines(B(""), B("2KrYs9is2YrZhCDYrtix2YjYrA=="), B("")),
                B(""),
                B("2KfYs9iq2K7Yr9mF2YfYpyDYudmG2K8g2YXYtNin2LHZg9ipINin2YTYrNmH2KfYsiDYo9mIINin2YTZh9in2KrZgS4="))

        AddItem(items,
                B(""),
                B("2YfZhCDZitiz2KrYt9mK2Lkg2YPZhCDZhdiz2KrYrtiv2YUg2LHYpNmK2Kkg2YPZhCDYp9mE2KrZgtin2LHZitix2J8="),
                Lines(B(""), B("2YPYtNmBINit2LPYp9ioINin2YTYrtiy2YrZhtip")),
                B("2YrYudix2LYg2KfZhNio2YjYqiDZgdmC2Lcg2YXYpyDYqtiz2YXYrSDYqNmHINi12YTYp9it2YrYp9iqINin2YTZhdiz2KrYrtiv2YUg2YHZiiDYp9mE2YbYuNin2YUu"),
                B("2KXYsNinINmE2Kcg2KrZiNis2K8g2LXZhNin2K3ZitipINiz2YrYuNmH2LEg2KrZhtio2YrZhyDZiNin2LbYrS4="))

        ' Lines takes any number of parts. Three parts give one string with two line breaks, and
        ' the report still sees a single examples cell.
        AddItem(items,
                B(""),
                B(""),
                Lines(B("2J8="), B(""), B("")),
                B(""),
                B("2YfYsNinINmF2YHZitivINmE2YTYqtiv2LHZitioINmI2KrYrNix2KjYqSDYp9mE2LXZiti6Lg=="))

        AddItem(items,
                B(""),
                B("2YXYp9iw2Kcg2KPZgdi52YQg2KXYsNinINmD2KrYqNiqINmD2YTZhdipINin2YTZhdix2YjYsSDYrti32KPYnw=="),
                Lines(B("2KPYudivINil2LHYs9in2YQg2YPZhNmF2Kkg2KfZhNmF2LHZiNixINin2YTYtdit2YrYrdip"), B("")),
                B("2YrYudi32Yog2KfZhNio2YjYqiDZgdix2LXYqSDZhNmE2YXYrdin2YjZhNipINij2Ygg2YrZhtmH2Yog2KzZhNiz2Kkg2KfZhNiv2K7ZiNmEINi52YbYryDYqtmD2LHYp9ixINin2YTYrti32KMu"),
                B(""))

        AddItem(items,
                B(""),
                B("2YfZhCDZitmF2YPZhiDYqtmG2YHZitiwINi32YTYqCDZgtiv2YrZhSDYqNi52K8g2KfZhNiv2K7ZiNmE2J8="),
                Lines(B(""), B("2KvZhSDYo9iv2K7ZhCDZg9mE2YXYqSDYp9mE2YXYsdmI2LE=")),
                B("2YrZhtmB2LAg2KfZhNio2YjYqiDYotiu2LEg2LfZhNioINmG2LXZiiDYo9ix2LPZhNiq2Ycg2YLYqNmEINin2YTYr9iu2YjZhCDZhdix2Kkg2YjYp9it2K/YqSDZgdmC2Lcu"),
                B("2KXYsNinINij2LHYs9mE2Kog2LfZhNio2YvYpyDYrNiv2YrYr9mL2Kcg2YLYqNmEINin2YTYr9iu2YjZhCDZgdin2YTYo9it2K/YqyDZh9mIINin2YTYsNmKINmK2YbZgdiwLg=="))

        ' This section literal is repeated word for word in each following item through the one at
        ' 1 about sixty lines down. Rows are grouped only because their section text is equal, so
        ' renaming that section means changing every copy.
        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B(""),
                Lines(B(""), B("")),
                B("2YrZgdmH2YUg2KfZhNio2YjYqiDZhtmI2Lkg2KfZhNi32YTYqCDZiNin2YTYp9iz2YUg2YjYp9mE2YHYqtix2Kkg2YjZitis2YfYsiDYp9mE2LHYryDYp9mE2YXZhtin2LPYqC4="),
                B(""))

        ' The expected-output argument fills both ExpectedOutput and OutputType in AddItem, so the
        ' same decoded text lands in both properties of this and every other item.
        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B("2YPZitmBINij2K3Yr9ivINin2YTZgdiq2LHYqSDYqNin2YTZitmI2YXYnw=="),
                Lines(B("2YXYqNmK2LnYp9iqINin2YTZitmI2YU="), B("2KXZiti12KfZhNin2Kog2YLYqNi2INin2YTZitmI2YU="), B("")),
                B("2YrYt9io2YIg2KfZhNio2YjYqiDYqtin2LHZitiuINin2YTZitmI2YUg2LnZhNmJINin2YTYqtmC2LHZitixLg=="),
                B("2KfZhNmK2YjZhSDZiti52KrZhdivINi52YTZiSDYqtin2LHZitiuINis2YfYp9iyINin2YTZhti42KfZhS4="))

        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B("2YPZitmBINij2K3Yr9ivINmB2KrYsdipINi02YfYsSDZg9in2YXZhNif"),
                Lines(B("2KrZgtix2YrYsSDYp9mE2YXYqNmK2LnYp9iqINi02YfYsSA0"), B("")),
                B("2YrYrdmI2YQg2KfZhNio2YjYqiDYp9mE2LTZh9ixINil2YTZiSDYqNiv2KfZitipINmI2YbZh9in2YrYqSDYp9mE2LTZh9ixLg=="),
                B("2KXYsNinINmE2YUg2KrYsNmD2LEg2KfZhNiz2YbYqSDZitiz2KrYrtiv2YUg2KfZhNiz2YbYqSDYp9mE2YXZhtin2LPYqNipINit2LPYqCDZhdmG2LfZgiDYp9mE2KrYp9ix2YrYriDYp9mE2K3Yp9mE2You"))

        ' The two example parts are decoded separately and then joined, so each must be valid
        ' Base64 by itself; they cannot be joined before decoding.
        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B("2YPZitmBINij2YPYqtioINmB2KrYsdipINio2KrZiNin2LHZitiuINmI2KfYttit2KnYnw=="),
                Lines(B("2YXZhiDYqtin2LHZitiuIDIwMjYtMDQtMDEg2KXZhNmJINiq2KfYsdmK2K4gMjAyNi0wNC0zMA=="), B("2YXZhiAyMDI2LTA1LTAxINil2YTZiSAyMDI2LTA1LTA3")),
                B("2YrYs9iq2K7Yr9mFINin2YTYqNmI2Kog2KfZhNiq2KfYsdmK2K7ZitmGINmD2K3YryDYqNiv2KfZitipINmI2YbZh9in2YrYqS4="),
                B(""))

        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B("2YPZitmBINij2LfZhNioINmF2YYg2LHZgtmFINil2YTZiSDYsdmC2YXYnw=="),
                Lines(B("2YXZhiDZgdin2KrZiNix2KkgMTAg2KXZhNmJINmB2KfYqtmI2LHYqSAyMA=="), B("2YXZhiDYpdmK2LXYp9mEIDUg2KXZhNmJINil2YrYtdin2YQgMTU=")),
                B(""),
                B("2YfYsNmHINin2YTYtdmK2LrYqSDZhdmB2YrYr9ipINmE2YTYt9io2KfYudipINin2YTYrNmF2KfYudmK2Kku"))

        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B("2YPZitmBINij2LDZg9ixINin2YTYrdiz2KfYqNif"),
                Lines(B(""), B("2YPYtNmBINit2LPYp9ioINin2YTYrtiy2YrZhtip"), B("2KfYt9io2Lkg2YHZiNin2KrZitixINmF2K3Zhdiv")),
                B("2YrYrdin2YjZhCDYp9mE2KjZiNiqINit2YQg2KfYs9mFINin2YTYrdiz2KfYqNiMINmI2KXYsNinINmI2KzYryDYo9mD2KvYsSDZhdmGINmG2KrZitis2Kkg2YrYudix2LYg2KfYrtiq2YrYp9ix2KfYqi4="),
                B(""))

        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B("2YPZitmBINij2LDZg9ixINin2YTYtdmG2YHYnw=="),
                Lines(B(""), B("2LHYtdmK2K8g2LXZhtmBINi02KfYtNip"), B("")),
                B("2YrYqNit2Ksg2KfZhNio2YjYqiDYudmGINin2YTYtdmG2YEg2YjZiti52LHYtiDZhtiq2YrYrNipINij2Ygg2KfYrtiq2YrYp9ix2KfYqiDYudmG2K8g2KfZhNi62YXZiNi2Lg=="),
                B("2YrZhdmD2YYg2KfYs9iq2K7Yr9in2YUg2KfZhNin2LPZhSDYo9mIINis2LLYoSDZhdmG2Ycg2KPZiCDYp9mE2KjYp9ix2YPZiNivINil2YYg2YPYp9mGINmF2LnYsdmI2YHZi9inLg=="))

        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B("2YPZitmBINij2LDZg9ixINin2YTYr9mB2KrYsdif"),
                Lines(B("2K/Zgdiq2LEg2LHZgtmFIDE="), B(""), B("2KXZiti12KfZhNin2Kog2YLYqNi2INiv2YHYqtixINix2YLZhSAz")),
                B("2YrYs9iq2K7Yr9mFINin2YTYqNmI2Kog2KfZhNiv2YHYqtixINin2YTZhdi32YTZiNioINil2LDYpyDZg9in2YYg2YXYs9mF2YjYrdmL2Kcg2YTZhNmF2LPYqtiu2K/ZhS4="),
                B(""))

        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B("2YPZitmBINij2LfZhNioINmD2YQg2KfZhNiv2YHYp9iq2LHYnw=="),
                Lines(B(""), B(""), B("")),
                B(""),
                B(""))

        ' Last item using the section literal that began at 145. The next item switches to a
        ' different literal, so the section cell text changes on the following row.
        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B("2YPZitmBINij2YTYutmKINi52YXZhNmK2Kkg2YXYudmE2YLYqdif"),
                Lines(B(""), B(""), B("")),
                B("2YrZhNi62Yog2KfZhNio2YjYqiDYrNmE2LPYqSDYp9mE2KfYrtiq2YrYp9ixINij2Ygg2YXYs9mI2K/YqSDYp9mE2K3Zgdi4INin2YTYrdin2YTZitipLg=="),
                B(""))

        AddItem(items,
                B(""),
                B("2YXYqtmJINmK2LHYs9mEINin2YTYqNmI2Kog2LHYs9in2YTYqSDZhti12YrYqdif"),
                Lines(B(""), B(""), B("2LnYr9ivINin2YTYudmF2YTYp9ihINin2YTZhdiv2YrZhtmK2YY=")),
                B("2YrYsdiz2YQg2YbYqtmK2KzYqSDZhdiu2KrYtdix2Kkg2LnZhtiv2YXYpyDZitmD2YjZhiDYp9mE2YXYt9mE2YjYqCDYsdmC2YXZi9inINij2Ygg2YXZhNiu2LXZi9inINiz2LHZiti52YvYpy4="),
                B(""))

        AddItem(items,
                B(""),
                B("2YXYqtmJINmK2LHYs9mEINin2YTYqNmI2Kog2YXZhNmBINiq2YLYsdmK2LHYnw=="),
                Lines(B("2KrZgtix2YrYsSDYrdix2YPYqSDYp9mE2YHZiNin2KrZitix"), B("2KrZgtix2YrYsSDZgtmK2YXYqSDYp9mE2YXYrtiy2YjZhg=="), B("2K3YsdmD2Kkg2KfZhNmC2YrZiNivINin2YTZitmI2YXZitip")),
                B("2YrZhti02KYg2YXZhNmB2YvYpyDZhdmG2LPZgtmL2Kcg2YrYrdiq2YjZiiDYrNiv2YjZhCDYp9mE2KrZgtix2YrYsSDZiNin2YTYpdis2YXYp9mE2YrYp9iqINi52YbYryDYqtmI2YHYsdmH2Kcu"),
                B("2KfZhNiq2YLYp9ix2YrYsSDYp9mE2YPYqNmK2LHYqSDYqtix2LPZhCDZg9mF2YTZgSDYqNiv2YQg2LHYs9in2YTYqSDYt9mI2YrZhNipLg=="))

        AddItem(items,
                B(""),
                B("2YXYqtmJINmK2LHYs9mEINin2YTYqNmI2Kog2YXZhNmBINmB2KfYqtmI2LHYqdif"),
                Lines(B(""), B("2KfYt9io2Lkg2YHYp9iq2YjYsdipINio2LHZhdis2YrYp9iqINix2YLZhSAxOA==")),
                B("2YrYsdiz2YQg2YbYs9iu2Kkg2KfZhNmB2KfYqtmI2LHYqSDYp9mE2LHYs9mF2YrYqSDYrdiz2Kgg2KrYrti32YrYtyDYp9mE2K/Zgdiq2LEu"),
                B(""))

        AddItem(items,
                B(""),
                B("2YXYqtmJINmK2LHYs9mEINin2YTYqNmI2Kog2YXZhNmBINil2YrYtdin2YTYnw=="),
                Lines(B("2KfYt9io2Lkg2KXZiti12KfZhCDZgtio2LYg2LHZgtmFIDU="), B("")),
                B(""),
                B("2KXYsNinINmE2YUg2YrYrNivINin2YTYpdmK2LXYp9mEINmK2K7YqNix2YMg2KjYsdiz2KfZhNipINmI2KfYttit2Kku"))

        AddItem(items,
                B(""),
                B("2YXYqtmJINiq2LjZh9ixINij2LLYsdin2LEg2KfYrtiq2YrYp9ix2J8="),
                Lines(B(""), B("2KrZgtix2YrYsSDYpdmK2LXYp9mE2KfYqiDYp9mE2YLYqNi2"), B("2KrZgtin2LHZitixINin2YTZhdiu2LLZiNmG")),
                B("2YrYudix2LYg2KfZhNio2YjYqiDYo9iy2LHYp9ix2YvYpyDYudmG2K8g2YjYrNmI2K8g2KPZg9ir2LEg2YXZhiDYrdiz2KfYqCDYo9mIINiv2YHYqtixINij2Ygg2YXYs9in2LEg2KrZgtix2YrYsS4="),
                B(""))

        AddItem(items,
                B(""),
                B("2YXYqtmJINiq2LjZh9ixINij2LLYsdin2LEg2KrYo9mD2YrYr9if"),
                Lines(B("2KPZhti02KYg2KXZiti12KfZhCDZgtio2LY="), B("2LPYrNmEINmC2YrYrw=="), B("2KfYrdmB2Lgg2YHYp9iq2YjYsdip")),
                B(""),
                B("2YTYpyDZitiq2YUg2KfZhNit2YHYuCDZgtio2YQg2KfZhNi22LrYtyDYudmE2Ykg2KrYo9mD2YrYry4="))

        AddItem(items,
                B(""),
                B("2YXYpyDZhdi52YbZiSDZhNinINiq2YjYrNivINmG2KrYp9im2KzYnw=="),
                Lines(B("2KrZgtix2YrYsSDZgdmI2KfYqtmK2LEg2YHYqtix2Kkg2YHYp9ix2LrYqQ=="), B("")),
                B("2YrYudmG2Yog2KPZhiDYp9mE2YHZhNin2KrYsSDYtdit2YrYrdipINmE2YPZhiDZhNinINiq2YjYrNivINio2YrYp9mG2KfYqiDZhdi32KfYqNmC2Kku"),
                B("2KzYsdmR2Kgg2KrZiNiz2YrYuSDYp9mE2YHYqtix2Kkg2KPZiCDYqti62YrZitixINin2YTYr9mB2KrYsS4="))

        AddItem(items,
                B(""),
                B("2YXYpyDZhdi52YbZiSDYp9mE2LfZhNioINi62YrYsSDZiNin2LbYrdif"),
                Lines(B("2YHZiNin2KrZitix"), B(""), B("")),
                B("2YrYt9mE2Kgg2KfZhNio2YjYqiDZhdi52YTZiNmF2KfYqiDZhtin2YLYtdipINmF2KvZhCDYp9mE2K3Ys9in2Kgg2KPZiCDYp9mE2K/Zgdiq2LEg2KPZiCDYp9mE2YHYqtix2Kku"),
                B(""))

        AddItem(items,
                B(""),
                B("2YfZhCDYp9mE2LHYr9mI2K8g2KfZhNmG2YfYp9im2YrYqSDYqtmD2YjZhiDYqNin2YTYudix2KjZitip2J8="),
                Lines(B("2KPZiiDYqtmC2LHZitix"), B("2KPZiiDYt9io2KfYudip"), B("2KPZiiDYsdiz2KfZhNipINiu2LfYow==")),
                B("2KrYuNmH2LEg2KfZhNi52YbYp9mI2YrZhiDZiNin2YTYsdiz2KfYptmEINmI2KfZhNij2LLYsdin2LEg2KjYp9mE2LnYsdio2YrYqS4="),
                B("2KXYsNinINi42YfYsSDZhti1INi62YrYsSDZiNin2LbYrSDYo9ix2LPZhCDZhdir2KfZhCDYp9mE2LHYs9in2YTYqSDZhNmE2YXYsdin2KzYudipLg=="))

        ' Starts a run of items that share one section literal, running through the item at 355.
        ' As with the earlier group, the grouping comes only from repeated identical text.
        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2YHYqtitINmC2KfYptmF2Kkg2KrZgtin2LHZitixINin2YTZhdio2YrYudin2KrYnw=="),
                Lines(B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Ko="), B("2KrZgtix2YrYsSDYp9mE2YXYqNmK2LnYp9iq"), B("")),
                B("2YrYudix2LYg2KfZhNio2YjYqiDYrtmK2KfYsdin2Kog2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitixLg=="),
                B("2KfYrtiq2LEg2KfZhNiq2YLYsdmK2LEg2KvZhSDYo9mD2YXZhCDYp9mE2YHZhNin2KrYsSDYqNin2YTYo9iy2LHYp9ixLg=="))

        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LfZhNioINit2LHZg9ipINmB2YjYp9iq2YrYsSDYp9mE2YXYqNmK2LnYp9iq2J8="),
                Lines(B(""), B("2K3YsdmD2Kkg2YHZiNin2KrZitixINin2YTZhdio2YrYudin2Kog2LTZh9ixIDQ=")),
                B(""),
                B("2YLYryDZiti32YTYqCDYp9iu2KrZitin2LEg2YbZiNi5INij2Ygg2K/Zgdiq2LEg2KfZhNmB2KfYqtmI2LHYqS4="))

        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LfZhNioINmB2YjYp9iq2YrYsSDYp9mE2YXYtNiq2LHZitin2KrYnw=="),
                Lines(B(""), B("2K3YsdmD2Kkg2KfZhNmF2LTYqtix2YrYp9iqINin2YTZitmI2YU=")),
                B("2YrYudix2LYg2KrZgtix2YrYsSDYrdix2YPYqSDZgdmI2KfYqtmK2LEg2KfZhNmF2LTYqtix2YrYp9iqLg=="),
                B("2YrZhdmD2YYg2KXYttin2YHYqSDZgdiq2LHYqSDYo9mIINit2LPYp9ioINij2Ygg2K/Zgdiq2LEu"))

        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LfZhNioINin2YTZhdix2K/ZiNiv2KfYqtif"),
                Lines(B("2KrZgtix2YrYsSDZhdix2K/ZiNiv2KfYqiDYp9mE2YXYqNmK2LnYp9iq"), B("2KrZgtix2YrYsSDZhdix2K/ZiNiv2KfYqiDYp9mE2YXYtNiq2LHZitin2Kog2LTZh9ixIDQ=")),
                B("2YrZgdmE2KrYsSDYp9mE2KrZgtix2YrYsSDYudmE2Ykg2YbZiNi5INin2YTZhdix2K/ZiNiv2KfYqiDYp9mE2YXYt9mE2YjYqC4="),
                B("2KXYsNinINiq2LnYr9iv2Kog2KfZhNiv2YHYp9iq2LEg2LPZiti32YTYqCDYp9mE2KfYrtiq2YrYp9ixLg=="))

        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B(""),
                Lines(B("2KrZgtix2YrYsSDYp9mE2YHZiNin2KrZitixINin2YTZhdi52YTZgtip"), B("")),
                B(""),
                B(""))

        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B(""),
                Lines(B("2KrZgtix2YrYsSDYp9mE2YHZiNin2KrZitixINin2YTZhdit2LDZiNmB2Kk="), B("")),
                B("2YrYudix2LYg2KfZhNmB2YjYp9iq2YrYsSDYp9mE2YXYrdiw2YjZgdipINil2LDYpyDZg9in2YbYqiDYp9mE2LXZhNin2K3ZitipINiq2LPZhditLg=="),
                B(""))

        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LfZhNioINil2KzZhdin2YTZiiDYp9mE2YXYqNmK2LnYp9iq2J8="),
                Lines(B("2KXYrNmF2KfZhNmKINin2YTZhdio2YrYudin2Kog2LTZh9ixIDQ="), B("2YXYqNmK2LnYp9iqINin2YTZitmI2YU=")),
                B("2YrYsdiz2YQg2YLZitmF2Kkg2KXYrNmF2KfZhNmK2Kkg2YXYrtiq2LXYsdipINij2Ygg2KrZgtix2YrYsdmL2Kcg2K3Ys9ioINi12YrYutipINin2YTYt9mE2Kgu"),
                B(""))

        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B(""),
                Lines(B("2YXYqNmK2LnYp9iqINin2YTYs9mI2YrYrdmE2Yog2LTZh9ixIDQ="), B("")),
                B("2YrYrdmEINin2YTYrdiz2KfYqCDYq9mFINmK2LnYsdi2INin2YTZhdio2YrYudin2Kog2KfZhNiu2KfYtdipINio2Ycu"),
                B("2LnZhtivINiq2LTYp9io2Ycg2KfZhNij2LPZhdin2KEg2LPYqti42YfYsSDYp9iu2KrZitin2LHYp9iqLg=="))

        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LfZhNioINmF2KjZiti52KfYqiDYtdmG2YHYnw=="),
                Lines(B(""), B("2KrZgtix2YrYsSDZhdio2YrYudin2Kog2LTYp9i02Kk=")),
                B("2YrYudix2LYg2K3YsdmD2Kkg2KPZiCDYqtmB2KfYtdmK2YQg2YXYqNmK2LnYp9iqINin2YTYtdmG2YEu"),
                B("2YLYryDZiti32YTYqCDYp9iu2KrZitin2LEg2KfZhNi12YbZgSDYpdiw2Kcg2YPYp9mG2Kog2KfZhNmG2KrYp9im2Kwg2YXYqti52K/Yr9ipLg=="))

        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LfZhNioINij2LHYqNin2K0g2YHZiNin2KrZitixINin2YTZhdio2YrYudin2KrYnw=="),
                Lines(B("2KrZgtix2YrYsSDYo9ix2KjYp9itINmB2YjYp9iq2YrYsSDYp9mE2YXYqNmK2LnYp9iqINi02YfYsSA0"), B("2KPYsdio2KfYrSDYp9mE2YXYqNmK2LnYp9iqINin2YTZitmI2YU=")),
                B("2YrYsdiz2YQg2KrZgtix2YrYsSDYo9ix2KjYp9itINit2LPYqCDYp9mE2YHZiNin2KrZitixINin2YTZhdiq2KfYrdipLg=="),
                B("2YrYudiq2YXYryDYudmE2Ykg2KjZitin2YbYp9iqINin2YTYqtmD2YTZgdipINin2YTZhdiz2KzZhNipINmB2Yog2KfZhNmG2LjYp9mFLg=="))

        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LfZhNioINmB2YjYp9iq2YrYsSDYrdis2LIg2KPZiCDZhtmC2YQg2KPZiCDYqti12YbZiti52J8="),
                Lines(B(""), B(""), B("")),
                B("2YrYudix2LYg2KPZhtmI2KfYuSDYp9mE2YHZiNin2KrZitixINin2YTZhdiv2LnZiNmF2Kkg2LnZhtivINmI2KzZiNivINiv2YHYp9iq2LEg2YTZh9inLg=="),
                B("2YLYryDYqtiu2KrZhNmBINin2YTYo9iz2YXYp9ihINit2LPYqCDYpdi52K/Yp9iv2KfYqiDYp9mE2YbYuNin2YUu"))

        ' Last item of the run that began at 278. The item at 362 opens a new run with its own
        ' literal.
        AddItem(items,
                B("2KrZgtin2LHZitixINin2YTZhdio2YrYudin2Kog2YjYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LbZitmCINin2YTYqtmC2LHZitixINio2YXYsdmD2LIg2KrZg9mE2YHYqdif"),
                Lines(B("2YHZiNin2KrZitixINin2YTZhdio2YrYudin2Kog2YXYsdmD2LIg2KrZg9mE2YHYqSDYp9mE2KXYr9in2LHYqQ=="), B("")),
                B(""),
                B("2KXYsNinINmD2KfZhiDYp9mE2KfYs9mFINi62YrYsSDZiNin2LbYrSDYs9mK2LfZhNioINin2K7YqtmK2KfYsSDYp9mE2YXYsdmD2LIu"))

        ' Opens another group of items sharing one section literal, running through the item at
        ' 418. The first example part here is repeated verbatim as the only example of the item at
        ' 873.
        AddItem(items,
                B("2LfYqNin2LnYqSDYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LfYqNi5INmB2KfYqtmI2LHYqSDZiNin2K3Yr9ip2J8="),
                Lines(B("2KfYt9io2Lkg2YHYp9iq2YjYsdipINix2YLZhSAxOA=="), B(""), B("2KfYt9io2Lkg2YHYp9iq2YjYsdipINio2LHZhdis2YrYp9iqINix2YLZhSAxOA==")),
                B(""),
                B(""))

        AddItem(items,
                B("2LfYqNin2LnYqSDYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LfYqNi5INmB2KfYqtmI2LHYqSDZhdmGINiv2YHYqtixINmF2K3Yr9iv2J8="),
                Lines(B(""), B("2KfYt9io2Lkg2YHYp9iq2YjYsdipINiv2YHYqtixIDIg2LHZgtmFIDE4")),
                B("2YrYs9iq2K7Yr9mFINin2YTYr9mB2KrYsSDZiNin2YTYsdmC2YUg2YXYqNin2LTYsdipINi52YbYryDYqtmI2YHYsSDYp9mE2LXZhNin2K3ZitipLg=="),
                B("2YfYsNmHINij2LPYsdi5INi12YrYutipINmE2YTYt9io2KfYudipINin2YTZhdmB2LHYr9ipLg=="))

        AddItem(items,
                B("2LfYqNin2LnYqSDYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2LfYqNi5INis2YXZiti5INmB2YjYp9iq2YrYsSDYrdiz2KfYqNif"),
                Lines(B("2KfYt9io2Lkg2YHZiNin2KrZitixINin2YTYs9mI2YrYrdmE2Yo="), B("")),
                B("2YrZgdiq2K0g2K3ZiNin2LEg2KfYrtiq2YrYp9ixINin2YTYrdiz2KfYqCDZiNin2YTYr9mB2KfYqtixINmI2KfZhNmB2KrYsdipINir2YUg2YrYsdiz2YQg2YXZhNmB2YvYpyDZhNmD2YQg2YHYp9iq2YjYsdipLg=="),
                B("2KXYsNinINmD2KfZhtiqINin2YTZhtiq2KfYptisINmD2KvZitix2Kkg2YrYt9mE2Kgg2KrYttmK2YrZgiDYp9mE2YHYqtix2Kku"))

        AddItem(items,
                B("2LfYqNin2LnYqSDYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2K7Yqtin2LEg2KPZg9ir2LEg2YXZhiDYr9mB2KrYsSDZhNmE2LfYqNin2LnYqdif"),
                Lines(B("2KfYt9io2Lkg2YHZiNin2KrZitixINmF2K3Zhdiv"), B("2KfYrtiq2LEg2K/Zgdin2KrYsSDYp9mE2YXYqNmK2LnYp9iq"), B("")),
                B(""),
                B(""))

        AddItem(items,
                B("2LfYqNin2LnYqSDYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2K3Yr9ivINmB2KrYsdipINin2YTYt9io2KfYudipINio2KfZhNiq2KfYsdmK2K7Ynw=="),
                Lines(B("2KfYt9io2Lkg2YHZiNin2KrZitixINmF2K3ZhdivINi02YfYsSA0"), B("")),
                B(""),
                B(""))

        AddItem(items,
                B("2LfYqNin2LnYqSDYp9mE2YHZiNin2KrZitix"),
                B("2YPZitmBINij2K3Yr9ivINmB2KrYsdipINin2YTYt9io2KfYudipINio2KfZhNij2LHZgtin2YXYnw=="),
                Lines(B("2KfYt9io2Lkg2YHZiNin2KrZitixINmF2K3ZhdivINmF2YYg2YHYp9iq2YjYsdipIDEwINil2YTZiSDZgdin2KrZiNix2KkgMjA="), B("")),
                B(""),
                B("2YTYpyDYqtit2KrYp9isINiq2KfYsdmK2K7Zi9inINil2LDYpyDYp9iu2KrYsdiqINmG2LfYp9mCINij2LHZgtin2YUg2YjYp9i22K0u"))

        AddItem(items,
                B("2LfYqNin2LnYqSDYp9mE2YHZiNin2KrZitix"),
                B(""),
                Lines(B("2KfYt9io2Lkg2YHZiNin2KrZitixINmF2K3Zhdiv"), B("2KfYt9io2Lkg2YHZiNin2KrZitixINin2YTYtNix2YPYqQ==")),
                B("2YrYudix2LYg2KfZhNio2YjYqiDYrdiz2KfYqNin2Kog2YXZgtiq2LHYrdipINmE2KrYrtiq2KfYsSDYp9mE2LXYrdmK2K0u"),
                B("2KjYudivINin2YTYp9iu2KrZitin2LEg2YrZg9mF2YQg2YbZgdizINi32YTYqCDYp9mE2LfYqNin2LnYqS4="))

        AddItem(items,
                B("2LfYqNin2LnYqSDYp9mE2YHZiNin2KrZitix"),
                B(""),
                Lines(B("2KfYt9io2Lkg2YHZiNin2KrZitixINmF2K3ZhdivINi02YfYsSDZgtiv2YrZhQ=="), B("2KfYt9io2Lkg2YHZiNin2KrZitixINit2LPYp9ioINio2YTYpyDYrdix2YPYqQ==")),
                B(""),
                B("2LrZitmR2LEg2KfZhNmB2KrYsdipINij2Ygg2KfZhNiv2YHYp9iq2LEg2KPZiCDYp9mE2K3Ys9in2Kgu"))

        ' Lines with a single part returns that part unchanged with no separator added, so this
        ' examples cell is one line.
        AddItem(items,
                B("2LfYqNin2LnYqSDYp9mE2YHZiNin2KrZitix"),
                B("2YfZhCDZitis2YXYuSDZg9mEINin2YTZgdmI2KfYqtmK2LEg2YHZiiDZhdmE2YEg2YjYp9it2K/Ynw=="),
                Lines(B("")),
                B("2YrYsdiz2YQg2KfZhNio2YjYqiDZhdmE2YHZi9inINmF2YbZgdi12YTZi9inINmE2YPZhCDZgdin2KrZiNix2Kku"),
                B("2YfYsNinINmK2K3Yp9mB2Lgg2LnZhNmJINi02YPZhCDYp9mE2YHYp9iq2YjYsdipINin2YTYsdiz2YXZii4="))

        ' Section text changes again here. Nothing re-sorts the list, so rows with different
        ' sections simply follow each other in written order.
        AddItem(items,
                B(""),
                B("2YPZitmBINij2YHYqtitINiq2YLYp9ix2YrYsSDYp9mE2YXYrtiy2YjZhtif"),
                Lines(B("2KrZgtin2LHZitixINin2YTZhdiu2LLZiNmG"), B("2KrZgtix2YrYsSDYp9mE2YXYrtiy2YjZhg==")),
                B(""),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINiq2YLYsdmK2LEg2YLZitmF2Kkg2KfZhNmF2K7YstmI2YbYnw=="),
                Lines(B("2KrZgtix2YrYsSDZgtmK2YXYqSDYp9mE2YXYrtiy2YjZhg=="), B("2KrZgtix2YrYsSDZgtmK2YXYqSDYp9mE2YXYrtiy2YjZhiDYrdiz2Kgg2LPYudixINin2YTYqtmD2YTZgdip")),
                B("2YrYsdiz2YQg2KrZgtix2YrYsdmL2Kcg2KrZgdi12YrZhNmK2YvYpyDYqNmC2YrZhdipINin2YTZhdiu2LLZiNmGINmI2KfZhNil2KzZhdin2YTZii4="),
                B("2KfZhNin2YHYqtix2KfYttmKINmH2Ygg2LPYudixINin2YTYqtmD2YTZgdipLg=="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LrZitixINij2LPYp9izINiz2LnYsSDZgtmK2YXYqSDYp9mE2YXYrtiy2YjZhtif"),
                Lines(B("2KrZgtix2YrYsSDZgtmK2YXYqSDYp9mE2YXYrtiy2YjZhiDYrdiz2Kgg2KfZhNiz2LnYsSDYp9mE2KPZiNmE"), B("2KrZgtix2YrYsSDZgtmK2YXYqSDYp9mE2YXYrtiy2YjZhiDYrdiz2Kgg2KfZhNiz2LnYsSDYp9mE2KvYp9mG2Yo="), B("")),
                B("2YrYudix2LYg2KfZhNmC2YrZhdipINit2LPYqCDYp9mE2LPYudixINin2YTZhdi32YTZiNioLg=="),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINmC2YrZhdipINin2YTZhdiu2LLZiNmGINmE2YXYrtiy2YbYnw=="),
                Lines(B("2KrZgtix2YrYsSDZgtmK2YXYqSDYp9mE2YXYrtiy2YjZhiDZhNmF2K7YstmGINin2YTYsdim2YrYs9mK"), B("")),
                B("2YrZgdmE2KrYsSDYp9mE2KrZgtix2YrYsSDYudmE2Ykg2KfZhNmF2K7YstmGINin2YTZhdi32YTZiNioLg=="),
                B("2KXYsNinINiq2LTYp9io2YfYqiDYp9mE2YXYrtin2LLZhiDYs9mK2LfZhNioINin2YTYp9iu2KrZitin2LEu"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINit2LHZg9ipINin2YTZhdiu2LLZiNmG2J8="),
                Lines(B(""), B("2KrZgtix2YrYsSDYrdix2YPYqSDYp9mE2YXYrtiy2YjZhg==")),
                B("2YrYsdiz2YQg2KrZgtix2YrYsSDYrdix2YPYqSDYudin2YUg2YTZhNmF2K7YstmI2YYu"),
                B("2YrZhdmD2YYg2KXYttin2YHYqSDZhdiu2LLZhiDYo9mIINi12YbZgSDYo9mIINmB2KrYsdipLg=="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINit2LHZg9ipINi12YbZgdif"),
                Lines(B(""), B("")),
                B("2YrYsdiz2YQg2K3YsdmD2Kkg2KfZhNi12YbZgSDYqNin2YTYqtmB2KfYtdmK2YQu"),
                B("2KXYsNinINmD2KfZhiDYp9mE2LXZhtmBINi62YrYsSDZiNin2LbYrSDZiti52LHYtiDYp9iu2KrZitin2LHYp9iqLg=="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINix2LXZitivINi12YbZgdif"),
                Lines(B(""), B("")),
                B("2YrYsdiz2YQg2KfZhNix2LXZitivINin2YTYrdin2YTZiiDYo9mIINiq2YLYsdmK2LEg2LHYtdmK2K8g2K3Ys9ioINin2YTYt9mE2Kgu"),
                B("2YrZhdmD2YYg2KXYttin2YHYqSDZhdiu2LLZhiDZhNiq2K3Yr9mK2K8g2KfZhNix2LXZitivLg=="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINiz2LnYsSDYtdmG2YHYnw=="),
                Lines(B("2LPYudixINi12YbZgSDZhNin2KjYqtmI2Kg="), B("")),
                B(""),
                B("2KfZhNiz2LnYsSDZgtivINmK2K7YqtmE2YEg2K3Ys9ioINin2YTYudmF2YTYqSDZiNin2YTYpdi52K/Yp9iv2KfYqi4="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINin2YTYo9i12YbYp9mBINin2YTYsdin2YPYr9ip2J8="),
                Lines(B(""), B("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgSDYp9mE2LHYp9mD2K/YqSDYtNmH2LEgNA==")),
                B("2YrYsdiz2YQg2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgSDYp9mE2KrZiiDZhNmFINiq2KrYrdix2YMg2KPZiCDYqNi32YrYptipINin2YTYrdix2YPYqS4="),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINin2YTYo9mC2YQg2YXYqNmK2LnZi9in2J8="),
                Lines(B("2KfZhNij2YLZhCDZhdio2YrYudmL2Kcg2LTZh9ixIDQ="), B("")),
                B("2YrYsdiq2Kgg2KfZhNij2LXZhtin2YEg2K3Ys9ioINij2YLZhCDZg9mF2YrYqSDZhdio2KfYudipLg=="),
                B("2YrZhdmD2YYg2KfYs9iq2K7Yr9in2YXZhyDZhNmF2LHYp9is2LnYqSDYp9mE2YXYrtiy2YjZhiDYp9mE2KjYt9mK2KEu"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINin2YTYo9mD2KvYsSDZhdio2YrYudmL2KfYnw=="),
                Lines(B(""), B("2KrZgtix2YrYsSDYp9mE2KPYtdmG2KfZgSDYp9mE2KPZg9ir2LEg2YXYqNmK2LnZi9in")),
                B(""),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINin2YTYo9i12YbYp9mBINio2K/ZiNmGINmF2KjZiti52KfYqtif"),
                Lines(B("2KfZhNij2LXZhtin2YEg2KjYr9mI2YYg2YXYqNmK2LnYp9iqINi02YfYsSA0"), B("2KfZhNij2LXZhtin2YEg2KfZhNiq2Yog2YTZhSDYqtio2Lk=")),
                B("2YrYudix2LYg2KPYtdmG2KfZgdmL2Kcg2YTZhSDYqtiz2KzZhCDZhdio2YrYudin2Kog2YHZiiDYp9mE2YHYqtix2Kku"),
                B("2YLYryDYqti42YfYsSDYo9i12YbYp9mBINis2K/Zitiv2Kkg2KPZiCDYsdin2YPYr9ipLg=="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINin2YTYo9ix2LXYr9ipINin2YTYs9in2YTYqNip2J8="),
                Lines(B("2KrZgtix2YrYsSDYp9mE2KPYsdi12K/YqSDYp9mE2LPYp9mE2KjYqQ=="), B("2KfZhNij2LXZhtin2YEg2LDYp9iqINin2YTYsdi12YrYryDYp9mE2LPYp9mE2Kg=")),
                B("2YrYudix2LYg2KfZhNij2LXZhtin2YEg2KfZhNiq2Yog2LHYtdmK2K/Zh9inINij2YLZhCDZhdmGINi12YHYsS4="),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINin2YTYo9i12YbYp9mBINi52YbYryDYrdivINin2YTYt9mE2KjYnw=="),
                Lines(B("2KfZhNij2LXZhtin2YEg2LnZhtivINit2K8g2KfZhNi32YTYqA=="), B("2KrZgtix2YrYsSDYrdivINin2YTYt9mE2Kg=")),
                B("2YrYudix2LYg2KfZhNij2LXZhtin2YEg2KfZhNiq2Yog2YjYtdmE2Kog2KPZiCDYp9mC2KrYsdio2Kog2YXZhiDYrdivINin2YTYt9mE2Kgu"),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINiq2LXZhtmK2YEg2KPZiCDZhdis2YXZiNi52KnYnw=="),
                Lines(B(""), B("2YLZitmF2Kkg2KfZhNmF2K7YstmI2YYg2YTYqti12YbZitmBINi02KfYtNin2Ko=")),
                B(""),
                B(""))

        ' Begins a group of items sharing one section literal that runs through the item at 593.
        AddItem(items,
                B("2KfZhNil2YrYtdin2YTYp9iq"),
                B("2YPZitmBINij2YHYqtitINiq2YLYp9ix2YrYsSDYp9mE2KXZiti12KfZhNin2KrYnw=="),
                Lines(B("2KrZgtin2LHZitixINin2YTYpdmK2LXYp9mE2KfYqg=="), B("2KrZgtix2YrYsSDYp9mE2KXZiti12KfZhNin2Ko=")),
                B("2YrYudix2LYg2KfZhNio2YjYqiDYrtmK2KfYsdin2Kog2K3YsdmD2Kkg2KfZhNil2YrYtdin2YTYp9iqLg=="),
                B(""))

        AddItem(items,
                B("2KfZhNil2YrYtdin2YTYp9iq"),
                B("2YPZitmBINij2LfZhNioINit2LHZg9ipINin2YTYpdmK2LXYp9mE2KfYqtif"),
                Lines(B("2KrZgtix2YrYsSDYrdix2YPYqSDYp9mE2KXZiti12KfZhNin2Ko="), B("")),
                B("2YrYsdiz2YQg2KrZgtix2YrYsSDYrdix2YPYqSDYp9mE2KXZiti12KfZhNin2Kog2K3Ys9ioINin2YTYr9mB2KrYsSDZiNin2YTZgdiq2LHYqS4="),
                B("2YLYryDZiti32YTYqCDYqtit2K/ZitivINiv2YHYqtixINin2YTYpdmK2LXYp9mE2KfYqiDYo9mI2YTZi9inLg=="))

        AddItem(items,
                B("2KfZhNil2YrYtdin2YTYp9iq"),
                B("2YPZitmBINij2LfZhNioINil2YrYtdin2YTYp9iqINin2YTZgtio2LbYnw=="),
                Lines(B("2KrZgtix2YrYsSDYpdmK2LXYp9mE2KfYqiDYp9mE2YLYqNi2"), B("")),
                B("2YrZgdmE2KrYsSDYp9mE2KrZgtix2YrYsSDYudmE2Ykg2K/Zgdin2KrYsSDYo9mIINmG2YjYuSDYp9mE2YLYqNi2Lg=="),
                B("2KXYsNinINmE2YUg2YrYrdiv2K8g2K/Zgdiq2LHZi9inINmI2KfYttit2YvYpyDYs9mK2LnYsdi2INin2K7YqtmK2KfYsdin2Kou"))

        AddItem(items,
                B("2KfZhNil2YrYtdin2YTYp9iq"),
                B("2YPZitmBINij2LfZhNioINil2YrYtdin2YTYp9iqINin2YTYr9mB2LnYnw=="),
                Lines(B("2KrZgtix2YrYsSDYpdmK2LXYp9mE2KfYqiDYp9mE2K/Zgdi5"), B("")),
                B("2YrZgdmE2KrYsSDYp9mE2KrZgtix2YrYsSDYudmE2Ykg2K/Zgdin2KrYsSDYo9mIINmG2YjYuSDYp9mE2K/Zgdi5Lg=="),
                B("2YrZhdmD2YYg2KXYttin2YHYqSDYrdiz2KfYqCDYo9mIINmB2KrYsdipLg=="))

        AddItem(items,
                B("2KfZhNil2YrYtdin2YTYp9iq"),
                B("2YPZitmBINij2LfZhNioINil2YrYtdin2YTYp9iqINit2LPYp9ioINmF2LnZitmG2J8="),
                Lines(B("2KXZiti12KfZhNin2Kog2YLYqNi2INin2YTYs9mI2YrYrdmE2Yo="), B("")),
                B("2YrYrdmEINin2YTYrdiz2KfYqCDYq9mFINmK2LnYsdi2INiq2YLYsdmK2LEg2KfZhNil2YrYtdin2YTYp9iqINin2YTZhdi32KfYqNmC2Kku"),
                B("2YTYpyDZitio2K/YoyDYpdmG2LTYp9ihINil2YrYtdin2YQg2KXZhNinINil2LDYpyDZg9iq2KjYqiDZgdi52YQg2KXZhti02KfYoSDZiNin2LbYrS4="))

        AddItem(items,
                B("2KfZhNil2YrYtdin2YTYp9iq"),
                B("2YPZitmBINij2K3Yr9ivINiv2YHYqtixINin2YTYpdmK2LXYp9mE2KfYqtif"),
                Lines(B("2KXZiti12KfZhNin2Kog2YLYqNi2INiv2YHYqtixINix2YLZhSAx"), B("2KrZgtix2YrYsSDYp9mE2KXZiti12KfZhNin2Kog2K/Zgdiq2LEg2LHZgtmFIDM=")),
                B("2YrYs9iq2K7Yr9mFINin2YTYr9mB2KrYsSDYp9mE2YXYrdiv2K8g2YXYqNin2LTYsdipLg=="),
                B("2KfYrtiq2YrYp9ixINin2YTYr9mB2KrYsSDZhdmH2YUg2YTYo9mGINix2YLZhSDYp9mE2KXZiti12KfZhCDZgtivINmK2KrZg9ix2LEu"))

        AddItem(items,
                B("2KfZhNil2YrYtdin2YTYp9iq"),
                B("2YPZitmBINij2K3Yr9ivINij2LHZgtin2YUg2KfZhNil2YrYtdin2YTYp9iq2J8="),
                Lines(B("2KrZgtix2YrYsSDYp9mE2KXZiti12KfZhNin2Kog2YXZhiDYsdmC2YUgMTAg2KXZhNmJIDIw"), B("2KXZiti12KfZhNin2Kog2YLYqNi2INmF2YYgNSDYpdmE2YkgMTU=")),
                B("2YrZgdmE2KrYsSDYp9mE2KrZgtix2YrYsSDYqNmG2LfYp9mCINin2YTYo9ix2YLYp9mFLg=="),
                B("2KfYs9iq2K7Yr9mF2Ycg2LnZhtivINmF2LHYp9is2LnYqSDYr9mB2KrYsSDZhdit2K/Yry4="))

        AddItem(items,
                B("2KfZhNil2YrYtdin2YTYp9iq"),
                B("2YPZitmBINij2LfZhNioINin2YTYpdmK2LXYp9mE2KfYqiDYp9mE2YXYrdiw2YjZgdip2J8="),
                Lines(B(""), B("2KXZiti12KfZhNin2Kog2YLYqNi2INmF2K3YsNmI2YHYqSDYtNmH2LEgNA==")),
                B(""),
                B(""))

        AddItem(items,
                B("2KfZhNil2YrYtdin2YTYp9iq"),
                B("2YPZitmBINij2LfZhNioINin2YTYpdmK2LXYp9mE2KfYqiDYp9mE2YXYudmE2YLYqdif"),
                Lines(B(""), B("")),
                B("2YrYudix2LYg2KfZhNil2YrYtdin2YTYp9iqINin2YTZhdi52YTZgtipINij2Ygg2LrZitixINin2YTZhdi52KrZhdiv2Kku"),
                B(""))

        ' Closes the group started at 530; the next item uses a different section literal.
        AddItem(items,
                B("2KfZhNil2YrYtdin2YTYp9iq"),
                B("2YPZitmBINij2LfYqNi5INil2YrYtdin2YTZi9in2J8="),
                Lines(B(""), B("")),
                B(""),
                B("2KXYsNinINmD2KfZhiDYp9mE2LHZgtmFINi62YrYsSDZg9in2YEg2LPZiti32YTYqCDYp9mE2K/Zgdiq2LEu"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2YHYqtitINiq2YLYp9ix2YrYsSDYp9mE2YLZitmI2K/Ynw=="),
                Lines(B("2KrZgtin2LHZitixINin2YTZgtmK2YjYrw=="), B("2KrZgtix2YrYsSDYp9mE2YLZitmI2K8=")),
                B(""),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINit2LHZg9ipINin2YTZgtmK2YjYryDYp9mE2YrZiNmF2YrYqdif"),
                Lines(B(""), B("2K3YsdmD2Kkg2KfZhNmC2YrZiNivINin2YTZitmI2YXZitipINi02YfYsSA0")),
                B(""),
                B("2KfZhNin2YHYqtix2KfYttmKINmK2LPYqtio2LnYryDYp9mE2YXYrdiw2YjZgSDZiNin2YTZhdi52YTZgi4="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINin2YTYrdix2YPYqSDYp9mE2YXYrNmF2LnYqdif"),
                Lines(B(""), B("2KfZhNit2LHZg9ipINin2YTZhdis2YXYudipINi02YfYsSA0")),
                B("2YrYsdiz2YQg2KrZgtix2YrYsdmL2Kcg2YXYrNmF2LnZi9inINit2LPYqCDYp9mE2K3Ys9in2Kgu"),
                B("2YrYudix2LYg2KXYrNmF2KfZhNmKINin2YTZhdiv2YrZhiDZiNin2YTYr9in2KbZhiDZiNi12KfZgdmKINin2YTYrdix2YPYqS4="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINmC2YrZiNivINiv2YHYqtixINmF2K3Yr9iv2J8="),
                Lines(B(""), B("")),
                B("2YrZgdmE2KrYsSDYp9mE2KrZgtix2YrYsSDYudmE2Ykg2KfZhNiv2YHYqtixINin2YTZhdi32YTZiNioLg=="),
                B("2KfYrtiq2YrYp9ixINin2YTYr9mB2KrYsSDYp9iu2KrZitin2LHZiiDZhNmD2YbZhyDZitiz2KfYudivINmB2Yog2KfZhNiq2LbZitmK2YIu"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINmC2YrZiNivINit2LPYp9io2J8="),
                Lines(B(""), B("")),
                B("2YrZgdmE2KrYsSDYp9mE2KrZgtix2YrYsSDYudmE2Ykg2KfZhNit2LPYp9ioINin2YTZhdi32YTZiNioLg=="),
                B("2LnZhtivINin2YTYutmF2YjYtiDZiti52LHYtiDYp9iu2KrZitin2LHYp9iqINin2YTYrdiz2KfYqC4="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINmC2YrZiNivINi52YXZhNip2J8="),
                Lines(B(""), B("2YLZitmI2K8g2YrZiNmF2YrYqSDYudmF2YTYqSDYp9mE2YrZiNix2Yg=")),
                B(""),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINin2YTZgtmK2YjYryDYp9mE2YXYudmE2YLYqdif"),
                Lines(B("2K3YsdmD2Kkg2KfZhNmC2YrZiNivINin2YTZitmI2YXZitipINin2YTZhdi52YTZgtip"), B("")),
                B("2YrYudix2LYg2KfZhNmC2YrZiNivINin2YTZhdi52YTZgtipINmB2YLYty4="),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINin2YTZgtmK2YjYryDYp9mE2YXYrdiw2YjZgdip2J8="),
                Lines(B("2K3YsdmD2Kkg2KfZhNmC2YrZiNivINin2YTZitmI2YXZitipINin2YTZhdit2LDZiNmB2Kk="), B("")),
                B(""),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINmD2LTZgSDYrdiz2KfYqNif"),
                Lines(B("2YPYtNmBINit2LPYp9ioINin2YTYs9mI2YrYrdmE2Yo="), B("")),
                B("2YrYsdiz2YQg2YPYtNmBINit2LPYp9ioINiq2YHYtdmK2YTZiiDYqNin2YTYsdi12YrYryDZiNin2YTYrdix2YPYqS4="),
                B("2KXYsNinINiw2YPYsdiqINmB2KrYsdipINmK2LnYsdi2INix2LXZitiv2YvYpyDYp9mB2KrYqtin2K3ZitmL2Kcg2LnZhtivINiq2YjZgdix2Ycu"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINix2LXZitivINit2LPYp9io2J8="),
                Lines(B(""), B("2YPZhSDYsdi12YrYryDYp9mE2K7YstmK2YbYqQ==")),
                B("2YrYsdiz2YQg2KfZhNix2LXZitivINin2YTZhdiu2KrYtdixINmE2YTYrdiz2KfYqC4="),
                B("2KXYsNinINin2YTYp9iz2YUg2LrZitixINmI2KfYttitINmK2LnYsdi2INin2K7YqtmK2KfYsdin2Kou"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINmF2YrYstin2YYg2KfZhNmF2LHYp9is2LnYqdif"),
                Lines(B("2YXZitiy2KfZhiDYp9mE2YXYsdin2KzYudip"), B("2KrZgtix2YrYsSDZhdmK2LLYp9mGINin2YTZhdix2KfYrNi52Kkg2LTZh9ixIDQ=")),
                B("2YrYsdiz2YQg2KrZgtix2YrYsSDZhdmK2LLYp9mGINin2YTZhdix2KfYrNi52Kkg2K3Ys9ioINin2YTZhtmI2Lkg2YjYp9mE2YHYqtix2Kku"),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINin2YTYrdiz2KfYqNin2Kog2LrZitixINin2YTZhti02LfYqdif"),
                Lines(B(""), B("")),
                B("2YrYudix2LYg2K3Ys9in2KjYp9iqINio2YTYpyDYrdix2YPYqSDYrdiz2Kgg2KfZhNmB2KrYsdipINij2Ygg2KfZhNi02LHZiNi3Lg=="),
                B("2YXZgdmK2K8g2YTYqtmG2LjZitmBINiv2YTZitmEINin2YTYrdiz2KfYqNin2Kou"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2YbYtNimINmB2KfYqtmI2LHYqdif"),
                Lines(B(""), B("2LPYrNmEINmB2KfYqtmI2LHYqSDZhdio2YrYudin2Ko=")),
                B(""),
                B("2YTZhiDZitit2YHYuCDYp9mE2YHYp9iq2YjYsdipINmC2KjZhCDYqtij2YPZitivINin2YTYrdmB2Lgu"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LHYs9mEINij2LXZhtin2YEg2KfZhNmB2KfYqtmI2LHYqdif"),
                Lines(B(""), B("2YTYp9io2KrZiNioINi52K/YryAxINiz2LnYsSAzMDAw")),
                B(""),
                B("2KfZg9iq2Kgg2YPZhCDYtdmG2YEg2YHZiiDYs9i32LEg2LnZhtivINiq2LnYr9ivINin2YTYo9i12YbYp9mBLg=="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2YbYtNimINil2YrYtdin2YQg2YLYqNi22J8="),
                Lines(B("2KPZhti02KYg2KXZiti12KfZhCDZgtio2LYg2YXZhiDZhdit2YXYryDYqNmC2YrZhdipIDUwMA=="), B("2LPYrNmEINmC2KjYtiDZhdmGINin2YTYs9mI2YrYrdmE2YogMTAwMA==")),
                B("2YrYudix2LYg2YXYs9mI2K/YqSDYpdmK2LXYp9mEINmC2KjYtiDYq9mFINmK2LfZhNioINin2YTYqtij2YPZitivLg=="),
                B("2YrYrNioINmI2LbZiNitINin2YTYrdiz2KfYqCDZiNin2YTZgtmK2YXYqSDZiNin2YTYr9mB2KrYsSDYudmG2K8g2KfZhNit2KfYrNipLg=="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2YbYtNimINil2YrYtdin2YQg2K/Zgdi52J8="),
                Lines(B("2KPZhti02KYg2KXZiti12KfZhCDYr9mB2Lkg2YTZhdit2YXYryDYqNmC2YrZhdipIDMwMA=="), B("2LPYrNmEINiv2YHYuSDZhNmE2YXZiNix2K8g2KPYrdmF2K8gNzAw")),
                B("2YrYudix2LYg2YXYs9mI2K/YqSDYpdmK2LXYp9mEINiv2YHYuSDYq9mFINmK2LfZhNioINin2YTYqtij2YPZitivLg=="),
                B("2YLYryDZiti32YTYqCDZhdix2YPYsiDYqtmD2YTZgdipINij2Ygg2K/Zgdiq2LEg2K3Ys9ioINil2LnYr9in2K/Yp9iqINin2YTZhti42KfZhS4="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2YbYtNimINmC2YrYryDZitmI2YXZitip2J8="),
                Lines(B("2LPYrNmEINmC2YrYryDZhdmGINin2YTYrtiy2YrZhtipINil2YTZiSDYp9mE2YXYtdix2YEg2KjZgtmK2YXYqSAxMDAw"), B("")),
                B(""),
                B("2YTYpyDZitiq2YUg2KrYsdit2YrZhCDYp9mE2YLZitivINio2K/ZiNmGINiq2KPZg9mK2K8u"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2YbZgdiwINis2LHYryDZhdiu2LLZiNmG2J8="),
                Lines(B("2KfYqNiv2KMg2KzYsdivINin2YTZhdiu2LLZiNmG"), B("2KzYsdivINmF2K7YstmGINin2YTYsdim2YrYs9mK")),
                B(""),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2KTZg9ivINin2YTYrdmB2LjYnw=="),
                Lines(B(""), B("2KfYtti62Lcg2KrYo9mD2YrYryDYpdmG2LTYp9ihINin2YTYrdiz2KfYqA=="), B("")),
                B(""),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2YTYutmKINmF2LPZiNiv2Kkg2K3Zgdi42J8="),
                Lines(B(""), B(""), B("")),
                B("2YrYrdiw2YEg2KfZhNio2YjYqiDYp9mE2YXYs9mI2K/YqSDZiNmE2Kcg2YrYrdmB2Lgg2LTZitim2YvYpy4="),
                B("2KjYudivINin2YTYpdmE2LrYp9ihINij2LHYs9mEINi32YTYqNmL2Kcg2KzYr9mK2K/Zi9inLg=="))

        AddItem(items,
                B(""),
                B("2YXYp9iw2Kcg2YTZiCDYp9mE2KjZitin2YbYp9iqINmG2KfZgti12KnYnw=="),
                Lines(B("2KPZhti02KYg2KXZiti12KfZhCDZgtio2LY="), B("")),
                B("2YrYs9ij2YQg2KfZhNio2YjYqiDYudmGINin2YTYrdiz2KfYqCDYo9mIINin2YTZgtmK2YXYqSDYo9mIINin2YTYr9mB2KrYsSDYo9mIINin2YTYo9i12YbYp9mBLg=="),
                B(""))

        AddItem(items,
                B(""),
                B("2YfZhCDZitmF2YPZhiDYpdmG2LTYp9ihINit2LPYp9ioINij2KvZhtin2KEg2KfZhNiq2LPZiNmK2KnYnw=="),
                Lines(B("2LPZiNmKINi52KzYsiDYp9mE2K7YstmK2YbYqQ=="), B("")),
                B("2YLYryDZitmC2KrYsditINin2YTYqNmI2Kog2KXZhti02KfYoSDYrdiz2KfYqCDZiNmK2LfZhNioINiq2KPZg9mK2K/Zi9inINmF2LPYqtmC2YTZi9inLg=="),
                B("2YTYpyDZitmG2LTYpiDYp9mE2K3Ys9in2Kgg2K/ZiNmGINiy2LEg2KrYo9mD2YrYryDZiNin2LbYrS4="))

        AddItem(items,
                B(""),
                B(""),
                Lines(B("2K3ZhNmEINit2LPYp9ioINin2YTYrtiy2YrZhtip"), B("")),
                B(""),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINmF2LfYp9io2YLYqSDYp9mE2YXYrtiy2YjZhiDZhdi5INin2YTYrdiz2KfYqNin2KrYnw=="),
                Lines(B("2YXYt9in2KjZgtipINin2YTZhdiu2LLZiNmGINmF2Lkg2KfZhNit2LPYp9io2KfYqg=="), B("2YHYsdmCINin2YTZhdiu2LLZiNmGINmI2KfZhNit2LPYp9io2KfYqg==")),
                B(""),
                B(""))

        AddItem(items,
                B(""),
                B(""),
                Lines(B(""), B("2LHYp9is2Lkg2YHZiNin2KrZitixINio2YTYpyDZgtmK2K8=")),
                B(""),
                B("2YLYryDZitmC2KrYsditINmF2LHYp9is2LnYqSDYp9mE2KfYudiq2YXYp9ivINij2Ygg2KfZhNil2LnYr9in2K/Yp9iqLg=="))

        AddItem(items,
                B(""),
                B(""),
                Lines(B("2K3ZhNmEINin2YTZhdio2YrYudin2Kog2LTZh9ixIDQ="), B("2LHYp9is2Lkg2KPYsdio2KfYrSDYp9mE2YXYqNmK2LnYp9iq")),
                B("2YrYudix2LYg2YXZhNiu2LXZi9inINij2Ygg2KrZgtix2YrYsdmL2Kcg2K3Ys9ioINin2YTYqNmK2KfZhtin2Kog2KfZhNmF2KrYp9it2Kku"),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINiq2K3ZhNmK2YQg2YXYrtiy2YjZhtif"),
                Lines(B("2K3ZhNmEINin2YTZhdiu2LLZiNmGINin2YTYsdin2YPYrw=="), B("")),
                B("2YrYudix2LYg2KPYtdmG2KfZgdmL2Kcg2KPZiCDZhdik2LTYsdin2Kog2KrYrdiq2KfYrCDZhdiq2KfYqNi52Kku"),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfZhNioINiq2YjYtdmK2Kkg2KrYs9mI2YrYqdif"),
                Lines(B("2YPZitmBINij2LPZiNmKINmB2LHZgiDYp9mE2K7YstmK2YbYqQ=="), B("")),
                B("2YrYudix2LYg2KfZhNio2YjYqiDYp9mC2KrYsdin2K3Zi9inINmI2YTYpyDZitit2YHYuNmHINil2YTYpyDYpdiw2Kcg2LfZhNio2Kog2KXZhti02KfYoSDZgtmK2K8g2YjYo9mD2K/Yqi4="),
                B("2KfZhNin2YLYqtix2KfYrSDZhNmE2YXYsdin2KzYudipINin2YTZhdit2KfYs9io2YrYqS4="))

        AddItem(items,
                B(""),
                B("2YfZhCDYp9mE2KrYrdmE2YrZhCDZiti62YrYsSDYp9mE2KjZitin2YbYp9iq2J8="),
                Lines(B(""), B("2LHYp9is2Lk="), B("2YLYp9ix2YY=")),
                B(""),
                B("2KfZhNiq2LrZitmK2LEg2YrYrdiv2Ksg2YHZgti3INmB2Yog2YXYs9in2LHYp9iqINin2YTYrdmB2Lgg2KjYudivINin2YTYqtij2YPZitivLg=="))

        AddItem(items,
                B(""),
                B("2YXYqtmJINij2LPYqtiu2K/ZhSDYp9mE2KrYrdmE2YrZhNin2KrYnw=="),
                Lines(B(""), B("2YLYqNmEINin2LnYqtmF2KfYryDYp9mE2KrYs9mI2YrYp9iq"), B("2YLYqNmEINmF2LHYp9is2LnYqSDYp9mE2YXYrtiy2YjZhg==")),
                B("2KrYs9in2LnYr9mDINi52YTZiSDZg9i02YEg2KfZhNmB2LHZiNmC2KfYqiDYo9mIINin2YTYqNmK2KfZhtin2Kog2LrZitixINin2YTZhdiq2LfYp9io2YLYqS4="),
                B(""))

        ' Starts a group of items sharing a section literal through the item at 852; three of the
        ' example lists in this group have two parts and one has three.
        AddItem(items,
                B("2KfZhNi12YjYqiDZiNin2YTZhdmE2YHYp9iq"),
                B("2YfZhCDYo9iz2KrYt9mK2Lkg2KXYsdiz2KfZhCDYt9mE2Kgg2LXZiNiq2YrYnw=="),
                Lines(B("2KPYsdiz2YQg2LHYs9in2YTYqSDYtdmI2KrZitipINio2LfZhNioINmI2KfYttit"), B("2YLZhDog2KrZgtix2YrYsSDZhdio2YrYudin2Kog2LTZh9ixIDQ=")),
                B("2YrYrdin2YjZhCDYp9mE2KjZiNiqINiq2K3ZiNmK2YQg2KfZhNi12YjYqiDYpdmE2Ykg2YbYtSDYq9mFINiq2YbZgdmK2LAg2KfZhNi32YTYqC4="),
                B("2KrYrdiv2Ksg2KjZiNi22YjYrSDZiNin2LDZg9ixINmG2YjYuSDYp9mE2KrZgtix2YrYsS4="))

        AddItem(items,
                B("2KfZhNi12YjYqiDZiNin2YTZhdmE2YHYp9iq"),
                B("2YXYp9iw2Kcg2KXYsNinINmB2LTZhCDYp9mE2LXZiNiq2J8="),
                Lines(B("2KPYsdiz2YQg2KfZhNi12YjYqiDZhdix2Kkg2KPYrtix2Yk="), B("")),
                B(""),
                B(""))

        AddItem(items,
                B("2KfZhNi12YjYqiDZiNin2YTZhdmE2YHYp9iq"),
                B("2YfZhCDYo9iz2KrYt9mK2Lkg2KXYsdiz2KfZhCDYtdmI2LHYqSDYo9mIINmF2YTZgdif"),
                Lines(B(""), B("2KPYsdiz2YQg2LXZiNix2Kkg2YHYp9iq2YjYsdipINmF2Lkg2LPYpNin2YQ=")),
                B(""),
                B(""))

        AddItem(items,
                B("2KfZhNi12YjYqiDZiNin2YTZhdmE2YHYp9iq"),
                B("2YXYpyDYo9mB2LbZhCDYt9ix2YrZgtipINmE2YTYo9ix2YLYp9mFINmB2Yog2KfZhNi12YjYqtif"),
                Lines(B(""), B("2YXZhiDZgdin2KrZiNix2Kkg2LnYtNix2Kkg2KXZhNmJINmB2KfYqtmI2LHYqSDYudi02LHZitmG")),
                B("2YrYrdin2YjZhCDYp9mE2KjZiNiqINmB2YfZhSDYp9mE2KPYsdmC2KfZhSDZhdmGINin2YTYtdmI2Kou"),
                B("2LnZhtivINin2YTYo9ix2YLYp9mFINin2YTYrdiz2KfYs9ipINmK2YHYttmEINin2YTZhti1Lg=="))

        AddItem(items,
                B("2KfZhNi12YjYqiDZiNin2YTZhdmE2YHYp9iq"),
                B("2YfZhCDZitmF2YPZhiDYpdix2LPYp9mEINij2LXZhtin2YEg2KfZhNmB2KfYqtmI2LHYqSDZg9mF2YTZgdif"),
                Lines(B("2KPYsdiz2YQg2YXZhNmBINij2LXZhtin2YE="), B("2KPYsdiz2YQg2KzYr9mI2YQg2KPYtdmG2KfZgSDZhdi5INi32YTYqCDZgdin2KrZiNix2Kk=")),
                B("2KXYsNinINmD2KfZhiDYp9mE2YXYs9in2LEg2YrYr9i52YUg2KfZhNmF2YTZgSDYs9mK2YLYsdij2YfYjCDZiNil2YTYpyDZiti32YTYqCDYpdiv2K7Yp9mEINin2YTYo9i12YbYp9mBINmG2LXZi9inLg=="),
                B(""))

        AddItem(items,
                B("2KfZhNi12YjYqiDZiNin2YTZhdmE2YHYp9iq"),
                B("2YfZhCDYp9mE2YXZhNmBINin2YTZhtin2KrYrCDZitio2YLZiSDZgdmKINin2YTZhdit2KfYr9ir2KnYnw=="),
                Lines(B("2KrZgtix2YrYsSDZhdio2YrYudin2Ko="), B("")),
                B("2YrYsdiz2YQg2KfZhNio2YjYqiDYp9mE2YXZhNmBINiv2KfYrtmEINin2YTZhdit2KfYr9ir2Kkg2YTYqtmB2KrYrdmHINij2Ygg2KrYsdiz2YTZhy4="),
                B(""))

        ' Three example parts joined by Lines give a cell with two line breaks; the notes argument
        ' here holds its own literal unrelated to the examples.
        AddItem(items,
                B("2KfZhNi12YjYqiDZiNin2YTZhdmE2YHYp9iq"),
                B("2YXYp9iw2Kcg2KPZgdi52YQg2KXYsNinINmE2YUg2YrYtdmEINin2YTZhdmE2YHYnw=="),
                Lines(B("2KPYudivINin2YTYt9mE2Kg="), B("2KfYrtiq2LXYsSDYp9mE2YHYqtix2Kk="), B("2KfYrtiq2LEg2K/Zgdiq2LHZi9inINmI2KfYrdiv2YvYpw==")),
                B("2YLYryDZitmD2YjZhiDYp9mE2KrZgtix2YrYsSDZg9io2YrYsdmL2Kcg2KPZiCDYrdiv2Ksg2YHYtNmEINmB2Yog2KfZhNil2LHYs9in2YQu"),
                B("2LbZitmR2YIg2KfZhNmB2YTYp9iq2LEg2YjYrdin2YjZhCDZhdix2Kkg2KPYrtix2Yku"))

        AddItem(items,
                B(""),
                B(""),
                Lines(B("2YHZiNin2KrZitix"), B(""), B("")),
                B("2LPZiti32YTYqCDYp9mE2KjZiNiqINiq2YjYttmK2K3Zi9inINij2Ygg2YrYudix2LYg2KPYstix2KfYsSDYp9iu2KrZitin2LEu"),
                B("2KfZg9iq2Kg6INiq2YLYsdmK2LEg2YHZiNin2KrZitixINin2YTZhdio2YrYudin2Kog2LTZh9ixIDQg2KjYr9mEINmD2YTZhdipINmI2KfYrdiv2Kku"))

        AddItem(items,
                B(""),
                B(""),
                Lines(B("2YXYrdmF2K8="), B("2KfZhNiz2YjZitit2YTZig=="), B("")),
                B("2YrYudix2LYg2KfZhNio2YjYqiDZgtin2KbZhdipINit2LPYp9io2KfYqiDZhNin2K7YqtmK2KfYsSDYp9mE2LXYrdmK2K0u"),
                B(""))

        ' Uses the single-part form of Lines, so the examples cell is exactly the decoded text of
        ' this literal.
        AddItem(items,
                B(""),
                B("2LHZgtmFINin2YTZgdin2KrZiNix2Kkg2YXZiNis2YjYryDZgdmKINij2YPYq9ixINmF2YYg2K/Zgdiq2LEu"),
                Lines(B("2KfYt9io2Lkg2YHYp9iq2YjYsdipINix2YLZhSAxOA==")),
                B("2YrYt9mE2Kgg2KfZhNio2YjYqiDYqtit2K/ZitivINin2YTYr9mB2KrYsSDZgtio2YQg2KfZhNi32KjYp9i52Kku"),
                B(""))

        AddItem(items,
                B(""),
                B("2YTYpyDYqtmI2KzYryDZhtiq2KfYptisINmB2Yog2KfZhNiq2YLYsdmK2LEu"),
                Lines(B("2KrZgtix2YrYsSDYtNmH2LEg2YTYpyDYqtmI2KzYryDYqNmHINit2LHZg9ip"), B("")),
                B(""),
                B("2YjYs9mR2Lkg2KfZhNmB2KrYsdipINij2Ygg2KfYrtiq2LEg2K/Zgdiq2LHZi9inINii2K7YsS4="))

        AddItem(items,
                B(""),
                B("2YTYpyDYo9mF2YTZgyDYtdmE2KfYrdmK2Kku"),
                Lines(B("2KrZgtix2YrYsSDYr9mB2KrYsSDYutmK2LEg2YXYs9mF2YjYrQ=="), B("")),
                B("2YrYsdmB2LYg2KfZhNio2YjYqiDYp9mE2LfZhNioINio2LHYs9in2YTYqSDZiNin2LbYrdipLg=="),
                B(""))

        AddItem(items,
                B(""),
                B("2KfZhNmG2KrYp9im2Kwg2YPYq9mK2LHYqSDYrNiv2YvYpy4="),
                Lines(B(""), B("2KrZgtix2YrYsSDZg9mEINin2YTYs9mG2YjYp9iq")),
                B("2YrYt9mE2Kgg2KfZhNio2YjYqiDYqti22YrZitmCINin2YTZgdiq2LHYqSDYo9mIINin2YTYr9mB2KfYqtixLg=="),
                B(""))

        AddItem(items,
                B(""),
                B("2YPYqtio2Kog2LfZhNio2YvYpyDYrNiv2YrYr9mL2Kcg2KPYq9mG2KfYoSDYrNmE2LPYqSDZgtiv2YrZhdipLg=="),
                Lines(B(""), B("2KvZhSDYo9ix2LPZhCDYp9mE2LfZhNioINin2YTYrNiv2YrYrw==")),
                B(""),
                B("2KfYs9iq2K7Yr9mFINil2YTYutin2KEg2KXYsNinINij2LHYr9iqINio2K/Yp9mK2Kkg2YbYuNmK2YHYqS4="))

        AddItem(items,
                B(""),
                B(""),
                Lines(B("2LLYsSDYp9iu2KrZitin2LEg2YLYr9mK2YU="), B("2KzZhNiz2Kkg2YXZhtiq2YfZitip")),
                B("2YLYryDZitiu2KjYsdmDINin2YTYqNmI2Kog2KPZhiDYp9mE2KzZhNiz2Kkg2KfZhtiq2YfYqiDYo9mIINin2YTYp9iu2KrZitin2LEg2LrZitixINi12KfZhNitLg=="),
                B(""))

        AddItem(items,
                B(""),
                B(""),
                Lines(B("2KPYsdiz2YQg2YbZgdizINin2YTZhdir2KfZhCDZhNmE2K/YudmF"), B("")),
                B("2YrYqtmFINmF2LHYp9is2LnYqSDYp9mE2YbYtSDYp9mE2LjYp9mH2LEg2YjYqti12K3Zitit2Ycg2YHZiiDZhdiz2KfYsSDYp9mE2KjZiNiqLg=="),
                B("2KPYsdiz2YQg2YTZgti32Kkg2KPZiCDZhti1INin2YTYsdiz2KfZhNipINmE2KrYs9mH2YrZhCDYp9mE2KXYtdmE2KfYrS4="))

        ' AddItem is called here like everywhere else, so this item still produces a full
        ' five-cell row in the report.
        AddItem(items,
                B(""),
                B(""),
                Lines(B(""), B(""), B("")),
                B(""),
                B(""))

        ' The question literal here is identical to the one in the first item at 84, so the report
        ' shows two rows with the same question text; neither BuildItems nor BuildReport removes
        ' duplicates.
        AddItem(items,
                B(""),
                B("2YPZitmBINij2KjYr9ijINin2LPYqtiu2K/Yp9mFINin2YTYqNmI2KrYnw=="),
                Lines(B("2KfZgdiq2K0g2KfZhNio2YjYqiDZiNin2YPYqtioINij2Yog2LfZhNio"), B("2KfYrtiq2LEg2KfYs9mFINin2YTZhdiz2KrYrtiv2YUg2KvZhSDYo9iv2K7ZhCDZg9mE2YXYqSDYp9mE2YXYsdmI2LE=")),
                B("2YrZgdiq2K0g2KfZhNio2YjYqiDYrNmE2LPYqSDYotmF2YbYqSDYq9mFINmK2YbZgdiwINii2K7YsSDYt9mE2Kgg2YPYqtio2KrZhyDYpdmGINmD2KfZhiDZhdit2YHZiNi42YvYpy4="),
                B(""))

        ' Reuses the section literal of the group at 145–208 but sits far after it. Because the
        ' list is never sorted, this row is not placed next to that group in the report.
        AddItem(items,
                B("2LfYsdmK2YLYqSDZg9iq2KfYqNipINin2YTYt9mE2Kg="),
                B("2YPZitmBINij2YPYqtioINin2YTZgdiq2LHYqSDYo9mIINin2YTZhti32KfZgtif"),
                Lines(B("2LTZh9ixIDQ="), B("2YXZhiAyMDI2LTA0LTAxINil2YTZiSAyMDI2LTA0LTMw"), B("2YXZhiDZgdin2KrZiNix2KkgMTAg2KXZhNmJINmB2KfYqtmI2LHYqSAyMA==")),
                B(""),
                B("2YrZhdmD2YYg2YPYqtin2KjYqSDYpdmE2Ykg2KPZiCDYp9mE2You"))

        ' Section literal used by this item alone, so its section cell text appears on one row
        ' only.
        AddItem(items,
                B("2YPYtNmBINin2YTYrdiz2KfYqCDYqNin2YTYo9i12YbYp9mB"),
                B("2YPZitmBINij2LHZiSDYo9i12YbYp9mBINin2YTZgdmI2KfYqtmK2LEg2K/Yp9iu2YQg2KfZhNmD2LTZgdif"),
                Lines(B("2YPYtNmBINit2LPYp9ioINio2KfZhNij2LXZhtin2YEg2YXYrdmF2K8="), B("2YPYtNmBINit2LPYp9ioINmF2Lkg2KfZhNij2LXZhtin2YEg2YXYrdmF2K8g2LTZh9ixIDQ=")),
                B("2YrYsdiz2YQg2YPYtNmBINit2LPYp9ioINmI2YrYudix2LYg2KPYtdmG2KfZgSDZg9mEINmB2KfYqtmI2LHYqSDYqtit2Kog2LPYt9ixINin2YTZgdin2KrZiNix2Kku"),
                B("2YPYtNmBINin2YTYrdiz2KfYqCDYp9mE2LnYp9iv2Yog2YrYqNmC2Ykg2KjYr9mI2YYg2KPYtdmG2KfZgS4="))

        ' Another section literal used only once; its two example parts are joined into a single
        ' two-line cell.
        AddItem(items,
                B("2KfZhNmB2YjYp9iq2YrYsSDZiNin2YTYt9io2KfYudip"),
                B("2YPZitmBINij2LfYqNi5INmB2YjYp9iq2YrYsSDYrdiz2KfYqNif"),
                Lines(B("2KfYt9io2Lkg2YHZiNin2KrZitixINmF2K3Zhdiv"), B("2KfYt9io2Lkg2YHZiNin2KrZitixINmF2K3ZhdivINi02YfYsSA0")),
                B("2YrYrtiq2KfYsSDYp9mE2K3Ys9in2Kgg2KvZhSDZitiz2KrYrtiv2YUg2KfZhNiv2YHYp9iq2LEg2KfZhNmF2KrYp9it2Kkg2YjZitiz2KPZhCDYudmGINin2YTZgdiq2LHYqSDYpdiw2Kcg2YPYp9mG2Kog2YbYp9mC2LXYqS4="),
                B("2KXYsNinINiy2KfYryDYp9mE2LnYr9ivINi52YYg2KfZhNit2K8g2KfZhNii2YXZhiDZiti32YTYqCDYqtij2YPZitivINil2LHYs9in2YQg2KfZhNmD2YQu"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LfYqNi5INil2YrYtdin2YTYp9iqINit2LPYp9io2J8="),
                Lines(B(""), B("")),
                B(""),
                B("2LfYqNin2LnYqSDYp9mE2KXZiti12KfZhNin2Kog2KfZhNis2YXYp9i52YrYqSDZhNinINiq2LrZitixINiq2YLYsdmK2LEg2K3YsdmD2Kkg2KfZhNil2YrYtdin2YTYp9iqLg=="))

        ' This item and the next share one section literal. The first example part is repeated
        ' verbatim as the first example of the item at 1013.
        AddItem(items,
                B("2YXYs9in2LnYryDYp9mE2YLZitmI2K8g2KfZhNiw2YPZig=="),
                B(""),
                Lines(B("2YLZitivINmF2LXYsdmI2YEg2YPZh9ix2KjYp9ihIDMwMCDZhdmGINin2YTYrtiy2YrZhtip"), B("2KfYq9io2Kog2YLZitivINi02LHYp9ihINiz2YrYp9ix2Kkg2KrZiNmK2YjYqtinINio2YLZitmF2KkgMjUwMDAw")),
                B("2YrZgtiq2LHYrSDYp9mE2KjZiNiqINmF2LPZiNiv2Kkg2YLZitivINmF2KrZiNin2LLZhiDYq9mFINmK2LfZhNioINin2YTYqtij2YPZitivLg=="),
                B("2YTYpyDZitit2YHYuCDYo9mKINmC2YrYryDZhdio2KfYtNix2Kkg2KjYr9mI2YYg2LLYsSDYqtij2YPZitivLg=="))

        AddItem(items,
                B("2YXYs9in2LnYryDYp9mE2YLZitmI2K8g2KfZhNiw2YPZig=="),
                B("2YfZhCDZitiz2KrYt9mK2Lkg2KXZhti02KfYoSDYrdiz2KfYqCDYrNiv2YrYr9if"),
                Lines(B("2KfYtNiq2LHZitmG2Kcg2KPYtdmEINis2K/ZitivINiz2YrYp9ix2Kkg2YbZgtmEINio2YLZitmF2KkgMTAwMDAwINin2KvYqNiqINiw2YTZgw==")),
                B("2YrZgtiq2LHYrSDZhdmD2KfZhiDYpdmG2LTYp9ihINin2YTYrdiz2KfYqCDZgdmKINiv2YTZitmEINin2YTYrdiz2KfYqNin2Kog2KvZhSDZiti32YTYqCDYqtij2YPZitivINil2YbYtNin2KEg2KfZhNit2LPYp9ioLg=="),
                B(""))

        ' Each item from here to 999 carries its own section literal, and each of those literals
        ' contains plain ASCII mixed into the Base64, so the decoded text of each cell differs.
        AddItem(items,
                B("2KXYsdiz2KfZhCBTTVMg2YHYsdiv2Yo="),
                B("2YPZitmBINij2LHYs9mEINix2LPYp9mE2Kkg2YTYrdiz2KfYqCDZiNin2K3Yr9if"),
                Lines(B(""), B("2KfYqNi52Ksg2YTZhdit2YXYryAi2YrYsdis2Ykg2YXYsdin2KzYudipINin2YTYpdiv2KfYsdipINi62K/YpyI=")),
                B("2YrYudix2LYg2YXYudin2YrZhtipINin2YTYrdiz2KfYqCDZiNin2YTYsdmC2YUg2YjZhti1INin2YTYsdiz2KfZhNipINir2YUg2YrYt9mE2Kgg2KfZhNiq2KPZg9mK2K8u"),
                B("2KXYsNinINmE2YUg2KrZg9iq2Kgg2YbYtdmL2Kcg2K7Yp9i12YvYpyDZitiz2KrYrtiv2YUg2YXYt9in2YTYqNipINin2YTYr9mK2YYg2KfZhNin2YHYqtix2KfYttmK2Kku"))

        AddItem(items,
                B("2KXYsdiz2KfZhCBTTVMg2KzZhdin2LnZig=="),
                B("2YPZitmBINij2LHYs9mEINix2LPYp9mE2Kkg2YTZhdis2YXZiNi52KnYnw=="),
                Lines(B("2KfYqNi52Ksg2YTYrNmF2YrYuSDYp9mE2YXZiNix2K/ZitmGICLZitix2KzZiSDZhdix2KfYrNi52Kkg2KfZhNil2K/Yp9ix2Kki"), B("2KfYsdiz2YQg2LHYs9in2YTYqSDZhNis2YXZiti5INin2YTZhdmI2LjZgdmK2YYg2YbYtdmH2Kcg2KfYrNiq2YXYp9i5INin2YTYs9in2LnYqSAxMA==")),
                B(""),
                B("2YrYs9iq2KjYudivINin2YTYo9ix2YLYp9mFINi62YrYsSDYp9mE2LXYp9mE2K3YqSDZiNmK2LjZh9ix2YfYpyDZgdmKINiq2YLYsdmK2LEg2KfZhNmG2KrZitis2Kku"))

        AddItem(items,
                B("2YXYt9in2YTYqNin2Kog2KfZhNiv2YrZiNmGIFNNUw=="),
                B("2YPZitmBINij2LHYs9mEINmF2LfYp9mE2KjYp9iqINiv2YrZiNmG2J8="),
                Lines(B(""), B("")),
                B("2YrYudix2LYg2LnYr9ivINin2YTYrdiz2KfYqNin2Kog2YjYp9mE2KXYrNmF2KfZhNmKINmI2YbZhdin2LDYrCDYp9mE2LHYs9in2KbZhCDYq9mFINmK2LfZhNioINin2YTYqtij2YPZitivLg=="),
                B("2KfZhNi52YXZhNin2KEg2KrYudmG2Yog2YXYr9mK2YbZiNmGINin2YTZhti02KfYt9iMINmI2YTYpyDZitix2LPZhCDZhNit2LPYp9io2KfYqiDYudin2YXYqSDYudi02YjYp9im2YrZi9inLg=="))

        ' Section literal used by this item alone; the item's expected-output text also becomes
        ' its OutputType through AddItem.
        AddItem(items,
                B("2YXYt9in2KjZgtipIFBERiDYrtin2LHYrNmK"),
                B("2YPZitmBINij2YLYp9ix2YYg2YXZhNmBIFBERiDZhdi5INmD2LTZgSDYs9mK2YTYp9if"),
                Lines(B(""), B("")),
                B("2YrYs9iq2K7YsdisINin2YTYrdix2YPYp9iqINmF2YYg2KfZhNmF2YTZgSDZiNmK2YLYp9ix2YbZh9inINio2YPYtNmBINit2LPYp9ioINiz2YrZhNinINir2YUg2YrYsdiz2YQg2YXYsNmD2LHYqSDZhdi32KfYqNmC2KkgUERGLg=="),
                B(""))

        ' Single-use section literal; the rows that follow return to a shared pattern of section
        ' literals.
        AddItem(items,
                B("2KfZhNil2YTYutin2KEg2YjYp9mE2KrYo9mD2YrYrw=="),
                B("2YPZitmBINij2YTYutmKINi52YXZhNmK2KnYnw=="),
                Lines(B(""), B("")),
                B(""),
                B("2KfYs9iq2K7Yr9mFINin2YTYpdmE2LrYp9ihINil2LDYpyDYp9iu2KrYsdiqINmF2LPYp9ix2YvYpyDYqNin2YTYrti32KMu"))

        ' The first example part is the same literal as the first example of the item at 964, so
        ' two rows show the same example line.
        AddItem(items,
                B(""),
                B("2YfZhCDZitit2YHYuCDYp9mE2KjZiNiqINmC2YrZiNiv2YvYpyDYo9mIINmK2LHYs9mEIFNNUyDZhdio2KfYtNix2KnYnw=="),
                Lines(B("2YLZitivINmF2LXYsdmI2YEg2YPZh9ix2KjYp9ihIDMwMCDZhdmGINin2YTYrtiy2YrZhtip"), B("")),
                B("2YTYpy4g2YrYudix2LYg2YXYudin2YrZhtipINij2YjZhNmL2Kcg2KvZhSDZitmG2YHYsCDYqNi52K8g2KrYo9mD2YrYr9mDLg=="),
                B(""))

        AddItem(items,
                B(""),
                B("2YTZhdin2LDYpyDZiti32YTYqCDYp9iu2KrZitin2LEg2K3Ys9in2Kgg2KPZiCDYr9mB2KrYsdif"),
                Lines(B("2YPYtNmBINit2LPYp9ioINmF2K3Zhdiv"), B("")),
                B("2YTYo9mGINin2YTYp9iz2YUg2KPZiCDYp9mE2LHZgtmFINmC2K8g2YrYt9in2KjZgiDYo9mD2KvYsSDZhdmGINit2LPYp9ioINij2Ygg2K/Zgdiq2LEu"),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2YHYqtitINmC2LPZhSDYp9mE2YXYrdin2LPYqNipINin2YTYqtit2YTZitmE2YrYqdif"),
                Lines(B(""), B("2KrYrdmE2YrZhCDZhdix2KfZg9iyINin2YTYqtmD2YTZgdip")),
                B("2YrYudix2LYg2KfZhNio2YjYqiDYo9iy2LHYp9ixINix2KjYrdmK2Kkg2YjZhdi12LHZiNmB2KfYqiDZiNil2YrYsdin2K/Yp9iqINmI2YXZgtin2LHZhtipINmI2YXYsdin2YPYsiDYqNiv2YjZhiDYqtmD2YTZgdipLg=="),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LnYsdmBINix2KjYrdmK2Kkg2YXYsdmD2LIg2KrZg9mE2YHYqdif"),
                Lines(B("2KrZgtix2YrYsSDYsdio2K3ZitipINmF2LHZg9iyINiq2YPZhNmB2Kkg2YHYsdi5IDEg2LTZh9ixIDQ="), B("2KXZitix2KfYr9in2Kog2YjZhdi12LHZiNmB2KfYqiDZhdix2YPYsiDYqtmD2YTZgdipINin2YTZiNix2LTYqSDYtNmH2LEgNQ==")),
                B("2YrYsdiz2YQg2KrZgtix2YrYsSBQREYg2YHZitmHINin2YTYpdmK2LHYp9iv2KfYqiDZiNin2YTZhdi12LHZiNmB2KfYqiDZiNin2YTYsdio2K0g2KPZiCDYp9mE2LnYrNiyINmI2KfZhNmH2KfZhdi0Lg=="),
                B(""))

        AddItem(items,
                B(""),
                B(""),
                Lines(B(""), B("2YXYtdix2YjZgdin2Kog2YXYsdmD2LIg2KrZg9mE2YHYqSDYp9mE2YjYsdi02Kk=")),
                B("2YrYudix2LYg2KfZhNit2LPYp9io2KfYqiDYp9mE2YXYtdix2YjZgdipINi52YTZiSDYp9mE2YXYsdmD2LIg2YXYuSDYp9mE2KXYrNmF2KfZhNmK2KfYqiDZiNin2YTYqNmK2KfZhi4="),
                B(""))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2YLYp9ix2YYg2YXYsdmD2LLZitmG2J8="),
                Lines(B("2YLYp9ix2YYg2LHYqNit2YrYqSDZhdix2YPYsiDYqtmD2YTZgdipINmB2LHYuSAxINmF2Lkg2YHYsdi5IDIg2LTZh9ixIDQ="), B("")),
                B(""),
                B("2KXYsNinINmD2KfZhiDYp9iz2YUg2KfZhNmF2LHZg9iyINi62YrYsSDZiNin2LbYrSDZiti52LHYtiDYp9mE2KjZiNiqINin2K7YqtmK2KfYsdin2Kou"))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LHYp9is2Lkg2KPZiNin2YXYsSDYp9mE2LnZhdmEINmI2KfZhNmF2LTYp9ix2YrYudif"),
                Lines(B(""), B("2LHYqNit2YrYqSDYo9mF2LEg2KfZhNi52YXZhCAxNQ==")),
                B("2YrYudix2LYg2KPYr9in2KEg2KPZhdixINin2YTYudmF2YQg2KPZiCDYp9mE2YXYtNix2YjYuSDYrdiz2Kgg2KfZhNmC2YrZiNivINmI2KfZhNmB2YjYp9iq2YrYsSDYp9mE2YXYsdiq2KjYt9ipINio2Ycu"),
                B("2KfZg9iq2Kgg2LHZgtmFINij2YXYsSDYp9mE2LnZhdmEINij2Ygg2KfYs9mFINin2YTZhdi02LHZiNi5INil2YYg2YPYp9mGINmF2LnYsdmI2YHYp9mLLg=="))

        AddItem(items,
                B(""),
                B("2YPZitmBINij2LnYsdmBINin2YTYrdix2YPYp9iqINio2K/ZiNmGINmF2LHZg9iyINiq2YPZhNmB2KnYnw=="),
                Lines(B(""), B("")),
                B("2YrYudix2LYg2KrZgtix2YrYsSDYp9iz2KrYq9mG2KfYodin2Kog2YTZhNit2LHZg9in2Kog2KfZhNiq2Yog2KrYrdiq2KfYrCDZhdix2KfYrNi52Kkg2YXYsdmD2LIg2KfZhNiq2YPZhNmB2Kku"),
                B("2YfYsNinINmF2YHZitivINmC2KjZhCDYpdmC2YHYp9mEINin2YTYtNmH2LEg2KPZiCDZhdix2KfYrNi52Kkg2KfZhNix2KjYrdmK2Kku"))

        ' Last AddItem call, so this row is always the last row of the report.
        AddItem(items,
                B(""),
                B("2YXYpyDYp9mE2KPYs9im2YTYqSDYp9mE2KXYr9in2LHZitipINin2YTZhdmB2YrYr9ip2J8="),
                Lines(B("2YXYpyDYo9mD2KvYsSDZhdix2YPYsiDYqtmD2YTZgdipINi12LHZgdin2Ysg2YfYsNinINin2YTYtNmH2LHYnw=="), B("2YXYpyDYo9mC2YQg2YXYsdmD2LIg2KrZg9mE2YHYqSDYsdio2K3ZitipINmB2Yog2LPZhtipIDIwMjbYnw==")),
                B("2YrYudix2LYg2YXZhNiu2LUg2KPYr9in2KEg2KfZhNmF2LHYp9mD2LIg2YXYsdiq2KjYqSDYrdiz2Kgg2KfZhNmF2LXYsdmI2YEg2KPZiCDYp9mE2LHYqNit2YrYqS4="),
                B(""))

        ' The caller receives the list itself; since every call builds a new one, a caller
        ' changing it does not affect later calls.
        Return items
    End Function

    ''' <summary>
    ''' Defines the five columns in fixed order. Their widths add up to 120 + 170 + 250 + 220 + 220
    ''' = 980, and every column is right-aligned through the Alignment string.
    ''' </summary>
    Private Shared Sub AddGuideColumns(report As SilaGenericTableReport)
        ' FieldName values are plain ASCII keys, while the Caption shown to readers is decoded
        ' from Base64. Renaming a caption therefore leaves the field key unchanged.
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "section", .Caption = B("2YLYs9mF"), .Alignment = "right", .Width = 120})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "question", .Caption = B("2KfZhNiz2KTYp9mEINin2YTZhdiq2YjZgti5"), .Alignment = "right", .Width = 170})
        ' The examples column is the widest at 250 because its cells can hold several lines joined
        ' by Lines.
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "examples", .Caption = B("2KPZhdir2YTYqSDYqtix2LPZhNmH2Kcg2YTZhNio2YjYqg=="), .Alignment = "right", .Width = 250})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "output", .Caption = B("2YXYp9iw2Kcg2YrZgdi52YQg2KfZhNio2YjYqtif"), .Alignment = "right", .Width = 220})
        report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "notes", .Caption = B("2YXZhNin2K3YuNin2Kog2YfYp9mF2Kk="), .Alignment = "right", .Width = 220})
    End Sub

    ''' <summary>
    ''' Copies one item into a new row as five cells in the same order as the columns in
    ''' AddGuideColumns. Adding, removing or reordering a cell here without the matching column
    ''' change shifts values into the wrong columns.
    ''' </summary>
    Private Shared Sub AddGuideRow(report As SilaGenericTableReport, item As VelratoBotUsageGuideItem)
        Dim row As New SilaGenericTableRow()
        row.Cells.Add(item.SectionName)
        row.Cells.Add(item.UserQuestion)
        row.Cells.Add(item.InputExamples)
        row.Cells.Add(item.ExpectedOutput)
        ' OutputType is not written to the row; only ExpectedOutput reaches the output column, so
        ' the report shows that text once.
        row.Cells.Add(item.Notes)
        ' The row is appended at the end of Rows, which keeps the report order equal to the order
        ' in which BuildReport's loop visits items.
        report.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Wraps the five strings into a new item and appends it, so items appear in the order of the
    ''' calls in BuildItems. Every argument passed in that method comes from B or Lines.
    ''' </summary>
    Private Shared Sub AddItem(items As List(Of VelratoBotUsageGuideItem),
                               sectionName As String,
                               userQuestion As String,
                               inputExamples As String,
                               expectedOutput As String,
                               notes As String)
        ' OutputType receives the same expectedOutput value as ExpectedOutput, so for every item
        ' built here the two properties hold equal text.
        items.Add(New VelratoBotUsageGuideItem() With {
            .SectionName = sectionName,
            .UserQuestion = userQuestion,
            .InputExamples = inputExamples,
            .ExpectedOutput = expectedOutput,
            .OutputType = expectedOutput,
            .Notes = notes
        })
    End Sub

    ''' <summary>
    ''' Joins all arguments with Environment.NewLine, for example parts "x", "y", "z" give "x" NL
    ''' "y" NL "z". No part is trimmed or skipped, so each argument keeps its place and separator
    ''' whatever its content, and a single argument comes back with no separator.
    ''' </summary>
    Private Shared Function Lines(ParamArray values() As String) As String
        Return String.Join(Environment.NewLine, values)
    End Function

    ''' <summary>
    ''' Turns a Base64 literal into text. It decodes the bytes with Convert.FromBase64String and
    ''' reads them as UTF-8. Every visible string in the class passes through here at the moment it
    ''' is needed.
    ''' </summary>
    Private Shared Function B(value As String) As String
        ' Convert.FromBase64String throws FormatException when the input is not valid Base64,
        ' which stops whichever builder is running. UTF8.GetString replaces invalid byte sequences
        ' with the replacement character instead of throwing.
        Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(value))
    End Function

End Class
