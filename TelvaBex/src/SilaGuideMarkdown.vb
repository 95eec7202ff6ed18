' Converts guide Markdown into one self-contained right-to-left HTML page whose colours are
' derived from three theme colour strings. ToHtml builds a palette and runs ConvertBlocks line by
' line to produce the body, collecting level-two headings into a section list as it goes. It then
' lifts the first h1 into a header band, adds a chip index when there are at least two sections,
' and appends the generated CSS and a small script. Block-level text passes through Inline, which
' HTML-encodes it before adding links, code, bold, UI-name spans and key caps; images go through
' Figure, which resolves local files to file URIs. ToPlainText is a separate path that strips the
' same markup to give plain text.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Net

''' <summary>
''' محوّل Markdown → HTML للدليل التفاعلي (نسخة TelvaBex): لون خلفية وخط موحدان،
''' اللغة العربية من اليمين لليسار، بطاقات للخطوات المرقمة، قوائم، صور محلية مضمّنة
''' كعناصر داخل الصفحة (تُصغَّر وتتكبّر عند النقر)، كتل تنبيه (ملاحظة/نصيحة/تنبيه)،
''' روابط فتح نماذج (topic/open/show/tour) كأزرار، و«فهرس مصغّر» لأهم العناوين.
''' </summary>
Public NotInheritable Class SilaGuideMarkdown
    ''' <summary>
    ''' The private constructor keeps the class from being instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ' ===== أنماط ثابتة =====
    Private Shared ReadOnly ImageRegex As New Regex("!\[(?<alt>[^\]]*)\]\((?<src>[^)\s]+)\)", RegexOptions.Compiled)
    ''' <summary>
    ''' Only links whose target starts with topic:, open:, show: or tour: are converted; any other
    ''' [text](url) stays as literal text. It runs on encoded text, so the url is already
    ''' HTML-encoded when it lands in href.
    ''' </summary>
    Private Shared ReadOnly LinkRegex As New Regex("\[(?<text>[^\]]+)\]\((?<url>(?:topic|open|show|tour):[^)\s]+)\)", RegexOptions.Compiled)
    ''' <summary>
    ''' The lazy match means **a** and **b** on one line give two bold runs, not one run spanning
    ''' the text between them.
    ''' </summary>
    Private Shared ReadOnly BoldRegex As New Regex("\*\*(?<t>.+?)\*\*", RegexOptions.Compiled)
    Private Shared ReadOnly CodeRegex As New Regex("`(?<t>[^`]+)`", RegexOptions.Compiled)
    ''' <summary>
    ''' Matches the encoded forms of « and » because Inline encodes first. The lazy 1–120 character
    ''' limit keeps an unmatched « from swallowing a long stretch of text.
    ''' </summary>
    Private Shared ReadOnly UiNameRegex As New Regex("&#171;(?<t>.{1,120}?)&#187;", RegexOptions.Compiled)
    ''' <summary>
    ''' The lookarounds stop a key name from matching inside a longer word, e.g. Tab inside Table.
    ''' The trailing lookahead means F11 or Ctrl+F5 is taken whole, never as F1 or Ctrl+F.
    ''' </summary>
    Private Shared ReadOnly KeyRegex As New Regex("(?<![A-Za-z0-9])(?<k>Ctrl\s?\+\s?F(?:1[0-2]|[1-9])|Ctrl\s?\+\s?[A-Z]|Shift\s?\+\s?[A-Z0-9]+|F1[0-2]|F[1-9]|Enter|Esc|Insert|Delete|Tab)(?![A-Za-z0-9])", RegexOptions.Compiled)
    ''' <summary>
    ''' The capturing group makes Regex.Split keep each tag as its own element, so Inline can tell
    ''' generated markup apart from text.
    ''' </summary>
    Private Shared ReadOnly TagSplit As New Regex("(<[^>]+>)", RegexOptions.Compiled)
    ''' <summary>
    ''' Accepts one to four hashes followed by whitespace. With five or more hashes the pattern
    ''' fails and the line is treated as text. Trailing hashes are dropped from the title.
    ''' </summary>
    Private Shared ReadOnly HeadingRegex As New Regex("^(?<h>#{1,4})\s+(?<t>.+?)\s*#*$", RegexOptions.Compiled)
    Private Shared ReadOnly BulletRegex As New Regex("^(?<indent>\s*)[-*]\s+(?<t>.*)$", RegexOptions.Compiled)
    Private Shared ReadOnly NumberRegex As New Regex("^(?<indent>\s*)\d+[.)]\s+(?<t>.*)$", RegexOptions.Compiled)
    Private Shared ReadOnly RuleRegex As New Regex("^\s*(-{3,}|\*{3,})\s*$", RegexOptions.Compiled)
    ''' <summary>
    ''' Recognises the row under a table header, e.g. |---|:--:|, with at least two dashes per
    ''' column and optional alignment colons.
    ''' </summary>
    Private Shared ReadOnly TableSeparator As New Regex("^\s*\|?\s*:?-{2,}:?\s*(\|\s*:?-{2,}:?\s*)*\|?\s*$", RegexOptions.Compiled)
    ''' <summary>
    ''' A FAQ paragraph has a bold question starting with the س: marker, followed by an answer
    ''' starting with the ج: marker.
    ''' </summary>
    Private Shared ReadOnly FaqRegex As New Regex("^\*\*(?<q>س\s*:.+?)\*\*\s*(?<a>ج\s*:.*)$", RegexOptions.Compiled Or RegexOptions.Singleline)

    ' ====================== خدمات مساعدة ======================

    Private Shared Function ParseColor(ByVal value As String, ByVal fallback As Color) As Color
        ' Empty input and anything ColorTranslator.FromHtml rejects both yield the fallback, so a
        ' bad setting never stops page generation.
        Try
            If String.IsNullOrWhiteSpace(value) Then Return fallback
            Return ColorTranslator.FromHtml(value)
        Catch
            Return fallback
        End Try
    End Function

    ''' <summary>
    ''' Linear interpolation per channel: ratio 0 returns a and ratio 1 returns b. Example: R 0
    ''' toward 255 at 0.35 gives 89.25, which rounds to 89. The result is clamped to 0–255 and alpha
    ''' is dropped.
    ''' </summary>
    Private Shared Function Blend(ByVal a As Color, ByVal b As Color, ByVal ratio As Double) As Color
        Dim r As Integer = CInt(a.R + (CInt(b.R) - a.R) * ratio)
        Dim g As Integer = CInt(a.G + (CInt(b.G) - a.G) * ratio)
        Dim bl As Integer = CInt(a.B + (CInt(b.B) - a.B) * ratio)
        Return Color.FromArgb(Math.Max(0, Math.Min(255, r)), Math.Max(0, Math.Min(255, g)), Math.Max(0, Math.Min(255, bl)))
    End Function

    ''' <summary>
    ''' Produces lower-case #rrggbb; alpha is ignored.
    ''' </summary>
    Private Shared Function Hex(ByVal c As Color) As String
        Return "#" & c.R.ToString("x2") & c.G.ToString("x2") & c.B.ToString("x2")
    End Function

    ''' <summary>
    ''' Holds CSS colour strings already formatted by Hex, plus the dark flag; Css substitutes these
    ''' values into the style sheet.
    ''' </summary>
    Private NotInheritable Class Palette
        Public Back As String
        Public Fore As String
        Public Accent As String
        Public Accent2 As String
        Public Soft As String
        Public Card As String
        Public Border As String
        Public Muted As String
        Public Dark As Boolean
    End Class

    ''' <summary>يستخرج لوحة ألوان متناسقة من إعدادات المظهر المختارة.</summary>
    Private Shared Function BuildPalette(ByVal backColor As String, ByVal foreColor As String, ByVal accent As String) As Palette
        ' Defaults apply per colour when a setting is blank or invalid: white background,
        ' near-black text and a blue accent.
        Dim bg As Color = ParseColor(backColor, Color.White)
        Dim fg As Color = ParseColor(foreColor, Color.FromArgb(27, 27, 27))
        Dim ac As Color = ParseColor(accent, Color.FromArgb(26, 95, 180))

        ' Weighted brightness of the background on a 0–255 scale. For example, #202020 gives 32,
        ' so the page counts as dark, while white gives 255.
        Dim luminance As Double = 0.299 * bg.R + 0.587 * bg.G + 0.114 * bg.B
        Dim dark As Boolean = luminance < 128

        ' رفع سطوع التمييز على الخلفيات الداكنة لضمان التباين
        If dark Then ac = Blend(ac, Color.White, 0.35)

        ' Every derived shade mixes the base colours. Accent2 is a deeper accent used for the
        ' header gradient and hover states; Soft is a faint accent tint; Card and Border are the
        ' background pushed toward the text colour; Muted is the text pushed toward the
        ' background. Dark pages use stronger mixes so the shades stay visible.
        Return New Palette With {
            .Back = Hex(bg),
            .Fore = Hex(fg),
            .Accent = Hex(ac),
            .Accent2 = Hex(Blend(ac, If(dark, Color.Black, Color.FromArgb(10, 30, 70)), 0.35)),
            .Soft = Hex(Blend(bg, ac, If(dark, 0.18, 0.09))),
            .Card = Hex(Blend(bg, fg, If(dark, 0.07, 0.035))),
            .Border = Hex(Blend(bg, fg, If(dark, 0.25, 0.16))),
            .Muted = Hex(Blend(fg, bg, 0.35)),
            .Dark = dark
        }
    End Function

    ' ====================== واجهة عامة ======================

    Public Overloads Shared Function ToHtml(ByVal markdown As String, ByVal baseDir As String,
                                            ByVal pageTitle As String, ByVal backColor As String,
                                            ByVal foreColor As String, ByVal accent As String) As String
        ' Same as the full overload with an empty kicker, which falls back to the default header
        ' label.
        Return ToHtml(markdown, baseDir, pageTitle, backColor, foreColor, accent, String.Empty)
    End Function

    ''' <summary>
    ''' The order of steps matters here. ConvertBlocks must fill sections before the chip index is
    ''' written, and the h1 must be cut from its output before the content is appended.
    ''' </summary>
    Public Overloads Shared Function ToHtml(ByVal markdown As String, ByVal baseDir As String,
                                            ByVal pageTitle As String, ByVal backColor As String,
                                            ByVal foreColor As String, ByVal accent As String,
                                            ByVal kicker As String) As String
        Dim palette As Palette = BuildPalette(backColor, foreColor, accent)
        Dim sections As New List(Of KeyValuePair(Of String, String))

        ' A null markdown is treated as empty, which gives a page with only the header.
        Dim content As String = ConvertBlocks(If(markdown, String.Empty), baseDir, sections)

        Dim sb As New StringBuilder
        sb.AppendLine("<!DOCTYPE html>")
        sb.AppendLine("<html dir=""rtl"" lang=""ar""><head><meta http-equiv=""X-UA-Compatible"" content=""IE=edge"" /><meta charset=""utf-8"" />")
        sb.AppendLine("<title>" & WebUtility.HtmlEncode(pageTitle) & "</title>")
        sb.AppendLine("<style>" & Css(palette) & "</style></head><body><div class=""page"">")

        ' العنوان الأول يتحول إلى شريط رأس الصفحة
        Dim h1 As Match = Regex.Match(content, "<h1>(?<t>.*?)</h1>", RegexOptions.Singleline)
        ' The h1 group is already Inline-encoded HTML and is inserted as is, while the page-title
        ' fallback is encoded here. Only the first h1 moves into the header; any later h1 stays in
        ' the body.
        Dim headTitle As String = If(h1.Success, h1.Groups("t").Value, WebUtility.HtmlEncode(pageTitle))
        If h1.Success Then content = content.Remove(h1.Index, h1.Length)

        ' A blank or whitespace kicker is replaced by the default label.
        sb.Append("<div class=""hero""><div class=""kicker"">" & WebUtility.HtmlEncode(If(String.IsNullOrWhiteSpace(kicker), "دليل المستخدم", kicker)) & "</div><h1>" & headTitle & "</h1>")
        ' الفهرس المصغّر: أهم العناوين المستوى الثاني
        If sections.Count > 1 Then
            sb.Append("<div class=""chips"">")
            For Each s As KeyValuePair(Of String, String) In sections
                ' Ids s1, s2 and so on match the ids ConvertBlocks puts on each h2, so the chips
                ' act as in-page anchors. The chip text is tag-free but still entity-encoded.
                sb.Append("<a href=""#" & s.Key & """>" & s.Value & "</a>")
            Next
            sb.Append("</div>")
        End If
        sb.AppendLine("</div><div class=""wrap"">")
        sb.Append(content)
        ' The script is placed after the content, so its element lookups find the FAQ and figure
        ' elements already parsed.
        sb.AppendLine("</div></div><script>" & Script() & "</script></body></html>")
        Return sb.ToString()
    End Function

    Private Shared Function Css(ByVal p As Palette) As String
        Return "
html,body{margin:0;padding:0;background:@BACK;color:@FORE;}
body{font-family:'Segoe UI',Tahoma,Arial,sans-serif;font-size:15px;line-height:1.95;direction:rtl;text-align:right;}
.hero{background:@ACCENT2;background:linear-gradient(135deg,@ACCENT2 0%,@ACCENT 100%);color:#ffffff;padding:26px 34px 20px 34px;}
.kicker{font-size:12px;letter-spacing:0;opacity:.85;margin:0 0 4px 0;}
.hero h1{font-size:29px;line-height:1.5;margin:0 0 12px 0;color:#ffffff;border:0;padding:0;font-weight:700;}
.chips a{display:inline-block;margin:0 0 6px 8px;padding:2px 13px;border-radius:15px;background:rgba(255,255,255,0.20);color:#ffffff;text-decoration:none;font-size:13px;line-height:1.9;}
.chips a:hover{background:rgba(255,255,255,0.34);}
.wrap{max-width:920px;margin:0 auto;padding:6px 34px 70px 34px;}
h2{font-size:20px;line-height:1.6;margin:34px 0 12px 0;padding:0 14px 0 0;border-right:5px solid @ACCENT;color:@FORE;font-weight:700;}
h3{font-size:16.5px;margin:22px 0 8px 0;color:@ACCENT;font-weight:700;}
h4{font-size:15px;margin:16px 0 4px 0;font-weight:700;}
p{margin:6px 0 12px 0;}
p.lead{background:@SOFT;border:1px solid @BORDER;border-radius:12px;padding:14px 20px;font-size:16.5px;margin:6px 0 14px 0;}
ul{margin:6px 0 14px 0;padding:0 22px 0 0;list-style:none;}
ul li{position:relative;margin:5px 0;padding-right:4px;}
ul li:before{content:'';position:absolute;right:-16px;top:12px;width:7px;height:7px;border-radius:4px;background:@ACCENT;}
ol{margin:8px 0 16px 0;padding:0;list-style:none;counter-reset:step;}
ol li{counter-increment:step;position:relative;margin:9px 0;padding:10px 54px 10px 14px;background:@CARD;border:1px solid @BORDER;border-radius:12px;}
ol li:before{content:counter(step);position:absolute;right:12px;top:9px;width:30px;height:30px;line-height:30px;text-align:center;border-radius:15px;background:@ACCENT;color:#ffffff;font-weight:700;font-size:14px;}
ol ol,ul ul,ol ul,ul ol{margin:6px 0 4px 0;}
ol li ul li,ol li ol li{background:transparent;border:0;padding:2px 4px;margin:2px 0;}
ol li ol li:before{display:none;}
.ui{display:inline;background:@SOFT;color:@ACCENT;border-radius:6px;padding:1px 7px;font-weight:600;}
kbd{display:inline-block;direction:ltr;unicode-bidi:embed;font-family:Consolas,'Courier New',monospace;font-size:12px;line-height:1.6;padding:0 7px;border:1px solid @BORDER;border-bottom-width:3px;border-radius:6px;background:@CARD;color:@FORE;}
table{border-collapse:separate;border-spacing:0;margin:12px 0 18px 0;width:100%;border:1px solid @BORDER;border-radius:12px;}
th,td{padding:9px 14px;text-align:right;vertical-align:top;border-bottom:1px solid @BORDER;}
th{background:@SOFT;color:@FORE;font-weight:700;font-size:14px;}
tr:last-child td{border-bottom:0;}
table .ui{white-space:normal;}
blockquote,p.note,p.tip,p.warn{margin:14px 0;padding:12px 18px;border-radius:10px;border-right:5px solid @ACCENT;background:@SOFT;}
p.tip{border-right-color:#2e9f5b;background:rgba(46,159,91,0.12);}
p.warn{border-right-color:#d9822b;background:rgba(217,130,43,0.14);}
code{font-family:Consolas,'Courier New',monospace;background:@CARD;border:1px solid @BORDER;border-radius:5px;padding:0 5px;direction:ltr;unicode-bidi:embed;font-size:13px;}
figure{margin:18px 0 22px 0;text-align:center;}
figure .frame{display:inline-block;max-width:100%;border:1px solid @BORDER;border-radius:12px;overflow:hidden;box-shadow:0 8px 24px rgba(0,0,0,0.22);background:@CARD;}
figure img{display:block;max-width:100%;cursor:zoom-in;}
figure.zoom .frame{display:block;}
figure.zoom img{cursor:zoom-out;}
figcaption{font-size:13px;color:@MUTED;margin-top:7px;}
a{color:@ACCENT;}
a.act{display:inline-block;padding:3px 14px;margin:2px 0;border-radius:16px;background:@ACCENT;color:#ffffff;text-decoration:none;font-weight:600;font-size:14px;}
a.act:hover{background:@ACCENT2;}
a.act-tour{background:#2e9f5b;}
a.act-tour:hover{background:#237a45;}
hr{border:0;border-top:1px solid @BORDER;margin:24px 0;}
.faq{margin:8px 0;border:1px solid @BORDER;border-radius:12px;background:@CARD;overflow:hidden;}
.faq .q{cursor:pointer;padding:11px 46px 11px 16px;font-weight:700;position:relative;}
.faq .q:before{content:'+';position:absolute;right:14px;top:8px;width:24px;height:24px;line-height:23px;text-align:center;border-radius:12px;background:@ACCENT;color:#ffffff;font-size:17px;}
.faq.open .q:before{content:'-';}
.faq .a{display:none;padding:2px 18px 12px 16px;border-top:1px solid @BORDER;background:@BACK;}
.faq.open .a{display:block;}
.missing{border:2px dashed @BORDER;border-radius:12px;padding:22px;color:@MUTED;text-align:center;}
@media print{.hero{background:#ffffff;color:#000000;border-bottom:2px solid #000000;padding:0 0 8px 0;} .hero h1,.kicker{color:#000000;} .chips{display:none;} .faq .a{display:block;} body{font-size:12pt;} a.act{display:none;} .wrap{padding:0 8px;} figure .frame{box-shadow:none;}}
".Replace("@BACK", p.Back).Replace("@FORE", p.Fore).Replace("@ACCENT2", p.Accent2).Replace("@ACCENT", p.Accent).Replace("@SOFT", p.Soft).Replace("@CARD", p.Card).Replace("@BORDER", p.Border).Replace("@MUTED", p.Muted)
    End Function

    ''' <summary>
    ''' toggleFaq climbs from the clicked node to a .q whose parent is .faq, then flips that parent
    ''' between faq and faq open, which the CSS uses to show the answer. zoomFig climbs to the
    ''' figure and toggles the zoom class. Handlers are bound to divs whose class is exactly q and
    ''' to every figure; srcElement is used where the event has no target.
    ''' </summary>
    Private Shared Function Script() As String
        Return "
function toggleFaq(e){var n=e.target||e.srcElement;while(n&&!(n.className&&n.className.indexOf('q')>-1&&n.parentNode&&n.parentNode.className.indexOf('faq')>-1)){n=n.parentNode;}
 if(!n)return;var f=n.parentNode;f.className=(f.className.indexOf('open')>-1)?'faq':'faq open';}
function zoomFig(e){var n=e.target||e.srcElement;while(n&&n.tagName!='FIGURE'){n=n.parentNode;}
 if(!n)return;n.className=(n.className.indexOf('zoom')>-1)?'':'zoom';}
var qs=document.getElementsByTagName('div');for(var i=0;i<qs.length;i++){if(qs[i].className=='q'){qs[i].onclick=toggleFaq;}}
var fs=document.getElementsByTagName('figure');for(var j=0;j<fs.length;j++){fs[j].onclick=zoomFig;}
"
    End Function

    ' ====================== خط أنابيب التحويل ======================

    Private Shared Function ConvertBlocks(ByVal markdown As String, ByVal baseDir As String, ByVal sections As List(Of KeyValuePair(Of String, String))) As String
        ' All line-ending styles are normalised to LF before splitting, so CRLF, CR and LF input
        ' give the same lines.
        Dim lines As String() = markdown.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(CChar(vbLf))
        Dim sb As New StringBuilder
        ' Collects consecutive text lines until a blank line or a block element flushes them as
        ' one paragraph.
        Dim paragraph As New List(Of String)
        ' Holds open lists as (tag, indent) pairs, innermost on top. Each entry's li is still
        ' open, which lets a nested list sit inside it.
        Dim listStack As New Stack(Of KeyValuePair(Of String, Integer))
        Dim i As Integer = 0
        ' These flags are set by the latest heading. inPrinciple styles paragraphs under a
        ' level-two heading containing الفكرة as lead, and inFaqSection turns bold-question
        ' paragraphs under أسئلة شائعة into FAQ blocks. Any heading resets both, so even a
        ' level-three heading ends either mode.
        Dim inPrinciple As Boolean = False
        Dim inFaqSection As Boolean = False

        Dim flushParagraph As Action =
        Sub()
            ' Lines are joined with spaces, so a soft-wrapped paragraph becomes one line of text
            ' before FAQ and callout detection.
            If paragraph.Count = 0 Then Exit Sub
            Dim text As String = String.Join(" ", paragraph)
            paragraph.Clear()

            If inFaqSection Then
                Dim fm As Match = FaqRegex.Match(text)
                If fm.Success Then
                    sb.AppendLine("<div class=""faq""><div class=""q"">" & Inline(fm.Groups("q").Value.Trim(), baseDir) & "</div><div class=""a"">" & Inline(fm.Groups("a").Value.Trim(), baseDir) & "</div></div>")
                    Exit Sub
                End If
            End If

            ' The callout class comes from the paragraph's first word, compared ordinally. In a
            ' lead section every paragraph is lead, whatever its first word.
            Dim cssClass As String = String.Empty
            If inPrinciple Then
                cssClass = "lead"
            Else
                If text.StartsWith("نصيحة", StringComparison.Ordinal) Then
                    cssClass = "tip"
                ElseIf text.StartsWith("تنبيه", StringComparison.Ordinal) OrElse text.StartsWith("انتبه", StringComparison.Ordinal) Then
                    cssClass = "warn"
                ElseIf text.StartsWith("ملاحظة", StringComparison.Ordinal) Then
                    cssClass = "note"
                End If
            End If
            sb.AppendLine("<p" & If(cssClass = String.Empty, String.Empty, " class=""" & cssClass & """") & ">" & Inline(text, baseDir) & "</p>")
        End Sub

        Dim closeListsUntil As Action(Of Integer) =
        Sub(toIndent As Integer)
            ' Closes every list whose indent is at least toIndent, so passing 0 closes all of
            ' them. Each pop emits the pending </li> before the list end tag.
            While listStack.Count > 0 AndAlso listStack.Peek().Value >= toIndent
                sb.AppendLine("</li></" & listStack.Pop().Key & ">")
            End While
        End Sub

        While i < lines.Length
            Dim line As String = lines(i).TrimEnd()
            Dim trimmed As String = line.Trim()

            ' كتلة كود
            If trimmed.StartsWith("```", StringComparison.Ordinal) Then
                ' Code fences close any open paragraph and lists. Lines up to the next fence are
                ' encoded verbatim without Inline, and a missing closing fence consumes the rest
                ' of the document.
                flushParagraph()
                closeListsUntil(0)
                Dim code As New StringBuilder
                i += 1
                While i < lines.Length AndAlso Not lines(i).Trim().StartsWith("```", StringComparison.Ordinal)
                    code.AppendLine(WebUtility.HtmlEncode(lines(i)))
                    i += 1
                End While
                sb.AppendLine("<pre dir=""ltr"" style=""background:rgba(128,128,128,0.18);padding:10px;border-radius:8px;overflow:auto;"">" & code.ToString() & "</pre>")
                ' Skips the closing fence line.
                i += 1
                Continue While
            End If

            ' سطر فارغ
            If trimmed = String.Empty Then
                ' A blank line ends a paragraph but leaves lists open, so items separated by blank
                ' lines stay in one list.
                flushParagraph()
                i += 1
                Continue While
            End If

            ' عناوين
            Dim hm As Match = HeadingRegex.Match(trimmed)
            If hm.Success Then
                flushParagraph()
                closeListsUntil(0)
                Dim level As Integer = hm.Groups("h").Value.Length
                Dim txt As String = hm.Groups("t").Value
                inPrinciple = (level = 2) AndAlso txt.Contains("الفكرة")
                inFaqSection = (level = 2) AndAlso txt.Contains("أسئلة شائعة")

                If level = 2 Then
                    ' Ids are numbered by position among level-two headings; for example, the
                    ' third one becomes s3. The chip index in ToHtml relies on this.
                    Dim sid As String = "s" & (sections.Count + 1).ToString(Globalization.CultureInfo.InvariantCulture)
                    Dim h2Html As String = Inline(txt, baseDir)
                    sections.Add(New KeyValuePair(Of String, String)(sid, StripTags(h2Html)))
                    sb.AppendLine("<h2 id=""" & sid & """>" & h2Html & "</h2>")
                Else
                    sb.AppendLine("<h" & level & ">" & Inline(txt, baseDir) & "</h" & level & ">")
                End If
                i += 1
                Continue While
            End If

            ' فاصل أفقي
            If RuleRegex.IsMatch(trimmed) Then
                flushParagraph()
                closeListsUntil(0)
                sb.AppendLine("<hr />")
                i += 1
                Continue While
            End If

            ' جدول
            If trimmed.StartsWith("|", StringComparison.Ordinal) AndAlso i + 1 < lines.Length AndAlso TableSeparator.IsMatch(lines(i + 1).Trim()) Then
                ' A table starts only when a |-line is directly followed by a separator row;
                ' otherwise the line falls through to the later cases.
                flushParagraph()
                closeListsUntil(0)
                ' ConvertTable receives i both as start and as the ByRef next index, so i is left
                ' on the first line after the table. That is why there is no i += 1 here.
                sb.Append(ConvertTable(lines, i, baseDir, i))
                Continue While
            End If

            ' اقتباس
            If trimmed.StartsWith(">", StringComparison.Ordinal) Then
                flushParagraph()
                closeListsUntil(0)
                Dim q As New List(Of String)
                While i < lines.Length AndAlso lines(i).Trim().StartsWith(">", StringComparison.Ordinal)
                    ' Each consecutive > line contributes its text after the first >. All of them
                    ' are joined into one blockquote that is run through Inline.
                    q.Add(lines(i).Trim().Substring(1).Trim())
                    i += 1
                End While
                sb.AppendLine("<blockquote>" & Inline(String.Join(" ", q), baseDir) & "</blockquote>")
                Continue While
            End If

            ' صورة على سطر منفرد
            Dim im As Match = ImageRegex.Match(trimmed)
            ' Only an image that fills the whole trimmed line becomes a block figure here. An
            ' image among other text is expanded later by Inline, inside the paragraph.
            If im.Success AndAlso im.Value = trimmed Then
                flushParagraph()
                closeListsUntil(0)
                sb.AppendLine(Figure(im.Groups("alt").Value, im.Groups("src").Value, baseDir))
                i += 1
                Continue While
            End If

            ' عناصر قائمة
            Dim bm As Match = BulletRegex.Match(line)
            ' Matched on the untrimmed line, so leading whitespace gives the nesting depth.
            Dim nm As Match = NumberRegex.Match(line)
            If bm.Success OrElse nm.Success Then
                flushParagraph()
                Dim candidate As Match = If(bm.Success, bm, nm)
                Dim listTag As String = If(bm.Success, "ul", "ol")
                ' Tabs count as four spaces. Example: '- a' then '  - b' gives indents 0 and 2, so
                ' b opens a nested ul inside a's still-open li. A following '1. c' at indent 0
                ' closes the inner ul, finds a ul at 0 with a different tag, closes it and opens
                ' an ol.
                Dim indent As Integer = candidate.Groups("indent").Value.Replace(vbTab, "    ").Length
                While listStack.Count > 0 AndAlso listStack.Peek().Value > indent
                    sb.AppendLine("</li></" & listStack.Pop().Key & ">")
                End While
                ' At the same depth with the same tag, the previous item closes and a sibling
                ' starts. At the same depth with another tag, that list ends and a new list of the
                ' new kind begins.
                If listStack.Count > 0 AndAlso listStack.Peek().Value = indent Then
                    If listStack.Peek().Key <> listTag Then
                        sb.AppendLine("</li></" & listStack.Pop().Key & ">")
                        sb.AppendLine("<" & listTag & ">")
                        listStack.Push(New KeyValuePair(Of String, Integer)(listTag, indent))
                    Else
                        sb.AppendLine("</li>")
                    End If
                    sb.Append("<li>")
                Else
                    sb.AppendLine("<" & listTag & ">")
                    listStack.Push(New KeyValuePair(Of String, Integer)(listTag, indent))
                    sb.Append("<li>")
                End If
                sb.Append(Inline(candidate.Groups("t").Value, baseDir))
                i += 1
                Continue While
            End If

            ' استمرار فقرة داخل عنصر قائمة
            If listStack.Count > 0 AndAlso (line.StartsWith("  ", StringComparison.Ordinal) OrElse line.StartsWith(vbTab, StringComparison.Ordinal)) Then
                ' An indented line that is not itself an item is appended to the currently open
                ' li. This is checked after the item patterns, so an indented '- ' still starts a
                ' nested item.
                sb.Append(" " & Inline(trimmed, baseDir))
                i += 1
                Continue While
            End If

            ' نص عادي
            closeListsUntil(0)
            ' Ordinary text closes all lists first, so an unindented line after a list begins a
            ' fresh paragraph outside it.
            paragraph.Add(trimmed)
            i += 1
        End While

        ' Flushes any text and lists still open at the end of input.
        flushParagraph()
        closeListsUntil(0)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Removes tags but keeps entities, so the chip label stays encoded text.
    ''' </summary>
    Private Shared Function StripTags(ByVal html As String) As String
        Return Regex.Replace(html, "<[^>]+>", String.Empty)
    End Function

    Private Shared Function ConvertTable(ByVal lines As String(), ByVal start As Integer, ByVal baseDir As String, ByRef nextIndex As Integer) As String
        ' The header row comes from start and the separator at start+1 is skipped; body rows
        ' continue while lines start with |. Each row emits as many cells as it has, with no
        ' padding to the header count.
        Dim headers As List(Of String) = SplitRow(lines(start))
        Dim rowsIndex As Integer = start + 2
        Dim sb As New StringBuilder
        sb.AppendLine("<table><thead><tr>")
        For Each h As String In headers
            sb.Append("<th>" & Inline(h, baseDir) & "</th>")
        Next
        sb.AppendLine("</tr></thead><tbody>")
        While rowsIndex < lines.Length AndAlso lines(rowsIndex).Trim().StartsWith("|", StringComparison.Ordinal)
            sb.Append("<tr>")
            For Each cell As String In SplitRow(lines(rowsIndex))
                sb.Append("<td>" & Inline(cell, baseDir) & "</td>")
            Next
            sb.AppendLine("</tr>")
            rowsIndex += 1
        End While
        sb.AppendLine("</tbody></table>")
        nextIndex = rowsIndex
        Return sb.ToString()
    End Function

    Private Shared Function SplitRow(ByVal row As String) As List(Of String)
        ' Outer pipes are optional; for example, '| a | b |' and 'a | b' both give [a, b].
        Dim r As String = row.Trim()
        If r.StartsWith("|", StringComparison.Ordinal) Then r = r.Substring(1)
        If r.EndsWith("|", StringComparison.Ordinal) Then r = r.Substring(0, r.Length - 1)
        Return r.Split("|"c).Select(Function(c) c.Trim()).ToList()
    End Function

    Private Shared Function Figure(ByVal alt As String, ByVal src As String, ByVal baseDir As String) As String
        ' Forward slashes in the markdown path become the platform separator. The file is looked
        ' up under baseDir, then under baseDir's parent: baseDir C:\guide\ar with src img/a.png
        ' tries C:\guide\ar\img\a.png, then C:\guide\img\a.png.
        Dim rel As String = src.Replace("/"c, Path.DirectorySeparatorChar)
        Dim full As String = Path.Combine(If(baseDir, String.Empty), rel)
        If Not File.Exists(full) AndAlso Not String.IsNullOrEmpty(baseDir) Then
            ' TrimEnd drops a trailing separator so that GetDirectoryName returns the real parent
            ' and not baseDir itself.
            Dim upper As String = Path.GetDirectoryName(baseDir.TrimEnd(Path.DirectorySeparatorChar))
            If Not String.IsNullOrEmpty(upper) Then
                Dim candidate As String = Path.Combine(upper, rel)
                If File.Exists(candidate) Then full = candidate
            End If
        End If
        If Not File.Exists(full) Then
            ' A missing image becomes a dashed placeholder showing the alt text in place of an img
            ' element.
            Return "<div class=""missing"">" & WebUtility.HtmlEncode(alt) & "</div>"
        End If
        ' The image is referenced by an absolute file URI, so the HTML needs no base URL. The alt
        ' is encoded once for the attribute and once for the caption.
        Dim uri As String = New Uri(Path.GetFullPath(full)).AbsoluteUri
        Return "<figure><div class=""frame""><img src=""" & uri & """ alt=""" & WebUtility.HtmlEncode(alt) & """ /></div><figcaption>" & WebUtility.HtmlEncode(alt) & "</figcaption></figure>"
    End Function

    ''' <summary>
    ''' Applies span-level markup to one run of text, in a fixed order: images, links, code, bold,
    ''' then a tag-aware pass for UI names and keys that skips tags, code and link text.
    ''' </summary>
    Private Shared Function Inline(ByVal text As String, ByVal baseDir As String) As String
        ' Text is encoded first, so every later pattern runs on encoded text. « and » arrive as
        ' &#171; and &#187;, and a literal < becomes &lt;, so only generated tags start with "<".
        Dim s As String = WebUtility.HtmlEncode(text)
        ' The groups hold encoded text and are decoded before Figure encodes alt again. Otherwise
        ' "A & B" would come out as "A &amp;amp; B".
        s = ImageRegex.Replace(s, Function(m) Figure(WebUtility.HtmlDecode(m.Groups("alt").Value), WebUtility.HtmlDecode(m.Groups("src").Value), baseDir))
        ' روابط topic تبقى روابط عادية، وروابط الإجراءات تظهر كأزرار
        s = LinkRegex.Replace(s, Function(m As Match)
                                     ' kind is the scheme before the first colon. topic links stay
                                     ' plain anchors, while open, show and tour become buttons
                                     ' with class act plus act-open, act-show or act-tour.
                                     Dim scheme As String = m.Groups("url").Value
                                     Dim kind As String = scheme.Substring(0, scheme.IndexOf(":"c))
                                     Dim cls As String = If(kind = "topic", String.Empty, " class=""act act-" & kind & """")
                                     Return "<a" & cls & " href=""" & scheme & """>" & m.Groups("text").Value & "</a>"
                                 End Function)
        ' Backtick spans become code elements; their content is already encoded.
        s = CodeRegex.Replace(s, "<code>${t}</code>")
        s = BoldRegex.Replace(s, "<b>${t}</b>")

        ' Splitting on tags keeps the UI-name and key patterns away from the attribute values and
        ' tag names produced above.
        Dim parts As String() = TagSplit.Split(s)
        Dim sb As New StringBuilder(s.Length + 64)
        Dim inCode As Boolean = False
        Dim inAnchor As Boolean = False
        For Each part As String In parts
            If part.StartsWith("<", StringComparison.Ordinal) Then
                ' Tracks whether the current text sits inside code or a generated anchor. Only
                ' anchors written with attributes (<a ...) set the flag, which covers every link
                ' produced above.
                If part.StartsWith("<code", StringComparison.OrdinalIgnoreCase) Then inCode = True
                If part.StartsWith("</code", StringComparison.OrdinalIgnoreCase) Then inCode = False
                If part.StartsWith("<a ", StringComparison.OrdinalIgnoreCase) Then inAnchor = True
                If part.StartsWith("</a", StringComparison.OrdinalIgnoreCase) Then inAnchor = False
                sb.Append(part)
                Continue For
            End If
            If inCode OrElse inAnchor Then
                sb.Append(part)
            Else
                ' Example: &#171;Save&#187; becomes a ui span that keeps the guillemets, and 'Ctrl
                ' + S' becomes <kbd>Ctrl+S</kbd> with its spaces removed.
                Dim replaced As String = UiNameRegex.Replace(part, "<span class=""ui"">&#171;${t}&#187;</span>")
                sb.Append(KeyRegex.Replace(replaced, Function(m) "<kbd>" & m.Groups("k").Value.Replace(" ", String.Empty) & "</kbd>"))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>نسخة نقية من النص لاستخلاص بدائل نصية.</summary>
    Public Shared Function ToPlainText(ByVal markdown As String) As String
        ' Null or empty input gives an empty string.
        If String.IsNullOrEmpty(markdown) Then Return String.Empty
        ' Images reduce to their alt text and links to their label, then markup characters become
        ' spaces. Lines of three or more dashes are removed before whitespace is collapsed,
        ' because the ^ and $ anchors still need the line breaks.
        Dim t As String = ImageRegex.Replace(markdown, "${alt}")
        t = Regex.Replace(t, "\[(?<t>[^\]]+)\]\([^)]*\)", "${t}")
        t = Regex.Replace(t, "[#>*`|]", " ")
        t = Regex.Replace(t, "^\s*-{3,}\s*$", String.Empty, RegexOptions.Multiline)
        t = Regex.Replace(t, "\s+", " ")
        Return t.Trim()
    End Function

End Class
