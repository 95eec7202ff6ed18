' Builds, previews, prints and archives laboratory result reports and specimen labels, and manages
' the stored report layout they use. Printing starts by syncing request snapshots, then reads the
' report through LabResultService, keeps only approved lines, and binds them to a report whose
' layout NewReport loads from dbo.TblReports. ApplySavedLayout can upgrade an exact earlier
' shipped layout inside a serializable transaction, saving the original bytes under a hash-named
' backup row. RestoreLayoutBackup writes that backup back and adds a marker row that stops further
' upgrades. Approved file attachments are turned into extra reports whose pages are added after
' the result pages once the main document is built.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Security.Cryptography

''' <summary>
''' Shared members only; the private constructor below prevents instances.
''' </summary>
Public NotInheritable Class LabResultPrinting
    ''' <summary>
    ''' File group of archived request PDFs: ArchiveApprovedRequest stores them under it, and
    ''' AttachResultFiles excludes it, so an archive is not attached to a later print.
    ''' </summary>
    Public Const ApprovedArchiveGroup As String = "تقرير مختبر معتمد"
    Private Const NotApprovedMessage As String = "لا توجد نتائج مصادق عليها للطباعة؛ صادق على التحاليل المحفوظة أولًا."
    ''' <summary>
    ''' Extensions are lowercase with the leading dot, because AttachResultFiles trims and
    ''' lowercases FileType before matching against this list.
    ''' </summary>
    Private Shared ReadOnly PrintableAttachmentTypes As String() = {".pdf", ".png", ".jpg", ".jpeg", ".bmp", ".gif", ".tif", ".tiff"}
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Key of the layout row in dbo.TblReports; the backup, preview and restore-marker row names
    ''' are built by appending suffixes to it.
    ''' </summary>
    Public Shared Function LayoutName(grouped As Boolean) As String
        Return If(grouped, "RptLabResultGrouped", "RptLabResultSingle")
    End Function

    ''' <summary>
    ''' Holds the facility header text; every field defaults to an empty string, so a missing
    ''' dbo.TblInfo row or NULL column prints as blank.
    ''' </summary>
    Private NotInheritable Class FacilityData
        Public Name As String = ""
        Public Subtitle As String = ""
        Public Address As String = ""
        Public Logo As String = ""
    End Class

    ''' <summary>
    ''' Reads only the first dbo.TblInfo row by IDNumber; only the name is trimmed before use.
    ''' </summary>
    Private Shared Function ReadFacility(connection As SqlConnection) As FacilityData
        Dim data As New FacilityData
        Using command As New SqlCommand("SELECT TOP(1) Titel,SubTitel,Adress,ImagePath FROM dbo.TblInfo ORDER BY IDNumber", connection)
            Using reader = command.ExecuteReader()
                If reader.Read() Then
                    data.Name = If(reader.IsDBNull(0), "", reader.GetString(0).Trim())
                    data.Subtitle = If(reader.IsDBNull(1), "", reader.GetString(1))
                    data.Address = If(reader.IsDBNull(2), "", reader.GetString(2))
                    data.Logo = If(reader.IsDBNull(3), "", reader.GetString(3))
                End If
            End Using
        End Using
        ' A facility title that only repeats the database name is not printed.
        If String.Equals(data.Name, connection.Database, StringComparison.OrdinalIgnoreCase) Then
            data.Name = ""
        End If
        Return data
    End Function

    ''' <summary>
    ''' Returns a validated report in the grouped or single layout; the caller owns it. On any
    ''' failure the half-built report is disposed and the error is rethrown with the layout variant
    ''' in the message and the original as inner exception.
    ''' </summary>
    Private Shared Function NewReport(connection As SqlConnection, grouped As Boolean) As RptLabResultReport
        Dim report As New RptLabResultReport
        Try
            ApplySavedLayout(report, connection, grouped)
            report.ValidateLayout()
            VelratoReportBranding.ApplyFooter(report)
            Return report
        Catch ex As Exception
            report.Dispose()
            Throw New InvalidOperationException("تعذر تحميل تصميم تقرير المختبر " &
                    If(grouped, "المجمع", "المفرد") & ": " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Loads the stored layout into the report; with no row or a NULL layout the report keeps its
    ''' built-in design. Serializable isolation plus UPDLOCK and HOLDLOCK on the layout row let only
    ''' one caller at a time check and upgrade it, so two clients cannot both write a backup and an
    ''' upgrade.
    ''' </summary>
    Private Shared Sub ApplySavedLayout(report As RptLabResultReport, connection As SqlConnection, grouped As Boolean)
        Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
            Using command As New SqlCommand("SELECT TOP(1) ReportLayout FROM dbo.TblReports WITH(UPDLOCK,HOLDLOCK) WHERE ReportName=@name AND DocumentType=0 ORDER BY ReportId", connection, tx)
                command.Parameters.Add("@name", SqlDbType.NVarChar, 200).Value = LayoutName(grouped)
                Dim value = command.ExecuteScalar()
                If value Is Nothing OrElse value Is DBNull.Value Then
                    tx.Commit()
                    Return
                End If
                Dim bytes = DirectCast(value, Byte())
                ' The bytes are first loaded into a throwaway report, so an earlier shipped layout
                ' is recognised without ever touching the caller's report.
                Using candidate As New RptLabResultReport
                    Using legacy As New MemoryStream(bytes)
                        candidate.LoadLayoutFromXml(legacy, False)
                    End Using
                    ' Repair runs before the comparison, so a layout that repair turns into the
                    ' earlier shipped geometry is also treated as shipped.
                    RepairLegacyLayout(candidate)
                    ' A stored copy of an earlier shipped default is ignored,
                    ' so the current built-in layout is used instead.
                    If IsShippedEarlierLayout(candidate) Then
                        tx.Commit()
                        Return
                    End If
                End Using
                Using stream As New MemoryStream(bytes)
                    report.LoadLayoutFromXml(stream, False)
                End Using
                report.ValidateLayout()
                ' Once a backup was restored the saved layout is kept as it is;
                ' otherwise an exact old shipped layout is upgraded and the
                ' original bytes are kept as a backup.
                Dim alreadyRestored As Boolean
                ' The marker row is written only by RestoreLayoutBackup; only its presence is
                ' counted, not its content.
                Using marker As New SqlCommand("SELECT COUNT(*) FROM dbo.TblReports WHERE ReportName=@name AND DocumentType=0", connection, tx)
                    marker.Parameters.AddWithValue("@name", LayoutName(grouped) & ".LabUiV2.Restored")
                    alreadyRestored = CInt(marker.ExecuteScalar()) > 0
                End Using
                ' RepairLegacyLayout changes the report in place and returns True only when it
                ' matched and upgraded it, so the backup and update run only for an exact old
                ' layout.
                If Not alreadyRestored AndAlso RepairLegacyLayout(report) Then
                    Dim hash As String
                    Using sha = SHA256.Create()
                        ' The backup name uses the first 16 hex digits of the original bytes'
                        ' SHA-256, so the same original always maps to the same backup row and the
                        ' IF NOT EXISTS keeps just one copy. For example, grouped gives
                        ' "RptLabResultGrouped.LabUiV2." followed by those 16 digits.
                        hash = BitConverter.ToString(sha.ComputeHash(bytes)).Replace("-", "")
                    End Using
                    Using stream As New MemoryStream()
                        report.SaveLayoutToXml(stream)
                        ' UpdatedBy is set to 'LabUiV2' on the live row; CreateLayoutRepairPreview
                        ' reads that value to skip copying an already upgraded layout.
                        Using backup As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblReports WHERE ReportName=@backup AND DocumentType=0) INSERT dbo.TblReports(ReportName,DocumentType,ReportLayout,CreatedBy,CreatedOn) VALUES(@backup,0,@old,N'LabUiV2',SYSUTCDATETIME()); UPDATE dbo.TblReports SET ReportLayout=@new,UpdatedBy=N'LabUiV2',UpdatedOn=SYSUTCDATETIME() WHERE ReportName=@name AND DocumentType=0", connection, tx)
                            backup.Parameters.AddWithValue("@backup", LayoutName(grouped) & ".LabUiV2." & hash.Substring(0, 16))
                            backup.Parameters.AddWithValue("@name", LayoutName(grouped))
                            backup.Parameters.Add("@old", SqlDbType.VarBinary, -1).Value = bytes
                            backup.Parameters.Add("@new", SqlDbType.VarBinary, -1).Value = stream.ToArray()
                            backup.ExecuteNonQuery()
                        End Using
                    End Using
                End If
            End Using
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only if the layout has no PatientTable control and every control in
    ''' EarlierDefaultGeometry exists within 0.6 units of the listed left, top, width and height.
    ''' For example, a FacilityLabel 638.4 wide still matches, but one 639 wide does not.
    ''' </summary>
    Friend Shared Function IsShippedEarlierLayout(report As RptLabResultReport) As Boolean
        If report.FindControl("PatientTable", True) IsNot Nothing Then
            Return False
        End If
        For Each item In EarlierDefaultGeometry
            Dim control = report.FindControl(CStr(item(0)), True)
            If control Is Nothing OrElse
                    Math.Abs(control.LeftF - CSng(item(1))) > 0.6F OrElse
                    Math.Abs(control.TopF - CSng(item(2))) > 0.6F OrElse
                    Math.Abs(control.WidthF - CSng(item(3))) > 0.6F OrElse
                    Math.Abs(control.HeightF - CSng(item(4))) > 0.6F Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Each row holds a control name, then its left, top, width and height as Single values;
    ''' IsShippedEarlierLayout reads the items by these positions.
    ''' </summary>
    Private Shared ReadOnly EarlierDefaultGeometry As Object()() = {
        New Object() {"FacilityLabel", 0.0F, 0.0F, 638.0F, 29.0F},
        New Object() {"FacilitySubtitle", 0.0F, 29.0F, 638.0F, 20.0F},
        New Object() {"AddressLabel", 0.0F, 49.0F, 638.0F, 19.0F},
        New Object() {"Logo", 649.0F, 0.0F, 76.0F, 66.0F},
        New Object() {"PatientLabel", 100.0F, 75.0F, 627.0F, 43.0F},
        New Object() {"RequestLabel", 100.0F, 118.0F, 627.0F, 35.0F},
        New Object() {"TestLabel", 0.0F, 154.0F, 727.0F, 25.0F},
        New Object() {"AccessionLabel", 0.0F, 179.0F, 727.0F, 22.0F},
        New Object() {"AccessionQr", 4.0F, 76.0F, 76.0F, 76.0F},
        New Object() {"ColumnsHeader", 0.0F, 222.0F, 727.0F, 26.0F}}

    ''' <summary>Upgrades an old shipped default layout: moves the QR code and
    ''' the patient and request labels and adds the category band. Any other
    ''' layout is left untouched.</summary>
    Public Shared Function RepairLegacyLayout(report As RptLabResultReport) As Boolean
        ' Every check below uses exact equality, so a layout whose QR code or patient label was
        ' moved even slightly is not upgraded.
        Dim qr = TryCast(report.FindControl("AccessionQr", True), DevExpress.XtraReports.UI.XRBarCode)
        Dim patient = TryCast(report.FindControl("PatientLabel", True), DevExpress.XtraReports.UI.XRLabel)
        Dim header = report.Bands.OfType(Of DevExpress.XtraReports.UI.PageHeaderBand)().FirstOrDefault()
        Dim serviceBand = report.Bands.OfType(Of DevExpress.XtraReports.UI.GroupHeaderBand)().
                FirstOrDefault(Function(band) band.Name = "GroupHeader")
        Dim oldCategory = report.Bands.OfType(Of DevExpress.XtraReports.UI.GroupHeaderBand)().
                FirstOrDefault(Function(band) band.Name = "CategoryHeader")
        ' An existing CategoryHeader band, or a GroupHeader band grouped by anything other than
        ' the single field GroupOrder, also rules the layout out, so a layout that is already
        ' upgraded or customised returns False unchanged.
        If qr Is Nothing OrElse patient Is Nothing OrElse header Is Nothing OrElse serviceBand Is Nothing OrElse
                qr.LeftF <> 0 OrElse qr.TopF <> 0 OrElse qr.WidthF <> 76 OrElse qr.HeightF <> 76 OrElse
                patient.TopF <> 75 OrElse patient.LeftF <> 0 OrElse patient.WidthF <> 727 OrElse
                oldCategory IsNot Nothing OrElse serviceBand.GroupFields.Count <> 1 OrElse
                serviceBand.GroupFields(0).FieldName <> "GroupOrder" Then
            Return False
        End If
        ' These new positions are the AccessionQr, PatientLabel and RequestLabel entries of
        ' EarlierDefaultGeometry, so a repaired layout then matches that table.
        qr.LocationFloat = New DevExpress.Utils.PointFloat(4, 76)
        qr.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 4, 4)
        qr.Visible = True
        patient.LeftF = 100
        patient.WidthF = 627
        Dim request = TryCast(report.FindControl("RequestLabel", True), DevExpress.XtraReports.UI.XRLabel)
        ' The request label is moved only if it is still at its old position, and a missing label
        ' does not stop the repair.
        If request IsNot Nothing AndAlso request.LeftF = 0 AndAlso request.TopF = 118 Then
            request.LeftF = 100
            request.WidthF = 627
        End If
        EnsureCategoryBand(report)
        Return True
    End Function

    ''' <summary>
    ''' Adds the category group band only when no band named CategoryHeader exists, so calling it
    ''' twice adds one band.
    ''' </summary>
    Private Shared Sub EnsureCategoryBand(report As RptLabResultReport)
        If Not report.Bands.OfType(Of DevExpress.XtraReports.UI.GroupHeaderBand)().
                Any(Function(band) band.Name = "CategoryHeader") Then
            ' A fresh report instance supplies the band height and the category label control.
            Using template As New RptLabResultReport
                Dim band As New DevExpress.XtraReports.UI.GroupHeaderBand With {
                    .Name = "CategoryHeader",
                    .Level = 1,
                    .HeightF = template.CategoryHeader.HeightF,
                    .RepeatEveryPage = True,
                    .GroupUnion = DevExpress.XtraReports.UI.GroupUnion.WithFirstDetail
                }
                band.GroupFields.Add(New DevExpress.XtraReports.UI.GroupField("CategoryOrder"))
                ' The label is removed from the template band before being added to the new band,
                ' so disposing the template at the end of the Using block does not take the moved
                ' label with it.
                template.CategoryHeader.Controls.Remove(template.CategoryLabel)
                band.Controls.Add(template.CategoryLabel)
                report.Bands.Add(band)
            End Using
        End If
    End Sub

    ''' <summary>Backs up the stored layout and returns a preview of the
    ''' repaired layout with sample data and the QR code in the page footer.</summary>
    Public Shared Function CreateLayoutRepairPreview(connectionString As String, grouped As Boolean) As RptLabResultReport
        ' Requires the laboratory configuration permission before any database row is copied.
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            Throw New UnauthorizedAccessException("ليس لديك صلاحية تصميم التقارير.")
        End If
        ' The sample-data preview is created first; the stored layout is then loaded over it.
        Dim report = CreateDesignPreview(grouped)
        Try
            ' Keep a timestamped copy of the stored layout. A layout last written by the automatic
            ' upgrade is not copied: its original already has a backup, which restore must find.
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' INSERT ... SELECT copies nothing when no live row exists or its UpdatedBy is
                ' 'LabUiV2'. The timestamp goes to milliseconds, and IF NOT EXISTS stops a second
                ' copy under the same name.
                Using backup As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblReports WHERE ReportName=@backup AND DocumentType=0) INSERT dbo.TblReports(ReportName,DocumentType,ReportLayout,CreatedBy,CreatedOn) SELECT TOP(1) @backup,0,ReportLayout,N'LabUiV2',SYSUTCDATETIME() FROM dbo.TblReports WHERE ReportName=@name AND DocumentType=0 AND ISNULL(UpdatedBy,N'')<>N'LabUiV2' ORDER BY ReportId", connection)
                    backup.Parameters.AddWithValue("@backup", LayoutName(grouped) & ".LabUiV2.Preview." &
                            DateTime.UtcNow.ToString("yyyyMMddHHmmssfff", Globalization.CultureInfo.InvariantCulture))
                    backup.Parameters.AddWithValue("@name", LayoutName(grouped))
                    backup.ExecuteNonQuery()
                End Using
            End Using
            ' The backup above copies the stored row before this call, so it holds the layout as
            ' it was stored.
            ApplySavedLayout(report, connectionString, grouped)
            Dim qr = TryCast(report.FindControl("AccessionQr", True), DevExpress.XtraReports.UI.XRBarCode)
            If qr Is Nothing Then Throw New InvalidOperationException("التصميم لا يحتوي عنصر QR؛ أضفه من مصمم التقرير.")
            Dim footer = report.Bands.OfType(Of DevExpress.XtraReports.UI.PageFooterBand)().FirstOrDefault()
            If footer Is Nothing Then
                footer = New DevExpress.XtraReports.UI.PageFooterBand With {.Name = "PageFooter"}
                report.Bands.Add(footer)
            End If
            ' The QR control is detached from whatever band held it before being added to the
            ' footer, so it is not parented twice.
            Dim oldQrParent = qr.Parent
            If oldQrParent IsNot Nothing Then oldQrParent.Controls.Remove(qr)
            ' The QR is placed 8 units below the footer's current height, and the footer is then
            ' grown to 8 units past the QR bottom. For example, a 30-high footer puts the QR top
            ' at 38 and its bottom at 114, and the footer becomes 122 high.
            qr.LocationFloat = New DevExpress.Utils.PointFloat(4, footer.HeightF + 8)
            qr.SizeF = New SizeF(76, 76)
            qr.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 4, 4)
            qr.Visible = True
            footer.Controls.Add(qr)
            footer.HeightF = qr.BottomF + 8
            ' The category band is ensured even if ApplySavedLayout did not upgrade the layout.
            EnsureCategoryBand(report)
            Return report
        Catch
            report.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>Puts the newest layout backup back into the live report and
    ''' marks the layout as restored.</summary>
    Public Shared Sub RestoreLayoutBackup(connectionString As String, grouped As Boolean)
        ' The same permission check as the repair preview, done before any write.
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            Throw New UnauthorizedAccessException("ليس لديك صلاحية تصميم التقارير.")
        End If
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim saved As Byte()
                ' Picks the newest row by ReportId among both upgrade backups and timestamped
                ' preview copies. The marker row is excluded because its CreatedBy is
                ' 'LabUiV2.Restore', not exactly 'LabUiV2'.
                Using selected As New SqlCommand("SELECT TOP(1) ReportLayout FROM dbo.TblReports WITH(UPDLOCK,HOLDLOCK) WHERE ReportName LIKE @prefix AND DocumentType=0 AND CreatedBy=N'LabUiV2' ORDER BY ReportId DESC", connection, tx)
                    selected.Parameters.AddWithValue("@prefix", LayoutName(grouped) & ".LabUiV2.%")
                    ' TryCast yields Nothing both when no row matches and when the layout is NULL,
                    ' and both end in the exception below.
                    saved = TryCast(selected.ExecuteScalar(), Byte())
                End Using
                If saved Is Nothing Then Throw New InvalidOperationException("لا توجد نسخة سابقة لإصلاح التصميم.")
                ' The marker is inserted only once; from then on ApplySavedLayout finds it and no
                ' longer upgrades the restored layout.
                Using update As New SqlCommand("UPDATE dbo.TblReports SET ReportLayout=@bytes,UpdatedBy=N'LabUiV2.Restore',UpdatedOn=SYSUTCDATETIME() WHERE ReportName=@name AND DocumentType=0; IF NOT EXISTS(SELECT 1 FROM dbo.TblReports WHERE ReportName=@marker AND DocumentType=0) INSERT dbo.TblReports(ReportName,DocumentType,ReportLayout,CreatedBy,CreatedOn) VALUES(@marker,0,@bytes,N'LabUiV2.Restore',SYSUTCDATETIME())", connection, tx)
                    update.Parameters.AddWithValue("@name", LayoutName(grouped))
                    update.Parameters.AddWithValue("@marker", LayoutName(grouped) & ".LabUiV2.Restored")
                    update.Parameters.Add("@bytes", SqlDbType.VarBinary, -1).Value = saved
                    update.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>Applies the facility's saved laboratory report layout to a
    ''' report and validates it.</summary>
    Public Shared Sub ApplySavedLayout(report As RptLabResultReport, connectionString As String, grouped As Boolean)
        ' Validation runs again after the private overload, which also validates once a stored
        ' layout has been loaded.
        If report Is Nothing Then Throw New ArgumentNullException(NameOf(report))
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ApplySavedLayout(report, connection, grouped)
            report.ValidateLayout()
        End Using
    End Sub

    ''' <summary>Creates a report filled with sample data, so the designer can
    ''' show the real template without any patient result. Printing goes
    ''' through <see cref="Prepare"/>.</summary>
    Public Shared Function CreateDesignPreview(grouped As Boolean) As RptLabResultReport
        ' The sample record and the placeholder facility text let the designer show the template
        ' without reading the database.
        Dim record As New LabResultRecord With {
            .IDNumber = 1,
            .RevisionNo = 1,
            .SickName = "مريض تجريبي",
            .SickNo = 123,
            .TestDate = Date.Today,
            .FatoraID = 100,
            .EiadaName = "المختبر",
            .DoctorName = "طبيب طالب",
            .ItemName = "تحليل تجريبي",
            .AccessionText = "LAB-000001",
            .SampleCode = Date.Today.ToString("yyMMdd", Globalization.CultureInfo.InvariantCulture) & "-1",
            .RequestedAt = DateTime.Now,
            .BirthDate = Date.Today.AddYears(-3).AddMonths(-6),
            .RequestSourceName = "اسم الجهة"
        }
        record.Values.Add(New LabResultValueRecord With {
            .FieldKey = "WBC", .FieldLabel = "WBC", .ValueText = "7.1",
            .UnitLabel = "10^3/uL", .ExpectedText = "4.5-11.0",
            .GroupName = "أمراض الدم", .DisplayOrder = 1})
        ' A line without a value or expected range is shown too.
        record.Values.Add(New LabResultValueRecord With {
            .FieldKey = "HGB", .FieldLabel = "Hemoglobin", .ValueText = "",
            .UnitLabel = "g/dL", .GroupName = "أمراض الدم", .DisplayOrder = 2})
        Dim report As New RptLabResultReport
        ' The designer shows the same footer as the printed report.
        VelratoReportBranding.ApplyFooter(report)
        If grouped Then
            report.BindGroupedData(New List(Of LabResultRecord) From {record}, True, "اسم المنشأة", "المختبر",
                    "عنوان المنشأة", "", "مستخدم تجريبي")
        Else
            report.BindData(record, "اسم المنشأة", "المختبر", "عنوان المنشأة", "", "مستخدم تجريبي")
        End If
        ' Detach the sample data source before the report is returned.
        report.DataSource = Nothing
        Return report
    End Function

    ''' <summary>
    ''' Changes the record in place: a fully approved record is left as it is; otherwise unapproved
    ''' values are removed, and the narrative is cleared unless the notes are approved.
    ''' </summary>
    Private Shared Sub KeepApprovedLines(record As LabResultRecord)
        If Not record.IsFullyApproved Then
            record.Values.RemoveAll(Function(value) Not value.IsApproved)
            If Not record.NotesApproved Then record.NarrativeResult = ""
        End If
    End Sub

    ''' <summary>
    ''' Any sync failure is logged by exception type only and reported as 0 changes, so printing
    ''' goes on with the data already stored.
    ''' </summary>
    Private Shared Function SyncSnapshotsQuietly(anchor As MedicalServiceContext, user As Long) As Integer
        Try
            Return LabResultService.SyncRequestSnapshots(anchor, user)
        Catch ex As Exception
            Trace.TraceWarning("Lab print snapshot sync: " & ex.GetType().Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the report ID to print: the given one when there is no Current row for it, the sync
    ''' changes nothing, or anything fails; otherwise the newest Current report of the same service.
    ''' </summary>
    Private Shared Function SyncBeforePrint(connectionString As String, reportId As Long, user As Long) As Long
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Dim anchor As MedicalServiceContext = Nothing
                Using command As New SqlCommand("SELECT r.MedicalServiceID,e.FatoraID,e.DocumentType,e.SickNo,e.EiadaNo FROM dbo.TblLabResultReport r JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID WHERE r.IDNumber=@report AND r.ReportStatus=N'Current'", connection)
                    command.Parameters.Add("@report", SqlDbType.BigInt).Value = reportId

                    Using reader = command.ExecuteReader()
                        If reader.Read() Then
                            ' The numeric columns go through Convert.ToInt64, so any integer
                            ' column type is accepted.
                            anchor = New MedicalServiceContext With {
                                .ConnectionString = connectionString,
                                .MedicalServiceID = reader.GetGuid(0),
                                .FatoraID = Convert.ToInt64(reader.GetValue(1), Globalization.CultureInfo.InvariantCulture),
                                .DocumentType = Convert.ToInt64(reader.GetValue(2), Globalization.CultureInfo.InvariantCulture),
                                .SickNo = Convert.ToInt64(reader.GetValue(3), Globalization.CultureInfo.InvariantCulture),
                                .EiadaNo = Convert.ToInt64(reader.GetValue(4), Globalization.CultureInfo.InvariantCulture)
                            }
                        End If
                    End Using
                End Using
                If anchor Is Nothing OrElse SyncSnapshotsQuietly(anchor, user) = 0 Then Return reportId
                ' The sync may have replaced the caller's Current row; print the
                ' newest Current report of the same service.
                Using command As New SqlCommand("SELECT TOP(1) IDNumber FROM dbo.TblLabResultReport WHERE MedicalServiceID=@service AND ReportStatus=N'Current' ORDER BY IDNumber DESC", connection)
                    command.Parameters.Add("@service", SqlDbType.UniqueIdentifier).Value = anchor.MedicalServiceID
                    Dim value = command.ExecuteScalar()
                    ' A missing or NULL result falls back to the caller's ID.
                    Return If(value Is Nothing OrElse Convert.IsDBNull(value), reportId, Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture))
                End Using
            End Using
        Catch ex As Exception
            Trace.TraceWarning("Lab print snapshot sync: " & ex.GetType().Name)
            Return reportId
        End Try
    End Function

    ''' <summary>
    ''' The steps run in this order: sync, read, approval check, removal of unapproved lines,
    ''' request source, then the author's name. The returned document is already built, and the
    ''' caller must dispose the report.
    ''' </summary>
    Public Shared Function Prepare(connectionString As String, reportId As Long, user As Long) As RptLabResultReport
        reportId = SyncBeforePrint(connectionString, reportId, user)
        Dim record = LabResultService.ReadReport(connectionString, reportId, user)
        ' A record that is not approved at all stops printing with NotApprovedMessage; a partly
        ' approved one goes on with only its approved lines.
        If Not record.IsApproved Then Throw New InvalidOperationException(NotApprovedMessage)
        KeepApprovedLines(record)
        record.RequestSourceName = LabExternalRequestService.ReadSourceName(connectionString, record.FatoraID)
        ' The author defaults to the user number as text and is replaced by the user name only
        ' when dbo.TblUser has a non-NULL name for it.
        Dim author = record.EnteredBy.ToString(Globalization.CultureInfo.CurrentCulture)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim facility = ReadFacility(connection)
            Using command As New SqlCommand("SELECT TOP(1) UserName FROM dbo.TblUser WHERE UserNo=@user", connection)
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = record.EnteredBy
                Dim raw = command.ExecuteScalar()
                If raw IsNot Nothing AndAlso Not Convert.IsDBNull(raw) Then author = Convert.ToString(raw, Globalization.CultureInfo.CurrentCulture)
            End Using
            Dim report = NewReport(connection, False)
            Try
                report.BindData(record, facility.Name, facility.Subtitle, facility.Address, facility.Logo, author)
                ' The attachments are registered before CreateDocument, so their pages are added
                ' when the document is built.
                AttachResultFiles(report, connectionString, {record}, user)
                report.CreateDocument()
                Return report
            Catch
                report.Dispose()
                Throw
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Shows the report modally; the report and the form are disposed when the dialog closes.
    ''' </summary>
    Public Shared Sub Preview(connectionString As String, reportId As Long, user As Long, owner As IWin32Window)
        Using report = Prepare(connectionString, reportId, user)
            Using viewerForm As New FrmReport
                viewerForm.docViewer.DocumentSource = report
                viewerForm.ShowDialog(owner)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Syncs first, so the grouped report is built from the newest Current report of the service.
    ''' </summary>
    Public Shared Function PrepareGrouped(connectionString As String, reportId As Long, user As Long) As RptLabResultReport
        Return BuildGrouped(connectionString, SyncBeforePrint(connectionString, reportId, user), user)
    End Function

    ''' <summary>
    ''' Collects every approved laboratory report of the request that owns reportId; isPartial
    ''' records whether any service was missing, unapproved, only partly approved or not readable.
    ''' </summary>
    Private Shared Function BuildGrouped(connectionString As String, reportId As Long, user As Long) As RptLabResultReport
        Dim first = LabResultService.ReadReport(connectionString, reportId, user)
        ' Only a Current report can anchor the group.
        If first.ReportStatus <> "Current" Then Throw New InvalidOperationException("اختر نسخة النتيجة الحالية للتجميع.")
        Dim records As New List(Of LabResultRecord)
        Dim isPartial As Boolean
        Dim requestSourceName As String
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' All services of the request, in invoice line order, with each
            ' service's current lab report and its lab order.
            Using command As New SqlCommand("SELECT e.EiadaNo,r.IDNumber ReportID,ISNULL(h.LineIndex,2147483647) LineIndex," &
                    LabServiceOrderService.OrderExpression("e.ItemID") & " ServiceOrder " &
                    "FROM dbo.TblMedicalServiceExecution e LEFT JOIN dbo.TblLabResultReport r ON r.MedicalServiceID=e.MedicalServiceID AND r.ReportStatus=N'Current' " &
                    "LEFT JOIN dbo.TblFatoraHaraka h ON h.MedicalServiceID=e.MedicalServiceID AND h.FatoraID=e.FatoraID AND h.DocumentType=e.DocumentType AND h.HospitalInfo=N'fat_khedma' AND ISNULL(h.HideRow,0)=0 " &
                    "WHERE e.FatoraID=@bill AND e.DocumentType=@type AND e.SickNo=@sick AND e.Status<>N'Cancelled' ORDER BY ISNULL(h.LineIndex,2147483647),e.IDNumber", connection)
                command.Parameters.Add("@bill", SqlDbType.BigInt).Value = first.FatoraID
                ' The document type is taken from this service's execution row.
                Using classCommand As New SqlCommand("SELECT DocumentType FROM dbo.TblMedicalServiceExecution WHERE MedicalServiceID=@service", connection)
                    classCommand.Parameters.Add("@service", SqlDbType.UniqueIdentifier).Value = first.MedicalServiceID
                    ' The scalar is converted straight to Int64, so the anchor service's execution
                    ' row must exist.
                    command.Parameters.Add("@type", SqlDbType.BigInt).Value =
                        Convert.ToInt64(classCommand.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
                End Using
                command.Parameters.Add("@sick", SqlDbType.BigInt).Value = first.SickNo
                Dim rows As New DataTable
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(rows)
                End Using
                For Each row As DataRow In rows.Rows
                    ' A combined request may include rows of other clinics.
                    ' They have no laboratory report and are skipped.
                    Dim labCheck = MedicalServiceExecutionService.LabClinicCheck
                    ' When LabClinicCheck is not set, every row is skipped, so records stays empty
                    ' and the call ends with NotApprovedMessage.
                    If labCheck Is Nothing OrElse Not labCheck(Convert.ToInt64(row("EiadaNo"),
                            Globalization.CultureInfo.InvariantCulture)) Then Continue For
                    ' A laboratory service without a Current report marks the print as partial.
                    If row.IsNull("ReportID") Then
                        isPartial = True
                        Continue For
                    End If
                    Dim id = Convert.ToInt64(row("ReportID"), Globalization.CultureInfo.InvariantCulture)
                    Try
                        ' The anchor record already read is reused rather than read a second time.
                        Dim record = If(id = first.IDNumber, first,
                                LabResultService.ReadReport(connectionString, id, user))
                        If Not record.IsApproved Then
                            isPartial = True : Continue For
                        End If
                        If Not record.IsFullyApproved Then isPartial = True
                        KeepApprovedLines(record)
                        record.RequestLineIndex = Convert.ToInt32(row("LineIndex"),
                                Globalization.CultureInfo.InvariantCulture)
                        record.ServiceOrder = Convert.ToInt32(row("ServiceOrder"),
                                Globalization.CultureInfo.InvariantCulture)
                        records.Add(record)
                    Catch ex As UnauthorizedAccessException
                        isPartial = True
                    End Try
                Next
            End Using
        End Using
        If records.Count = 0 Then Throw New InvalidOperationException(NotApprovedMessage)
        ' The source name is read once from the anchor's bill and copied to every record.
        requestSourceName = LabExternalRequestService.ReadSourceName(connectionString, first.FatoraID)
        ' Every record of the request shows the same request source.
        For Each approvedRecord As LabResultRecord In records
            approvedRecord.RequestSourceName = requestSourceName
        Next
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim facility = ReadFacility(connection)
            Dim report = NewReport(connection, True)
            Try
                ' The grouped layout gets an empty author, unlike Prepare, which looks up the
                ' entering user.
                report.BindGroupedData(records, isPartial, facility.Name, facility.Subtitle, facility.Address,
                        facility.Logo, "")
                AttachResultFiles(report, connectionString, records, user)
                report.CreateDocument()
                Return report
            Catch
                report.Dispose()
                Throw
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Syncs before building, then shows the grouped report modally and disposes it afterwards.
    ''' </summary>
    Public Shared Sub PreviewGrouped(connectionString As String, reportId As Long, user As Long, owner As IWin32Window)
        Using report = PrepareGrouped(connectionString, reportId, user)
            Using viewerForm As New FrmReport
                viewerForm.docViewer.DocumentSource = report
                viewerForm.ShowDialog(owner)
            End Using
        End Using
    End Sub

    ''' <summary>Opens the approved-request report of the given report
    ''' without syncing the request snapshots first.</summary>
    Public Shared Sub PreviewGroupedReadOnly(connectionString As String, reportId As Long, user As Long, owner As IWin32Window)
        ' No sync runs, so reportId must itself be a Current report or BuildGrouped throws.
        Using report = BuildGrouped(connectionString, reportId, user)
            Using viewerForm As New FrmReport
                viewerForm.docViewer.DocumentSource = report
                viewerForm.ShowDialog(owner)
            End Using
        End Using
    End Sub

    ''' <summary>Shows or prints the label of one specimen.</summary>
    Public Shared Sub PreviewSpecimen(connectionString As String, specimenId As Long,
            user As Long, owner As IWin32Window)
        ' Passing False for documentOnly means the label is always printed or shown, never only
        ' counted.
        PrintSpecimenLabels(connectionString, New List(Of Long) From {specimenId}, user, owner, False)
    End Sub

    ''' <summary>Builds the labels of the given specimens, then prints them
    ''' directly on the configured label printer or opens them in the viewer.
    ''' Returns the number of pages.</summary>
    Public Shared Function PrintSpecimenLabels(connectionString As String,
            specimenIds As IList(Of Long), user As Long, owner As IWin32Window,
            Optional documentOnly As Boolean = False) As Integer
        ' An empty or missing list returns 0 without building any report.
        If specimenIds Is Nothing OrElse specimenIds.Count = 0 Then Return 0
        Using report = BuildSpecimenLabels(connectionString, specimenIds, user)
            ' In documentOnly mode only the page count of the built document is returned; nothing
            ' is printed or shown.
            If documentOnly Then Return report.Pages.Count
            Dim printerName = LabLabelPrinting.ConfiguredPrinter()
            ' Prints straight to the configured printer only when ResolveMode chooses Direct for
            ' it among the installed printers; otherwise the viewer opens.
            If LabLabelPrinting.ResolveMode(printerName,
                    LabLabelPrinting.InstalledPrinters()) = LabLabelPrintMode.Direct Then
                report.PrinterName = printerName
                ' Both warning and status dialogs are turned off for direct label printing.
                report.PrintingSystem.ShowMarginsWarning = False
                report.PrintingSystem.ShowPrintStatusDialog = False
                Using tool As New DevExpress.XtraReports.UI.ReportPrintTool(report, False)
                    tool.Print(printerName)
                End Using
                Return report.Pages.Count
            End If
            Using viewerForm As New FrmReport
                viewerForm.docViewer.DocumentSource = report
                viewerForm.ShowDialog(owner)
            End Using
            Return report.Pages.Count
        End Using
    End Function

    ''' <summary>
    ''' Returns one report holding the labels of all distinct IDs in first-seen order; the caller
    ''' disposes only that report, which also disposes the others.
    ''' </summary>
    Friend Shared Function BuildSpecimenLabels(connectionString As String,
            specimenIds As IList(Of Long), user As Long) As RptLabSpecimenLabel
        Dim reports As New List(Of RptLabSpecimenLabel)
        Try
            For Each id In specimenIds.Distinct()
                Dim record = LabResultService.ReadSpecimenLabel(connectionString, id, user)
                Dim report As New RptLabSpecimenLabel
                ' Each report is added to the list before binding, so a binding failure disposes
                ' it together with the ones already built.
                reports.Add(report)
                report.BindData(record)
            Next
        Catch
            reports.ForEach(Sub(report) report.Dispose())
            Throw
        End Try
        If reports.Count = 0 Then Return Nothing

        ' The other labels are appended to the first report's document once it
        ' is built, and are disposed together with the first report.
        Dim first = reports(0)
        ' Reports after the first are built and their pages appended from the first report's
        ' AfterPrint handler, in list order.
        Dim remaining As List(Of RptLabSpecimenLabel) = reports.Skip(1).ToList()
        If remaining.Count > 0 Then
            AddHandler DirectCast(first, DevExpress.XtraReports.UI.XRControl).AfterPrint,
                Sub()
                    For Each report In remaining
                        report.CreateDocument()
                        first.ModifyDocument(Sub(document) document.AddPages(report.Pages))
                    Next
                End Sub
            ' The other label reports live as long as the first one, because its Disposed event
            ' disposes them.
            AddHandler first.Disposed,
                Sub() remaining.ForEach(Sub(other) other.Dispose())
        End If
        first.CreateDocument()
        Return first
    End Function

    ''' <summary>
    ''' Builds one extra report per printable attachment of each approved record and appends their
    ''' pages after the result pages; the extras are disposed with the main report.
    ''' </summary>
    Private Shared Sub AttachResultFiles(report As RptLabResultReport,
            connectionString As String, records As IEnumerable(Of LabResultRecord), user As Long)
        Dim extras As New List(Of DevExpress.XtraReports.UI.XtraReport)
        ' The approval time is compared in the database server's local time.
        Dim serverOffsetMinutes As Integer
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' The offset is server local time minus UTC in minutes, for example 180 on a server at
            ' UTC+3; CoveredByApproval uses it to move the approval time to server time.
            Using offsetCommand As New SqlCommand("SELECT DATEDIFF(minute,SYSUTCDATETIME(),SYSDATETIME())", connection)
                serverOffsetMinutes = Convert.ToInt32(offsetCommand.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
            End Using
        End Using
        Try
            For Each record In records
                ' Only approved results get their files attached.
                If Not record.IsApproved Then Continue For
                Dim context = MedicalServiceExecutionService.LoadContext(
                        connectionString, record.MedicalServiceID, user)
                Dim files = MedicalServiceExecutionService.ReadAttachments(context, user)
                ' Attachments are processed in ascending IDNumber order, so their pages appear in
                ' upload order.
                For Each file As DataRow In files.Rows.Cast(Of DataRow)().
                        OrderBy(Function(row) Convert.ToInt64(row("IDNumber"),
                                    Globalization.CultureInfo.InvariantCulture))
                    Dim group = Convert.ToString(file("FileGroup"), Globalization.CultureInfo.CurrentCulture).Trim()
                    Dim kind = Convert.ToString(file("FileType"),
                            Globalization.CultureInfo.InvariantCulture).Trim().ToLowerInvariant()
                    ' Archived approved reports are not attached again.
                    If String.Equals(group, ApprovedArchiveGroup, StringComparison.Ordinal) OrElse
                            Not PrintableAttachmentTypes.Contains(kind) OrElse
                            Not CoveredByApproval(file, record, serverOffsetMinutes) Then Continue For
                    Dim addition = AttachmentReport(
                            MedicalServiceExecutionService.ReadAttachment(context,
                                Convert.ToInt64(file("IDNumber"), Globalization.CultureInfo.InvariantCulture), user), kind)
                    ' AttachmentReport returns Nothing for empty or unreadable image data, and
                    ' those files are simply left out.
                    If addition IsNot Nothing Then extras.Add(addition)
                Next
            Next
        Catch
            ' If reading any attachment fails, the extras built so far are disposed before the
            ' exception is rethrown.
            For Each extra In extras
                extra.Dispose()
            Next
            Throw
        End Try
        ' With no printable attachments, no event handlers are added.
        If extras.Count = 0 Then Return
        ' The attachment pages are appended after the result pages once the
        ' result document is built.
        AddHandler DirectCast(report, DevExpress.XtraReports.UI.XRControl).AfterPrint,
            Sub()
                For Each extra In extras
                    Try
                        ' Each attachment document is built separately, so one failing file does
                        ' not stop the others.
                        extra.CreateDocument()
                    Catch ex As Exception
                        ' A damaged attachment is skipped.
                        Trace.TraceWarning("Lab result file skipped: " & ex.GetType().Name)
                        Continue For
                    End Try
                    report.ModifyDocument(Sub(document) document.AddPages(extra.Pages))
                Next
            End Sub
        AddHandler report.Disposed, Sub() extras.ForEach(Sub(extra) extra.Dispose())
    End Sub

    ''' <summary>
    ''' Returns True only when the record has an approval time, the file has a save date, and the
    ''' file's save time in server time is not later than the approval. A file saved at exactly the
    ''' approval time counts as covered.
    ''' </summary>
    Private Shared Function CoveredByApproval(file As DataRow, record As LabResultRecord, serverOffsetMinutes As Integer) As Boolean
        If Not record.ApprovedAt.HasValue OrElse file.IsNull("SaveDate") Then Return False
        ' SaveTime may come as a TimeSpan or a DateTime; a missing time counts
        ' as the end of the save day.
        Dim fileDay = Convert.ToDateTime(file("SaveDate"), Globalization.CultureInfo.InvariantCulture).Date
        Dim fileLocal As DateTime
        If TypeOf file("SaveTime") Is TimeSpan Then
            fileLocal = fileDay.Add(DirectCast(file("SaveTime"), TimeSpan))
        ElseIf TypeOf file("SaveTime") Is DateTime Then
            fileLocal = fileDay.Add(DirectCast(file("SaveTime"), DateTime).TimeOfDay)
        Else
            ' A SaveTime of any other type, including NULL, becomes 23:59:59.9999999 of the save
            ' day, so such a file counts only if approval came after that day.
            fileLocal = fileDay.AddDays(1).AddTicks(-1)
        End If
        ' Example: approval at 10:00 UTC with an offset of 180 gives 13:00 server time; a file
        ' saved at 12:59 that day is included, and one saved at 13:01 is not.
        Dim approvedServerTime As DateTime = record.ApprovedAt.Value.ToUniversalTime().AddMinutes(serverOffsetMinutes)
        Return fileLocal <= approvedServerTime
    End Function

    ''' <summary>
    ''' Wraps one attachment in its own A4 report with 40-unit margins; returns Nothing for empty
    ''' bytes or data that GDI+ rejects as an image.
    ''' </summary>
    Private Shared Function AttachmentReport(bytes As Byte(), kind As String) As DevExpress.XtraReports.UI.XtraReport
        If bytes Is Nothing OrElse bytes.Length = 0 Then Return Nothing
        Dim report As New DevExpress.XtraReports.UI.XtraReport With {
            .Margins = New DevExpress.Drawing.DXMargins(40, 40, 40, 40),
            .PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4}
        Dim detail As New DevExpress.XtraReports.UI.DetailBand
        report.Bands.Add(detail)
        ' Content width is the page width less the left and right margins.
        Dim width As Single = report.PageWidth - report.Margins.Left - report.Margins.Right
        If kind = ".pdf" Then
            Dim pdf As New DevExpress.XtraReports.UI.XRPdfContent With {
                .Source = bytes,
                .GenerateOwnPages = True
            }
            pdf.WidthF = width
            detail.Controls.Add(pdf)
        Else
            Dim image As Bitmap
            Try
                Using stream As New MemoryStream(bytes),
                      temp As New Bitmap(stream)
                    ' The image is copied into a new Bitmap so the data no longer depends on the
                    ' memory stream closed at the end of this block.
                    image = New Bitmap(temp)
                End Using
            Catch ex As ArgumentException
                report.Dispose()
                Return Nothing
            End Try
            ' The picture gets the full printable height less 2 units and zooms the image to fit
            ' while keeping its proportions.
            Dim height As Single = report.PageHeight - report.Margins.Top - report.Margins.Bottom - 2
            Dim picture As New DevExpress.XtraReports.UI.XRPictureBox With {
                .ImageSource = New DevExpress.XtraPrinting.Drawing.ImageSource(image),
                .Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
            }
            picture.SizeF = New SizeF(width, height)
            detail.HeightF = height
            detail.Controls.Add(picture)
        End If
        Return report
    End Function

    ''' <summary>Saves the approved request report as a PDF attachment, once
    ''' for each set of approvals.</summary>
    Public Shared Function ArchiveApprovedRequest(anchor As MedicalServiceContext, user As Long) As String
        ' Only a request whose every service has an approved report is
        ' archived; after a snapshot sync the states are read again.
        Dim states = LabResultService.ReadApprovalStates(anchor, user)
        ' Every service needs a report (ReportID not 0) that is approved, and an empty state set
        ' never qualifies.
        If states.Count = 0 OrElse states.Values.Any(Function(info) info.ReportID = 0 OrElse
                Not info.Approved) Then Return ""
        ' States are read again only when the sync reported changes, since a change may have
        ' replaced reports or approvals.
        If SyncSnapshotsQuietly(anchor, user) > 0 Then
            states = LabResultService.ReadApprovalStates(anchor, user)
            If states.Count = 0 OrElse states.Values.Any(Function(info) info.ReportID = 0 OrElse
                    Not info.Approved) Then
                Return ""
            End If
        End If
        ' The lowest report ID anchors BuildGrouped; any Current report of the request would give
        ' the same group.
        Dim reportIds = states.Values.Select(Function(info) info.ReportID).
            OrderBy(Function(id) id).ToList()
        ' The file name carries the ordered approval IDs, so a new approval
        ' produces a new archive file.
        Dim approvalIds = String.Join("-",
            states.Values.Select(Function(info) info.ApprovalID).OrderBy(Function(id) id).
            Select(Function(id) id.ToString(Globalization.CultureInfo.InvariantCulture)))
        ' A joined list longer than 40 characters is replaced by the first 12 characters of HashOf
        ' applied to it, which keeps the file name short.
        If approvalIds.Length > 40 Then approvalIds = LabDeviceIngestService.HashOf(approvalIds).Substring(0, 12)
        Dim fileName = "LabReport-" & anchor.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) &
            "-a" & approvalIds & ".pdf"
        Dim services = LabResultService.ReadRequestServices(anchor, user)
        ' The archive is attached to the first service returned for the request, and the duplicate
        ' check looks only at that service's attachments.
        Dim context = MedicalServiceExecutionService.LoadContext(
            anchor.ConnectionString, services(0).MedicalServiceID, user)
        ' The name comparison ignores case, so an existing file that differs only in case also
        ' counts as already archived.
        If MedicalServiceExecutionService.ReadAttachments(context, user).Rows.Cast(Of DataRow)().
                Any(Function(row) String.Equals(Convert.ToString(row("FileName"),
                    Globalization.CultureInfo.InvariantCulture), fileName,
                    StringComparison.OrdinalIgnoreCase)) Then Return ""
        Dim bytes As Byte()
        ' BuildGrouped is used here without another sync, because the sync already ran above.
        Using report = BuildGrouped(anchor.ConnectionString, reportIds(0), user),
              stream As New MemoryStream()
            report.ExportToPdf(stream)
            bytes = stream.ToArray()
        End Using
        ' The PDF is stored in the archive group, which AttachResultFiles excludes from later
        ' prints.
        MedicalServiceExecutionService.AddAttachment(context, fileName, ".pdf",
                ApprovedArchiveGroup, bytes, user)
        Return "حُفظ تقرير الطلب المصادق عليه في أرشيف «" & ApprovedArchiveGroup & "»."
    End Function

    ''' <summary>
    ''' Prints on the system default printer and throws if none is set; the report is disposed once
    ''' printing returns.
    ''' </summary>
    Public Shared Sub Print(connectionString As String, reportId As Long, user As Long)
        Using report = Prepare(connectionString, reportId, user)
            Dim printer = (New System.Drawing.Printing.PrinterSettings).PrinterName
            If String.IsNullOrWhiteSpace(printer) Then Throw New InvalidOperationException("لا توجد طابعة افتراضية.")
            report.PrinterName = printer
            Using tool As New DevExpress.XtraReports.UI.ReportPrintTool(report, False)
                tool.Print(printer)
            End Using
        End Using
    End Sub
End Class
