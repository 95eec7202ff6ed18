''' <summary>
''' يمثل هذا الملف مساعداً لإعداد بيانات تقرير حركة أصناف المخزون من ناحية الصف الافتتاحي وإعادة احتساب الرصيد.
''' </summary>
Friend Module VelratoInventoryMovementReportHelper

    ''' <summary>
    ''' A positive opening balance goes to receipts and a negative one to issues as its absolute
    ''' value. A later running-balance pass then gives the opening balance as the first Melsavel.
    ''' </summary>
    Public Sub InsertOpeningBalanceRow(table As DataTable, openingBalance As Decimal)
        ' Every column is checked before any row is built. If TreeName or a later column is
        ' missing, Melsavel has already been unlocked, but no row has been added.
        If table Is Nothing Then
            Throw New ArgumentNullException(NameOf(table))
        End If

        EnsureColumn(table, "KmiaShra")
        EnsureColumn(table, "KmiaPay")
        EnsureColumn(table, "Melsavel")
        ' Melsavel may be read-only. It is unlocked here so the assignment below does not throw, and
        ' it stays unlocked.
        EnsureWritableColumn(table, "Melsavel")
        EnsureColumn(table, "TreeName")
        EnsureColumn(table, "DocumentTypeName")
        EnsureColumn(table, "DocumentType")

        Dim row As DataRow = table.NewRow()
        ' A zero balance puts zero in both quantity columns.
        row("KmiaShra") = If(openingBalance > 0D, Math.Abs(openingBalance), 0D)
        row("KmiaPay") = If(openingBalance < 0D, Math.Abs(openingBalance), 0D)
        row("Melsavel") = openingBalance
        row("TreeName") = String.Empty
        row("DocumentTypeName") = "رصيد سابق"
        row("DocumentType") = 0L
        ' This fills non-nullable columns that have no default, so inserting the row does not
        ' raise a null-constraint error.
        PopulateRequiredColumns(row)
        table.Rows.InsertAt(row, 0)
    End Sub

    ''' <summary>
    ''' Rows are visited in the collection's order, not any view's sort order. Melsavel becomes
    ''' cumulative receipts minus issues; for example, rows (10,0), (0,3), (5,0) give 10, 7, 12.
    ''' </summary>
    Public Sub RecalculateRunningBalance(table As DataTable)
        If table Is Nothing Then
            Throw New ArgumentNullException(NameOf(table))
        End If

        EnsureColumn(table, "KmiaShra")
        EnsureColumn(table, "KmiaPay")
        EnsureColumn(table, "Melsavel")
        EnsureWritableColumn(table, "Melsavel")

        Dim totalReceipt As Decimal = 0D
        Dim totalSale As Decimal = 0D

        For Each row As DataRow In table.Rows
            totalReceipt += ToDecimal(row("KmiaShra"))
            totalSale += ToDecimal(row("KmiaPay"))
            row("Melsavel") = totalReceipt - totalSale
        Next
    End Sub

    ''' <summary>
    ''' The quantities are divided in place before the running balance is summed. Calling this twice
    ''' divides them twice.
    ''' </summary>
    Public Sub RecalculateRunningBalanceForUnit(table As DataTable, unitDivisor As Decimal)
        If table Is Nothing Then
            Throw New ArgumentNullException(NameOf(table))
        End If

        EnsureColumn(table, "KmiaShra")
        EnsureColumn(table, "KmiaPay")
        EnsureColumn(table, "Melsavel")
        EnsureWritableColumn(table, "Melsavel")
        EnsureWritableColumn(table, "KmiaShra")
        EnsureWritableColumn(table, "KmiaPay")

        ' A zero divisor is treated as 1, so the quantities stay unchanged rather than throwing.
        ' Example: a divisor of 12 turns a receipt of 24 into 2.
        Dim divisor As Decimal = If(unitDivisor = 0D, 1D, unitDivisor)
        Dim totalReceipt As Decimal = 0D
        Dim totalSale As Decimal = 0D

        For Each row As DataRow In table.Rows
            Dim receipt As Decimal = ToDecimal(row("KmiaShra")) / divisor
            Dim sale As Decimal = ToDecimal(row("KmiaPay")) / divisor

            row("KmiaShra") = receipt
            row("KmiaPay") = sale

            totalReceipt += receipt
            totalSale += sale
            row("Melsavel") = totalReceipt - totalSale
        Next
    End Sub

    Private Sub EnsureColumn(table As DataTable, columnName As String)
        If Not table.Columns.Contains(columnName) Then
            Throw New InvalidOperationException("العمود " & columnName & " غير موجود في بيانات حركة المخزون.")
        End If
    End Sub

    Private Sub EnsureWritableColumn(table As DataTable, columnName As String)
        ' This relies on EnsureColumn having run first, because a missing column would come back
        ' as Nothing here. ReadOnly is cleared only, never restored.
        Dim column As DataColumn = table.Columns(columnName)

        If column.ReadOnly Then
            column.ReadOnly = False
        End If
    End Sub

    Private Sub PopulateRequiredColumns(row As DataRow)
        For Each column As DataColumn In row.Table.Columns
            ' Nullable, auto-increment and already-filled columns are left alone. A column default
            ' is preferred over a type default.
            If column.AllowDBNull OrElse column.AutoIncrement OrElse row(column) IsNot DBNull.Value Then
                Continue For
            End If

            If column.DefaultValue IsNot Nothing AndAlso column.DefaultValue IsNot DBNull.Value Then
                row(column) = column.DefaultValue
                Continue For
            End If

            If column.DataType Is GetType(String) Then
                row(column) = String.Empty
            ElseIf column.DataType Is GetType(Byte()) Then
                row(column) = New Byte() {}
            ElseIf column.DataType.IsValueType Then
                row(column) = Activator.CreateInstance(column.DataType)
            Else
                ' A reference type other than String or Byte() needs a parameterless constructor,
                ' or Activator throws.
                row(column) = Activator.CreateInstance(column.DataType)
            End If
        Next
    End Sub

    Private Function ToDecimal(value As Object) As Decimal
        ' Nothing and DBNull both count as zero.
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0D
        End If

        If TypeOf value Is Decimal Then
            Return CDec(value)
        End If

        Dim result As Decimal
        ' Text is parsed with the current culture first and the invariant culture second. Anything
        ' unparsable by both counts as zero instead of failing.
        If Decimal.TryParse(Convert.ToString(value, Globalization.CultureInfo.CurrentCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, result) Then
            Return result
        End If

        If Decimal.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, result) Then
            Return result
        End If

        Return 0D
    End Function

End Module
