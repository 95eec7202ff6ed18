' Picks which of three typed invoice reports to print for a document type and loads its stored
' layout. ResolveInvoicePrintSelection merges per-sheet settings from TblSheet with program-wide
' settings, read through ReadProgSetting and ToSettingInt, to choose a report name and paper type.
' LoadInvoiceReportLayout then fetches the saved layout bytes for that name and document type. It
' builds the matching report class through CreateTypedInvoiceReport and applies the layout onto
' it. Lookup failures in the settings path become 0 rather than raising.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DevExpress.XtraReports.UI

Public NotInheritable Class SilaInvoiceReportLayoutLoader

    Private Shared ReadOnly InvoiceReportPriority As String() = New String() {"RptFatora", "RptFatora_Cysarex", "RptFatoraReceipt"}

    Private Sub New()
    End Sub

    Public Shared Function ResolveInvoicePrintSelection(ByVal documentTypeId As Integer, Optional ByVal logContext As SilaAiLogContext = Nothing) As InvoicePrintSelection
        ' Sheet values stay 0 when documentTypeId is not positive, when no row is found, or when
        ' the lookup throws.
        Dim sheetPaperType As Integer = 0
        Dim sheetShowAlbaad As Integer = 0
        If documentTypeId > 0 Then
            Try
                Dim sheetTable As DataTable = SilaSqlExecutor.ExecuteLookup(
                    "SELECT TOP 1 ISNULL(PaperType, 0) AS PaperType, ISNULL(ShowAlbaad, 0) AS ShowAlbaad " &
                    "FROM dbo.TblSheet WHERE SheetID = @SheetID",
                    New SqlParameter() {
                        New SqlParameter("@SheetID", SqlDbType.Int) With {.Value = documentTypeId}
                    }, logContext)
                If sheetTable IsNot Nothing AndAlso sheetTable.Rows.Count > 0 Then
                    sheetPaperType = ToSettingInt(sheetTable.Rows(0)("PaperType"))
                    sheetShowAlbaad = ToSettingInt(sheetTable.Rows(0)("ShowAlbaad"))
                End If
            Catch
            End Try
        End If

        Dim progPaperType As Integer = ReadProgSetting("PaperType", logContext)
        Dim progShowAlbaad As Integer = ReadProgSetting("ShowAlbaad", logContext)

        Dim selection As New InvoicePrintSelection()
        ' The program PaperType is stored one higher than the sheet's, with 0 meaning unset. A
        ' program value of 3 gives PaperType 2 and the receipt report, while 0 falls back to the
        ' sheet value.
        selection.PaperType = If(progPaperType > 0, progPaperType - 1, sheetPaperType)
        ' A program ShowAlbaad of 1 forces it on, and any other program value leaves the sheet's
        ' choice. The program setting can therefore enable it but never disable it.
        Dim showAlbaad As Integer = If(progShowAlbaad = 1, 1, sheetShowAlbaad)

        ' Paper type 2 is checked first, so the receipt report is chosen even when ShowAlbaad is
        ' 1.
        If selection.PaperType = 2 Then
            selection.ReportName = "RptFatoraReceipt"
        ElseIf showAlbaad = 1 Then
            selection.ReportName = "RptFatora_Cysarex"
        Else
            selection.ReportName = "RptFatora"
        End If

        Return selection
    End Function

    Private Shared Function ReadProgSetting(ByVal columnName As String, ByVal logContext As SilaAiLogContext) As Integer
        Try
            ' The loaded ProgDr row is tried first. When it has the column, its value is returned
            ' even if it is 0, and the database is not queried.
            If TelvaBexModule.ProgDr IsNot Nothing AndAlso TelvaBexModule.ProgDr.Table IsNot Nothing Then
                If TelvaBexModule.ProgDr.Table.Columns.Contains(columnName) Then
                    Return ToSettingInt(TelvaBexModule.ProgDr(columnName))
                End If
            End If
        Catch
        End Try

        Try
            ' The column name cannot be passed as a parameter, so it is bracket-quoted with any ]
            ' doubled. The first group-0 row ordered by IDNumber supplies the value.
            Dim progTable As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 [" & columnName.Replace("]", "]]") & "] AS SettingValue FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo, 0) = 0 ORDER BY IDNumber",
                Nothing, logContext)
            If progTable IsNot Nothing AndAlso progTable.Rows.Count > 0 Then
                Return ToSettingInt(progTable.Rows(0)("SettingValue"))
            End If
        Catch
        End Try

        Return 0
    End Function

    Private Shared Function ToSettingInt(ByVal value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0
        End If

        Dim parsed As Decimal = 0D
        ' Unparseable text leaves parsed at 0. Convert.ToInt32 rounds half to even, so 2.5 becomes
        ' 2, and an out-of-range value throws, which both callers catch.
        Decimal.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, parsed)
        Return Convert.ToInt32(parsed)
    End Function

    Public Shared Function LoadInvoiceReportLayout(ByVal documentTypeId As Integer, ByVal reportName As String, Optional ByVal logContext As SilaAiLogContext = Nothing) As LoadedInvoiceReportLayout
        If documentTypeId <= 0 OrElse String.IsNullOrWhiteSpace(reportName) Then
            Return Nothing
        End If

        Dim layoutTable As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1 r.ReportName, r.ReportLayout" & vbCrLf &
            "FROM dbo.TblReports r" & vbCrLf &
            "WHERE r.DocumentType = @DocumentType" & vbCrLf &
            "  AND r.ReportName = @ReportName",
            New SqlParameter() {
                New SqlParameter("@DocumentType", SqlDbType.Int) With {.Value = documentTypeId},
                New SqlParameter("@ReportName", SqlDbType.NVarChar, 200) With {.Value = reportName.Trim()}
            },
            logContext)

        If layoutTable Is Nothing OrElse layoutTable.Rows.Count = 0 Then
            Return Nothing
        End If

        ' A ReportLayout value that is not binary, or is empty, yields Nothing, the same as a
        ' missing row.
        Dim layoutBytes As Byte() = TryCast(layoutTable.Rows(0)("ReportLayout"), Byte())
        If layoutBytes Is Nothing OrElse layoutBytes.Length = 0 Then
            Return Nothing
        End If

        Dim report As XtraReport = Nothing
        Try
            ' The report class is chosen from the name before the stored layout is applied to it.
            ' If either step throws, the partly built report is disposed and Nothing is returned;
            ' on success the caller owns Report.
            report = CreateTypedInvoiceReport(reportName)
            FrmReportsDesigner.ApplyLayoutFromXmlPreservingDataMember(report, layoutBytes)

            Return New LoadedInvoiceReportLayout() With {
                .ReportName = reportName,
                .DocumentTypeId = documentTypeId,
                .LayoutBytes = layoutBytes,
                .Report = report
            }
        Catch ex As Exception
            If report IsNot Nothing Then
                report.Dispose()
            End If
            Return Nothing
        End Try
    End Function

    Public Shared Function CreateTypedInvoiceReport(ByVal reportName As String) As XtraReport
        ' A null, empty or unrecognised name falls back to RptFatora.
        Select Case (If(reportName, "")).Trim()
            Case "RptFatora_Cysarex"
                Return New RptFatora_Cysarex()
            Case "RptFatoraReceipt"
                Return New RptFatoraReceipt()
            Case Else
                Return New RptFatora()
        End Select
    End Function

    Public Class LoadedInvoiceReportLayout
        Public Property ReportName As String
        Public Property DocumentTypeId As Integer
        Public Property LayoutBytes As Byte()
        Public Property Report As XtraReport
    End Class

    Public Class InvoicePrintSelection
        Public Property ReportName As String = "RptFatora"
        Public Property PaperType As Integer
    End Class

End Class
