Imports System.Globalization

Partial Public NotInheritable Class SilaReceiptEntryService
    Partial Private Class SilaReceiptSideRule
        Public Property Roots As New List(Of Integer)
        Public Property OwnBoxes As New List(Of Integer)
        Public Property OwnOnly As Boolean
        Public Property IsCashSide As Boolean

        ''' <summary>
        ''' Restricted is True when OwnOnly is set or at least one root id is listed. OwnBoxes alone
        ''' does not count: with OwnOnly False, Roots empty and OwnBoxes holding {5}, the result is
        ''' False.
        ''' </summary>
        Public ReadOnly Property Restricted As Boolean
            Get
                Return Me.OwnOnly OrElse Me.Roots.Count > 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The string properties default to an empty string. Callers can read Name and ParentName
    ''' without a null check even when Exists is False.
    ''' </summary>
    Private Class SilaTreeFacts
        Public Property Exists As Boolean
        Public Property Name As String = ""
        Public Property ParentId As Integer
        Public Property ParentName As String = ""
        Public Property Deleted As Boolean
        Public Property Hidden As Boolean
    End Class

    Private Class SilaReceiptSheetInfo
        Public Property SheetId As Integer
        Public Property SheetName As String
        Public Property DocumentType As Integer
        Public Property TblNoName As String
    End Class

    Private Class SilaReceiptAccountInfo
        Public Property TreeId As Integer
        Public Property TreeNum As String
        Public Property TreeName As String
        Public Property IsMa As Boolean
        Public Property IsDa As Boolean
        Public Property IsLeaf As Boolean
    End Class

    Private Class SilaReceiptAccountResolution
        Public Property ResolvedAccount As SilaReceiptAccountInfo
        ''' <summary>
        ''' Suggestions starts as an empty list, so callers can add to it or enumerate it without
        ''' first creating it.
        ''' </summary>
        Public Property Suggestions As New List(Of VelratoSuggestionOption)
        Public Property Message As String = ""
    End Class

    Private Class SilaReceiptCurrencyInfo
        Public Property CurrID As Integer
        Public Property CurrName As String
        Public Property CurrSarf As Decimal
    End Class

    Private Class SilaReceiptCurrencyResolution
        Public Property ResolvedCurrency As SilaReceiptCurrencyInfo
        Public Property Suggestions As New List(Of VelratoSuggestionOption)
    End Class
End Class

''' <summary>
''' The constructor is private, so the class is used only through its shared LoadReceiptReportLayout
''' function.
''' </summary>
Public NotInheritable Class SilaReceiptReportLayoutLoader
    Private Sub New()
    End Sub

    Public Class LoadedReceiptReportLayout
        Public Property ReportName As String
        Public Property DocumentTypeId As Integer
        Public Property LayoutBytes As Byte()
        Public Property Report As DevExpress.XtraReports.UI.XtraReport
    End Class

    ''' <summary>
    ''' Returns Nothing for a non-positive document type, a missing row, a blank report name, an
    ''' empty layout, or any exception while building the report. Otherwise it returns a new report
    ''' instance together with the raw layout bytes, and the caller becomes responsible for
    ''' disposing that report.
    ''' </summary>
    Public Shared Function LoadReceiptReportLayout(documentTypeId As Integer, Optional logContext As SilaAiLogContext = Nothing) As LoadedReceiptReportLayout
        If documentTypeId <= 0 Then
            Return Nothing
        End If

        ' The document type is passed as an integer parameter rather than concatenated into the
        ' SQL. The report name is fixed in the query, and TOP 1 limits the result to a single row.
        Dim table = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1 r.ReportName, r.ReportLayout" & vbCrLf &
            "FROM dbo.TblReports r" & vbCrLf &
            "WHERE r.DocumentType = @DocumentType" & vbCrLf &
            "  AND r.ReportName = N'RptEsal'" & vbCrLf &
            "ORDER BY r.ReportName",
            {New SqlClient.SqlParameter("@DocumentType", SqlDbType.Int) With {.Value = documentTypeId}},
            logContext)

        If table Is Nothing OrElse table.Rows.Count = 0 Then
            Return Nothing
        End If

        Dim row = table.Rows(0)
        Dim reportName = Convert.ToString(row("ReportName"), CultureInfo.InvariantCulture).Trim
        ' TryCast yields Nothing when the column holds DBNull or a non-byte value. The check below
        ' turns that case into a Nothing result.
        Dim layoutBytes = TryCast(row("ReportLayout"), Byte())

        If String.IsNullOrWhiteSpace(reportName) OrElse layoutBytes Is Nothing OrElse layoutBytes.Length = 0 Then
            Return Nothing
        End If

        Dim report As DevExpress.XtraReports.UI.XtraReport = Nothing
        Try
            ' The stored XML layout is applied onto a fresh RptEsal instance, so each call
            ' produces its own independent report object.
            report = New RptEsal
            Using layoutStream As New IO.MemoryStream(layoutBytes)
                layoutStream.Position = 0
                report.LoadLayoutFromXml(layoutStream, False)
            End Using

            Return New LoadedReceiptReportLayout With {
                .ReportName = reportName,
                .DocumentTypeId = documentTypeId,
                .LayoutBytes = layoutBytes,
                .Report = report
            }
        Catch ex As Exception
            ' The partly built report is disposed here because it is never handed back to the
            ' caller on this path.
            If report IsNot Nothing Then report.Dispose()
            Return Nothing
        End Try
    End Function
End Class
