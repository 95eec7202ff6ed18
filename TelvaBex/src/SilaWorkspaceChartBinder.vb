' Binds DataTable results to DevExpress ChartControl series, either to one template series chosen
' by VelratoWorkspaceChartPresentation or to a caller-supplied list of series bindings. Both entry
' points follow the same sequence: begin initialization and suspend layout, clear existing series,
' validate the table against the binding definition, then assign data members and the data source,
' refresh, and trace the duration. Failures come back as False with a user-facing message in
' errorMessage rather than as exceptions, and an exception also clears the chart. The Finally
' block ends initialization and resumes layout only for the steps that actually started.
Imports DevExpress.Utils
Imports DevExpress.XtraCharts

Public NotInheritable Class SilaWorkspaceChartBinder

    Private Sub New()
    End Sub

    Public Shared Function Bind(chart As ChartControl,
                                source As DataTable,
                                chartBinding As SilaWorkspaceChartBindingDefinition,
                                ByRef errorMessage As String) As Boolean

        ' Assigned on every path and left empty on success, so callers can show it whenever False
        ' is returned.
        errorMessage = String.Empty
        If chart Is Nothing Then
            errorMessage = "تعذر تهيئة الرسم البياني."
            Return False
        End If

        ' A missing definition is replaced by a default one, and Validate then decides whether the
        ' table fits it.
        If chartBinding Is Nothing Then
            chartBinding = New SilaWorkspaceChartBindingDefinition()
        End If

        Dim totalStopwatch = Stopwatch.StartNew()
        ' Computed before the Try so that both the success trace and the failure trace use the
        ' same key.
        Dim traceKey = GetTraceKey(chart, chartBinding)
        Dim initializer = TryCast(chart, System.ComponentModel.ISupportInitialize)
        ' These flags record how far setup got, so CompleteUpdateSafely only calls EndInit or
        ' ResumeLayout for steps that ran, even if BeginInit or SuspendLayout throws.
        Dim initializationStarted = False
        Dim layoutSuspended = False
        Try
            If initializer IsNot Nothing Then
                initializer.BeginInit()
                initializationStarted = True
            End If
            chart.SuspendLayout()
            layoutSuspended = True
            ' Clearing before validation means a rejected table leaves every series unbound and
            ' hidden instead of still showing the previous data.
            Clear(chart)
            ' Validate fills errorMessage when it rejects the table, and that message is returned
            ' unchanged.
            If Not chartBinding.Validate(source, errorMessage) Then
                totalStopwatch.Stop()
                SilaWorkspacePerformanceTrace.Write("chart.schema_rejected", traceKey, $"durationMs={totalStopwatch.ElapsedMilliseconds}")
                Return False
            End If
            VelratoWorkspaceChartPresentation.Apply(chart, chartBinding)
            Dim series = VelratoWorkspaceChartPresentation.SelectSeries(chart, chartBinding)
            ' This return skips the trace and the duration report, but the Finally cleanup still
            ' runs.
            If series Is Nothing Then
                errorMessage = "لا يتوفر قالب مناسب لهذا الرسم البياني."
                Return False
            End If

            series.ArgumentDataMember = chartBinding.ArgumentMember
            series.ValueDataMembersSerializable = chartBinding.ValueMember
            series.DataSource = source
            ' A table with no rows, or no table at all, leaves the series hidden.
            series.Visible = source IsNot Nothing AndAlso source.Rows.Count > 0
            chart.Legend.Visibility = DefaultBoolean.False
            chart.RefreshData()
            totalStopwatch.Stop()
            SilaWorkspacePerformanceTrace.Write(
                "chart.bind",
                traceKey,
                $"durationMs={totalStopwatch.ElapsedMilliseconds};rows={If(source Is Nothing, 0, source.Rows.Count)}")
            ' Only successful binds report their duration to the idle auto-load coordinator;
            ' rejected and failed binds do not.
            VelratoWorkspaceIdleAutoLoadCoordinator.ReportBindingDuration(totalStopwatch.ElapsedMilliseconds)
            Return True
        Catch ex As Exception
            totalStopwatch.Stop()
            errorMessage = "تعذر عرض الرسم البياني لهذا التحليل."
            SilaWorkspacePerformanceTrace.Write(
                "chart.bind_failed",
                traceKey,
                $"durationMs={totalStopwatch.ElapsedMilliseconds};exception={ex.GetType().Name}")
            ' ClearSafely logs instead of rethrowing, so a second failure during cleanup cannot
            ' replace the False result.
            ClearSafely(chart, traceKey)
            Return False
        Finally
            CompleteUpdateSafely(chart, initializer, initializationStarted, layoutSuspended, traceKey)
        End Try
    End Function

    Public Shared Function BindSeries(chart As ChartControl,
                                      source As DataTable,
                                      chartBinding As SilaWorkspaceChartBindingDefinition,
                                      seriesBindings As IEnumerable(Of SilaWorkspaceChartSeriesBinding),
                                      ByRef errorMessage As String) As Boolean

        errorMessage = String.Empty
        If chart Is Nothing Then
            errorMessage = "تعذر تهيئة الرسم البياني."
            Return False
        End If

        If chartBinding Is Nothing Then
            chartBinding = New SilaWorkspaceChartBindingDefinition()
        End If

        Dim totalStopwatch = Stopwatch.StartNew()
        Dim traceKey = GetTraceKey(chart, chartBinding)
        ' Null and disabled bindings are filtered out before counting, so a list holding only
        ' those is treated like an empty one.
        Dim activeSeries = (If(seriesBindings, Array.Empty(Of SilaWorkspaceChartSeriesBinding)()) _
            .Where(Function(candidate) candidate IsNot Nothing AndAlso candidate.Enabled) _
            .ToList())
        Dim initializer = TryCast(chart, System.ComponentModel.ISupportInitialize)
        Dim initializationStarted = False
        Dim layoutSuspended = False
        Try
            If initializer IsNot Nothing Then
                initializer.BeginInit()
                initializationStarted = True
            End If
            chart.SuspendLayout()
            layoutSuspended = True
            Clear(chart)
            If Not chartBinding.Validate(source, errorMessage) Then
                totalStopwatch.Stop()
                SilaWorkspacePerformanceTrace.Write("chart.schema_rejected", traceKey, $"durationMs={totalStopwatch.ElapsedMilliseconds}")
                Return False
            End If

            If activeSeries.Count = 0 Then
                errorMessage = "لا يتوفر قالب مناسب لهذا الرسم البياني."
                Return False
            End If

            ' Every binding is checked before any is applied, so one bad binding leaves the chart
            ' fully cleared rather than half bound; for example, if the third of three enabled
            ' bindings names a column missing from source, the method returns False before
            ' assigning data to any series.
            For Each binding In activeSeries
                If binding.Series Is Nothing OrElse
                   String.IsNullOrWhiteSpace(binding.ArgumentMember) OrElse
                   String.IsNullOrWhiteSpace(binding.ValueMember) OrElse
                   Not source.Columns.Contains(binding.ArgumentMember) OrElse
                   Not source.Columns.Contains(binding.ValueMember) Then
                    errorMessage = "بيانات الرسم غير مكتملة لهذا التحليل."
                    Return False
                End If
            Next

            VelratoWorkspaceChartPresentation.Apply(chart, chartBinding)

            For Each binding In activeSeries
                binding.Series.ArgumentDataMember = binding.ArgumentMember
                binding.Series.ValueDataMembersSerializable = binding.ValueMember
                ' The series is named from DisplayName, which the legend shows; the legend is
                ' turned on only when two or more series are active.
                binding.Series.Name = binding.DisplayName
                binding.Series.DataSource = source
                binding.Series.Visible = source.Rows.Count > 0
            Next

            chart.Legend.Visibility = If(activeSeries.Count > 1, DefaultBoolean.True, DefaultBoolean.False)
            chart.RefreshData()
            totalStopwatch.Stop()
            SilaWorkspacePerformanceTrace.Write(
                "chart.bind_series",
                traceKey,
                $"durationMs={totalStopwatch.ElapsedMilliseconds};rows={If(source Is Nothing, 0, source.Rows.Count)};series={activeSeries.Count}")
            VelratoWorkspaceIdleAutoLoadCoordinator.ReportBindingDuration(totalStopwatch.ElapsedMilliseconds)
            Return True
        Catch ex As Exception
            totalStopwatch.Stop()
            errorMessage = "تعذر عرض الرسم البياني لهذا التحليل."
            SilaWorkspacePerformanceTrace.Write(
                "chart.bind_failed",
                traceKey,
                $"durationMs={totalStopwatch.ElapsedMilliseconds};exception={ex.GetType().Name}")
            ClearSafely(chart, traceKey)
            Return False
        Finally
            CompleteUpdateSafely(chart, initializer, initializationStarted, layoutSuspended, traceKey)
        End Try
    End Function

    ''' <summary>
    ''' Detaches the data from the chart and from every series and hides each series, but leaves the
    ''' series collection itself in place.
    ''' </summary>
    Public Shared Sub Clear(chart As ChartControl)

        If chart Is Nothing Then
            Return
        End If

        chart.DataSource = Nothing
        chart.SeriesDataMember = String.Empty
        For Each seriesItem As Series In chart.Series
            seriesItem.DataSource = Nothing
            seriesItem.Visible = False
        Next
    End Sub

    ''' <summary>
    ''' Used in exception handlers, where a second exception from Clear would otherwise escape in
    ''' place of the False result.
    ''' </summary>
    Private Shared Sub ClearSafely(chart As ChartControl, traceKey As String)

        Try
            Clear(chart)
        Catch cleanupException As Exception
            SilaWorkspacePerformanceTrace.Write(
                "chart.cleanup_failed",
                traceKey,
                $"phase=Clear;exception={cleanupException.[GetType]().Name}")
        End Try
    End Sub

    ''' <summary>
    ''' Each step is wrapped separately, so a failing EndInit is traced and ResumeLayout still runs;
    ''' ResumeLayout(False) resumes without forcing an immediate layout pass.
    ''' </summary>
    Private Shared Sub CompleteUpdateSafely(chart As ChartControl,
                                            initializer As System.ComponentModel.ISupportInitialize,
                                            initializationStarted As Boolean,
                                            layoutSuspended As Boolean,
                                            traceKey As String)

        If initializationStarted AndAlso initializer IsNot Nothing Then
            Try
                initializer.EndInit()
            Catch cleanupException As Exception
                SilaWorkspacePerformanceTrace.Write(
                    "chart.cleanup_failed",
                    traceKey,
                    $"phase=EndInit;exception={cleanupException.[GetType]().Name}")
            End Try
        End If

        If layoutSuspended AndAlso chart IsNot Nothing Then
            Try
                chart.ResumeLayout(False)
            Catch cleanupException As Exception
                SilaWorkspacePerformanceTrace.Write(
                    "chart.cleanup_failed",
                    traceKey,
                    $"phase=ResumeLayout;exception={cleanupException.[GetType]().Name}")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Order of precedence: the trimmed drilldown key, then the control's name, then the fixed
    ''' WorkspaceChart label.
    ''' </summary>
    Private Shared Function GetTraceKey(chart As ChartControl, chartBinding As SilaWorkspaceChartBindingDefinition) As String

        If chartBinding IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(chartBinding.DrilldownKey) Then
            Return chartBinding.DrilldownKey.Trim()
        End If

        If chart IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(chart.Name) Then
            Return chart.Name
        End If

        Return "WorkspaceChart"
    End Function

End Class
