Option Strict On
Option Explicit On

Imports System.Data
Imports System.Globalization
Imports System.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' عرض حالة الفاتورة المقترنة بالإنتاج داخل شبكات الحركات والفواتير.
''' لا يحفظ شيئًا ولا يغيّر المخزون: حالة «مصنّعة/مصنّعة جزئيًا/مسودة» مشتقّة من
''' روابط التصنيع والكمية المباعة على السطر، مع استبعاد الروابط والفواتير المحذوفة
''' والأسطر المخفية وأصناف التصنيع.
''' </summary>
Public NotInheritable Class VelratoManufacturingDemandGridSupport
    ''' <summary>
    ''' These helper names must match the aliases in the SQL fragments below. Only StatusField stays
    ''' in the table after the Apply methods run.
    ''' </summary>
    Public Const StatusField As String = "VelratoMfgStatus"
    Public Const CoveredField As String = "VelratoMfgCovered"
    Public Const ReservedField As String = "VelratoMfgReserved"
    Public Const SoldField As String = "VelratoMfgSold"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any exception from either check gives False, so a failing check hides the manufacturing
    ''' columns instead of breaking the screen.
    ''' </summary>
    Public Shared Function SelectionActive() As Boolean
        Try
            Return VelratoModuleAccessService.ManufacturingActivityAvailable() AndAlso
               VelratoManufacturingDemandService.CanDisplay()
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The leading comma lets this be added after an existing select list. The columns come from
    ''' the VelratoMfg alias, so MovementCoverageJoinSql or InvoiceCoverageJoinSql must also be in
    ''' the query.
    ''' </summary>
    Public Shared Function MovementCoverageColumnsSql() As String
        Return ", VelratoMfg.VelratoMfgCovered AS VelratoMfgCovered, VelratoMfg.VelratoMfgReserved AS VelratoMfgReserved"
    End Function

    Public Shared Function InvoiceCoverageColumnsSql() As String
        ' VelratoMfgSold is produced only by InvoiceCoverageJoinSql, so this list cannot be used
        ' with the movement join.
        Return MovementCoverageColumnsSql() & ", VelratoMfg.VelratoMfgSold AS VelratoMfgSold"
    End Function

    Public Shared Function MovementCoverageJoinSql(movementAlias As String) As String
        ' A blank alias falls back to "a". The alias is pasted into the SQL text as-is.
        Dim a As String = If(String.IsNullOrWhiteSpace(movementAlias), "a", movementAlias.Trim())
        ' Links to documents with DocumentWait=0 count as covered and links with DocumentWait=1
        ' count as reserved. Other values count in neither. Deleted links and deleted
        ' manufacturing documents are skipped. Because this is a LEFT JOIN, movements with no link
        ' get NULL, which Dec reads as 0.
        Return " LEFT JOIN (" &
               "SELECT ml.SourceMovementID, ml.SourceDocumentType, ml.SourceFatoraID, " &
               "SUM(CASE WHEN mf.DocumentWait=0 THEN ml.Quantity ELSE 0 END) AS VelratoMfgCovered, " &
               "SUM(CASE WHEN mf.DocumentWait=1 THEN ml.Quantity ELSE 0 END) AS VelratoMfgReserved " &
               "FROM dbo.TblManufacturingDemandLink ml " &
               "JOIN dbo.TblFatora mf ON mf.FatoraID=ml.FatoraID AND mf.DocumentType=ml.DocumentType " &
               "WHERE ISNULL(ml.Del,0)=0 AND ISNULL(mf.Del,0)=0 " &
               "GROUP BY ml.SourceMovementID, ml.SourceDocumentType, ml.SourceFatoraID" &
               ") VelratoMfg ON VelratoMfg.SourceMovementID=" & a & ".IDNumber " &
               "AND VelratoMfg.SourceDocumentType=" & a & ".DocumentType " &
               "AND VelratoMfg.SourceFatoraID=" & a & ".FatoraID "
    End Function

    ''' <summary>
    ''' Coverage is summed over the whole invoice. Sold is the invoice's total KmiaPay, leaving out
    ''' hidden lines, deleted items and ItemType 1. It is computed only for invoices that have at
    ''' least one link.
    ''' </summary>
    Public Shared Function InvoiceCoverageJoinSql(invoiceAlias As String) As String
        Dim a As String = If(String.IsNullOrWhiteSpace(invoiceAlias), "a", invoiceAlias.Trim())
        Return " LEFT JOIN (" &
               "SELECT g.SourceDocumentType, g.SourceFatoraID, " &
               "g.VelratoMfgCovered, g.VelratoMfgReserved, " &
               "(SELECT SUM(ISNULL(sh.KmiaPay,0)) FROM dbo.TblFatoraHaraka sh " &
               "JOIN dbo.TblItem si ON si.ItemID=sh.ItemID " &
               "WHERE sh.FatoraID=g.SourceFatoraID AND sh.DocumentType=g.SourceDocumentType " &
               "AND ISNULL(sh.HideRow,0)<>1 AND ISNULL(si.Del,0)=0 AND ISNULL(si.ItemType,0)<>1) AS VelratoMfgSold " &
               "FROM (" &
               "SELECT ml.SourceDocumentType, ml.SourceFatoraID, " &
               "SUM(CASE WHEN mf.DocumentWait=0 THEN ml.Quantity ELSE 0 END) AS VelratoMfgCovered, " &
               "SUM(CASE WHEN mf.DocumentWait=1 THEN ml.Quantity ELSE 0 END) AS VelratoMfgReserved " &
               "FROM dbo.TblManufacturingDemandLink ml " &
               "JOIN dbo.TblFatora mf ON mf.FatoraID=ml.FatoraID AND mf.DocumentType=ml.DocumentType " &
               "WHERE ISNULL(ml.Del,0)=0 AND ISNULL(mf.Del,0)=0 " &
               "GROUP BY ml.SourceDocumentType, ml.SourceFatoraID" &
               ") g" &
               ") VelratoMfg ON VelratoMfg.SourceDocumentType=" & a & ".DocumentType " &
               "AND VelratoMfg.SourceFatoraID=" & a & ".FatoraID "
    End Function

    Public Const StatusDone As String = "مصنّعة"
    Public Const StatusPartial As String = "مصنّعة جزئيًا"
    Public Const StatusDraft As String = "في مسودة تصنيع"

    ''' <summary>
    ''' Covered takes precedence over reserved. Rounding to 6 places stops tiny decimal noise from
    ''' turning a full cover into partial. Examples: covered 10 with sold 10 or 8 gives done,
    ''' covered 7 with sold 10 gives partial, covered 0 with reserved 3 gives draft, and all zero
    ''' gives empty.
    ''' </summary>
    Public Shared Function StatusOf(covered As Decimal, reserved As Decimal, sold As Decimal) As String
        If covered > 0D Then
            Return If(Math.Round(covered - sold, 6) >= 0D, StatusDone, StatusPartial)
        End If
        If reserved > 0D Then Return StatusDraft
        Return String.Empty
    End Function

    ''' <summary>
    ''' A missing column, a DBNull or an unconvertible value all read as 0.
    ''' </summary>
    Private Shared Function Dec(row As DataRow, column As String) As Decimal
        If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return 0D
        Try
            Return Convert.ToDecimal(row(column), CultureInfo.InvariantCulture)
        Catch
            Return 0D
        End Try
    End Function

    Private Shared Sub EnsureStatusColumn(table As DataTable)
        If Not table.Columns.Contains(StatusField) Then
            ' The empty default means rows added later show no status instead of DBNull.
            table.Columns.Add(StatusField, GetType(String)).DefaultValue = String.Empty
        End If
    End Sub

    Private Shared Sub DropHelperColumns(table As DataTable)
        For Each c As String In New String() {CoveredField, ReservedField, SoldField}
            If table.Columns.Contains(c) Then table.Columns.Remove(c)
        Next
    End Sub

    ''' <summary>يحسب حالة التصنيع لصفوف الحركات (نوع 1) ويزيل الأعمدة المساعدة.</summary>
    Public Shared Sub ApplyMovementStatus(table As DataTable)
        If table Is Nothing Then Return
        EnsureStatusColumn(table)
        ' Only rows with FormType_Number 1 get a status, and each is measured against its own
        ' KmiaPay. All other rows keep the empty default.
        If (table.Columns.Contains(CoveredField) OrElse table.Columns.Contains(ReservedField)) AndAlso
           table.Columns.Contains("FormType_Number") Then
            For Each row As DataRow In table.Rows
                If Dec(row, "FormType_Number") = 1D Then
                    row(StatusField) = StatusOf(Dec(row, CoveredField), Dec(row, ReservedField), Dec(row, "KmiaPay"))
                End If
            Next
        End If
        ' The helper columns are dropped even when no status was computed, so the grid never shows
        ' them.
        DropHelperColumns(table)
    End Sub

    ''' <summary>يحسب حالة التصنيع لصفوف الفواتير ويزيل الأعمدة المساعدة.</summary>
    Public Shared Sub ApplyInvoiceStatus(table As DataTable)
        If table Is Nothing Then Return
        EnsureStatusColumn(table)
        If table.Columns.Contains(CoveredField) OrElse table.Columns.Contains(ReservedField) Then
            For Each row As DataRow In table.Rows
                ' Every invoice row is evaluated. Rows with no link end up with an empty status.
                row(StatusField) = StatusOf(Dec(row, CoveredField), Dec(row, ReservedField), Dec(row, SoldField))
            Next
        End If
        DropHelperColumns(table)
    End Sub

    ''' <summary>
    ''' سطر «آخر حركة مصنّعة» لشريط حالة الشاشة الرئيسية: رقم الفاتورة وتاريخها لأحدث
    ''' صف بحالة «مصنّعة» أو «مصنّعة جزئيًا» في الجدول. يُرجع سلسلة فارغة
    ''' عندما لا توجد حركة من هذا النوع (فينخفي السطر).
    ''' </summary>
    Public Shared Function LastManufacturedLine(table As DataTable) As String
        If table Is Nothing OrElse Not table.Columns.Contains(StatusField) Then Return String.Empty
        Dim bestRow As DataRow = Nothing
        Dim bestDate As DateTime = Date.MinValue
        For Each row As DataRow In table.Rows
            Dim status As String = If(row.IsNull(StatusField), String.Empty,
                                      Convert.ToString(row(StatusField)))
            If status = StatusDone OrElse status = StatusPartial Then
                Dim stamp As DateTime = RowDate(row)
                ' Because of >=, the later row in table order wins when dates are equal. A dated
                ' row always beats an undated one, which carries MinValue.
                If bestRow Is Nothing OrElse stamp >= bestDate Then
                    bestRow = row
                    bestDate = stamp
                End If
            End If
        Next
        If bestRow Is Nothing Then Return String.Empty
        Dim docNo As String = String.Empty
        ' DocumentNo is preferred. FatoraID is used only when DocumentNo is missing, null or
        ' blank.
        For Each c As String In New String() {"DocumentNo", "FatoraID"}
            If table.Columns.Contains(c) AndAlso Not bestRow.IsNull(c) Then
                docNo = Convert.ToString(bestRow(c), CultureInfo.InvariantCulture)
                If docNo.Trim().Length > 0 Then Exit For
            End If
        Next
        Dim dateText As String = If(bestDate = Date.MinValue, String.Empty,
                                    " بتاريخ " & ChrW(&H202A) & bestDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & ChrW(&H202C))
        Return "آخر حركة مصنّعة: فاتورة رقم " & docNo.Trim() & dateText
    End Function

    Private Shared Function RowDate(row As DataRow) As DateTime
        ' DocumentDateTime is preferred. A value that fails to convert falls through to the next
        ' column.
        For Each c As String In New String() {"DocumentDateTime", "DocumentDate"}
            If row.Table.Columns.Contains(c) AndAlso Not row.IsNull(c) Then
                Try
                    Return Convert.ToDateTime(row(c), CultureInfo.InvariantCulture)
                Catch
                End Try
            End If
        Next
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' تلوين التحديد في الشبكات بلون خفيف ممزوج من لون النافذة واللون الأساسي،
    ''' وتلوين سطر المسح المباشر (HotTracked) بلون المسح الخاص بالسمة.
    ''' </summary>
    Public Shared Sub ApplySelectionAppearance(view As GridView)
        If view Is Nothing Then Return
        Dim blue As Color = VelratoWorkspaceThemeHelper.Blend(
            VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.1F)
        ' لون التحديد (Selected) ولون التحديد عند فقدان التركيز.
        view.Appearance.SelectedRow.BackColor = blue
        view.Appearance.SelectedRow.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(blue)
        view.Appearance.SelectedRow.Options.UseBackColor = True
        view.Appearance.SelectedRow.Options.UseForeColor = True
        ' HideSelectionRow gets the same colours so the selection looks the same when the grid
        ' loses focus.
        view.Appearance.HideSelectionRow.BackColor = blue
        view.Appearance.HideSelectionRow.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(blue)
        view.Appearance.HideSelectionRow.Options.UseBackColor = True
        view.Appearance.HideSelectionRow.Options.UseForeColor = True
        ' المسح المباشر: يُعرض بلون المسح الخاص بالسمة.
        Dim hotTrack As Color = VelratoWorkspaceThemeHelper.HotTrackedColor
        view.Appearance.HotTrackedRow.BackColor = hotTrack
        view.Appearance.HotTrackedRow.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(hotTrack)
        view.Appearance.HotTrackedRow.Options.UseBackColor = True
        view.Appearance.HotTrackedRow.Options.UseForeColor = True
        ' The hot-tracked appearance above takes effect only when this option is on.
        view.OptionsSelection.EnableAppearanceHotTrackedRow = DefaultBoolean.True
    End Sub

    ''' <summary>
    ''' لون خلفية سطر المؤشر: يُؤخذ من مظهر الرسم الحالي للشبكة، وعند غيابه أو
    ''' شفافيته يُستعمل مزيج من لون النافذة ولون التمييز.
    ''' </summary>
    Public Shared Function FocusedRowBackColor(view As GridView) As Color
        Dim c As Color = view.PaintAppearance.FocusedRow.BackColor
        ' A skin that leaves the focused colour empty or fully transparent falls back to a blend.
        If c.IsEmpty OrElse c.A = 0 Then
            c = VelratoWorkspaceThemeHelper.Blend(
                VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.HighlightColor, 0.3F)
        End If
        Return c
    End Function

    ''' <summary>هل العرض نسخة طباعة/تصدير لا معاينة حيّة؟</summary>
    Private Shared Function IsPrintingView(sender As Object, view As GridView) As Boolean
        Dim senderView As GridView = TryCast(sender, GridView)
        ' A GridView sender other than the live view is treated as a print or export copy.
        If senderView IsNot Nothing AndAlso Not ReferenceEquals(senderView, view) Then Return True
        Return view.GridControl IsNot Nothing AndAlso view.GridControl.IsPrinting
    End Function

    ''' <summary>
    ''' يُرسم لون سطر المؤشّر على المظهر الممرَّر لصف المؤشّر وحده، ولا يُطبَّق
    ''' على النسخة المطبوعة. يُرجع True عند الرسم.
    ''' </summary>
    Public Shared Function PaintFocusedRow(sender As Object, view As GridView,
                                           rowHandle As Integer, appearance As AppearanceObject) As Boolean
        ' Negative handles are never painted, and neither is any row other than the focused one.
        ' The appearance argument is not checked for Nothing.
        If view Is Nothing OrElse rowHandle < 0 OrElse rowHandle <> view.FocusedRowHandle _
           OrElse IsPrintingView(sender, view) Then Return False
        Dim c As Color = FocusedRowBackColor(view)
        appearance.BackColor = c
        appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(c)
        appearance.Options.UseBackColor = True
        appearance.Options.UseForeColor = True
        Return True
    End Function

    ''' <summary>
    ''' تلوين صفوف حالة التصنيع: الصف «مصنّعة» غير الواقع تحت المؤشّر يُعرض بلون نص
    ''' خافت، وفي الحالات الأخرى تُصبغ خلية الحالة بلون خافت يناسب خلفيتها.
    ''' لا يُطبَّق على النسخة المطبوعة. يُستدعى من معالجي شبكة الحركات والفواتير.
    ''' </summary>
    Public Shared Sub StyleStatusCell(sender As Object, view As GridView,
                                      statusColumn As GridColumn, e As RowCellStyleEventArgs)
        If view Is Nothing OrElse statusColumn Is Nothing OrElse e.RowHandle < 0 _
           OrElse IsPrintingView(sender, view) Then Return
        Dim status As String = Convert.ToString(view.GetRowCellValue(e.RowHandle, statusColumn))
        If String.IsNullOrEmpty(status) Then Return
        ' Done dims the text of every cell in the row except on the focused row. The other
        ' statuses change only the status cell.
        If status = StatusDone Then
            If e.RowHandle <> view.FocusedRowHandle Then
                e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.DisabledTextColor
                e.Appearance.Options.UseForeColor = True
            End If
            Return
        End If
        If e.Column IsNot statusColumn Then Return
        ' The cell's own back colour is the base only when it is fully opaque. Otherwise the
        ' window colour is used to pick the muted text.
        Dim b As Color = If(Not e.Appearance.BackColor.IsEmpty AndAlso e.Appearance.BackColor.A >= 255,
                            e.Appearance.BackColor, VelratoWorkspaceThemeHelper.WindowColor)
        e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(b)
        e.Appearance.Options.UseForeColor = True
    End Sub
End Class
