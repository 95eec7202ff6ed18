''' <summary>
''' Describes how a DataTable feeds one chart: which column gives the argument, which gives the
''' value, an optional series column, and the chart kind, captions, format strings and availability
''' that go with them. Validate checks a returned table against these member names and reports the
''' first problem through errorMessage. A table with no rows and no columns is not rejected;
''' EnsureEmptySchema first gives it placeholder columns for the configured members. HasColumn
''' treats a blank member name as a missing column.
''' </summary>
Public NotInheritable Class SilaWorkspaceChartBindingDefinition
    Public Property ArgumentMember As String = "TrendArgument"
    Public Property ValueMember As String = "MetricValue"
    Public Property SeriesMember As String = String.Empty
    Public Property ChartKind As VelratoWorkspaceModuleChartKind = VelratoWorkspaceModuleChartKind.Area
    Public Property DrilldownKey As String = String.Empty
    Public Property ArgumentCaption As String = "التصنيف"
    Public Property ValueCaption As String = "القيمة"
    Public Property ArgumentFormatString As String = "{A}"
    Public Property ValueFormatString As String = "{V:N2}"
    Public Property Availability As VelratoWorkspaceMetricAvailability = VelratoWorkspaceMetricAvailability.Available

    ''' <summary>
    ''' The checks run in a fixed order: availability, null source, the empty-table case, argument,
    ''' value, then series. The first failure sets the message and returns False. errorMessage is
    ''' cleared up front, so callers see an empty string on success.
    ''' </summary>
    Public Function Validate(source As System.Data.DataTable, ByRef errorMessage As String) As Boolean
        errorMessage = String.Empty

        If Availability <> VelratoWorkspaceMetricAvailability.Available Then
            errorMessage = "بيانات هذا الرسم غير متاحة."
            Return False
        End If

        If source Is Nothing Then
            errorMessage = "لم يتم إرجاع مصدر بيانات للرسم."
            Return False
        End If

        ' Only a table with zero rows and zero columns is changed here; one with columns but no
        ' rows still goes through the column checks. Example with the defaults: it gains
        ' TrendArgument (String), MetricValue (Decimal) and DrilldownValue (String), and no series
        ' column because SeriesMember is blank.
        If source.Rows.Count = 0 AndAlso source.Columns.Count = 0 Then
            EnsureEmptySchema(source)
            Return True
        End If

        If Not HasColumn(source, ArgumentMember) Then
            errorMessage = "تعذر عرض الرسم لعدم توفر محور التحليل المطلوب."
            Return False
        End If
        If Not HasColumn(source, ValueMember) Then
            errorMessage = "تعذر عرض الرسم لعدم توفر قيمة التحليل المطلوبة."
            Return False
        End If
        ' A blank SeriesMember means no series column is required.
        If Not String.IsNullOrWhiteSpace(SeriesMember) AndAlso Not HasColumn(source, SeriesMember) Then
            errorMessage = "تعذر عرض الرسم لعدم توفر تصنيف السلسلة المطلوب."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only adds columns that are missing, and leaves existing ones as they are. DrilldownValue is
    ''' added whatever DrilldownKey holds.
    ''' </summary>
    Private Sub EnsureEmptySchema(source As System.Data.DataTable)
        If source Is Nothing Then
            Return
        End If

        If Not String.IsNullOrWhiteSpace(ArgumentMember) AndAlso Not source.Columns.Contains(ArgumentMember) Then
            source.Columns.Add(ArgumentMember, GetType(String))
        End If

        If Not String.IsNullOrWhiteSpace(ValueMember) AndAlso Not source.Columns.Contains(ValueMember) Then
            source.Columns.Add(ValueMember, GetType(Decimal))
        End If

        If Not String.IsNullOrWhiteSpace(SeriesMember) AndAlso Not source.Columns.Contains(SeriesMember) Then
            source.Columns.Add(SeriesMember, GetType(String))
        End If

        If Not source.Columns.Contains("DrilldownValue") Then
            source.Columns.Add("DrilldownValue", GetType(String))
        End If
    End Sub

    ''' <summary>
    ''' A blank name counts as absent, so a blank ArgumentMember or ValueMember makes Validate fail
    ''' on any table that has columns.
    ''' </summary>
    Private Shared Function HasColumn(source As System.Data.DataTable, columnName As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(columnName) AndAlso source.Columns.Contains(columnName)
    End Function
End Class
