' Turns print jobs into PDF bytes and keeps the site's shared logo in step with the local
' installation. RenderReport builds a right-to-left DevExpress grid from a loaded or captured
' report result and prints it through a component link. Snapshot copies an invoice shape's first
' row into a Snap, which BuildTreeInfo and BuildExtraInfo turn into text blocks. The native-print
' helpers set parameters, logo, signature and a state mark on an XtraReport before ExportNumberPdf
' or ExportPdf writes it out. SyncBranding shares a last-run timestamp across calls so it does its
' work at most every ten minutes.
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebPrints

    ''' <summary>
    ''' Statement reports go to their own renderer and skip the rest. DemandCapturedCatalogCurrent
    ''' runs once before the grid is built and again after the PDF is written, so a failing check
    ''' stops the bytes from being returned at either point.
    ''' </summary>
    Friend Shared Function RenderReport(cs As String, user As PrintUser, job As DataRow, Optional captured As ReportResult = Nothing) As Byte()
        If IsStatementReport(Txt(job, "ReportKey")) Then Return RenderStatementReport(cs, user, job, captured)
        ' The two-argument If yields the captured result when one was passed; LoadReport runs only
        ' when captured is Nothing.
        Dim p = If(captured, LoadReport(cs, user, job, False))
        DemandCapturedCatalogCurrent(p)
        Dim row = p.Entry
        Dim columns = p.Columns
        Dim shown = p.Shown
        Dim truncated = p.Truncated
        Dim data = p.Data
        Dim title = Txt(row, "Title")
        ' The title gains up to three extra lines: financial scope, then a date line, then a
        ' truncation note.
        If p.FinancialScope <> "" Then title &= vbCrLf & p.FinancialScope
        Dim datePattern = DateFormat()
        ' Both bounds must be present and typed as Date to print a range; a "from" without "to"
        ' falls through to the as_of branch, and a non-Date value prints nothing.
        If shown.ContainsKey("from") AndAlso shown.ContainsKey("to") AndAlso TypeOf shown("from") Is Date AndAlso TypeOf shown("to") Is Date Then
            title &= vbCrLf & "  من تاريخ: " & CDate(shown("from")).ToString(datePattern, Globalization.CultureInfo.InvariantCulture) & " -  إلى تاريخ: " & CDate(shown("to")).ToString(datePattern, Globalization.CultureInfo.InvariantCulture)
        ElseIf shown.ContainsKey("as_of") AndAlso TypeOf shown("as_of") Is Date Then
            title &= vbCrLf & "  حتى تاريخ: " & CDate(shown("as_of")).ToString(datePattern, Globalization.CultureInfo.InvariantCulture)
        End If
        ' The note quotes ReportPrintMaxRows in invariant digits, so the printed limit always
        ' matches the cap used when loading.
        If truncated Then title &= vbCrLf & "  (أول " & ReportPrintMaxRows.ToString(Globalization.CultureInfo.InvariantCulture) & " سطر؛ ضيّق الفلاتر لطباعة الباقي)"
        Using ps As New DevExpress.XtraPrinting.PrintingSystem()
            Using grid As New DevExpress.XtraGrid.GridControl()
                Dim view As New DevExpress.XtraGrid.Views.Grid.GridView(grid)
                grid.MainView = view
                grid.DataSource = data
                grid.RightToLeft = RightToLeft.Yes
                ' A BindingContext plus ForceInitialize make the view create its columns from the
                ' data source now, so ColumnByFieldName below can find them off screen.
                grid.BindingContext = New BindingContext()
                grid.ForceInitialize()
                view.OptionsView.ShowGroupPanel = False
                view.OptionsPrint.AutoWidth = True
                Dim hasTotal As Boolean = False
                Dim firstNumeric As DevExpress.XtraGrid.Columns.GridColumn = Nothing
                ' Column definitions absent from the data are skipped. Example: [name:text,
                ' amount:numeric total=true] gives amount a Sum footer, and name, as the first
                ' column that takes no sum, whatever its type, carries the row-count label.
                For Each colDef As JObject In columns
                    Dim gc = view.Columns.ColumnByFieldName(JsonText(colDef("key")))
                    If gc Is Nothing Then Continue For
                    gc.Caption = If(JsonText(colDef("caption")), gc.FieldName)
                    gc.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                    gc.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                    Dim kind = If(JsonText(colDef("type")), "text")
                    ' Numeric kinds print with three decimals; a missing type counts as "text".
                    If ReportNumericTypes.Contains(kind) Then
                        gc.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                        gc.DisplayFormat.FormatString = "n3"
                    End If
                    ' Only the exact text "true" marks a total, and only on a numeric kind; a
                    ' total flag on a text column makes it a candidate for the count label
                    ' instead.
                    If JsonText(colDef("total")) = "true" AndAlso ReportNumericTypes.Contains(kind) Then
                        gc.Summary.Add(DevExpress.Data.SummaryItemType.Sum, gc.FieldName, "{0:n3}")
                        hasTotal = True
                    ElseIf firstNumeric Is Nothing Then
                        firstNumeric = gc
                    End If
                Next
                ' The count label is added only when at least one sum exists, so reports without
                ' totals show no footer at all.
                If hasTotal AndAlso firstNumeric IsNot Nothing Then _
                    firstNumeric.Summary.Add(DevExpress.Data.SummaryItemType.Count, firstNumeric.FieldName, "الإجمالي ({0:n0})")
                ' Show the total-row footer only when a column is marked as a total.
                view.OptionsView.ShowFooter = hasTotal

                ' A fresh PrintableComponentLink per request, with the header and
                ' footer handlers scoped to this export.
                Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(ps) With {.Component = grid}
                ps.Links.Add(link)
                ' Right-to-left preparation runs before the header and footer handlers are
                ' attached.
                SilaGridPrint.PrepareRightToLeft(link)
                AddHandler link.CreateReportHeaderArea, Sub(x, z) ReportHeaderArea(z, title)
                ' The print time is captured once, so every page footer shows the same moment.
                Dim printDate As Date = Date.Now
                AddHandler link.CreateMarginalFooterArea, Sub(x, z) ReportFooterArea(z, user.Name, printDate)
                link.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
                ' Any Orientation other than exactly "portrait", including blank, prints
                ' landscape.
                link.Landscape = Txt(row, "Orientation") <> "portrait"
                link.Margins.Bottom = 40
                link.Margins.Top = 5
                link.Margins.Left = 5
                link.Margins.Right = 5
                link.RightToLeftLayout = True
                ' The default page header content is cleared so only the custom report header area
                ' shows.
                Dim layoutLink = TryCast(link.PageHeaderFooter, DevExpress.XtraPrinting.PageHeaderFooter)
                If layoutLink IsNot Nothing Then layoutLink.Header.Content.Clear()
                ' CreateDocument raises the header and footer events; it must run before
                ' ExportToPdf, which writes the built pages.
                link.CreateDocument()
                Using ms As New IO.MemoryStream()
                    ps.ExportToPdf(ms)
                    DemandCapturedCatalogCurrent(p)
                    Return ms.ToArray()
                End Using
            End Using
        End Using
    End Function

    ' Push the company branding through to the site's sila_web.Branding table so
    ' every page shares the same logo. The logo is read from the client's own
    ' installation (TblInfo.ImagePath + rsc/). No-ops when unchanged (SHA256), so
    ' it is safe to call every refresh; throttled to once per ten minutes. Never throws.
    Public Shared Sub SyncBranding(cs As String)
        ' The timestamp is stamped before the Try, so a failed attempt also waits the full ten
        ' minutes.
        If Date.UtcNow - lastBrandingUtc < TimeSpan.FromMinutes(10) Then Return
        lastBrandingUtc = Date.UtcNow
        Try
            ' TblInfo.ImagePath is the file name of the company logo, placed in rsc/.
            Dim imagePath = Convert.ToString(Scalar(cs, "SELECT TOP(1) ISNULL(ImagePath,N'') FROM dbo.TblInfo ORDER BY IDNumber"), Globalization.CultureInfo.InvariantCulture).Trim()
            ' A blank ImagePath yields an empty path, which the check below treats as no logo.
            Dim logoFile As String = If(imagePath = "", "", IO.Path.Combine(Windows.Forms.Application.StartupPath, "rsc", imagePath))

            Using sw As New SqlClient.SqlConnection(cs)
                sw.Open()
                ' No usable logo file -> clear the stored one so the site falls back to the default mark.
                If logoFile = "" OrElse Not IO.File.Exists(logoFile) OrElse New IO.FileInfo(logoFile).Length > 2 * 1024 * 1024 Then
                    VelratoStoreRepository.Exec(sw, Nothing, "UPDATE sila_web.Branding SET Logo=NULL,LogoType=NULL,LogoHash=NULL,UpdatedUtc=SYSUTCDATETIME() WHERE Id=1 AND Logo IS NOT NULL")
                    Return
                End If
                ' The hash covers the raw file bytes, so any change to the file, even a same-sized
                ' one, counts as new.
                Dim lbytes = IO.File.ReadAllBytes(logoFile)
                Dim lhash As Byte()
                Using h As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
                    lhash = h.ComputeHash(lbytes)
                End Using
                Dim ltype = ImageType(lbytes)
                ' An unrecognised format returns without touching the stored logo, unlike a
                ' missing file, which clears it.
                If ltype = "" Then Return
                ' The row with Id=1 is created first if absent, then updated only when no hash is
                ' stored or the hash differs. Any error in this block is swallowed by the empty
                ' Catch.
                VelratoStoreRepository.Exec(sw, Nothing, "IF NOT EXISTS(SELECT 1 FROM sila_web.Branding WHERE Id=1) INSERT sila_web.Branding(Id) VALUES(1); UPDATE sila_web.Branding SET Logo=@l,LogoType=@t,LogoHash=@h,UpdatedUtc=SYSUTCDATETIME() WHERE Id=1 AND (LogoHash IS NULL OR LogoHash<>@h)",
                    "@l", lbytes, "@t", ltype, "@h", lhash)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Picks a MIME type from the leading bytes, each test also demanding a minimum length; the
    ''' first match wins, and an empty string means unsupported.
    ''' </summary>
    Private Shared Function ImageType(bytes As Byte()) As String
        If bytes.Length > 8 AndAlso bytes(0) = &H89 AndAlso bytes(1) = &H50 Then Return "image/png"
        If bytes.Length > 3 AndAlso bytes(0) = &HFF AndAlso bytes(1) = &HD8 Then Return "image/jpeg"
        If bytes.Length > 3 AndAlso bytes(0) = &H42 AndAlso bytes(1) = &H4D Then Return "image/bmp"
        If bytes.Length > 6 AndAlso bytes(0) = &H47 AndAlso bytes(1) = &H49 AndAlso bytes(2) = &H46 Then Return "image/gif"
        Return ""
    End Function

    ' ===== Native printing =====

    ' Snapshot the bound values off a shape data table: the invoice header values,
    ' store / room / due-date details and the totals.
    Friend Shared Function Snapshot(data As DataTable, sysCurrName As String) As Snap
        ' A null or empty table returns a Snap left at its defaults. Values come from the first
        ' row only, except the quantity sum below.
        Dim s As New Snap
        If data Is Nothing OrElse data.Rows.Count = 0 Then Return s
        Dim first = data.Rows(0)
        Dim datePattern = DateFormat()
        s.FatoraID = CLng(Num(first, "FatoraID"))
        s.TreeID = CLng(Num(first, "TreeID"))
        s.CurrID = CLng(Num(first, "CurrID"))
        ' A missing exchange-rate value defaults to 1, so amounts stay unscaled.
        s.CurrSarf = If(HasValue(first, "CurrSarf"), Num(first, "CurrSarf"), 1D)
        s.TreeName = Txt(first, "TreeName")
        s.TreeOnlyName = Txt(first, "PrintTreeOnlyName")
        s.MobileNo = Txt(first, "PrintMobileNo")
        s.FatoraNote = Txt(first, "FatoraNote").Trim()
        s.FatoraDetailsNote = Txt(first, "FatoraDetailsNote").Trim()
        s.FatoraPCs = Txt(first, "FatoraPCs")
        ' With no piece-count text, quantities are summed across all rows and shown with three
        ' decimals in the current culture. Example: FatoraKmia 2 and 1.5 give 3.5, shown as
        ' "3.500" where the period is the decimal separator. With no FatoraKmia column the text is
        ' zero in that format.
        If s.FatoraPCs.Trim() = "" Then
            Dim FatoraPCs0 As Decimal = 0
            If data.Columns.Contains("FatoraKmia") Then
                For Each kRow As DataRow In data.Rows
                    FatoraPCs0 += Num(kRow, "FatoraKmia")
                Next
            End If
            s.FatoraPCs = FatoraPCs0.ToString("n3", Globalization.CultureInfo.CurrentCulture)
        End If
        s.CurrFatoraAlsafy = Num(first, "CurrFatoraAlsafy")
        ' Each Print- column is read with the plain column as its alternative value.
        s.StoreName = TxtOr(first, "PrintStoreName", Txt(first, "StoreName"))
        s.FromStoreName = TxtOr(first, "PrintFromStoreName", Txt(first, "FromStoreName"))
        s.ToStoreName = TxtOr(first, "PrintToStoreName", Txt(first, "ToStoreName"))
        s.FromTreeCostID = CLng(Num(first, "FromTreeCostID"))
        s.FromTreeCostName = Txt(first, "FromTreeCostName")
        s.ToTreeCostName = Txt(first, "ToTreeCostName")
        s.FromStoreAmen = Txt(first, "FromStoreAmen").Trim()
        s.ToStoreAmen = Txt(first, "ToStoreAmen").Trim()
        s.HajezID = Txt(first, "HajezID")
        s.RoomName = TxtOr(first, "PrintRoomName", Txt(first, "RoomName")).Trim()
        s.CheckInDateText = DateText(first, "CheckInDate", datePattern)
        s.CheckOutDateText = DateText(first, "CheckOutDate", datePattern)
        s.RealCheckOutDateText = DateText(first, "RealCheckOutDate", datePattern)
        ' A due date takes precedence over a delivery date. The delivery form adds the time and
        ' the weekday name, which comes from the current culture.
        If HasValue(first, "EstehqaqDate") Then
            s.EstehqaqInfo = "   تاريخ الإستحقاق : " & CDate(first.Item("EstehqaqDate")).ToString(datePattern, Globalization.CultureInfo.InvariantCulture)
        ElseIf HasValue(first, "DocumentDateTaslem") Then
            Dim taslem As DateTime = CDate(first.Item("DocumentDateTaslem"))
            s.EstehqaqInfo = "   تاريخ الإستلام : " & taslem.ToString(datePattern & " HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & " " & taslem.ToString("dddd", Globalization.CultureInfo.CurrentCulture)
        End If
        s.GarmetraAmalID = CLng(Num(first, "GarmetraAmalID"))
        s.GarmetraAmalName = TxtOr(first, "PrintGarmetraAmalName", Txt(first, "GarmetraAmalName"))
        s.TypeFatora = Txt(first, "TypeFatora").Trim()
        s.GroupFatora = Txt(first, "GroupFatora").Trim()
        s.AltasnefFatora = Txt(first, "AltasnefFatora").Trim()
        s.TalabyaID = CLng(Num(first, "TalabyaID"))
        s.TreeID_Card = CLng(Num(first, "TreeID_Card"))
        s.CurrFatoraAlmadfoCard = Num(first, "CurrFatoraAlmadfoCard")
        ' Only FatoraType values 0 to 3 set a payment-type text; any other value leaves the Snap
        ' default.
        Dim factionNo As Long = CLng(Num(first, "FatoraType"))
        ' The invoice payment-type text printed by FatoraType.
        Select Case factionNo
            Case 0 : s.FatoraTypeText = "خالص"
            Case 1 : s.FatoraTypeText = "غير خالص"
            Case 2 : s.FatoraTypeText = "فاتورة حجز"
            Case 3 : s.FatoraTypeText = "في الطريق"
        End Select
        ' The currency name falls back to sysCurrName twice: once when the Print column is absent,
        ' and again when its trimmed text is empty.
        s.CurrName = TxtOr(first, "PrintCurrName", sysCurrName).Trim()
        If s.CurrName = "" Then s.CurrName = sysCurrName
        Return s
    End Function

    ' Build the detail block printed at the top of the invoice: mobile, store lines
    ' (or the room reservation line), currency, due date and work order.
    Friend Shared Function BuildTreeInfo(s As Snap, currName As String, currNote As String, prog As DataRow, formType As Long, hotel As Boolean) As String
        ' Store lines are added for every system type except 1 and 4.
        Dim systemType As Decimal = Num(prog, "SystemType")
        Dim storeLine As String = ""
        ' formType 10 prints the from/to store pair instead of one store, and adds paired
        ' follow-up lines only when FromTreeCostID is nonzero or FromStoreAmen is not blank.
        If systemType <> 1 AndAlso systemType <> 4 Then
            storeLine = If(formType <> 10, "المخزن: " & s.StoreName,
                        "مخزن الإخراج: " & s.FromStoreName & "   |   مخزن الإدخال: " & s.ToStoreName &
                        (If(s.FromTreeCostID <> 0, vbCrLf & vbCrLf & "مركز تكلفة الإخراج: " & s.FromTreeCostName & "   |   مركز تكلفة الإدخال: " & s.ToTreeCostName, "") &
                         (If(s.FromStoreAmen.Trim() <> "", vbCrLf & vbCrLf & "أمين مخزن الإخراج: " & s.FromStoreAmen & "   |   أمين مخزن الإدخال: " & s.ToStoreAmen, ""))))
            storeLine = vbCrLf & vbCrLf & storeLine
        End If
        ' In hotel mode with rooms licensed, the reservation line replaces any store line built
        ' above.
        If hotel AndAlso RoomsLicensed() Then
            storeLine = "رقم الحجز : " & s.HajezID & " - " & s.RoomName &
                "   |   تاريخ الدخول: " & s.CheckInDateText &
                "  |  تاريخ الخروج: " & s.CheckOutDateText &
                "  |  تاريخ الخروج الفعلي: " & s.RealCheckOutDateText
            storeLine = vbCrLf & vbCrLf & storeLine
        End If
        ' The mobile line, with the +218 country code printed as a local 0.
        Dim mobileLine = If(s.MobileNo.Trim() <> "", vbCrLf & vbCrLf & "رقـم الـهـــاتـــف : " & s.MobileNo.Replace("+218", "0"), "")
        ' System type 5 omits the currency line. EstehqaqInfo is joined straight after it, since
        ' it carries its own leading spaces. Output order: mobile, store or room, currency plus
        ' date, then work order.
        Dim currencyLine = If(systemType <> 5, "عملـة الفاتورة : " & currName & currNote, "")
        Dim garmetraAmalLine = If(s.GarmetraAmalID <> 0, vbCrLf & vbCrLf & s.GarmetraAmalName, "")
        Return mobileLine & storeLine & vbCrLf & vbCrLf & currencyLine & s.EstehqaqInfo & garmetraAmalLine
    End Function

    ' The note + type block appended to the detail block on invoice sheets.
    Friend Shared Function BuildExtraInfo(s As Snap) As String
        ' The note segment ends with " | ". The type line prints group and classification even
        ' when those are blank, as long as TypeFatora is set.
        Dim extra As String = ""
        If s.FatoraDetailsNote.Trim() <> "" Then
            extra &= vbCrLf & vbCrLf & "البيـان: " & s.FatoraDetailsNote.Trim() & " | "
        End If
        If s.TypeFatora.Trim() <> "" Then
            extra &= vbCrLf & vbCrLf & "نوع الفاتورة: " & s.TypeFatora.Trim() & " | مجموعة الفاتورة: " & s.GroupFatora.Trim() & " | تصنيف الفاتورة: " & s.AltasnefFatora.Trim()
        End If
        Return extra
    End Function

    ' The room reservation line is printed only when the room management
    ' module is licensed.
    Private Shared Function RoomsLicensed() As Boolean
        ' Any failure in the access check counts as unlicensed, so the room line is dropped rather
        ' than the print failing.
        Try
            Return GlobalVariables.FormAccess("إدارة الغرف", False)
        Catch
            Return False
        End Try
    End Function

    ' Permission gate: a native print must not run a sheet the session is not
    ' permitted to print.
    Private Shared Sub DemandPrint(user As PrintUser, permissionKey As String)
        ' An empty permission key means the sheet has no gate; otherwise a missing permission
        ' throws a rejection before any rendering.
        If String.IsNullOrEmpty(permissionKey) Then Return
        If Not user.Web.Can(permissionKey) Then _
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
    End Sub

    ' Overlays the saved report layout, preserving the designer bindings
    ' (FrmReportsDesigner.ApplyLayoutFromXmlPreservingDataMember).
    Private Shared Sub ApplyStoredLayout(cs As String, report As XtraReport, reportName As String, sheetId As Long)
        ' The layout is keyed by report name and sheet id. With no stored bytes the report keeps
        ' its built-in layout.
        Dim xml = TryCast(Scalar(cs, "SELECT TOP 1 ReportLayout FROM dbo.TblReports WHERE ReportName=@n AND DocumentType=@d", "@n", reportName, "@d", CInt(sheetId)), Byte())
        If xml Is Nothing OrElse xml.Length = 0 Then Return
        FrmReportsDesigner.ApplyLayoutFromXmlPreservingDataMember(report, xml)
    End Sub

    ' The company info row for the document's branch.
    Private Shared Function InfoRow(data As DataTable) As DataRow
        Dim branchId As Object = Nothing
        ' A missing BranchID column or a DBNull value reads the info for the blank branch key.
        If data IsNot Nothing AndAlso data.Rows.Count > 0 AndAlso data.Columns.Contains("BranchID") Then branchId = data.Rows(0)("BranchID")
        Dim dt = VelratoBranchInfoProvider.ReadInfo(If(branchId Is Nothing OrElse IsDBNull(branchId), "", Convert.ToString(branchId, Globalization.CultureInfo.InvariantCulture)))
        ' No info row returns Nothing, so callers must handle a report with no company info.
        If dt Is Nothing OrElse dt.Rows.Count <= 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ' Applies the company info and the bottom note: optionally the logo image,
    ' then the header/footer title and address parameters.
    Private Shared Sub ApplyInfo(report As XtraReport, info As DataRow, bottomNote As String, withLogo As Boolean)
        ' Only logo settings 0, 1 and 2 change the alignment; other values keep the designer
        ' alignment. A report without a Logo control is left as is.
        If withLogo Then
            Dim logo = TryCast(report.FindControl("Logo", True), DevExpress.XtraReports.UI.XRPictureBox)
            If logo IsNot Nothing Then
                logo.ImageUrl = Windows.Forms.Application.StartupPath & "\rsc\" & Txt(info, "ImagePath")
                Dim logoSetting As Decimal = Num(info, "LogoSetting")
                If logoSetting = 0 OrElse logoSetting = 1 OrElse logoSetting = 2 Then _
                    logo.ImageAlignment = LogoAlignment(logoSetting)
            End If
        End If
        SetParam(report, "FatoraTitel", Txt(info, "Titel"))
        SetParam(report, "FatoraSubTitel", Txt(info, "SubTitel"))
        SetParam(report, "Adress", Txt(info, "Adress"))
        SetParam(report, "FatoraTitel_2", Txt(info, "Titel_2"))
        SetParam(report, "FatoraSubTitel_2", Txt(info, "SubTitel_2"))
        SetParam(report, "Adress_2", Txt(info, "Adress_2"))
        ' A non-empty bottom note overrides the company note. Parameters the layout lacks are
        ' skipped by SetParam.
        SetParam(report, "Note", If(bottomNote <> "", bottomNote, Txt(info, "Note")))
    End Sub

    ''' <summary>
    ''' Setting 1 aligns right, 2 aligns left, and anything else, including 0, centres.
    ''' </summary>
    Private Shared Function LogoAlignment(setting As Decimal) As DevExpress.XtraPrinting.ImageAlignment
        If setting = 1 Then Return DevExpress.XtraPrinting.ImageAlignment.MiddleRight
        If setting = 2 Then Return DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
        Return DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
    End Function

    ' Sets the signature image (StartupPath & "\rsc\" & signPath) and hides the
    ' signature caption label when a signature is given.
    Private Shared Sub ApplySignature(report As XtraReport, signPath As String)
        ' The picture path is set whenever the control exists. The caption label is hidden only
        ' for a non-empty signPath, so an unsigned sheet keeps its caption.
        Dim userSing = TryCast(report.FindControl("UserSingImage", True), DevExpress.XtraReports.UI.XRPictureBox)
        If userSing IsNot Nothing Then _
            userSing.ImageUrl = Windows.Forms.Application.StartupPath & "\rsc\" & signPath
        If signPath <> "" Then SetVisible(report, "XrLabelUserSing", False)
    End Sub

    ' Stamps the cancelled / deferred / posted word via VelratoDocumentStateMark.
    Private Shared Sub ApplyDocumentState(report As XtraReport, cs As String, table As String, idColumn As String, sheet As Long, document As Long)
        ' Table and column names are concatenated into the SQL, so only these two exact pairs are
        ' accepted; the sheet and document ids go in as parameters.
        If (table <> "TblFatora" OrElse idColumn <> "FatoraID") AndAlso _
           (table <> "TblEsal" OrElse idColumn <> "EsalID") Then _
            Throw New ArgumentException("Invalid print source")
        ' The state comes off the document row and its posting entry (QaidDon).
        Dim state = FirstRow(cs, "SELECT a.Del,a.DocumentWait,ISNULL(n.QaidDon,0) AS QaidDon FROM dbo." & table & " a LEFT JOIN dbo.TblQaidNo n ON n.QaidID=a.QaidID WHERE a.DocumentType=@s AND a." & idColumn & "=@id", "@s", sheet, "@id", document)
        ' When no matching document row exists, no state word is stamped.
        If state Is Nothing Then Return
        ' Del=1 means cancelled, a nonzero QaidDon means posted, and DocumentWait=1 means
        ' deferred; SelectWord chooses from these three flags.
        VelratoDocumentStateMark.ApplyReportWord(report, VelratoDocumentStateMark.SelectWord(Num(state, "Del") = 1, Num(state, "QaidDon") <> 0, Num(state, "DocumentWait") = 1))
    End Sub

    Private Shared Function InvoiceAmountsAllowed(user As PrintUser) As Boolean
        ' A user without web or security data may not see amounts.
        If user Is Nothing OrElse user.Web Is Nothing OrElse user.Security Is Nothing Then Return False
        ' With the ShowSarPay column missing or null, only UserNo 0 is allowed; otherwise any
        ' nonzero ShowSarPay allows amounts.
        If Not user.Security.Table.Columns.Contains("ShowSarPay") OrElse user.Security.IsNull("ShowSarPay") Then Return user.Web.UserNo = 0
        Return Num(user.Security, "ShowSarPay") <> 0
    End Function

    Private Shared Sub ProtectNativePrintSource(report As XtraReport, data As DataTable, user As PrintUser, amountsAllowed As Boolean)
        ' Statement access needs both amount visibility and the legacy BarMojmalDakhl execute
        ' permission. amountsAllowed comes from the caller and is passed on separately.
        Dim statementAllowed = InvoiceAmountsAllowed(user) AndAlso SilaPermissionEvaluator.EvaluateLegacyPermissionFor(user.Web.Subject, "BarMojmalDakhl", False).ExecuteAllowed
        SilaInventoryReportQueryPolicy.ProtectInvoiceReport(report, amountsAllowed, statementAllowed, user.Web.Can("inventory.balance.access"))
    End Sub

    ' The raw number values for FinalAlsafy and, when the shape carries no
    ' FatoraPCs text, the summed FatoraKmia quantity.
    Private Shared Function InvoiceNumberParameters(data As DataTable, rawFinal As Decimal) As Dictionary(Of String, Decimal)
        ' Ordinal keys must match the report parameter names exactly.
        Dim values As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        values.Add("FinalAlsafy", rawFinal)
        ' This mirrors Snapshot's quantity fallback but keeps the raw decimal sum, so the number
        ' formatter can apply the tenant format instead of fixed "n3" text.
        If data IsNot Nothing AndAlso data.Rows.Count > 0 AndAlso Txt(data.Rows(0), "FatoraPCs").Trim() = "" Then
            Dim sum As Decimal = 0
            For Each kRow As DataRow In data.Rows
                sum += Num(kRow, "FatoraKmia")
            Next
            values.Add("FatoraPCs", sum)
        End If
        Return values
    End Function

    Private Shared Function NumberAmountInWords(formats As VelratoNumberFormat.Snapshot, amount As Decimal, currency As String) As String
        ' The fallback wording ignores the part name and calls AmountInWords with just the value
        ' and currency.
        Return VelratoNumberDisplayHooks.AmountWords(formats, amount, currency, "جزء", Function(value, name, part) AmountInWords(value, name))
    End Function

    ' Binds the tenant number format and amount words to the report, then
    ' exports it as PDF.
    Private Shared Function ExportNumberPdf(report As XtraReport, formats As VelratoNumberFormat.Snapshot, Optional raw As IDictionary(Of String, Decimal) = Nothing, Optional literals As IEnumerable(Of String) = Nothing) As Byte()
        ' Output must be bound before ExportPdf, whose PrepareBound and CreateDocument read the
        ' bound context.
        VelratoNumberDisplayHooks.BindOutput(report, New VelratoNumberDisplayHooks.OutputContext(formats, raw, literals))
        Return ExportPdf(report)
    End Function

    ' The short device label: the invoice number on top, then the customer name,
    ' fix type, note and mobile from the job parameters.
    Friend Shared Function DeviceLabelText(job As DataRow) As String
        ' Params must be valid JSON; JObject.Parse throws otherwise. Missing keys go through
        ' JsonText for each line.
        Dim labelParams As JObject = JObject.Parse(Txt(job, "Params"))
        Dim p = Function(name As String) JsonText(labelParams(name))
        ' A DBNull DocumentID prints as 0.
        Dim DocumentID As Long = If(IsDBNull(job("DocumentID")), 0L, Convert.ToInt64(job("DocumentID"), Globalization.CultureInfo.InvariantCulture))
        ' Trim drops only leading and trailing blank lines; empty middle fields still leave blank
        ' lines.
        Return ("فاتورة رقــ( " & DocumentID.ToString(Globalization.CultureInfo.InvariantCulture) & " )ــم" & vbCrLf & p("customer_name") & vbCrLf & p("fix_type") & vbCrLf & p("note") & vbCrLf & p("customer_mobile")).Trim()
    End Function

    ' Render the short device label as PDF through the DeviceData parameter
    ' of RptDeviceLable.
    Private Shared Function RenderDeviceLabel(job As DataRow) As Byte()
        ' The report is disposed after its bytes are copied out.
        Using report As New RptDeviceLable()
            SetParam(report, "DeviceData", DeviceLabelText(job))
            Return ExportPdf(report)
        End Using
    End Function

    Private Shared Function ExportPdf(report As XtraReport) As Byte()
        ' PrepareBound must run before CreateDocument so the pages are built with the prepared
        ' number display.
        VelratoNumberDisplayHooks.PrepareBound(report)
        report.CreateDocument()
        ' Fit the report to the page width.
        report.PrintingSystem.Document.AutoFitToPagesWidth = 1
        Using ms As New IO.MemoryStream()
            report.ExportToPdf(ms)
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Sub SetParam(report As XtraReport, name As String, value As Object)
        ' An unknown parameter name is ignored, so layouts without that parameter still print.
        Dim parameter = report.Parameters(name)
        If parameter IsNot Nothing Then parameter.Value = value
    End Sub

    Private Shared Sub SetVisible(report As XtraReport, name As String, visible As Boolean)
        ' A missing control is ignored. The search includes nested controls.
        Dim item = report.FindControl(name, True)
        If item IsNot Nothing Then item.Visible = visible
    End Sub

    Private Shared Sub SetText(report As XtraReport, name As String, text As String)
        ' Same tolerance as SetVisible: the text is set only when the control exists.
        Dim item = report.FindControl(name, True)
        If item IsNot Nothing Then item.Text = text
    End Sub

    Private Shared Sub SetFormat(report As XtraReport, name As String, format As String)
        ' Only XRLabel controls take a format string; other control types and missing names are
        ' skipped.
        Dim item = TryCast(report.FindControl(name, True), DevExpress.XtraReports.UI.XRLabel)
        If item IsNot Nothing Then item.TextFormatString = format
    End Sub

End Class
