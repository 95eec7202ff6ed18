' Builds offline kitchen and bar print slips for a sale invoice from a cached JSON snapshot, and
' holds helpers that read that snapshot, fill DevExpress report parameters and controls, write a
' decoded logo to a temp file, and drive a periodic sync timer. BuildOfflineKitchen runs a chain
' of gates (invoice kind, restaurant flag, kitchen permission, paper type) and then builds an
' invoice table. It matches each row to kitchen and bar printer names, taken from the snapshot
' item or from names parsed out of the queue item's print JSON, and turns rows into report slips.
' The shared _syncTimer and _syncBusy fields tie StartSync, StopSync, KickSync and SyncTick
' together.
Imports System.Net.Http
Imports System.Threading
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Friend NotInheritable Class SilaCashierAgentHost

    ''' <summary>
    ''' Each early exit returns a plan with only Skipped set and no slips, so callers can tell why
    ''' nothing printed. A sheet_id missing from the snapshot's books is the one case that throws
    ''' (409), and a zero or absent sheet_id also ends up there because FindById returns Nothing for
    ''' id 0.
    ''' </summary>
    Friend Shared Function BuildOfflineKitchen(item As QueueItem, payload As JObject, snapshot As JObject) As OfflineKitchenPlan
        Dim plan As New OfflineKitchenPlan()
        If item.Kind <> "sale.invoice" Then
            plan.Skipped = "not_sale"
            Return plan
        End If
        Dim sheetId = LongOf(payload("sheet_id"))
        Dim book = FindById(snapshot("books"), sheetId)
        If book Is Nothing Then Throw New AgentFailure(409, "AGENT_BOOK_MISSING")
        Dim settings = ObjectOf(snapshot("settings"))
        Dim user = ObjectOf(snapshot("user"))
        Dim kitchen = ObjectOf(snapshot("kitchen"))
        ' شرط المطبخ نفسه: المفعّل (من الإعدادات أو من البطاقة)، ومسموح الطباعة بالمطبخ
        If Not (DecOf(settings("resturant")) = 1 OrElse DecOf(book("resturant")) = 1) OrElse Not BoolOf(kitchen("enabled")) Then
            ' Reached when neither the settings nor the book has resturant equal to 1, or when the
            ' kitchen section is not enabled.
            plan.Skipped = "not_restaurant"
            Return plan
        End If
        If Not BoolOf(kitchen("allowKitchenPrint")) Then
            plan.Skipped = "permission"
            Return plan
        End If
        Dim paperSize = DecOf(settings("paperType"))
        ' A positive settings paperType wins and is shifted down by one; otherwise the book's
        ' paperType is used as is. Only a resolved value of 2 continues. For example, settings 3
        ' gives 2 and proceeds, while settings 2 gives 1 and is skipped; settings 0 with book 2
        ' proceeds.
        If If(paperSize > 0, paperSize - 1, DecOf(book("paperType"))) <> 2 Then
            plan.Skipped = "paper"
            Return plan
        End If
        ' أعمدة إضافية حتى تطبع الفاتورة الحرارية مطابقة لنظيرتها المتصلة:
        ' تعليق الفاتورة على رأسها، وتعليق كل صنف (رقم الطلبية) أسفل اسمه في عمود الصنف
        Dim foundNote As Decimal, foundPrice As Decimal
        Dim table = BuildInvoiceTable(item, payload, snapshot, sheetId, foundNote, foundPrice)
        ' Added after the table is built so the row loop below can fill them; both report variants
        ' read them from their data source.
        table.Columns.Add("TalabyaID", GetType(String))
        table.Columns.Add("FatoraNote", GetType(String))

        Dim note As String = TextOf(payload("note")).Trim()
        Dim customer = FindById(snapshot("accounts"), LongOf(payload("account_id")))
        ' A blank invoice note falls back to the customer's name; an account_id of 0 finds no
        ' customer and leaves the note empty.
        If note.Length = 0 AndAlso customer IsNot Nothing Then note = TextOf(customer("name")).Trim()
        Dim userName As String = TextOf(user("name"))
        Dim Pcs As Decimal = 0.000D
        Dim printerNames As New List(Of String)()
        Dim barNames As New List(Of String)()
        Dim categoryIds As New List(Of Long)()
        Dim namesByLine As Dictionary(Of Integer, PendingLineName) = PrintNames(item)
        ' The three lists are filled in row order, so index i in each one matches table.Rows(i);
        ' every later loop depends on this alignment.
        For Each row As DataRow In table.Rows
            row("TalabyaID") = item.Ref
            row("FatoraNote") = note
            row("FatoraKmia") = DirectCast(row("FatoraKmia"), Decimal) + Pcs
            ' Ad-hoc lines carry ItemID 0, which FindById never matches, so they always take the
            ' pending-name branch when PrintNames has their PayloadLine.
            Dim snapItem As JObject = FindById(snapshot("items"), CLng(row("ItemID")))
            Dim printers As JObject = If(snapItem Is Nothing, New JObject(), ObjectOf(snapItem("printers")))
            ' أسماء كندية (بنود ad-hoc): المطابخ من اختيارات المخزن لا من تعيين المادة الوهمية
            ' (ItemID=0)؛ وإلا نستخدم تعيين الصنف الحقيقي من اللقطة.
            Dim pn As PendingLineName = Nothing
            ' A row with no snapshot item and no pending name falls to the Else branch with an
            ' empty JObject, giving empty printer names and category 0.
            If snapItem Is Nothing AndAlso namesByLine.TryGetValue(CInt(row("PayloadLine")), pn) Then
                printerNames.Add(pn.Kitchen)
                barNames.Add(pn.Bar)
                categoryIds.Add(pn.CategoryId)
            Else
                printerNames.Add(TextOf(printers("kitchen")).Trim())
                barNames.Add(TextOf(printers("bar")).Trim())
                categoryIds.Add(LongOf(printers("categoryId")))
            End If
        Next
        ' Without grouping, each row whose kitchen name passes ShouldPrintTicket gets its own
        ' single-line slip.
        If Not BoolOf(kitchen("groupTickets")) Then
            ' طلبية لكل بند (الافتراضي)
            For i As Integer = 0 To table.Rows.Count - 1
                If SilaTalabyaPrintPlanner.ShouldPrintTicket(printerNames(i)) Then
                    Dim rpt = New RptTalabia()
                    rpt.DataSource = SilaTalabyaPrintPlanner.ExtractSingleLineTable(table, i)
                    rpt.Parameters("FatoraNote").Value = note
                    rpt.Parameters("ItemName").Value = table.Rows(i)("ItemName").ToString()
                    rpt.Parameters("FatoraKmia").Value = table.Rows(i)("FatoraKmia").ToString()
                    rpt.Parameters("UserName").Value = userName
                    plan.Slips.Add(New OfflineSlip() With {.SilaPrinter = printerNames(i), .Role = "kitchen", .Report = rpt})
                End If
            Next
        Else
            ' Distinct (category, kitchen printer) pairs in first-seen order. For example, rows
            ' A(5,"K1"), B(5,"K1"), C(7,"K1") give two pairs and two slips, the first holding A
            ' and B.
            Dim kitchenPrinters As New List(Of Tuple(Of Long, String))()
            For i As Integer = 0 To table.Rows.Count - 1
                ' Local copy so the lambda reads this iteration's index rather than the loop
                ' variable.
                Dim idx = i
                If Not kitchenPrinters.Any(Function(x) x.Item1 = categoryIds(idx) AndAlso x.Item2 = printerNames(idx)) Then
                    kitchenPrinters.Add(Tuple.Create(categoryIds(i), printerNames(i)))
                End If
            Next
            For Each item1 As Tuple(Of Long, String) In kitchenPrinters
                ' طلبية مجمعة لكل مطبخ
                If SilaTalabyaPrintPlanner.ShouldPrintTicket(item1.Item2) Then
                    ' Clone copies only the schema; ImportRow then copies the matching rows with
                    ' their values, leaving the source table untouched.
                    Dim device As DataTable = table.Clone()
                    For iSub As Integer = 0 To table.Rows.Count - 1
                        If categoryIds(iSub) = item1.Item1 AndAlso SamePrinter(printerNames(iSub), item1.Item2) Then
                            device.ImportRow(table.Rows(iSub))
                        End If
                    Next
                    ' A pair can collect no rows when SamePrinter rejects names that the exact
                    ' comparison in the pair list accepted; such pairs are skipped.
                    If device.Rows.Count = 0 Then Continue For
                    Dim rpt = New RptTalabia_Group()
                    rpt.DataSource = device
                    rpt.Parameters("FatoraNote").Value = note
                    rpt.Parameters("UserName").Value = userName
                    plan.Slips.Add(New OfflineSlip() With {.SilaPrinter = item1.Item2, .Role = "kitchen", .Report = rpt})
                End If
            Next
        End If
        ' طلبية بار مجمعة (XrLabelTalabya مخفي) على طابعات البار
        Dim barPrinters As New List(Of String)
        ' Bar printers are gathered the same way for every row, including empty names;
        ' ShouldPrintTicket below decides which of them get a slip.
        For i As Integer = 0 To table.Rows.Count - 1
            Dim idx = i
            If Not barPrinters.Any(Function(x) x = barNames(idx)) Then
                barPrinters.Add(barNames(i))
            End If
        Next
        For Each barPrinter As String In barPrinters
            If SilaTalabyaPrintPlanner.ShouldPrintTicket(barPrinter) Then

                Dim device As DataTable = table.Clone()
                For iSub As Integer = 0 To table.Rows.Count - 1
                    If SamePrinter(barNames(iSub), barPrinter) Then
                        device.ImportRow(table.Rows(iSub))
                    End If
                Next
                If device.Rows.Count <> 0 Then
                    Dim rpt = New RptTalabia_Group()
                    ' The grouped report is reused for the bar by swapping the kitchen heading for
                    ' the bar heading.
                    rpt.XrLabelTalabya.Visible = False
                    rpt.XrLabelBar.Visible = True
                    rpt.Parameters("FatoraNote").Value = note
                    rpt.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                    ' The extra-items notice appears only when there is more than one distinct bar
                    ' name; names that ShouldPrintTicket rejects still count.
                    rpt.Parameters("BarNote").Value = If(barPrinters.Count > 1, "يوجد أصـنـاف أخرى لـهذه الـطلبيــة", "")
                    rpt.Parameters("UserName").Value = userName
                    rpt.DataSource = device
                    plan.Slips.Add(New OfflineSlip() With {.SilaPrinter = barPrinter, .Role = "bar", .Report = rpt})
                End If
            End If
        Next
        Return plan
    End Function
    ''' <summary>
    ''' Maps payload line index to the pending line name from the print JSON. At most 500 entries
    ''' are read, entries whose line is not an integer token or whose name is blank are dropped, and
    ''' the first entry wins for a repeated line. Any exception is logged and the entries mapped so
    ''' far are returned.
    ''' </summary>
    Private Shared Function PrintNames(item As QueueItem) As Dictionary(Of Integer, PendingLineName)
        Dim map As New Dictionary(Of Integer, PendingLineName)()
        If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.PrintJson) Then Return map
        Try
            Dim rootObj As JObject = TryCast(ParseToken(item.PrintJson), JObject)
            Dim arr As JArray = If(rootObj Is Nothing, Nothing, TryCast(rootObj("names"), JArray))
            If arr Is Nothing Then Return map
            For Each t As JToken In arr.Take(500)
                Dim o As JObject = TryCast(t, JObject)
                If o Is Nothing OrElse o("line") Is Nothing OrElse o("line").Type <> JTokenType.Integer Then Continue For
                ' The line is clamped to -1..10000, so 20000 becomes 10000 and -5 becomes -1,
                ' which the check below rejects.
                Dim ln = CInt(Math.Max(-1L, Math.Min(10000L, LongOf(o("line")))))
                Dim nm = TextOf(o("item_name")).Trim()
                If ln >= 0 AndAlso nm.Length <> 0 AndAlso Not map.ContainsKey(ln) Then
                    map(ln) = New PendingLineName() With {
                        .ItemName = If(nm.Length > 300, nm.Substring(0, 300), nm),
                        .UnitName = TextOf(o("unit_name")).Trim(),
                        .Kitchen = TextOf(o("kitchen")).Trim(),
                        .Bar = TextOf(o("bar")).Trim(),
                        .CategoryId = LongOf(o("category_id"))}
                End If
            Next
        Catch ex As Exception
            Log("PRINT_NAMES_IGNORED " & ex.GetType().Name)
        End Try
        Return map
    End Function
    ''' <summary>
    ''' Never returns Nothing, so callers can index the result directly; a missing key then yields
    ''' Nothing, which the TextOf/DecOf helpers receive.
    ''' </summary>
    Private Shared Function ObjectOf(token As JToken) As JObject
        Return If(TryCast(token, JObject), New JObject())
    End Function
    ''' <summary>
    ''' Linear scan returning the first object whose id matches; a non-array token or id 0 returns
    ''' Nothing.
    ''' </summary>
    Private Shared Function FindById(list As JToken, id As Long) As JObject
        Dim arr = TryCast(list, JArray)
        If arr Is Nothing OrElse id = 0 Then Return Nothing
        For Each t In arr
            Dim o = TryCast(t, JObject)
            If o IsNot Nothing AndAlso LongOf(o("id")) = id Then Return o
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Prefixes the account number when present, so number 12 and name Cash give "12-Cash"; a blank
    ''' number gives just the name.
    ''' </summary>
    Private Shared Function AccountDisplayName(account As JObject) As String
        If account Is Nothing Then Return ""
        Dim code As String = TextOf(account("num")).Trim()
        Dim name As String = TextOf(account("name")).Trim()
        Return If(code.Length > 0, code & "-" & name, name)
    End Function
    ''' <summary>
    ''' An unknown currency id, including 0, falls back to the snapshot's system currency name.
    ''' </summary>
    Private Shared Function CurrencyName(snapshot As JObject, currencyId As Long) As String
        Dim c = FindById(snapshot("currencies"), currencyId)
        If c IsNot Nothing Then Return TextOf(c("name")).Trim()
        Return TextOf(ObjectOf(snapshot("systemCurrency"))("name")).Trim()
    End Function
    ''' <summary>
    ''' The payload's store_id takes priority; 0 falls back to the book's storeId, and an unmatched
    ''' store gives an empty name.
    ''' </summary>
    Private Shared Function StoreName(snapshot As JObject, payload As JObject, book As JObject) As String
        Dim sid = LongOf(payload("store_id"))
        If sid = 0 Then sid = LongOf(book("storeId"))
        Dim store = FindById(snapshot("stores"), sid)
        Return If(store Is Nothing, "", TextOf(store("name")))
    End Function
    ''' <summary>
    ''' Any failure while converting the amount to words gives an empty string instead of stopping
    ''' the report.
    ''' </summary>
    Private Shared Function AmountWords(amount As Decimal, currName As String) As String
        Try
            Return Convert.ToString(New SilaDataAccess().NumericStrings(CObj(amount), currName, "جزء"), System.Globalization.CultureInfo.InvariantCulture)
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Layouts are stored per report name as base64 under the book's layouts object; an empty entry
    ''' keeps the report's built-in layout, and a decode or apply failure is only logged.
    ''' </summary>
    Private Shared Sub ApplySnapshotLayout(report As XtraReport, book As JObject, reportName As String)
        Dim encoded As String = TextOf(ObjectOf(book("layouts"))(reportName)).Trim()
        If encoded.Length = 0 Then Return
        Try
            FrmReportsDesigner.ApplyLayoutFromXmlPreservingDataMember(report, Convert.FromBase64String(encoded))
        Catch ex As Exception
            Log("LAYOUT_UNREADABLE " & reportName & " " & ex.GetType().Name)
        End Try
    End Sub
    ''' <summary>
    ''' logoSetting 1 aligns right, 2 left and 0 center; any other value leaves the alignment the
    ''' layout already has. A non-empty bottomNote replaces the company note.
    ''' </summary>
    Private Shared Sub ApplyCompany(report As XtraReport, company As JObject, bottomNote As String, logoFile As String)
        Dim logo As XRPictureBox = TryCast(report.FindControl("Logo", True), XRPictureBox)
        If logo IsNot Nothing Then
            logo.ImageUrl = logoFile
            Dim ls As Decimal = DecOf(company("logoSetting"))
            If ls = 1 Then
                logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleRight
            ElseIf ls = 2 Then
                logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
            ElseIf ls = 0 Then
                logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
            End If
        End If
        ReportParam(report, "FatoraTitel", TextOf(company("title")))
        ReportParam(report, "FatoraSubTitel", TextOf(company("subtitle")))
        ReportParam(report, "Adress", TextOf(company("address")))
        ReportParam(report, "FatoraTitel_2", TextOf(company("title2")))
        ReportParam(report, "FatoraSubTitel_2", TextOf(company("subtitle2")))
        ReportParam(report, "Adress_2", TextOf(company("address2")))
        ReportParam(report, "Note", If(bottomNote <> "", bottomNote, TextOf(company("note"))))
    End Sub
    ''' <summary>
    ''' Each successful call writes a new uniquely named file under Root\tmp and returns its path.
    ''' The extension comes from the leading byte signature, and an unrecognized signature, empty
    ''' input or any failure returns an empty string.
    ''' </summary>
    Friend Shared Function WriteLogoFile(snapshot As JObject) As String
        Try
            Dim b64 As String = TextOf(ObjectOf(snapshot("company"))("logoBase64")).Trim()
            If b64.Length = 0 Then Return ""
            Dim comma As Integer = b64.IndexOf(","c)
            ' Strips a data URL prefix so only the base64 part after the first comma is decoded.
            If b64.StartsWith("data:", StringComparison.OrdinalIgnoreCase) AndAlso comma > 0 Then b64 = b64.Substring(comma + 1)
            Dim bytes As Byte() = Convert.FromBase64String(b64)
            Dim ext As String = ""
            If bytes.Length > 8 AndAlso bytes(0) = 137 AndAlso bytes(1) = 80 Then ext = ".png"
            If bytes.Length > 3 AndAlso bytes(0) = 255 AndAlso bytes(1) = 216 Then ext = ".jpg"
            If bytes.Length > 3 AndAlso bytes(0) = 66 AndAlso bytes(1) = 77 Then ext = ".bmp"
            If bytes.Length > 6 AndAlso bytes(0) = 71 AndAlso bytes(1) = 73 AndAlso bytes(2) = 70 Then ext = ".gif"
            If ext.Length = 0 Then Return ""
            Dim dir As String = System.IO.Path.Combine(Root, "tmp")
            System.IO.Directory.CreateDirectory(dir)
            Dim file As String = System.IO.Path.Combine(dir, "logo-" & Guid.NewGuid().ToString("N") & ext)
            System.IO.File.WriteAllBytes(file, bytes)
            Return file
        Catch ex As Exception
            Log("LOGO_UNREADABLE " & ex.GetType().Name)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' The null check lets callers set parameters that a snapshot layout may have removed without
    ''' failing; the control helpers below follow the same pattern.
    ''' </summary>
    Private Shared Sub ReportParam(report As XtraReport, name As String, value As Object)
        Dim p As Parameter = report.Parameters(name)
        If p IsNot Nothing Then p.Value = value
    End Sub
    Private Shared Sub ReportVisible(report As XtraReport, name As String, visible As Boolean)
        Dim c As XRControl = report.FindControl(name, True)
        If c IsNot Nothing Then c.Visible = visible
    End Sub
    Private Shared Sub ReportText(report As XtraReport, name As String, text As String)
        Dim c As XRControl = report.FindControl(name, True)
        If c IsNot Nothing Then c.Text = text
    End Sub
    Private Shared Sub ReportFormat(report As XtraReport, name As String, format As String)
        Dim l As XRLabel = TryCast(report.FindControl(name, True), XRLabel)
        If l IsNot Nothing Then l.TextFormatString = format
    End Sub


    ''' <summary>
    ''' Each call makes a new handler with cookies off and redirects not followed, and any request
    ''' taking over 10 seconds times out.
    ''' </summary>
    Private Shared Function CreateHttpClient() As HttpClient
        Dim handler As New HttpClientHandler() With {.UseProxy = True, .UseCookies = False, .AllowAutoRedirect = False}
        Return New HttpClient(handler) With {.Timeout = TimeSpan.FromSeconds(10)}
    End Function
    Private Shared ReadOnly Property SyncIntervalMs As Integer
        Get
            ' Ticks every 2 seconds in test mode, otherwise every 10 seconds.
            Return If(_testMode, 2000, 10000)
        End Get
    End Property
    Private Shared Sub StartSync()
        ' The first tick comes after one full interval and then repeats at the same period.
        _syncTimer = New System.Threading.Timer(AddressOf SyncTick, Nothing, SyncIntervalMs, SyncIntervalMs)
    End Sub
    Private Shared Sub StopSync()
        ' The field is cleared before disposing so that KickSync, which reads the field, sees
        ' Nothing rather than a disposed timer.
        Dim t = _syncTimer : _syncTimer = Nothing
        If t IsNot Nothing Then t.Dispose()
    End Sub
    ''' <summary>جدولة مزامنة فورية عند وصول طلب جديد (شبكة أمان للمؤقت).</summary>
    Private Shared Sub KickSync()
        Try
            Dim t = _syncTimer
            ' Moves the next tick to 300 ms from now, then resumes the normal period; the empty
            ' Catch absorbs a race with StopSync disposing the timer.
            If t IsNot Nothing Then t.Change(300, SyncIntervalMs)
        Catch
        End Try
    End Sub
    Private Shared Sub SyncTick(state As Object)
        ' Exchange returns the previous flag, so a tick that finds 1 is skipped because another
        ' tick is still running; the Finally resets the flag even when StationOnce throws.
        If Interlocked.Exchange(_syncBusy, 1) <> 1 Then
            Try
                ' A SyncOnce failure is logged here so that StationOnce still runs in the same
                ' tick; StationOnce failures fall to the outer Catch.
                Try : SyncOnce() : Catch ex As Exception : Log("SYNC_FAILED " & ex.GetType().Name) : End Try
                StationOnce()
            Catch ex As Exception
                Log("STATION_FAILED " & ex.GetType().Name)
            Finally
                Interlocked.Exchange(_syncBusy, 0)
            End Try
        End If
    End Sub

End Class
