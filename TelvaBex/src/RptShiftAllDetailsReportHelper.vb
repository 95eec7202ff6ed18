' Sets up a shift-details report before printing. When the data source is a DataSet with a
' "Master" table, it binds the report to that table. It then fills the title, header and footer
' labels and sets a landscape page size. Last, it walks a fixed list of section keys and binds
' each matching detail band to the DataSet table of the same name. A band is shown only when the
' caller selected its key and that table has rows.
Imports System.Collections.Generic
Imports System.Data
Imports DevExpress.Drawing.Printing
Imports DevExpress.XtraReports.UI

Public Module RptShiftAllDetailsReportHelper
    Private Const MasterTableName As String = "Master"
    ''' <summary>
    ''' Each key names a DataSet table and, with the "DetailReport" prefix, a band; a key with no
    ''' matching band is skipped.
    ''' </summary>
    Private ReadOnly SectionKeys As String() = {
        "Summary",
        "Fatora",
        "ReceiptIn",
        "ReceiptOut",
        "ReceiptSettlement",
        "Settlement",
        "Khazena",
        "BankMovement",
        "AccountMovement",
        "JournalGroup",
        "StockGroup",
        "ItemJard",
        "FatoraItems"
    }

    Public Sub Prepare(report As XtraReport, titleText As String,
                       headerText As String, footerText As String,
                       selectedParts As IEnumerable(Of String), paperName As String)
        ' Case-insensitive, so a selected part "summary" still matches the key "Summary".
        Dim selectedSet As New HashSet(Of String)(selectedParts, StringComparer.OrdinalIgnoreCase)
        Dim ds As DataSet = TryCast(report.DataSource, DataSet)
        If (ds IsNot Nothing) AndAlso ds.Tables.Contains(MasterTableName) Then
            report.DataMember = MasterTableName
        End If

        SetLabelText(report, "XrTitle", titleText)
        SetLabelText(report, "XrInfo", headerText)
        SetLabelText(report, "XrFooter", footerText)

        ' Only the exact, case-sensitive string "A5" picks A5; any other value, including Nothing,
        ' gives A4. The sizes are the portrait sheet dimensions swapped, to match Landscape below.
        If paperName = "A5" Then
            report.PaperKind = DXPaperKind.A5
            report.PageWidth = 827
            report.PageHeight = 583
        Else
            report.PaperKind = DXPaperKind.A4
            report.PageWidth = 1169
            report.PageHeight = 827
        End If
        report.Landscape = True

        For Each key In SectionKeys
            Dim band = FindDetailReportBand(report, "DetailReport" & key)
            If band Is Nothing Then Continue For
            Dim hasData As Boolean = (ds IsNot Nothing) AndAlso ds.Tables.Contains(key) AndAlso ds.Tables(key).Rows.Count > 0
            If ds IsNot Nothing AndAlso ds.Tables.Contains(key) Then
                band.DataSource = ds
                band.DataMember = key
            End If
            ' Unselected bands are hidden; selected ones show only if their table exists and has
            ' rows, so a band left unbound is always hidden.
            band.Visible = If(Not selectedSet.Contains(key), False, hasData)
        Next
    End Sub

    Private Sub SetLabelText(report As XtraReport, controlName As String, text As String)
        ' The True argument also searches nested controls; a missing or non-label control is
        ' skipped without error.
        Dim xrLabel As XRLabel = TryCast(report.FindControl(controlName, True), XRLabel)
        If xrLabel IsNot Nothing Then
            xrLabel.Text = text
        End If
    End Sub

    Private Function FindDetailReportBand(report As XtraReport, bandName As String) As DetailReportBand
        For Each band As Band In report.Bands
            ' The first band whose name matches decides the result; if it is not a
            ' DetailReportBand, Nothing is returned and later bands are not checked.
            If String.Equals(band.Name, bandName, StringComparison.OrdinalIgnoreCase) Then
                Return TryCast(band, DetailReportBand)
            End If
        Next
        Return Nothing
    End Function
End Module
