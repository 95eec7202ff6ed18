''' <summary>
''' Report-only value selection.
''' </summary>
Public NotInheritable Class VelratoNumberOutputOnly
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the snapshot's formatting of raw for the given kind when it succeeds; a null
    ''' snapshot or a failed format returns the legacy text unchanged.
    ''' </summary>
    Public Shared Function Text(formats As VelratoNumberFormat.Snapshot, kind As VelratoNumberKind, raw As Object, legacy As String) As String
        Dim f As String = Nothing
        If formats IsNot Nothing AndAlso formats.TryFormatValue(kind, raw, f) Then Return f
        Return legacy
    End Function

    ''' <summary>
    ''' A null row or a DBNull value gives 0. Values of any numeric type are converted, while
    ''' strings, dates and other types throw with the field name, so pre-formatted text cannot pass
    ''' as a number.
    ''' </summary>
    Public Shared Function DecimalField(row As DataRow, field As String) As Decimal
        If row Is Nothing OrElse row.IsNull(field) Then Return 0D
        Dim value = row(field)
        Select Case Type.GetTypeCode(value.GetType())
            Case TypeCode.Decimal, TypeCode.Double, TypeCode.Single, TypeCode.Int64, TypeCode.Int32,
                 TypeCode.Int16, TypeCode.UInt64, TypeCode.UInt32, TypeCode.UInt16, TypeCode.Byte, TypeCode.SByte
                Return Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
            Case Else
                Throw New InvalidOperationException("Expected explicit raw numeric output field: " & field)
        End Select
    End Function

    ''' <summary>
    ''' The output context has to be bound before PrepareBound runs against the report.
    ''' </summary>
    Public Shared Sub Prepare(report As DevExpress.XtraReports.UI.XtraReport, formats As VelratoNumberFormat.Snapshot,
                              Optional raw As IDictionary(Of String, Decimal) = Nothing,
                              Optional literal As IEnumerable(Of String) = Nothing)
        VelratoNumberDisplayHooks.BindOutput(report, New VelratoNumberDisplayHooks.OutputContext(formats, raw, literal))
        VelratoNumberDisplayHooks.PrepareBound(report)
    End Sub

    ''' <summary>
    ''' Columns the table lacks are skipped. Each found column loses its expression, becomes
    ''' writable and nullable, and every non-deleted row is set to DBNull. A single AcceptChanges
    ''' then commits every pending change in the table, not only these columns.
    ''' </summary>
    Public Shared Sub SuppressAliases(table As DataTable, ParamArray aliases() As String)
        If table Is Nothing Then Return
        Dim changed As Boolean = False
        For Each name As String In aliases
            If Not table.Columns.Contains(name) Then Continue For
            Dim column = table.Columns(name)
            column.Expression = String.Empty
            column.ReadOnly = False
            column.AllowDBNull = True
            For Each row As DataRow In table.Rows
                If row.RowState <> DataRowState.Deleted Then row(column) = DBNull.Value
            Next
            changed = True
        Next
        If changed Then table.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Hides each named column and locks it, so users cannot bring it back through the
    ''' customization form or edit it; names the view lacks are skipped.
    ''' </summary>
    Public Shared Sub HideAliases(view As DevExpress.XtraGrid.Views.Grid.GridView, ParamArray names() As String)
        For Each name As String In names
            Dim column = view.Columns.ColumnByFieldName(name)
            If column Is Nothing Then Continue For
            column.Visible = False
            column.OptionsColumn.AllowShowHide = False
            column.OptionsColumn.ShowInCustomizationForm = False
            column.OptionsColumn.AllowEdit = False
        Next
    End Sub

    ''' <summary>
    ''' Copies alias columns from the grid's data rows into output, matching rows on the key columns
    ''' compared as invariant strings, ordinally. If any key column is missing from output, nothing
    ''' is copied, and a warning is traced only when both the table and the view exist.
    ''' </summary>
    Public Shared Sub CopyGridAliases(output As DataTable, view As DevExpress.XtraGrid.Views.Grid.GridView,
                                      keys As String(), aliases As String())
        If output Is Nothing OrElse view Is Nothing OrElse keys.Any(Function(k) Not output.Columns.Contains(k)) Then
            If output IsNot Nothing AndAlso view IsNot Nothing Then Trace.TraceWarning("NumberOutputIdentityMissing")
            Return
        End If

        Dim sourceRows As New List(Of DataRow)
        For i As Integer = 0 To view.DataRowCount - 1
            Dim viewRow = view.GetDataRow(i)
            If viewRow IsNot Nothing Then sourceRows.Add(viewRow)
        Next

        ' An alias that output already has is skipped. Every output row must match exactly one
        ' source row that carries the alias, or the alias is dropped with a warning. For example,
        ' with key ID, output IDs 5 and 7 and source IDs 5, 7 and 7, row 7 is ambiguous and no
        ' column is added.
        For Each name As String In aliases
            If output.Columns.Contains(name) Then Continue For
            Dim matched As New List(Of DataRow)
            For Each outputRow As DataRow In output.Rows
                Dim candidates = sourceRows.Where(Function(row)
                                                      Return keys.All(
                                                          Function(k) row.Table.Columns.Contains(k) AndAlso
                                                          String.Equals(Convert.ToString(row(k), Globalization.CultureInfo.InvariantCulture),
                                                                        Convert.ToString(outputRow(k), Globalization.CultureInfo.InvariantCulture),
                                                                        StringComparison.Ordinal))
                                                  End Function).ToArray()
                If candidates.Length <> 1 OrElse Not candidates(0).Table.Columns.Contains(name) Then
                    matched.Clear()
                    Exit For
                End If
                matched.Add(candidates(0))
            Next
            If matched.Count <> output.Rows.Count Then
                Trace.TraceWarning("NumberOutputIdentityAmbiguous:" & name)
                Continue For
            End If
            ' matched lines up with output rows by index. An empty output table still gets the
            ' Decimal column, because 0 matches equals 0 rows.
            output.Columns.Add(name, GetType(Decimal))
            For i As Integer = 0 To output.Rows.Count - 1
                output.Rows(i)(name) = matched(i)(name)
            Next
        Next
    End Sub
End Class
