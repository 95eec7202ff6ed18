Imports System.Drawing
Imports DevExpress.XtraPrinting

Partial Public NotInheritable Class SilaWebPrints
    ' Header and page footer of a grid printed for a web print job.
    Private Shared Sub ReportHeaderArea(e As CreateAreaEventArgs, title As String)
        e.Graph.DrawString(If(title, ""), Color.Black, New RectangleF(0, 0, e.Graph.ClientPageSize.Width, 60), BorderSide.None)
    End Sub

    Private Shared Sub ReportFooterArea(e As CreateAreaEventArgs, userName As String, printDate As Date)
        e.Graph.DrawString("اسم المستخدم: " & userName & "        " & printDate.ToString("yyyy/MM/dd  HH:mm"), Color.Black,
                           New RectangleF(0, 0, e.Graph.ClientPageSize.Width, 20), BorderSide.None)
    End Sub

    ' A shown filter as a whole number; missing, null or blank gives Nothing.
    Private Shared Function LongParamValue(shown As Dictionary(Of String, Object), name As String) As Long?
        If shown Is Nothing OrElse Not shown.ContainsKey(name) OrElse shown(name) Is Nothing Then Return Nothing
        Dim text As String = Convert.ToString(shown(name), Globalization.CultureInfo.InvariantCulture)
        If text.Trim() = "" Then Return Nothing
        Return Convert.ToInt64(text, Globalization.CultureInfo.InvariantCulture)
    End Function

    ' A report job whose output is json: the loaded report's rows as JSON.
    Private Shared Function DocumentJson(cs As String, user As PrintUser, job As DataRow) As String
        Return ReportJson(LoadReport(cs, user, job))
    End Function

    ' A financial voucher (compound entry) above the user's clearance is refused, read in the
    ' loader's own transaction; with classification off, or no column, every voucher passes.
    Private Shared Sub VerifyCompound(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, sheet As Long, document As Long,
                                      prog As DataRow, canExecute As Func(Of String, Boolean))
        If Not SilaDocumentClassification.IsEnabled(prog) Then Return
        Dim level = VelratoStoreRepository.Scalar(c, tx, "IF COL_LENGTH(N'dbo.TblFinancialTxn',N'DocumentClassification') IS NULL SELECT 0 ELSE " &
            "EXEC sys.sp_executesql N'SELECT ISNULL(MAX(DocumentClassification),0) FROM dbo.TblFinancialTxn WHERE DocumentType=@s AND FinancialTxnID=@d',N'@s bigint,@d bigint',@s=@s,@d=@d",
            "@s", sheet, "@d", document)
        If Not SilaDocumentClassification.CanRead(SilaDocumentClassification.Parse(level), SilaDocumentClassification.Clearance(canExecute), True) Then _
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
    End Sub
End Class
