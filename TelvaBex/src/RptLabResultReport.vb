Imports System.Globalization

''' <summary>
''' The laboratory result report: the facility heading, the patient and request, then each test's
''' approved lines grouped by service inside its category, with the test's narrative under them.
''' One record gives the single report; a request's records give the grouped one.
''' </summary>
Public Class RptLabResultReport

    Public Sub BindData(record As LabResultRecord, facility As String, subtitle As String, address As String, logo As String, author As String)
        If record Is Nothing Then Throw New ArgumentNullException(NameOf(record))
        Bind(New List(Of LabResultRecord) From {record}, False, facility, subtitle, address, logo, author)
    End Sub

    Public Sub BindGroupedData(records As IList(Of LabResultRecord), isPartial As Boolean, facility As String, subtitle As String,
                               address As String, logo As String, author As String)
        If records Is Nothing OrElse records.Count = 0 Then Throw New ArgumentException("لا توجد نتائج للطباعة.", NameOf(records))
        Bind(records, isPartial, facility, subtitle, address, logo, author)
    End Sub

    Private Sub Bind(records As IList(Of LabResultRecord), isPartial As Boolean, facility As String, subtitle As String,
                     address As String, logo As String, author As String)
        Dim first = records(0)
        FacilityLabel.Text = If(facility, "")
        FacilitySubtitle.Text = If(subtitle, "")
        AddressLabel.Text = If(address, "")
        ' A logo path that is missing on this machine prints no logo rather than failing the report.
        Me.Logo.ImageUrl = If(Not String.IsNullOrWhiteSpace(logo) AndAlso IO.File.Exists(logo), logo, Nothing)
        PatientCell.Text = "المريض: " & first.SickName & " (" & first.SickNo.ToString(CultureInfo.InvariantCulture) & ")" &
            AgeText(first.BirthDate, first.TestDate) & If(String.IsNullOrWhiteSpace(first.Sex), "", " — " & first.Sex)
        RequestCell.Text = "الطلب: " & first.FatoraID.ToString(CultureInfo.InvariantCulture) &
            If(String.IsNullOrWhiteSpace(first.DoctorName), "", " — الطبيب: " & first.DoctorName) &
            If(String.IsNullOrWhiteSpace(first.EiadaName), "", " — " & first.EiadaName) &
            If(String.IsNullOrWhiteSpace(first.RequestSourceName), "", " — الجهة: " & first.RequestSourceName) &
            If(first.RequestedAt.HasValue, " — " & first.RequestedAt.Value.ToString("yyyy/MM/dd HH:mm", CultureInfo.InvariantCulture), "")
        AccessionQr.Text = If(first.AccessionText, "")
        PartialLabel.Text = "تقرير جزئي: بعض تحاليل الطلب لم تكتمل المصادقة عليها بعد."
        PartialLabel.Visible = isPartial
        AuthorLabel.Text = If(String.IsNullOrWhiteSpace(author), "", "أدخل النتيجة: " & author)
        DataSource = Lines(records)
    End Sub

    ''' <summary>One row per result line, in category, request line and display order; a test without
    ''' lines still gets one row so its heading and narrative print.</summary>
    Private Shared Function Lines(records As IList(Of LabResultRecord)) As DataTable
        Dim table As New DataTable("LabResultLines")
        table.Columns.Add("CategoryOrder", GetType(Integer))
        table.Columns.Add("CategoryName", GetType(String))
        table.Columns.Add("GroupOrder", GetType(Integer))
        table.Columns.Add("ServiceName", GetType(String))
        table.Columns.Add("Accession", GetType(String))
        table.Columns.Add("FieldLabel", GetType(String))
        table.Columns.Add("ValueText", GetType(String))
        table.Columns.Add("UnitLabel", GetType(String))
        table.Columns.Add("ExpectedText", GetType(String))
        table.Columns.Add("Narrative", GetType(String))
        Dim ordered = records.OrderBy(Function(r) r.ReportGroupOrder).ThenBy(Function(r) r.RequestLineIndex).ThenBy(Function(r) r.ServiceOrder).ToList()
        For index = 0 To ordered.Count - 1
            Dim record = ordered(index)
            Dim accession = If(record.AccessionText, "") & If(String.IsNullOrWhiteSpace(record.SampleCode), "", " — العينة " & record.SampleCode)
            Dim values = record.Values.OrderBy(Function(v) v.DisplayOrder).ToList()
            If values.Count = 0 Then values.Add(New LabResultValueRecord())
            For Each value In values
                table.Rows.Add(record.ReportGroupOrder, If(record.ReportGroupName, ""), index + 1, If(record.ItemName, ""), accession,
                               If(value.FieldLabel, ""), If(value.ValueText, ""), If(value.UnitLabel, ""), If(value.ExpectedText, ""),
                               If(record.NarrativeResult, ""))
            Next
        Next
        Return table
    End Function

    ''' <summary>" — العمر: 3 سنة 6 شهر" on the test date; months only under a year; "" without a birth date.</summary>
    Private Shared Function AgeText(birthDate As Date?, onDate As Date) As String
        If Not birthDate.HasValue OrElse birthDate.Value > onDate Then Return ""
        Dim months = (onDate.Year - birthDate.Value.Year) * 12 + onDate.Month - birthDate.Value.Month
        If onDate.Day < birthDate.Value.Day Then months -= 1
        Dim years = months \ 12
        Return " — العمر: " & If(years > 0, years.ToString(CultureInfo.InvariantCulture) & " سنة ", "") &
            (months Mod 12).ToString(CultureInfo.InvariantCulture) & " شهر"
    End Function

End Class
