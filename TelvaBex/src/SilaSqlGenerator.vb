''' <summary>
''' Generate turns a SilaQueryPlan into one SQL string. It dispatches on the plan's domain, trimmed
''' and lower-cased, and then on its measure or action, to a static method of SilaSqlSelectBuilder
''' or SilaSqlAggregateBuilder. Each branch only assigns the query text. A shared check after the
''' Select rejects an empty result, so an unknown domain or a builder returning blank text ends in
''' NotSupportedException. The logging stage is marked before the null check, so a null plan is
''' still recorded under sql_generation.
''' </summary>
Public NotInheritable Class SilaSqlGenerator
    Private Sub New()
    End Sub

    Public Shared Function Generate(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        SilaAiRuntimeLogger.MarkStage(logContext, "sql_generation")
        Try
            If plan Is Nothing Then Throw New ArgumentNullException(NameOf(plan))

            Dim query As String = ""
            ' A null domain becomes an empty string and falls to Case Else instead of throwing; "
            ' Sales " still matches "sales".
            Select Case ((If(plan.Domain, "")).Trim.ToLowerInvariant)
                Case ("sales")
                    ' The profit report is tested first with a case-insensitive compare; the
                    ' sales_lines and detail tests below compare Measure and Action as stored,
                    ' without trimming.
                    If String.Equals(plan.Measure, "sales_invoice_profit_report", StringComparison.OrdinalIgnoreCase) Then
                        query = SilaSqlSelectBuilder.BuildSalesInvoiceProfitReport(plan, logContext)
                    Else
                        If plan.Measure = "sales_lines" OrElse plan.Action = "detail" Then
                            query = SilaSqlSelectBuilder.BuildSalesLines(plan)
                        Else
                            query = SilaSqlAggregateBuilder.BuildSales(plan, logContext)
                        End If
                    End If

                Case ("purchases")
                    ' Measure and action are not consulted here: every purchases plan goes to the
                    ' same aggregate builder.
                    query = SilaSqlAggregateBuilder.BuildPurchases(plan)

                Case "items", "inventory"
                    ' For example, Measure " Inventory_Value " becomes "inventory_value" and
                    ' reaches BuildInventoryValue; "inventory_value_report" is its own case, not a
                    ' prefix match.
                    Select Case ((If(plan.Measure, "")).Trim.ToLowerInvariant)

                        Case "least_sold_items", "most_sold_items", "unsold_items", "slow_moving_items", "stagnant_items", "overstock_slow_moving", "low_stock_items", "out_of_stock_items", "item_profitability"
                            query = SilaSqlSelectBuilder.BuildInventoryAnalytics(plan, logContext)
                        Case "inventory_value"
                            query = SilaSqlAggregateBuilder.BuildInventoryValue(plan, logContext)
                        Case "inventory_value_report"
                            query = SilaSqlSelectBuilder.BuildInventoryValueReport(plan, logContext)

                        Case "item_count"
                            query = SilaSqlAggregateBuilder.BuildItems(plan)
                        Case "item_movement"
                            query = SilaSqlSelectBuilder.BuildItemMovement(plan)

                        ' Any other measure, including null or empty, falls back to the item
                        ' master listing.
                        Case Else
                            query = SilaSqlSelectBuilder.BuildItemMaster(plan, logContext)

                    End Select

                Case ("accounts")
                    ' A statement is chosen by either statement measure name or by Action
                    ' "statement"; every other accounts plan goes to the aggregate builder.
                    If plan.Measure = "account_statement" OrElse plan.Measure = "account_statement_with_items" OrElse plan.Action = "statement" Then
                        query = SilaSqlSelectBuilder.BuildAccountStatement(plan, logContext)
                    Else
                        query = SilaSqlAggregateBuilder.BuildAccounts(plan, logContext)
                    End If

                Case ("journals")
                    Dim mJournal As String = (If(plan.Measure, "")).Trim.ToLowerInvariant
                    Select Case ((mJournal))
                        Case ("journal_movement_group_report")
                            query = SilaSqlSelectBuilder.BuildJournalMovementGroupReport(plan, logContext)
                        ' Every journals measure except the group report, including an empty one,
                        ' gets the movement report.
                        Case Else
                            query = SilaSqlSelectBuilder.BuildJournalMovementReport(plan, logContext)
                    End Select

                Case ("receipts")
                    Dim mReceipt As String = (If(plan.Measure, "")).Trim.ToLowerInvariant
                    Select Case ((mReceipt))
                        Case ("receipt_detail")
                            query = SilaSqlSelectBuilder.BuildReceiptDetail(plan, logContext)
                        Case ("receipt_detail_batch")
                            query = SilaSqlSelectBuilder.BuildReceiptDetailBatchIndex(plan, logContext)
                        Case Else
                            query = SilaSqlSelectBuilder.BuildReceiptsReport(plan, logContext)
                    End Select

                Case ("invoices")
                    Dim mInv As String = (If(plan.Measure, "")).Trim.ToLowerInvariant
                    Select Case ((mInv))
                        Case ("invoice_detail")
                            query = SilaSqlSelectBuilder.BuildInvoiceDetail(plan, logContext)
                        Case ("invoice_detail_batch")
                            query = SilaSqlSelectBuilder.BuildInvoiceDetailBatchIndex(plan, logContext)
                        Case Else
                            query = SilaSqlSelectBuilder.BuildInvoiceMovementReport(plan, logContext)
                    End Select

                ' Unknown domains leave query empty, so the check below raises the error.
                Case Else
            End Select

            ' Whitespace-only output counts as empty, so a builder returning blanks is treated as
            ' unsupported.
            If String.IsNullOrWhiteSpace(query) Then
                Throw New NotSupportedException("المجال أو المقياس المطلوب غير مدعوم بعد في المسار الجديد.")
            End If

            Return query
        Catch ex As Exception
            ' Throw without an operand rethrows the same exception with its original stack trace.
            Throw
        End Try
    End Function

End Class
