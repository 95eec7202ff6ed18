Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.UserDesigner
Imports System.ComponentModel
Imports System.ComponentModel.Design

''' <summary>
''' Inserts (or re-binds) a report field from <see cref="SilaReportFieldCatalog"/> into
''' the opened design surface, as an RTL, expression-bound <see cref="XRLabel"/>.
''' </summary>
''' <remarks>
''' The control is dropped through the designer host inside a single committable
''' transaction. "Insert" always adds a NEW label; "Bind" points the already-selected
''' design element at the catalog expression instead of adding anything.
''' </remarks>
Friend NotInheritable Class SilaReportFieldInserter

    ''' <summary>
    ''' Only Inserted and Bound count as success in InsertResult.Succeeded. The other three
    ''' values always come from Fail with a message and no Control.
    ''' </summary>
    Public Enum InsertOutcome
        Inserted = 0
        Bound = 1
        NotInsertable = 2
        NoTarget = 3
        Failed = 4
    End Enum

    Public NotInheritable Class InsertResult
        Public Property Outcome As InsertOutcome
        Public Property Message As String = ""
        Public Property Control As XRControl
        Public ReadOnly Property Succeeded As Boolean
            Get
                Return Outcome = InsertOutcome.Inserted OrElse Outcome = InsertOutcome.Bound
            End Get
        End Property
    End Class

    ' Sections whose fields repeat per line; they belong in the Detail band.
    Private Shared ReadOnly LineSections As String() = {"lines", "dims", "itemcard", "activity", "lab"}

    ''' <summary>
    ''' Only the Shared members are used, so no instance can be created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Inserts a new bound label into a sensible band.</summary>
    Public Shared Function InsertNew(panel As XRDesignPanel, entry As SilaReportFieldEntry) As InsertResult
        If panel Is Nothing OrElse panel.Report Is Nothing Then
            Return Fail(InsertOutcome.NoTarget, "لا يوجد تقرير مفتوح في المصمم.")
        End If
        ' A catalog entry with no expression is treated like a fixed element, so it is refused
        ' rather than dropped as an empty label.
        If entry Is Nothing OrElse Not entry.IsInsertable OrElse entry.Expression = "" Then
            Return Fail(InsertOutcome.NotInsertable, "هذا عنصر ثابت يملؤه البرنامج. حرّك العنصر الموجود في التصميم أو غيّر حجمه بدل إدراجه.")
        End If

        Try
            Dim host = panel.GetService(Of IDesignerHost)()
            Dim selection = panel.GetService(Of ISelectionService)()
            Dim changeService = panel.GetService(Of IComponentChangeService)()
            ' All three services are needed: the host for the transaction and component, the
            ' change service for undo tracking, and the selection to place and reselect.
            If host Is Nothing OrElse selection Is Nothing OrElse changeService Is Nothing Then
                Return Fail(InsertOutcome.Failed, "تعذر الوصول إلى خدمات المصمم.")
            End If

            Dim band = PickBand(panel.Report, selection.PrimarySelection, entry)
            If band Is Nothing Then
                Return Fail(InsertOutcome.NoTarget, "لا يوجد شريط مناسب في هذا التصميم لإدراج الحقل. أضف شريطًا من المصمم أولًا.")
            End If

            Dim label As XRLabel = Nothing
            ' The whole drop is one undo step. If anything throws before Commit, disposing the
            ' uncommitted transaction cancels it, so no half-built label is left behind.
            Using tx As DesignerTransaction = host.CreateTransaction("إدراج حقل: " & entry.Caption)
                label = CType(host.CreateComponent(GetType(XRLabel)), XRLabel)
                ' Announcing the Controls change before touching the band lets the designer
                ' record the old state. It must stay paired with OnComponentChanged after the
                ' Add.
                changeService.OnComponentChanging(band, TypeDescriptor.GetProperties(band)("Controls"))
                ApplyBinding(label, entry)
                label.WidthF = Units(panel.Report, 1.6F)
                label.HeightF = Units(panel.Report, 0.24F)
                ' With the default hundredths of an inch this is (4, 2); with tenths of a
                ' millimetre it is (10.16, 5.08).
                label.LocationF = New PointF(Units(panel.Report, 0.04F), Math.Max(0F, Units(panel.Report, 0.02F)))
                ' RTL so the Arabic glyphs flow naturally, and right-align so every
                ' value sits on one alignment edge instead of drifting with its
                ' own length.
                label.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
                label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                band.Controls.Add(label)
                changeService.OnComponentChanged(band, TypeDescriptor.GetProperties(band)("Controls"), Nothing, Nothing)
                tx.Commit()
            End Using
            ' Selecting happens after Commit so the user can drag the new label straight into
            ' place.
            selection.SetSelectedComponents(New Object() {label})
            Return New InsertResult With {
                .Outcome = InsertOutcome.Inserted,
                .Control = label,
                .Message = "أُدرج «" & entry.Caption & "» في شريط " & BandTitle(band) & ". حرّكه إلى مكانه." & UnfilledNote(entry)
            }
        Catch ex As Exception
            ' Failures come back as a result rather than an exception. The Using block has
            ' already cancelled the transaction by the time this runs.
            Return Fail(InsertOutcome.Failed, "تعذر إدراج الحقل: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Points the currently selected design element's expression at the entry.
    ''' Use this for a table cell (or any element) that already sits in the layout
    ''' and is reused per iteration, so the designer owns the position/size.
    ''' </summary>
    Public Shared Function BindSelected(panel As XRDesignPanel, entry As SilaReportFieldEntry) As InsertResult
        If panel Is Nothing OrElse panel.Report Is Nothing Then
            Return Fail(InsertOutcome.NoTarget, "لا يوجد تقرير مفتوح في المصمم.")
        End If
        If entry Is Nothing OrElse Not entry.IsInsertable OrElse entry.Expression = "" Then
            Return Fail(InsertOutcome.NotInsertable, "هذا عنصر ثابت يملؤه البرنامج ولا يُربط بعنصر نص.")
        End If

        Try
            Dim host = panel.GetService(Of IDesignerHost)()
            Dim selection = panel.GetService(Of ISelectionService)()
            Dim changeService = panel.GetService(Of IComponentChangeService)()
            If host Is Nothing OrElse selection Is Nothing OrElse changeService Is Nothing Then
                Return Fail(InsertOutcome.Failed, "تعذر الوصول إلى خدمات المصمم.")
            End If

            ' Only XRLabel targets are accepted. Table cells qualify because XRTableCell
            ' derives from XRLabel.
            Dim label = TryCast(selection.PrimarySelection, XRLabel)
            If label Is Nothing Then
                Return Fail(InsertOutcome.NoTarget, "حدّد عنصر نص أو خلية جدول في التصميم أولًا، ثم اضغط «ربط بالمحدد».")
            End If

            Using tx As DesignerTransaction = host.CreateTransaction("ربط حقل: " & entry.Caption)
                changeService.OnComponentChanging(label, TypeDescriptor.GetProperties(label)("ExpressionBindings"))
                ApplyBinding(label, entry)
                changeService.OnComponentChanged(label, TypeDescriptor.GetProperties(label)("ExpressionBindings"), Nothing, Nothing)
                tx.Commit()
            End Using
            Return New InsertResult With {
                .Outcome = InsertOutcome.Bound,
                .Control = label,
                .Message = "رُبط العنصر «" & label.Name & "» بالحقل «" & entry.Caption & "»." & UnfilledNote(entry)
            }
        Catch ex As Exception
            Return Fail(InsertOutcome.Failed, "تعذر ربط الحقل: " & ex.Message)
        End Try
    End Function

    Private Shared Function Fail(outcome As InsertOutcome, message As String) As InsertResult
        Return New InsertResult With {.Outcome = outcome, .Message = message}
    End Function

    ''' <summary>Warn the user that the program never fills this field in this report,
    ''' so its label will print empty. The field is still inserted/bound, but the
    ''' blank result must not be mistaken for a layout bug.</summary>
    Private Shared Function UnfilledNote(entry As SilaReportFieldEntry) As String
        ' The note starts with a space because it is appended directly to the success message.
        If entry.IsFilled Then Return ""
        Return " تنبيه: البرنامج لا يملأ هذا الحقل في هذا التقرير، فسيطبع فارغًا."
    End Function

    ' One expression binding per control: drop any existing Text binding and apply
    ' the catalog expression, since each catalog entry is exactly one field.
    Private Shared Sub ApplyBinding(label As XRLabel, entry As SilaReportFieldEntry)
        ' Non-Text bindings on the control are kept. Every Text binding, including duplicates,
        ' is dropped, so rebinding repeatedly still leaves exactly one.
        Dim kept = label.ExpressionBindings.Cast(Of ExpressionBinding)().Where(
            Function(binding) Not String.Equals(binding.PropertyName, "Text", StringComparison.OrdinalIgnoreCase)).ToList()
        label.ExpressionBindings.Clear()
        For Each b In kept
            label.ExpressionBindings.Add(b)
        Next
        label.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", entry.Expression))
        ' An empty format string leaves the label's existing format untouched.
        If entry.TextFormatString <> "" Then label.TextFormatString = entry.TextFormatString
    End Sub

    ''' <summary>
    ''' The factor defaults to 100, which covers hundredths of an inch and any unit not listed.
    ''' For example, 1.6 inches gives 160, 406.4 in tenths of a millimetre, or 153.6 in pixels.
    ''' </summary>
    Friend Shared Function Units(report As XtraReport, inches As Single) As Single
        Dim factor As Single = 100
        Select Case report.ReportUnit
            Case ReportUnit.TenthsOfAMillimeter
                factor = 254
            Case ReportUnit.Pixels
                factor = 96
        End Select
        Return inches * factor
    End Function

    Friend Shared Function BandTitle(band As Band) As String
        If TypeOf band Is ReportHeaderBand Then Return "رأس التقرير"
        If TypeOf band Is PageHeaderBand Then Return "رأس الصفحة"
        If TypeOf band Is DetailBand Then Return "التفاصيل"
        If TypeOf band Is ReportFooterBand Then Return "تذييل التقرير"
        If TypeOf band Is PageFooterBand Then Return "تذييل الصفحة"
        If TypeOf band Is GroupHeaderBand Then Return "رأس المجموعة"
        If TypeOf band Is GroupFooterBand Then Return "تذييل المجموعة"
        ' Band types not listed above fall back to the band's designer name.
        Return band.Name
    End Function

    Private Shared Function AllBands(report As XtraReport) As List(Of Band)
        Dim result As New List(Of Band)
        Collect(report.Bands, result)
        Return result
    End Function

    Private Shared Sub Collect(bands As System.Collections.IEnumerable, result As List(Of Band))
        ' Bands are collected depth-first, so a nested report's bands follow their
        ' DetailReportBand in the list. The last DetailBand can therefore sit inside a nested
        ' report.
        For Each band As Band In bands.Cast(Of Band)()
            result.Add(band)
            Dim detail = TryCast(band, DetailReportBand)
            If detail IsNot Nothing Then Collect(detail.Bands, result)
        Next
    End Sub

    ''' <summary>
    ''' Chooses where a catalog field belongs. A selected band, or the band of a
    ''' selected control, is used unless it is a margin band; the report root or a
    ''' DetailReportBand as the selection counts as no band. Otherwise the band
    ''' follows the entry's own section: a line field goes in the DetailBand
    ''' (preferably one holding a table), totals and notes in the report footer
    ''' (or page footer), everything else in the report header (or page header).
    ''' </summary>
    Friend Shared Function PickBand(report As XtraReport, primary As Object, entry As SilaReportFieldEntry) As Band
        Dim band = TryCast(primary, Band)
        If band Is Nothing Then
            Dim control = TryCast(primary, XRControl)
            If control IsNot Nothing Then band = control.Band
        End If

        ' The report root or a DetailReportBand as the selection carries no band.
        If TypeOf band Is XtraReportBase OrElse TypeOf band Is DetailReportBand Then band = Nothing

        ' A selected margin band is ignored, and the choice falls through to the entry's
        ' section.
        If band IsNot Nothing AndAlso Not TypeOf band Is TopMarginBand AndAlso Not TypeOf band Is BottomMarginBand Then Return band

        Dim bands = AllBands(report)
        ' The section id must match the LineSections entries exactly, including case.
        If LineSections.Contains(entry.SectionId) Then
            Dim details = bands.OfType(Of DetailBand)().ToList()
            ' Only controls directly on each band are checked for a table. If the report has
            ' no DetailBand, the result is Nothing and the caller reports NoTarget.
            Return If(details.FirstOrDefault(Function(detail) detail.Controls.OfType(Of XRTable)().Any()),
                details.LastOrDefault())
        End If
        ' Totals and notes follow the same rule: the report footer first, then the page
        ' footer.
        If entry.SectionId = "totals" Then
            Return If(CType(bands.OfType(Of ReportFooterBand)().FirstOrDefault(), Band),
                      bands.OfType(Of PageFooterBand)().FirstOrDefault())
        End If
        If entry.SectionId = "notes" Then
            Return If(CType(bands.OfType(Of ReportFooterBand)().FirstOrDefault(), Band),
                      bands.OfType(Of PageFooterBand)().FirstOrDefault())
        End If
        ' Any other section goes to the report header, then the page header. It is Nothing if
        ' neither exists.
        Return If(CType(bands.OfType(Of ReportHeaderBand)().FirstOrDefault(), Band),
                  bands.OfType(Of PageHeaderBand)().FirstOrDefault())
    End Function

End Class
