' Runs one report dataset across several fiscal years by loading each selected archived year and
' the current year separately, then stacking the rows into one table with a fiscal_year column.
' ParseYears turns the request's "years" value into a list of distinct years or an all-years flag.
' ExtendMetadata adds the fiscal_year dimension so callers can see the column that Execute
' produces. Execute clips each archive's period to the requested date_from/date_to through
' ClippedDefinition and runs the provider once per year inside an isolated user scope. It then
' merges the results oldest year first. CloneDefinition gives each run its own copy, so per-year
' edits never reach the caller's definition.
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports TelvaBex.VelratoReportDefinition

Friend NotInheritable Class SilaReportStudioYears

    Friend Const FiscalYearKey As String = "fiscal_year"

    Friend Const FiscalYearCaption As String = "السنة المالية"

    Friend Const CurrentYearOnlyText As String = "هذا المصدر يقرأ السنة الحالية فقط."

    Friend Const DesktopOnlyText As String =
        "تقارير السنوات المؤرشفة متاحة من سطح المكتب على جهاز سيلا فقط."

    Friend Const DoubleCountNote As String =
        "يجمع هذا التقرير أكثر من قاعدة سنة؛ استُبعد قيد الإقفال في كل قاعدة وقيد الافتتاح في غير أول سنة مختارة لمنع احتساب الحركة مرتين."

    ''' <summary>
    ''' Upper bound on merged rows; Execute removes rows beyond it from the end of the union and
    ''' marks the result incomplete.
    ''' </summary>
    Friend Const UnionRowCap As Integer = 100000

    ''' <summary>
    ''' ParseYears reports MaxYearsError when more distinct years than this are given, but still
    ''' returns them.
    ''' </summary>
    Private Const MaxYears As Integer = 50
    Friend Const MaxYearsError As String = "عدد السنوات يتجاوز الحد (50)."

    Private Sub New()
    End Sub

    ''' <summary>
    ''' One planned provider call: the year written into its rows, the context to load from (an
    ''' archive capture, or the parent context for the current year) and the definition to load
    ''' with.
    ''' </summary>
    Private NotInheritable Class YearRun
        Friend FiscalYear As Integer
        Friend Context As VelratoReportStudioContext
        Friend Definition As VelratoReportDefinition
    End Class

    ''' <summary>
    ''' Errors are appended to the caller's list rather than thrown, so one call can report several
    ''' problems while the result still holds the valid years. For example [2023, 2023, 1800, "x"]
    ''' yields Years = {2023} and three errors: duplicate, out of range and not an integer.
    ''' </summary>
    Friend Shared Function ParseYears(ByVal source As JObject,
                               ByVal errors As List(Of String)) As SilaReportDefinitionYears
        Dim result As New SilaReportDefinitionYears
        Dim yearsValue As JToken = source("years")
        ' A missing value and JSON null both mean no year selection: AllYears stays False and
        ' Years stays empty, with no error.
        If yearsValue Is Nothing OrElse yearsValue.Type = JTokenType.Null Then Return result
        If yearsValue.Type = JTokenType.String Then
            ' Only the exact lowercase string "all" is accepted, compared ordinally, so "All" is
            ' an error.
            If String.Equals(Convert.ToString(yearsValue,
                             Globalization.CultureInfo.InvariantCulture), "all", StringComparison.Ordinal) Then
                result.AllYears = True
            Else
                errors.Add("قيمة years غير صالحة؛ اذكر سنوات رقمية أو ""all"".")
            End If
            Return result
        End If
        If yearsValue.Type <> JTokenType.Array Then
            errors.Add("قيمة years غير صالحة؛ اذكر سنوات رقمية أو ""all"".")
            Return result
        End If
        Dim unique As New HashSet(Of Integer)
        For Each item As JToken In CType(yearsValue, JArray)
            ' Only JSON integer tokens count; "2023" or 2023.5 are rejected before the range
            ' check.
            If item.Type <> JTokenType.Integer Then
                errors.Add("سنوات غير صالحة؛ كل سنة رقم صحيح.")
                Continue For
            End If
            Dim year As Integer = CInt(item.Value(Of Long)())
            ' The range is 1900 to 9999 inclusive.
            If year < 1900 OrElse year > 9999 Then
                errors.Add("سنة خارج النطاق: " & year.ToString(Globalization.CultureInfo.InvariantCulture))
                Continue For
            End If
            ' HashSet.Add returns False on a repeat, so each extra occurrence is reported once and
            ' the year is kept only once.
            If Not unique.Add(year) Then
                errors.Add("سنة مكررة في years: " & year.ToString(Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        ' The cap counts distinct valid years only; rejected and duplicate entries don't count
        ' toward it.
        If unique.Count > MaxYears Then errors.Add(MaxYearsError)
        ' The emptiness error appears only when nothing else failed, so an array whose entries
        ' were all invalid reports those entries instead.
        If unique.Count = 0 AndAlso errors.Count = 0 Then
            errors.Add("years فارغ؛ احذفه أو اذكر سنوات.")
        End If
        ' HashSet enumeration order is not guaranteed, so Years carries no reliable order; Execute
        ' sorts its runs itself.
        result.Years.AddRange(unique)
        Return result
    End Function

    ''' <summary>
    ''' Builds a new metadata object with copied field lists, so the provider's own metadata stays
    ''' unchanged. A numeric fiscal_year dimension is appended unless a dimension with that exact
    ''' key, compared ordinally, is already present.
    ''' </summary>
    Friend Shared Function ExtendMetadata(ByVal metadata As SilaReportDatasetMetadata) As SilaReportDatasetMetadata
        Dim widened As New SilaReportDatasetMetadata With {
            .DatasetId = metadata.DatasetId,
            .Title = metadata.Title,
            .Description = metadata.Description,
            .Grain = metadata.Grain,
            .SchemaVersion = metadata.SchemaVersion,
            .Implemented = metadata.Implemented
        }
        For Each field As SilaReportFieldMetadata In metadata.Dimensions
            widened.Dimensions.Add(CloneField(field))
        Next
        For Each field As SilaReportFieldMetadata In metadata.Measures
            widened.Measures.Add(CloneField(field))
        Next
        For Each field As SilaReportFieldMetadata In metadata.Params
            widened.Params.Add(CloneField(field))
        Next
        For Each key As String In metadata.DateParamKeys
            widened.DateParamKeys.Add(key)
        Next
        For Each note As String In metadata.Notes
            widened.Notes.Add(note)
        Next
        If Not widened.Dimensions.Any(Function(f) String.Equals(f.Key, FiscalYearKey, StringComparison.Ordinal)) Then
            widened.Dimensions.Add(New SilaReportFieldMetadata With {
                .Key = FiscalYearKey,
                .Caption = FiscalYearCaption,
                .Type = "number"
            })
        End If
        Return widened
    End Function

    ''' <summary>
    ''' Copies the scalar properties and the Aggregates entries into a new field, so edits to the
    ''' widened metadata don't alter the source field.
    ''' </summary>
    Private Shared Function CloneField(ByVal field As SilaReportFieldMetadata) As SilaReportFieldMetadata
        Dim copy As New SilaReportFieldMetadata With {
            .Key = field.Key,
            .Caption = field.Caption,
            .Type = field.Type,
            .Unit = field.Unit,
            .Currency = field.Currency,
            .Sensitive = field.Sensitive
        }
        copy.Aggregates.AddRange(field.Aggregates)
        Return copy
    End Function

    ''' <summary>
    ''' Returns a Failed result for bad dates, no matching years, an archive that can't be captured,
    ''' or the first non-Ok provider call. Cancellation propagates as an exception, and any other
    ''' exception becomes Unavailable. Provider messages are appended to errors; on success the
    ''' merged table covers every run year.
    ''' </summary>
    Friend Shared Function Execute(ByVal parent As VelratoReportStudioContext,
                            ByVal provider As SilaReportDatasetProvider,
                            ByVal executionDefinition As VelratoReportDefinition,
                            ByVal metadata As SilaReportDatasetMetadata,
                            ByVal resolvedPeriod As KeyValuePair(Of Date, Date),
                            ByVal token As CancellationToken,
                            ByVal errors As List(Of String)) As SilaReportProviderResult
        Try
            ' The bounds are checked before any archive is opened, so a malformed date fails at
            ' once as Invalid, with all date errors joined by " | ".
            Dim boundErrors As New List(Of String)
            Dim requestedFrom As Date? = StrictDate(executionDefinition.Params, "date_from", boundErrors)
            Dim requestedTo As Date? = StrictDate(executionDefinition.Params, "date_to", boundErrors)
            If boundErrors.Count > 0 Then
                Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid,
                                                       String.Join(" | ", boundErrors))
            End If
            Dim archives As List(Of VelratoReportStudioArchives.ArchiveYear) = VelratoReportStudioArchives.List(parent)
            Dim activeYear As VelratoReportStudioArchives.YearPeriod =
                VelratoReportStudioArchives.ActiveYear(parent)
            ' The current database's fiscal year is taken from ActiveYear when known, else from
            ' the year of the program's YearStartDate. Only when neither exists is today's
            ' calendar year used; a start date of 2024-07-01 gives 2024.
            Dim activeFiscalYear As Integer = Date.Today.Year
            If activeYear IsNot Nothing AndAlso activeYear.FiscalYear.HasValue Then
                activeFiscalYear = activeYear.FiscalYear.Value
            Else
                Dim programStart As Date? = ProgramYearStart(parent)
                If programStart.HasValue Then activeFiscalYear = programStart.Value.Year
            End If
            Dim runs As New List(Of YearRun)
            For Each archive As VelratoReportStudioArchives.ArchiveYear In archives
                If executionDefinition.AllYears OrElse executionDefinition.Years.Contains(archive.FiscalYear) Then
                    Dim archiveFrom As Date = archive.PeriodFrom
                    Dim archiveTo As Date = archive.PeriodTo
                    ' Intersects the archive's period with the requested bounds. For example,
                    ' archive 2022-01-01..2022-12-31 with date_from 2022-06-01 runs over
                    ' 2022-06-01..2022-12-31.
                    If requestedFrom.HasValue AndAlso requestedFrom.Value > archiveFrom Then archiveFrom = requestedFrom.Value
                    If requestedTo.HasValue AndAlso requestedTo.Value < archiveTo Then archiveTo = requestedTo.Value
                    ' A selected archive whose period doesn't overlap the request is skipped
                    ' without being captured.
                    If archiveFrom <= archiveTo Then
                        Dim captured As VelratoReportStudioContext = VelratoReportStudioArchives.CaptureArchive(parent, archive)
                        ' One archive that can't be captured aborts the whole report as Denied
                        ' with its reason, rather than returning only some years.
                        If Not captured.CaptureValid Then
                            Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied, captured.DeniedReason)
                        End If
                        runs.Add(New YearRun With {
                                 .FiscalYear = archive.FiscalYear,
                                 .Context = captured,
                                 .Definition = ClippedDefinition(executionDefinition, archiveFrom, archiveTo)
                        })
                    End If
                End If
            Next
            ' The current year runs when it is listed, when all years are asked for, or when a
            ' requested date_from or date_to is given and overlaps its period, even if it is not
            ' listed.
            If executionDefinition.AllYears OrElse executionDefinition.Years.Contains(activeFiscalYear) _
                OrElse ((requestedFrom.HasValue OrElse requestedTo.HasValue) _
                        AndAlso PeriodReaches(requestedFrom, requestedTo, activeYear)) Then
                ' The current year uses the parent context and the caller's definition unclipped,
                ' so its dates are exactly those requested.
                runs.Add(New YearRun With {
                         .FiscalYear = activeFiscalYear,
                         .Context = parent,
                         .Definition = executionDefinition})
            End If
            ' Reached for example when years is [2015], no archive has that year and the current
            ' year neither matches nor overlaps the requested dates.
            If runs.Count = 0 Then
                Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid,
                                                       "السنوات المطلوبة غير متاحة في أرشيف هذه الشركة.")
            End If
            ' Journal exclusions apply only when more than one year is merged; a single run loads
            ' unchanged.
            Dim multipleRuns As Boolean = runs.Count > 1
            ' The earliest run year is the only one that keeps its opening journal.
            Dim firstYear As Integer = runs.Min(Function(r) r.FiscalYear)
            Dim unioned As DataTable = Nothing
            Dim allComplete As Boolean = True
            Dim covered As New List(Of Integer)
            ' Runs go in ascending year order, so the oldest year's table becomes the merge target
            ' and rows stay grouped oldest first.
            For Each run As YearRun In runs.OrderBy(Function(r) r.FiscalYear)
                token.ThrowIfCancellationRequested()
                Dim runDefinition As VelratoReportDefinition = run.Definition
                ' In journal_lines, a year's closing entries and a later year's opening entries
                ' restate balances already counted in another year, so they are excluded. Cloning
                ' first matters because the current-year run holds the caller's own definition.
                If multipleRuns AndAlso String.Equals(provider.Id, "journal_lines", StringComparison.Ordinal) Then
                    runDefinition = CloneDefinition(run.Definition)
                    runDefinition.ExcludeClosingJournal = True
                    runDefinition.ExcludeOpeningJournal = (run.FiscalYear <> firstYear)
                End If
                Dim runErrors As New List(Of String)
                Dim result As SilaReportProviderResult
                ' Each provider call gets its own user scope filled from that run's context, so
                ' code reading SilaExecutionUserContext.Current sees that run's actor, user row,
                ' program row and branch. The Using block ends the scope before the next run.
                Using SilaExecutionUserContext.BeginIsolatedScope()
                    With SilaExecutionUserContext.Current
                        .User = run.Context.Actor.ToString(Globalization.CultureInfo.InvariantCulture)
                        .UserDr = run.Context.UserRow
                        ' ProgDt and ProgDr are set only when the snapshot has a row; otherwise
                        ' they keep what the new scope starts with.
                        If run.Context.ProgramSnapshot IsNot Nothing AndAlso run.Context.ProgramSnapshot.Rows.Count > 0 Then
                            .ProgDt = run.Context.ProgramSnapshot
                            .ProgDr = run.Context.ProgramSnapshot.Rows(0)
                        End If
                        .CurrentBranchID = run.Context.WorkBranch
                        result = provider.Load(run.Context, runDefinition,
                                               resolvedPeriod, token, runErrors)
                    End With
                End Using
                If runErrors.Count > 0 Then errors.AddRange(runErrors)
                ' The first failing year's result is returned as is, and rows already merged from
                ' earlier years are dropped.
                If result.State <> SilaReportProviderState.Ok Then Return result
                ' Every table is tagged before merging. Merge with MissingSchemaAction.Error
                ' throws if a later table has a column the first lacks, which the general catch
                ' reports as Unavailable.
                TagFiscalYear(result.Table, run.FiscalYear)
                If unioned Is Nothing Then
                    unioned = result.Table
                Else
                    unioned.Merge(result.Table, False, MissingSchemaAction.Error)
                End If
                ' The union counts as complete only if every year's result reported complete.
                allComplete = allComplete AndAlso result.Complete
                covered.Add(run.FiscalYear)
            Next
            ' Trimming from the end drops the latest years' rows first, because the runs were
            ' merged oldest first; 100,250 rows lose their last 250.
            If unioned.Rows.Count > UnionRowCap Then
                While unioned.Rows.Count > UnionRowCap
                    unioned.Rows.RemoveAt(unioned.Rows.Count - 1)
                End While
                allComplete = False
            End If
            ' Records the covered years in the table's extended properties as a sorted comma list,
            ' for example "2022,2023,2024".
            unioned.ExtendedProperties("SilaFiscalYears") =
                String.Join(",", covered.Distinct().OrderBy(Function(y) y).
                            Select(Function(y) y.ToString(Globalization.CultureInfo.InvariantCulture)))
            ' The note is added to the caller's metadata object whenever more than one year ran.
            If multipleRuns Then metadata.Notes.Add(DoubleCountNote)
            Return New SilaReportProviderResult With {
                .State = SilaReportProviderState.Ok,
                .Table = unioned,
                .Complete = allComplete
            }
        Catch ex As OperationCanceledException
            ' Rethrown so that cancellation isn't caught by the general handler below and reported
            ' as Unavailable.
            Throw
        Catch ex As Exception
            ' Any other failure is logged, then reported as Unavailable with a generic message.
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.Years", "", Nothing)
            Return SilaReportProviderResult.Failed(SilaReportProviderState.Unavailable,
                                                  "تعذر جمع بيانات السنوات المؤرشفة.")
        End Try
    End Function

    ''' <summary>
    ''' Adds a Long fiscal_year column and fills it on every row; a null table is left as is.
    ''' Columns.Add throws if the provider already returned a fiscal_year column.
    ''' </summary>
    Private Shared Sub TagFiscalYear(ByVal table As DataTable, ByVal fiscalYear As Integer)
        If table Is Nothing Then Return
        table.Columns.Add(FiscalYearKey, GetType(Long))
        For Each row As DataRow In table.Rows
            row(FiscalYearKey) = CLng(fiscalYear)
        Next
    End Sub

    ''' <summary>
    ''' True when the requested range overlaps the active year's period, with either bound optional,
    ''' and False when that period is unknown. With an active year of 2024-01-01..2024-12-31,
    ''' date_from 2024-03-01 gives True and date_to 2023-12-31 gives False.
    ''' </summary>
    Private Shared Function PeriodReaches(ByVal requestedFrom As Date?,
                                   ByVal requestedTo As Date?,
                                   ByVal active As VelratoReportStudioArchives.YearPeriod) As Boolean
        If active Is Nothing OrElse Not active.PeriodFrom.HasValue OrElse Not active.PeriodTo.HasValue Then
            Return False
        End If
        If requestedFrom.HasValue AndAlso requestedFrom.Value > active.PeriodTo.Value Then Return False
        If requestedTo.HasValue AndAlso requestedTo.Value < active.PeriodFrom.Value Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Reads YearStartDate from the snapshot's first row and drops the time part. It returns
    ''' Nothing when the snapshot, the column or the value is missing, or when conversion fails.
    ''' </summary>
    Private Shared Function ProgramYearStart(ByVal ctx As VelratoReportStudioContext) As Date?
        If ctx Is Nothing OrElse ctx.ProgramSnapshot Is Nothing OrElse ctx.ProgramSnapshot.Rows.Count = 0 Then
            Return Nothing
        End If
        If Not ctx.ProgramSnapshot.Columns.Contains("YearStartDate") Then Return Nothing
        Dim row As DataRow = ctx.ProgramSnapshot.Rows(0)
        If row.IsNull("YearStartDate") Then Return Nothing
        Try
            Return Convert.ToDateTime(row("YearStartDate"), Globalization.CultureInfo.InvariantCulture).Date
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a copy whose date_from and date_to are overwritten as yyyy-MM-dd strings, such as
    ''' 2022-06-01, leaving base untouched.
    ''' </summary>
    Friend Shared Function ClippedDefinition(ByVal base As VelratoReportDefinition,
                                      ByVal fromValue As Date,
                                      ByVal toValue As Date) As VelratoReportDefinition
        Dim result As VelratoReportDefinition = CloneDefinition(base)
        result.Params("date_from") = fromValue.ToString("yyyy-MM-dd",
                                                        Globalization.CultureInfo.InvariantCulture)
        result.Params("date_to") = toValue.ToString("yyyy-MM-dd",
                                                    Globalization.CultureInfo.InvariantCulture)
        Return result
    End Function

    Friend Shared Function CloneDefinition(ByVal base As VelratoReportDefinition) As VelratoReportDefinition
        ' Params is deep-cloned, or replaced by a new empty object when missing, so
        ' ClippedDefinition can overwrite the date keys without touching base.
        Dim result As New VelratoReportDefinition With {
            .V = base.V,
            .Title = base.Title,
            .SourceKind = base.SourceKind,
            .SourceKey = base.SourceKey,
            .FreeQuerySql = base.FreeQuerySql,
            .FreeQueryPurpose = base.FreeQueryPurpose,
            .Params = If(base.Params Is Nothing, New JObject, CType(base.Params.DeepClone(), JObject)),
            .Period = If(base.Period Is Nothing, Nothing, New VelratoReportPeriod With {
                .Preset = base.Period.Preset,
                .FromKey = base.Period.FromKey,
                .ToKey = base.Period.ToKey
            })
        }
        ' Columns and metrics are rebuilt as new objects, so edits to the copy's entries don't
        ' reach the base definition.
        For Each column As SilaReportColumn In base.Columns
            result.Columns.Add(New SilaReportColumn With {
                .Key = column.Key,
                .Caption = column.Caption,
                .Visible = column.Visible,
                .Format = column.Format,
                .Expression = column.Expression
            })
        Next
        For Each metric As SilaReportMetric In base.Metrics
            result.Metrics.Add(New SilaReportMetric With {
                .Key = metric.Key,
                .Caption = metric.Caption,
                .Aggregate = metric.Aggregate,
                .WeightKey = metric.WeightKey
            })
        Next
        ' These lists are new lists on the copy holding the same elements as the base's lists.
        result.GroupBy.AddRange(base.GroupBy)
        result.Sort.AddRange(base.Sort)
        result.ChartValueKeys.AddRange(base.ChartValueKeys)
        result.Orientation = base.Orientation
        result.Paper = base.Paper
        result.ShowTotals = base.ShowTotals
        result.ChartType = base.ChartType
        result.ChartCategoryKey = base.ChartCategoryKey
        result.Raw = base.Raw
        result.AllYears = base.AllYears
        result.Years.AddRange(base.Years)
        Return result
    End Function

End Class
