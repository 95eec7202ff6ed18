' Wires the report designer form to its data and storage: it picks a design-time table for the
' open report, feeds the field guide, and saves, deletes, copies, imports and exports report
' layouts as XML. Stored layouts live in TblReports, keyed by report name and document type. They
' pass through a shared byte cache guarded by LayoutCacheLock, whose keys also include the
' connection string. When StudioSaveHandler is set, saving goes to the studio callbacks instead of
' the database, and delete, copy and import are refused. The table attached at open is kept in
' _designTable so ReattachDesignSource can bind it to any report opened later by copy or import.
Imports System.Collections.Concurrent
Imports System.IO
Imports DevExpress.DataAccess.Wizard
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.Design
Imports DevExpress.XtraReports.Templates
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.UserDesigner
Imports DevExpress.XtraRichEdit
Imports System.Data.SqlClient

Partial Public Class FrmReportsDesigner
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Chooses the design-time table in a fixed order: the studio preview table, then the report's
    ''' own DataTable for the two named reports, else whatever VelratoReportDesignDataSource.Build
    ''' returns. HasRealRow is true only when the chosen table has at least one row, so a preview
    ''' table with 0 rows gives False.
    ''' </summary>
    Private Function AttachDesignDataSource() As VelratoReportDesignDataSource.DesignSource
        Dim source As VelratoReportDesignDataSource.DesignSource

        ' A studio session takes precedence over both name-based branches, and the validate
        ' callback runs before the preview table is read.
        If StudioSaveHandler IsNot Nothing Then
            StudioValidateHandler.Invoke()
            source = New VelratoReportDesignDataSource.DesignSource() With {
                .Table = StudioPreviewSource,
                .HasRealRow = StudioPreviewSource IsNot Nothing AndAlso StudioPreviewSource.Rows.Count > 0,
                .StatusText = "مصدر الاستوديو المصرح به وقت فتح المصمم؛ لا يُحفظ محتوى المستند داخل القالب."
            }
        ElseIf String.Equals(RptName, "RptFinalAccountsStatement", StringComparison.Ordinal) AndAlso
               TypeOf Rpt.DataSource Is DataTable Then
            ' The statement name is compared case-sensitively while the voucher name below ignores
            ' case, so a differently cased statement name falls through to Build.
            Dim statementSource = DirectCast(Rpt.DataSource, DataTable)
            source = New VelratoReportDesignDataSource.DesignSource() With {
                .Table = statementSource,
                .HasRealRow = statementSource.Rows.Count > 0,
                .StatusText = "أعمدة القائمة المعروضة وقت فتح مصمم التقرير."
            }
        ElseIf String.Equals(RptName, "RptFinancialVoucher", StringComparison.OrdinalIgnoreCase) AndAlso
               TypeOf Rpt.DataSource Is DataTable Then
            Dim voucherTable = DirectCast(Rpt.DataSource, DataTable)
            source = New VelratoReportDesignDataSource.DesignSource() With {
                .Table = voucherTable,
                .HasRealRow = voucherTable.Rows.Count > 0,
                .StatusText = "أعمدة السند المحفوظ المفتوح (قراءة فقط)."
            }
        Else
            ' Any other report, or a named report whose DataSource is not a DataTable, gets its
            ' table from Build using the report name and document type.
            source = VelratoReportDesignDataSource.Build(RptName, DocumentType)
        End If

        ' If binding throws, the table is dropped from the returned source so LoadFieldGuide gets
        ' no preview table, and _designTable is not updated because its assignment follows the one
        ' that failed.
        Try
            ' A null table leaves both Rpt.DataSource and _designTable as they were.
            If source.Table IsNot Nothing Then
                Rpt.DataSource = source.Table
                _designTable = source.Table
            End If
        Catch
            source.Table = Nothing
            source.StatusText = "تعذّر ربط أعمدة المعاينة؛ يبقى الدليل متاحًا بأسماء الكتالوج."
        End Try

        Return source
    End Function

    ''' <summary>
    ''' Loads the guide only for reports the catalog knows; for any other report the guide is
    ''' cleared with empty arguments and the status names the report so the user sees why it is
    ''' empty.
    ''' </summary>
    Private Sub LoadFieldGuide(source As VelratoReportDesignDataSource.DesignSource)
        If SilaReportFieldCatalog.FindReport(RptName) Is Nothing Then
            FieldGuide.LoadReport("", Nothing, "")
            FieldGuide.SetStatus("لا يوجد دليل حقول لهذا التقرير (" & RptName & ").")
            Return
        End If
        ' The column list and the status text both come from the source returned by
        ' AttachDesignDataSource, including the replaced status text when binding failed.
        FieldGuide.LoadReport(RptName, VelratoReportDesignDataSource.ColumnNames(source), source.StatusText)
    End Sub
    Private Sub FieldGuide_InsertRequested(entry As SilaReportFieldEntry) Handles FieldGuide.InsertRequested
        ' Both guide actions work on whichever design panel is active at the moment of the request
        ' and only display the outcome message; the change itself is made by
        ' SilaReportFieldInserter.
        Dim outcome = SilaReportFieldInserter.InsertNew(ReportDesigner1.ActiveDesignPanel, entry)
        FieldGuide.SetStatus(outcome.Message)
    End Sub
    Private Sub FieldGuide_BindRequested(entry As SilaReportFieldEntry) Handles FieldGuide.BindRequested
        Dim outcome = SilaReportFieldInserter.BindSelected(ReportDesigner1.ActiveDesignPanel, entry)
        FieldGuide.SetStatus(outcome.Message)
    End Sub
    Private Sub BarFieldGuide_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarFieldGuide.ItemClick
        FieldGuideDockPanel.Show()
    End Sub
    Private Sub BarFieldGuideScreen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarFieldGuideScreen.ItemClick
        ' Opens the guide as a separate modeless window owned by this form and centred on it,
        ' unlike the docked panel shown by the handler above.
        Dim dlg As Form = New FrmReportFieldGuide(RptName)
        VelratoFormPlacement.CenterOnOwner(dlg, Me, False)
        dlg.Show(Me)
    End Sub
    ''' <summary>
    ''' Rebinds a newly opened report to the stored design table; does nothing if no table was ever
    ''' attached, and binding errors are swallowed so opening a layout does not fail on them.
    ''' </summary>
    Private Sub ReattachDesignSource(report As XtraReport)
        Try
            If _designTable IsNot Nothing AndAlso report IsNot Nothing Then report.DataSource = _designTable
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Persists the active report either through the studio callbacks or to TblReports, then makes
    ''' it the current Rpt and marks the panel saved so the designer no longer treats it as
    ''' modified. Returns without doing anything when no report is open.
    ''' </summary>
    Private Sub SaveCurrentReportSilently()
        Dim activePanel = ReportDesigner1.ActiveDesignPanel
        If activePanel Is Nothing OrElse activePanel.Report Is Nothing Then Return
        ' In a studio session no database connection is opened; validation runs before the save
        ' callback receives the live report.
        If StudioSaveHandler IsNot Nothing Then
            StudioValidateHandler.Invoke()
            StudioSaveHandler.Invoke(activePanel.Report)
            Rpt = activePanel.Report
            activePanel.ReportState = ReportState.Saved
        Else
            ' The shared connection is opened here because SaveReportLayoutXmlToDatabase begins a
            ' transaction on it.
            If OBJ.SQLconn.State <> ConnectionState.Open Then OBJ.SQLconn.Open()
            ' Lab result reports validate their layout first; an exception from that stops the
            ' save before anything is written.
            Dim labReport = TryCast(activePanel.Report, RptLabResultReport)
            If labReport IsNot Nothing Then
                labReport.ValidateLayout()
            End If
            SaveReportLayoutXmlToDatabase(activePanel.Report, RptName, DocumentType, UserName, OBJ.SQLconn)
            Rpt = activePanel.Report
            Try
                activePanel.ReportState = ReportState.Saved
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The first close is always cancelled so an auto-save can run; on success the flag is set and
    ''' Close is called again, which this handler then lets through. On a save error the form stays
    ''' open.
    ''' </summary>
    Private Sub FrmReportsDesigner_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If _closingByCode Then Return
        e.Cancel = True
        Try
            SaveCurrentReportSilently()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء الحفظ التلقائي.", ex, "FrmReportsDesigner.FrmReportsDesigner_FormClosing", Me, "خطأ أثناء الحفظ التلقائي: " & ex.Message, MessageBoxIcon.Error, "")
            Return
        End Try
        _closingByCode = True
        Me.Close()
    End Sub
    Private Sub BarSaveReport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarSaveReport.ItemClick
        Try
            SaveCurrentReportSilently()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء الحفظ.", ex, "FrmReportsDesigner.BarSaveReport_ItemClick", Me, "خطأ أثناء الحفظ: " & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub
    ''' <summary>
    ''' Removes the stored layout for this report and document type, clears its cache entry and
    ''' closes with _closingByCode set, which skips the auto-save in FormClosing that would
    ''' otherwise write the layout straight back.
    ''' </summary>
    Private Sub BarDeleteReport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarDeleteReport.ItemClick
        If StudioSaveHandler IsNot Nothing Then
            XtraMessageBox.Show("استعد إصدارًا سابقًا من استوديو التقارير للحفاظ على سجل القالب.")
            Return
        End If
        If XtraMessageBox.Show("هـل تريد تأكيد حذف التصميم ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.No Then _
            Exit Sub
        If OBJ.SQLconn.State <> ConnectionState.Open Then OBJ.SQLconn.Open()
        Using cmd As New SqlClient.SqlCommand("DELETE FROM TblReports WHERE ReportName=@n AND DocumentType=@t", OBJ.SQLconn)
            cmd.Parameters.Add("@n", SqlDbType.NVarChar, 200).Value = RptName
            cmd.Parameters.Add("@t", SqlDbType.Int).Value = DocumentType
            cmd.ExecuteNonQuery()
        End Using
        ' Without this the cache would keep handing the deleted layout to LoadLayoutXmlBytes.
        RemoveLayoutCacheEntry(RptName, DocumentType)
        _closingByCode = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Replaces the open design with the saved layout of the same report name from another document
    ''' type chosen in a search dialog.
    ''' </summary>
    Private Sub BaCopyReport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BaCopyReport.ItemClick
        If StudioSaveHandler IsNot Nothing Then
            XtraMessageBox.Show("اختر قالب الدفتر من الاستوديو؛ لا تُنسخ قوالب خارج نطاقه المصرح به.")
            Return
        End If
        If XtraMessageBox.Show("هـل تريد تأكيد نسخ التصميم من دفتر أخر ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.No Then _
            Exit Sub

        Dim dlg As New FrmSearch()
        ' Both i and no carry DocumentType, so ReturnedNo is the source document type, and name
        ' supplies the sheet name shown in the grid.
        dlg.Query = "SELECT DocumentType AS i, DocumentType AS no, (SELECT SheetName FROM TblSheet WHERE SheetID=a.DocumentType) AS name FROM TblReports a"
        CType(dlg.GridView1.Columns.ColumnByName("colName"), DevExpress.XtraGrid.Columns.GridColumn).Caption = "نوع الدفتر"
        dlg.Height = 430
        dlg.ShowDialog()
        ' A ReturnedNo of 0 is treated as no selection, so document type 0 cannot be picked as a
        ' source here.
        If dlg.ReturnedNo = 0 Then Exit Sub
        Dim sourceDocumentType As Integer = CInt(dlg.ReturnedNo)
        Dim sourceBookName As String = dlg.ReturnedName

        Try
            Dim activePanel = ReportDesigner1.ActiveDesignPanel
            If activePanel Is Nothing OrElse activePanel.Report Is Nothing Then
                XtraMessageBox.Show("لا يوجد تقرير مفتوح في المصمم.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Reads through a separate connection and the layout cache; nothing is written for the
            ' source document type.
            Dim sourceXml = LoadLayoutXmlBytesReadOnly(RptName, sourceDocumentType)
            If sourceXml Is Nothing OrElse sourceXml.Length = 0 Then
                XtraMessageBox.Show("لا يوجد تصميم محفوظ لهذا الدفتر: " & sourceBookName, "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' A fresh instance of the same report class is created so the loaded layout starts
            ' from that class's defaults rather than from the report being edited.
            Dim copy = DirectCast(Activator.CreateInstance(activePanel.Report.[GetType]()), XtraReport)

            Using xmlStream As New IO.MemoryStream(sourceXml)
                xmlStream.Position = 0
                copy.LoadLayoutFromXml(xmlStream, False)
            End Using

            ReportDesigner1.OpenReport(copy)

            ' The active panel is read again after OpenReport instead of reusing activePanel, and
            ' the copy is marked Changed so it counts as unsaved until the user saves or the form
            ' auto-saves on close.
            Dim designPanel = ReportDesigner1.ActiveDesignPanel
            If designPanel IsNot Nothing AndAlso designPanel.Report IsNot Nothing Then
                Rpt = designPanel.Report
                ReattachDesignSource(designPanel.Report)
                Try
                    designPanel.ReportState = ReportState.Changed
                Catch
                End Try
            End If

            XtraMessageBox.Show("تم تحميل تصميم الدفتر: " & sourceBookName & " بنجاح ✅", "تم", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("حدث خطأ أثناء نسخ التصميم.", ex, "FrmReportsDesigner.BaCopyReport_ItemClick", Me, "حدث خطأ أثناء نسخ التصميم: " & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Opens a closed connection in place; a null connection fails at once with
    ''' ArgumentNullException.
    ''' </summary>
    Private Sub EnsureOpen(conn As SqlConnection)
        If conn Is Nothing Then Throw New ArgumentNullException(NameOf(conn))
        If conn.State <> ConnectionState.Open Then conn.Open()
    End Sub

    ' Read-only load for auxiliary layout use (company / document-type source selection).
    ' Uses its own short-lived connection built from the shared connection string.
    ' Results go through the normal layout cache and are never written back to the database.
    Public Function LoadLayoutXmlBytesReadOnly(reportName As String, documentType As Long) As Byte()
        ' Only the connection string is taken from the shared connection; that connection itself
        ' is neither opened nor used by this read.
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Throw New InvalidOperationException("SQL connection is not initialized.")
        ' Concatenating with an empty string turns a null ConnectionString into an empty one
        ' before the blank check.
        Dim cs As String = (OBJ.SQLconn.ConnectionString & "").Trim()
        If cs = "" Then Throw New InvalidOperationException("SQL connection string is empty.")
        Using readConn As New SqlConnection(cs)
            Return LoadLayoutXmlBytes(reportName, documentType, readConn)
        End Using
    End Function

    ''' <summary>
    ''' The checks run synchronously on the caller's thread, so a missing connection throws here
    ''' instead of faulting the returned task; only the query runs on the thread pool.
    ''' </summary>
    Public Function LoadLayoutXmlBytesReadOnlyAsync(reportName As String, documentType As Long) As Task(Of Byte())
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Throw New InvalidOperationException("SQL connection is not initialized.")
        Dim cs As String = (OBJ.SQLconn.ConnectionString & "").Trim()
        If cs = "" Then Throw New InvalidOperationException("SQL connection string is empty.")
        Return Task.Run(Function()
                            Using readConn As New SqlConnection(cs)
                                Return LoadLayoutXmlBytes(reportName, documentType, readConn)
                            End Using
                        End Function)
    End Function

    ''' <summary>
    ''' Uses a connection string captured earlier instead of reading OBJ, so the read stays tied to
    ''' the source chosen at capture time even if the shared connection changes afterwards.
    ''' </summary>
    Friend Function LoadLayoutXmlBytesReadOnlyCapturedAsync(reportName As String, documentType As Long, capturedSource As String) As Task(Of Byte())
        If String.IsNullOrWhiteSpace(capturedSource) Then Throw New ArgumentException("Captured company source required.", NameOf(capturedSource))
        Return Task.Run(Function()
                            Using readConn As New SqlConnection(capturedSource)
                                Return LoadLayoutXmlBytes(reportName, documentType, readConn)
                            End Using
                        End Function)
    End Function

    ''' <summary>
    ''' Returns layout bytes from the cache when the key is present, else from a single-row query
    ''' that then fills the cache. A missing row or a NULL layout returns Nothing and is not cached,
    ''' so the next call queries again.
    ''' </summary>
    Public Function LoadLayoutXmlBytes(reportName As String, documentType As Long, conn As SqlConnection) As Byte()
        If String.IsNullOrWhiteSpace(reportName) Then Throw New ArgumentException("ReportName is required.", NameOf(reportName))

        ' The key includes the connection string, so two databases never share an entry for the
        ' same report name and document type.
        Dim cacheKey As String = GetLayoutCacheKey(reportName, documentType, conn.ConnectionString)
        SyncLock LayoutCacheLock
            ' The lock covers only this lookup; the database read below runs outside it, so two
            ' callers that miss together both query, and the later cache write wins.
            If LayoutCache.ContainsKey(cacheKey) Then Return CloneLayoutBytes(LayoutCache(cacheKey))
        End SyncLock

        ' The connection is opened only on a cache miss; a cache hit never touches the database.
        EnsureOpen(conn)
        Dim sql As String =
            "SELECT TOP 1 ReportLayout" & vbLf &
            " FROM dbo.TblReports" & vbLf &
            " WHERE ReportName = @ReportName AND DocumentType = @DocumentType;"

        Using cmd As New SqlCommand(sql, conn)
            cmd.Parameters.Add("@ReportName", SqlDbType.NVarChar, 200).Value = reportName.Trim()
            cmd.Parameters.Add("@DocumentType", SqlDbType.Int).Value = documentType

            Dim scalar = cmd.ExecuteScalar()
            If scalar Is Nothing OrElse scalar Is DBNull.Value Then Return Nothing

            ' The layout column is expected to come back as binary; DirectCast throws if it
            ' arrives as another type.
            Dim xmlBytes As Byte() = DirectCast(scalar, Byte())
            SyncLock LayoutCacheLock
                LayoutCache(cacheKey) = CloneLayoutBytes(xmlBytes)
            End SyncLock
            Return CloneLayoutBytes(xmlBytes)
        End Using
    End Function

    Public Sub ApplyLayoutFromXmlBytes(targetReport As XtraReport, xmlBytes As Byte())
        ApplyLayoutFromXmlPreservingDataMember(targetReport, xmlBytes)
    End Sub

    ''' <summary>
    ''' Loads XML over an existing report while keeping its DataMember in one case; null or empty
    ''' bytes leave the report untouched.
    ''' </summary>
    Public Shared Sub ApplyLayoutFromXmlPreservingDataMember(targetReport As XtraReport, xmlBytes As Byte())
        If targetReport Is Nothing Then Throw New ArgumentNullException(NameOf(targetReport))
        If xmlBytes Is Nothing OrElse xmlBytes.Length = 0 Then Return

        Dim originalDataMember As String = targetReport.DataMember
        Using xmlStream As New MemoryStream(xmlBytes)
            xmlStream.Position = 0
            targetReport.LoadLayoutFromXml(xmlStream, False)
        End Using

        ' Restore the original DataMember when loading the layout cleared it and the report keeps the nested line shape.
        If originalDataMember <> "" AndAlso targetReport.DataMember = "" AndAlso KeepsNestedLineShape(targetReport) Then
            targetReport.DataMember = originalDataMember
        End If
    End Sub

    ''' <summary>
    ''' True only when no DetailBand has controls and at least one DetailReportBand has an empty
    ''' DataMember; for example, an empty Detail plus a DetailReportBand with DataMember "" gives
    ''' True, while any control in a Detail gives False at once.
    ''' </summary>
    Private Shared Function KeepsNestedLineShape(report As XtraReport) As Boolean
        For Each reportBand As Band In report.Bands
            If TypeOf reportBand Is DetailBand AndAlso CType(reportBand, DetailBand).Controls.Count > 0 Then Return False
        Next
        For Each reportBand As Band In report.Bands
            If TypeOf reportBand Is DetailReportBand AndAlso CType(reportBand, DetailReportBand).DataMember = "" Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Serialises the report, replaces the stored row inside a transaction, and refreshes the cache
    ''' with the bytes just written.
    ''' </summary>
    Public Sub SaveReportLayoutXmlToDatabase(report As XtraReport, reportName As String, documentType As Integer, userName As String, conn As SqlConnection)
        If report Is Nothing Then Throw New ArgumentNullException(NameOf(report))
        If String.IsNullOrWhiteSpace(reportName) Then Throw New ArgumentException("ReportName is required.", NameOf(reportName))

        EnsureOpen(conn)

        Dim xmlBytes As Byte()
        Using ms As New MemoryStream()
            ' Serialisation goes through VelratoReportDesignDataSource and finishes before the
            ' transaction starts, so a serialisation error leaves the database untouched.
            VelratoReportDesignDataSource.SaveLayoutWithoutDesignSource(report, ms)
            xmlBytes = ms.ToArray()
        End Using
        ' The delete and the write below run in one transaction on the given connection, so a
        ' failed write rolls the delete back and the stored layout stays. After this delete, the
        ' IF EXISTS below finds no row and the INSERT branch runs, so CreatedBy receives the user.
        Using tx As SqlTransaction = conn.BeginTransaction()
            Using deleteCmd As New SqlCommand("DELETE FROM TblReports WHERE ReportName=@n AND DocumentType=@t", conn, tx)
                deleteCmd.Parameters.Add("@n", SqlDbType.NVarChar, 200).Value = reportName.Trim()
                deleteCmd.Parameters.Add("@t", SqlDbType.Int).Value = documentType
                deleteCmd.ExecuteNonQuery()
            End Using
            Dim sql As String =
                "IF EXISTS (SELECT 1 FROM dbo.TblReports WHERE ReportName=@ReportName AND DocumentType=@DocumentType)" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    UPDATE dbo.TblReports" & vbCrLf &
                "       SET ReportLayout=@ReportLayout," & vbCrLf &
                "           UpdatedBy=@UserName," & vbCrLf &
                "           UpdatedOn=SYSUTCDATETIME()" & vbCrLf &
                "     WHERE ReportName=@ReportName AND DocumentType=@DocumentType;" & vbCrLf &
                "END" & vbCrLf &
                "ELSE" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    INSERT INTO dbo.TblReports (ReportName, DocumentType, ReportLayout, CreatedBy)" & vbCrLf &
                "    VALUES (@ReportName, @DocumentType, @ReportLayout, @UserName);" & vbCrLf &
                "END"

            Using cmd As New SqlCommand(sql, conn, tx)
                cmd.Parameters.Add("@ReportName", SqlDbType.NVarChar, 200).Value = reportName.Trim()
                cmd.Parameters.Add("@DocumentType", SqlDbType.Int).Value = documentType
                ' A size of -1 maps to varbinary(max), so the parameter does not cap the layout
                ' size.
                cmd.Parameters.Add("@ReportLayout", SqlDbType.VarBinary, -1).Value = xmlBytes
                ' A blank user name is stored as NULL instead of an empty string; other names are
                ' trimmed.
                If String.IsNullOrWhiteSpace(userName) Then
                    cmd.Parameters.Add("@UserName", SqlDbType.NVarChar, 100).Value = DBNull.Value
                Else
                    cmd.Parameters.Add("@UserName", SqlDbType.NVarChar, 100).Value = userName.Trim()
                End If
                cmd.ExecuteNonQuery()
            End Using
            tx.Commit()
        End Using

        ' The cache is updated only after Commit, so a save that is rolled back never leaves new
        ' bytes in the cache.
        Dim cacheKey As String = GetLayoutCacheKey(reportName, documentType, conn.ConnectionString)
        SyncLock LayoutCacheLock
            LayoutCache(cacheKey) = CloneLayoutBytes(xmlBytes)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes the active layout to a chosen .xml file, serialised the same way as database saves;
    ''' unlike import it is allowed in studio sessions and leaves the designer state unchanged.
    ''' </summary>
    Private Sub SavaAsXML_ItemClick(sender As Object, e As ItemClickEventArgs) Handles SavaAsXML.ItemClick
        Try
            Dim activePanel = ReportDesigner1.ActiveDesignPanel
            If activePanel Is Nothing OrElse activePanel.Report Is Nothing Then
                XtraMessageBox.Show("لا يوجد تقرير مفتوح في المصمم.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Using sfd As New SaveFileDialog()
                sfd.Title = "حفظ تصميم التقرير"
                sfd.Filter = "XML Report Layout (*.xml)|*.xml"
                sfd.FileName = RptName & ".xml"
                sfd.OverwritePrompt = True

                If sfd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub

                Using fs As New FileStream(sfd.FileName, FileMode.Create, FileAccess.Write)
                    VelratoReportDesignDataSource.SaveLayoutWithoutDesignSource(activePanel.Report, fs)
                End Using
                XtraMessageBox.Show("تم حفظ تصميم التقرير في ملف XML بنجاح ✅", "تم", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("حدث خطأ أثناء حفظ التصميم.", ex, "FrmReportsDesigner.SavaAsXML_ItemClick", Me, "حدث خطأ أثناء حفظ التصميم: " & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Loads a layout file into a fresh instance of the open report's class, opens it and rebinds
    ''' the design table; nothing is stored until the user saves or the form auto-saves on close.
    ''' </summary>
    Private Sub ImportFromXML_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ImportFromXML.ItemClick
        If StudioSaveHandler IsNot Nothing Then
            XtraMessageBox.Show("يمكن تعديل جميع عناصر القالب داخل المصمم. استيراد مصادر XML خارجية غير متاح في جلسة الاستوديو.")
            Return
        End If
        If XtraMessageBox.Show("هـل تريد تحميل تصميم تقرير من ملف XML ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then _
            Exit Sub
        Try
            Dim activePanel = ReportDesigner1.ActiveDesignPanel
            If activePanel Is Nothing OrElse activePanel.Report Is Nothing Then
                XtraMessageBox.Show("لا يوجد تقرير مفتوح في المصمم.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Using ofd As New OpenFileDialog()
                ofd.Title = "اختر ملف تصميم التقرير"
                ofd.Filter = "XML Report Layout (*.xml)|*.xml|All Files (*.*)|*.*"
                ofd.Multiselect = False
                ofd.CheckFileExists = True
                ofd.CheckPathExists = True

                If ofd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub

                Dim filePath = ofd.FileName
                ' Existence is checked again because the file can disappear between the dialog
                ' closing and this read.
                If String.IsNullOrWhiteSpace(filePath) OrElse Not File.Exists(filePath) Then
                    XtraMessageBox.Show("الملف المحدد غير موجود.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                Dim importedReport = DirectCast(Activator.CreateInstance(activePanel.Report.[GetType]()), XtraReport)
                ' FileShare.Read lets other readers keep the file open while the layout is loaded.
                Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    importedReport.LoadLayoutFromXml(fs, False)
                End Using

                ReportDesigner1.OpenReport(importedReport)

                Dim designPanel = ReportDesigner1.ActiveDesignPanel
                If designPanel IsNot Nothing AndAlso designPanel.Report IsNot Nothing Then
                    Rpt = designPanel.Report
                    ReattachDesignSource(designPanel.Report)
                    Try
                        designPanel.ReportState = ReportState.Changed
                    Catch
                    End Try
                End If

                XtraMessageBox.Show("تم تحميل تصميم التقرير من ملف XML بنجاح ✅", "تم", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("حدث خطأ أثناء تحميل ملف التصميم.", ex, "FrmReportsDesigner.ImportFromXML_ItemClick", Me, "حدث خطأ أثناء تحميل ملف التصميم: " & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

End Class
