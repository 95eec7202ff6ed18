' Builds and prints or previews the lab result report for the invoice number in FatoraID, and
' gives the services grid an empty table with the right columns. The print handler first checks
' that the invoice exists, then loads its lab result rows, fills the report parameters from
' TblSick and TblInfo, and prints or previews depending on the mouse button. The empty grid schema
' is cached in EmptyKhedmaSchema together with the connection string it came from, so the database
' is queried only once per connection.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports System.Drawing.Printing

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnPrint_lab_result_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrint_lab_result.MouseDown
        If MedicalOrderMode Then Exit Sub

        Try
            ' When ShowApprovedLabResults returns True it has already handled the request, so this
            ' report is not built.
            If ShowApprovedLabResults(Nothing) Then Exit Sub

            ' Inner joins mean a missing TblDoctor or TblEiada row also gives zero rows, so the
            ' invoice is reported as missing.
            Dim exsist = OBJ.GetDataTable("SELECT * FROM TblSick a JOIN TblKhedma b ON a.SickNo =b.SickNo JOIN TblDoctor c ON b.DocNo =c.DocNo JOIN TblEiada d ON b.EiadaNo =d.EiadaNo WHERE b.FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) & " AND a.Del=0 ")
            If exsist.Rows.Count = 0 Then
                XtraMessageBox.Show("عذراً... هــذه التحاليل غـيـر مـوجـودة, الرجاء التـأكـد مـن حـفـظ التحاليل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Only rows with a non-empty LabResult, not hidden, and with HospitalInfo fat_khedma
            ' are kept. The LEFT JOINs keep items that have no category path or taxonomy row, and
            ' ISNULL turns those into empty strings. The classification name is appended to the
            ' result after a space.
            Dim resultDataTable = OBJ.GetDataTable(
                "SELECT i=0, a.IDNumber, a.ItemID, a.ItemName, " &
                "ISNULL(lt.LegacyGroupName,N'') AS ItemGroup, g.ItemCode, " &
                "ISNULL(cp.FullPath,N'') AS ItemCategory, a.LabMahlolNo, " &
                "(SELECT TOP(1) LabMahlolName FROM TblLabMahlol WHERE LabMahlolNo=a.LabMahlolNo) AS LabMahlolName, " &
                "(SELECT TOP(1) LabNormalValue FROM TblLabNormalValue WHERE ItemID=a.ItemID AND LabMahlolNo=a.LabMahlolNo) AS LabNormalValue, " &
                "(a.LabResult + ' ' + ISNULL(lt.LegacyClassificationName,N'')) AS LabResult, " &
                "(SELECT TOP(1) SickName FROM TblSick WHERE SickNo=f.SickNo) AS SickName, " &
                "(SELECT TOP(1) BirthDate FROM TblSick WHERE SickNo=f.SickNo) AS BirthDate, " &
                "a.EiadaTypeNo, a.EiadaNo, a.DocNo, a.LineIndex, c.EiadaTypeName, " &
                "b.EiadaName, (SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo) As DocName, " &
                "(SELECT TOP(1) ExamNo FROM TblItem WHERE ItemID=a.ItemID) As ExamNo, f.SickNo, f.SaveDate, f. SaveTime " &
                "FROM TblFatoraHaraka a JOIN TblEiada b On a.EiadaNo =b.EiadaNo " &
                "JOIN TblEiadaType c On b.EiadaTypeNo=c.EiadaTypeNo " &
                "JOIN TblKhedma f On a.FatoraID=f.FatoraID " &
                "JOIN TblItem g On a.ItemID=g.ItemID " &
                "LEFT JOIN ViewItemCategoryPath cp ON cp.CategoryID=g.ItemCategoryID " &
                "LEFT JOIN TblItemLegacyTaxonomy lt ON lt.ItemID=g.ItemID " &
                "WHERE a.FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) & " " &
                "And a.LabResult<>'' AND a.LabResult IS NOT NULL " &
                "AND (a.HideRow=0 OR a.HideRow IS NULL) And a.HospitalInfo=N'fat_khedma' " &
                "GROUP BY lt.LegacyGroupName, g.ItemCode, cp.FullPath, a.IDNumber, a.ItemID, a.ItemName, a.LabMahlolNo, " &
                "a.LabResult, lt.LegacyClassificationName, f.SickNo, a.EiadaTypeNo, a.EiadaNo, a.DocNo, " &
                "a.LineIndex, c.EiadaTypeName, b.EiadaName, f.SickNo, f.SaveDate, f. SaveTime " &
                "ORDER BY a.IDNumber")

            If resultDataTable.Rows.Count = 0 Then
                XtraMessageBox.Show("عذراً... هــذه هــذه التحاليل غـيـر مـوجـودة, الرجاء التـأكـد مـن حـفـظ التحاليل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' A new PrinterSettings takes the system default printer, so the report always goes to
            ' the default printer.
            Dim PrinterFound As PrinterSettings = New PrinterSettings
            Dim NamePrint As String = PrinterFound.PrinterName
            Dim Rpt As New Rpt_lab_result
            VelratoReportBranding.ApplyFooter(Rpt)
            Rpt.DataSource = resultDataTable
            Rpt.PrinterName = NamePrint

            ' Age data is read for the SickNo of the first result row. CDate on a missing birth
            ' date throws, and the Catch below handles that.
            Dim Dateb As Date = CDate(OBJ.GetValue("SELECT BirthDate FROM TblSick WHERE SickNo=" & OBJ.ToDec(resultDataTable.Rows(0)("SickNo"), Nothing), "BirthDate"))
            Dim Month As String = OBJ.GetValue(CStr("SELECT AgeMonths FROM TblSick WHERE SickNo=" & OBJ.ToDec(resultDataTable.Rows(0)("SickNo"), Nothing)), "AgeMonths")
            Rpt.Parameters("age").Value = VelratoPatientAge.PrintParameter(Dateb, Month, Now.Date)
            Rpt.Parameters("UserName").Value = User
            Rpt.Parameters("name1").Value = OBJ.GetValue("SELECT Titel AS name1 FROM TblInfo", "name1")
            Rpt.Parameters("name2").Value = OBJ.GetValue("SELECT SubTitel AS name2 FROM TblInfo", "name2")
            Rpt.Parameters("address").Value = OBJ.GetValue("SELECT Adress AS address FROM TblInfo", "address")
            Rpt.PicLogo.ImageUrl = Application.StartupPath + "\rsc\" + OBJ.GetValue("SELECT ImagePath AS image_path FROM TblInfo", "image_path")
            VelratoDocumentStateMark.ApplyToReport(Rpt, Me)

            ' The pages are built once here so that both the print path and the preview path use
            ' the same document.
            Rpt.CreateDocument()
            ' A Nothing argument lets other code call this handler directly to print. A left click
            ' prints without a dialog, and any other button except the right one does nothing.
            If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                Rpt.PrinterName = NamePrint
                Using Tool As ReportPrintTool = New ReportPrintTool(Rpt, False)
                    Tool.Print(NamePrint)
                End Using
                ' Disposed only after printing. In the preview path the viewer still holds the
                ' report, so it is left undisposed.
                Rpt.Dispose()
            ElseIf e.Button = MouseButtons.Right Then
                My.Forms.FrmReport.docViewer.DocumentSource = Rpt
                My.Forms.FrmReport.docViewer.Refresh()
                My.Forms.FrmReport.ShowDialog()
            End If
        Catch ex As Exception
            ' Any failure in the steps above is shown with this method's qualified name so the log
            ' entry can be traced.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, NameOf(FrmSickFatora) & "." & NameOf(BtnPrint_lab_result_MouseDown), Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub btn_clear_Click(sender As Object, e As EventArgs) Handles btn_clear.Click
        If MedicalOrderMode Then Exit Sub
        ' Clearing binds a fresh rowless copy of the schema, so the grid keeps all of its columns.
        khedmaDt = EmptyKhedmaGridTable()
        GridControl1.DataSource = khedmaDt
    End Sub

    ''' <summary>
    ''' The TOP(0) query returns only column definitions. Clone copies the structure without rows,
    ''' so callers can add rows without changing the cached table.
    ''' </summary>
    Private Function EmptyKhedmaGridTable() As DataTable
        Dim connectionKey As String = ""
        ' With no connection the key stays empty, which can still match a schema cached with an
        ' empty key.
        If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then connectionKey = If(OBJ.SQLconn.ConnectionString, "")

        ' The cache is reused only when it was built on the same connection string. Changing the
        ' connection forces a new query.
        If EmptyKhedmaSchema IsNot Nothing AndAlso EmptyKhedmaSchemaKey = connectionKey Then
            Return EmptyKhedmaSchema.Clone()
        End If

        ' The text from MedicalIdentityProjection is placed directly before a.ItemID. ROW_NUMBER
        ' supplies the i column that the grid rows carry.
        Dim strSelect As String = "SELECT TOP(0) " & MedicalIdentityProjection() &
            "a.ItemID, a.ItemName, a.EiadaTypeNo, a.EiadaNo, a.DocNo, " &
            "FORMAT(a.Kmia, '0.000') AS Kmia, FORMAT(a.Sar, 'n3') AS ItemSar, FORMAT(Sum, 'n3') AS Sum, " &
            "FORMAT(a.Almadfo, 'n3') AS Almadfo, FORMAT(a.SumAlmadfo, 'n3') AS SumAlmadfo, " &
            "a.KhedmaDate, a.LineIndex, c.EiadaTypeName, b.EiadaName, " &
            "(SELECT TOP(1) SickName FROM TblSick WHERE SickNo=f.SickNo) AS SickName, " &
            "(SELECT TOP(1) SickBarcode FROM TblSick WHERE SickNo=f.SickNo) AS SickBarcode, " &
            "(SELECT TOP(1) TreeID FROM TblSick WHERE SickNo=f.SickNo) AS TreeID, " &
            "(SELECT TOP(1) ComName FROM TblCompany WHERE ComNo=f.ComNo) AS ComName, " &
            "(SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo) AS DocName, " &
            "e.ExamNo, f.FatoraInfo, " &
            "ROW_NUMBER() OVER (ORDER BY a.IDNumber) AS i " &
            "FROM TblFatoraHaraka a JOIN TblEiada b ON a.EiadaNo =b.EiadaNo JOIN TblEiadaType c ON b.EiadaTypeNo=c.EiadaTypeNo " &
            "JOIN TblItem e ON a.ItemID=e.ItemID JOIN TblKhedma f ON a.FatoraID=f.FatoraID "

        EmptyKhedmaSchema = OBJ.GetDataTable(strSelect)
        EmptyKhedmaSchemaKey = connectionKey
        Return EmptyKhedmaSchema.Clone()
    End Function

    ''' <summary>
    ''' A zero doctor number means no doctor was chosen, and this counts as acceptable. Otherwise
    ''' the result is True only for a doctor who is not deleted and has a positive PriceNo or
    ''' PriceExamNo. For example, PriceNo NULL with PriceExamNo 3 gives True.
    ''' </summary>
    Private Function DoctorHasPriceConfiguration(DoctorNoValue As Long) As Boolean
        If DoctorNoValue = 0 Then Return True
        Dim strc = "SELECT TOP(1) DocNo FROM TblDoctor WHERE DocNo=" & CStr(DoctorNoValue) & " AND ISNULL(Del,0)<>1 AND (ISNULL(PriceNo,0)>0 OR ISNULL(PriceExamNo,0)>0)"
        Return OBJ.CheckRecordExsist(strc)
    End Function

End Class
