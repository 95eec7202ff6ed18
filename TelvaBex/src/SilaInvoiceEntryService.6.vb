' Turns an invoice approval context into balanced journal lines for TblQaid, writes one such line
' as a table row, and loads the TblSheet rows that describe invoice sheets. BuildApprovalQaidLines
' picks a set of accounts and sides from MainFormType and adds lines through AddQaidLine,
' AddQaidLineKeepZero and AddCardSplitLines, which round every amount to three decimals.
' RequireTree stops the build with the given message when a needed account id is not positive.
' ValidateQaidLines then rejects an empty list or one whose Ma and Da totals differ. The sheet
' loaders pass their results through SilaPermissionService, so a sheet the current context may not
' use is not returned.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInvoiceEntryService
    ''' <summary>
    ''' Each MainFormType branch checks its accounts first and then adds lines with Ma as the debit
    ''' side and Da as the credit side, as ValidateQaidLines sums them. Local amounts are the
    ''' currency amount times CurrSarf. A MainFormType that matches no branch yields an empty list.
    ''' </summary>
    Private Shared Function BuildApprovalQaidLines(ctx As SilaInvoiceApprovalContext) As List(Of SilaInvoiceQaidLine)
        Dim lines As New List(Of SilaInvoiceQaidLine)()
        Dim note As String = ctx.Note
        ' An empty note falls back to the sheet name plus the invoice number. The number is
        ' formatted with the invariant culture, so 1234 is written as 1234 with no group separator
        ' on any machine.
        If note = "" Then note = ctx.SheetName & " رقم: " & ctx.FatoraID.ToString(CultureInfo.InvariantCulture)
        ' Example: Total 100 with CurrSarf 3.75 gives totalLocal 375.000. Discount and net are
        ' converted the same way, each rounded on its own.
        Dim totalLocal As Decimal = Math.Round(ctx.Total * ctx.CurrSarf, 3)
        Dim discLocal As Decimal = Math.Round(ctx.Discount * ctx.CurrSarf, 3)
        Dim netLocal As Decimal = Math.Round(ctx.Net * ctx.CurrSarf, 3)
        ' Only discount lines use this note; all other lines use note.
        Dim discNote As String = "خصم من [ " & ctx.SheetName & " ] رقم: " & ctx.FatoraID.ToString(CultureInfo.InvariantCulture)

        ' Sale: the customer or the card split is debited Net, TreeID_TotalPay is credited Total,
        ' and the discount is debited. With Total 100, Discount 10 and Net 90 the debits are 90 +
        ' 10 against a credit of 100.
        If ctx.MainFormType = 1 Then
            RequireTree(ctx.AccountId, "حساب العميل غير محدد.")
            RequireTree(ctx.TreeID_TotalPay, "حساب إجمالي المبيعات غير مضبوط في إعدادات الدفتر.")
            ' The card split is used only when both a card account and a card amount are set;
            ' otherwise the whole Net goes to AccountId.
            If ctx.CardTreeID <> 0 AndAlso ctx.CardAmount <> 0 Then
                AddCardSplitLines(lines, ctx, True, note)
            Else
                AddQaidLine(lines, ctx.AccountId, netLocal, 0D, ctx.Net, 0D, note)
            End If
            AddQaidLine(lines, ctx.TreeID_TotalPay, 0D, totalLocal, 0D, ctx.Total, note)
            ' Only a positive discount is posted here, while the return branches also post a
            ' negative one.
            If ctx.Discount > 0D Then
                RequireTree(ctx.TreeID_AlKhasmAlMasmoh, "حساب الخصم المسموح غير مضبوط في إعدادات الدفتر.")
                AddQaidLine(lines, ctx.TreeID_AlKhasmAlMasmoh, discLocal, 0D, ctx.Discount, 0D, discNote)
            End If
            ' The cost entry is skipped for FatoraMasrof, when StopFatoraCostSale is set, when
            ' TreeJardType is not 1, or when there is no positive cost.
            If Not ctx.FatoraMasrof AndAlso Not ctx.StopFatoraCostSale AndAlso ctx.TreeJardType = 1 AndAlso ctx.CostTotalLocal > 0D Then
                RequireTree(ctx.TreeID_CostSale, "حساب تكلفة المبيعات غير مضبوط في إعدادات الدفتر.")
                ' A CurrSarf of zero or less is treated as 1 so the division cannot fail. Example:
                ' CostTotalLocal 375 with CurrSarf 3.75 gives 100.000.
                Dim costFgz As Decimal = Math.Round(ctx.CostTotalLocal / If(ctx.CurrSarf <= 0D, 1D, ctx.CurrSarf), 3)
                ' With more than one stock share, the cost debit is the sum of the share amounts,
                ' so it equals the per-store credits below. With one share or none, CostTotalLocal
                ' goes to StoreTreeID alone.
                If ctx.StockShares IsNot Nothing AndAlso ctx.StockShares.Count > 1 Then
                    Dim costLocal As Decimal = 0D
                    Dim costCurr As Decimal = 0D
                    For Each share In ctx.StockShares
                        costLocal += share.BaseAmount
                        costCurr += share.CurrAmount
                    Next
                    AddQaidLine(lines, ctx.TreeID_CostSale, costLocal, 0D, costCurr, 0D, note)
                Else
                    AddQaidLine(lines, ctx.TreeID_CostSale, ctx.CostTotalLocal, 0D, costFgz, 0D, note)
                End If
                ' Each share credits its own store account. A share whose TreeID is not positive
                ' stops the build.
                If ctx.StockShares IsNot Nothing AndAlso ctx.StockShares.Count > 1 Then
                    For Each share In ctx.StockShares
                        RequireTree(CInt(share.TreeID), "حساب المخزن غير مضبوط.")
                        AddQaidLine(lines, CInt(share.TreeID), 0D, share.BaseAmount, 0D, share.CurrAmount, note)
                    Next
                Else
                    RequireTree(ctx.StoreTreeID, "حساب المخزن غير مضبوط.")
                    AddQaidLine(lines, ctx.StoreTreeID, 0D, ctx.CostTotalLocal, 0D, costFgz, note)
                End If
            End If

        ElseIf ctx.MainFormType = 3 Then
            ' Sales return, the mirror of the sale branch: TreeID_MardodPay is debited Total, the
            ' discount is credited and the customer or the card split is credited Net. The cost
            ' entry, when posted, debits the stores and credits TreeID_CostSale.
            RequireTree(ctx.AccountId, "حساب العميل غير محدد.")
            RequireTree(ctx.TreeID_MardodPay, "حساب مردود المبيعات غير مضبوط في إعدادات الدفتر.")
            AddQaidLine(lines, ctx.TreeID_MardodPay, totalLocal, 0D, ctx.Total, 0D, note)
            If Not ctx.FatoraMasrof AndAlso Not ctx.StopFatoraCostSale AndAlso ctx.TreeJardType = 1 Then
                ' As in the sale branch, this is skipped when StopFatoraCostSale is set; otherwise
                ' it needs a configured cost account.
                Dim costTreeId As Integer = If(ctx.StopFatoraCostSale, 0, ctx.TreeID_CostSale)
                RequireTree(ctx.StoreTreeID, "حساب المخزن غير مضبوط.")
                RequireTree(costTreeId, "حساب تكلفة المبيعات غير مضبوط في إعدادات الدفتر.")
                Dim returnFgz As Decimal = Math.Round(ctx.CostTotalLocal / If(ctx.CurrSarf <= 0D, 1D, ctx.CurrSarf), 3)
                If ctx.StockShares IsNot Nothing AndAlso ctx.StockShares.Count > 1 Then
                    For Each share In ctx.StockShares
                        RequireTree(CInt(share.TreeID), "حساب المخزن غير مضبوط.")
                        ' KeepZero keeps a share line even when its amounts are zero, as long as
                        ' its TreeID is positive.
                        AddQaidLineKeepZero(lines, CInt(share.TreeID), share.BaseAmount, 0D, share.CurrAmount, 0D, note)
                    Next
                    If costTreeId <> 0 Then
                        Dim costLocal As Decimal = 0D
                        Dim costCurr As Decimal = 0D
                        For Each share In ctx.StockShares
                            costLocal += share.BaseAmount
                            costCurr += share.CurrAmount
                        Next
                        AddQaidLineKeepZero(lines, costTreeId, 0D, costLocal, 0D, costCurr, note)
                    End If
                Else
                    AddQaidLineKeepZero(lines, ctx.StoreTreeID, ctx.CostTotalLocal, 0D, returnFgz, 0D, note)
                    AddQaidLineKeepZero(lines, costTreeId, 0D, ctx.CostTotalLocal, 0D, returnFgz, note)
                End If
            End If
            ' Unlike the sale branch, any non-zero discount is posted, so a negative discount
            ' gives negative credit amounts.
            If ctx.Discount <> 0D Then
                RequireTree(ctx.TreeID_AlKhasmAlMasmoh, "حساب الخصم المسموح غير مضبوط في إعدادات الدفتر.")
                AddQaidLine(lines, ctx.TreeID_AlKhasmAlMasmoh, 0D, discLocal, 0D, ctx.Discount, discNote)
            End If
            ' False puts both card split lines on the credit side.
            If ctx.CardTreeID <> 0 AndAlso ctx.CardAmount <> 0 Then
                AddCardSplitLines(lines, ctx, False, note)
            Else
                AddQaidLine(lines, ctx.AccountId, 0D, netLocal, 0D, ctx.Net, note)
            End If

        ElseIf ctx.MainFormType = 2 Then
            ' Purchase: with TreeJardType 0, TreeID_TotalShra is debited Total; otherwise the
            ' store or its shares are debited. In both cases the discount and the supplier's Net
            ' are credited.
            RequireTree(ctx.AccountId, "حساب المورد غير محدد.")
            If ctx.TreeJardType = 0 Then
                RequireTree(ctx.TreeID_TotalShra, "حساب إجمالي المشتريات غير مضبوط في إعدادات الدفتر.")
                AddQaidLine(lines, ctx.TreeID_TotalShra, totalLocal, 0D, ctx.Total, 0D, note)
                If ctx.Discount > 0D Then
                    RequireTree(ctx.TreeID_AlKhasmAlMoktasab, "حساب الخصم المكتسب غير مضبوط في إعدادات الدفتر.")
                    AddQaidLine(lines, ctx.TreeID_AlKhasmAlMoktasab, 0D, discLocal, 0D, ctx.Discount, discNote)
                End If
                AddQaidLine(lines, ctx.AccountId, 0D, netLocal, 0D, ctx.Net, note)
            Else
                RequireTree(ctx.StoreTreeID, "حساب المخزن غير مضبوط.")
                ' With several shares the store debit is their sum, not totalLocal, so the entry
                ' balances only if the shares add up to the converted Total.
                If ctx.StockShares IsNot Nothing AndAlso ctx.StockShares.Count > 1 Then
                    For Each share In ctx.StockShares
                        RequireTree(CInt(share.TreeID), "حساب المخزن غير مضبوط.")
                        AddQaidLine(lines, CInt(share.TreeID), share.BaseAmount, 0D, share.CurrAmount, 0D, note)
                    Next
                Else
                    AddQaidLine(lines, ctx.StoreTreeID, totalLocal, 0D, ctx.Total, 0D, note)
                End If
                If ctx.Discount > 0D Then
                    RequireTree(ctx.TreeID_AlKhasmAlMoktasab1, "حساب الخصم المكتسب للمخزون غير مضبوط في إعدادات الدفتر.")
                    AddQaidLine(lines, ctx.TreeID_AlKhasmAlMoktasab1, 0D, discLocal, 0D, ctx.Discount, discNote)
                End If
                AddQaidLine(lines, ctx.AccountId, 0D, netLocal, 0D, ctx.Net, note)
            End If

        ElseIf ctx.MainFormType = 4 Then
            ' Purchase return, the reverse of the purchase: the supplier is debited Net and the
            ' discount is debited. Total is credited to TreeID_MardodShra or to the stores,
            ' depending on TreeJardType.
            RequireTree(ctx.AccountId, "حساب المورد غير محدد.")
            AddQaidLineKeepZero(lines, ctx.AccountId, netLocal, 0D, ctx.Net, 0D, note)
            If ctx.Discount <> 0D Then
                ' TreeJardType 0 uses TreeID_AlKhasmAlMoktasab; any other value uses
                ' TreeID_AlKhasmAlMoktasab1, the same account the purchase branch credits for that
                ' type.
                Dim discTreeId As Integer = If(ctx.TreeJardType = 0, ctx.TreeID_AlKhasmAlMoktasab, ctx.TreeID_AlKhasmAlMoktasab1)
                RequireTree(discTreeId, "حساب الخصم المكتسب غير مضبوط في إعدادات الدفتر.")
                AddQaidLine(lines, discTreeId, discLocal, 0D, ctx.Discount, 0D, discNote)
            End If
            If ctx.TreeJardType = 0 Then
                RequireTree(ctx.TreeID_MardodShra, "حساب مردود المشتريات غير مضبوط في إعدادات الدفتر.")
                AddQaidLineKeepZero(lines, ctx.TreeID_MardodShra, 0D, totalLocal, 0D, ctx.Total, note)
            Else
                RequireTree(ctx.StoreTreeID, "حساب المخزن غير مضبوط.")
                If ctx.StockShares IsNot Nothing AndAlso ctx.StockShares.Count > 1 Then
                    For Each share In ctx.StockShares
                        RequireTree(CInt(share.TreeID), "حساب المخزن غير مضبوط.")
                        AddQaidLineKeepZero(lines, CInt(share.TreeID), 0D, share.BaseAmount, 0D, share.CurrAmount, note)
                    Next
                Else
                    AddQaidLineKeepZero(lines, ctx.StoreTreeID, 0D, totalLocal, 0D, ctx.Total, note)
                End If
            End If

        ElseIf ctx.MainFormType = 6 OrElse
               ctx.MainFormType = 16 Then
            ' Types 6 and 16 share one layout whatever TreeJardType is: the stores are debited
            ' Total, any non-zero discount is credited to TreeID_AlKhasmAlMoktasab1, and the party
            ' is credited Net.
            RequireTree(ctx.AccountId, "حساب الطرف غير محدد.")
            RequireTree(ctx.StoreTreeID, "حساب المخزن غير مضبوط.")
            If ctx.StockShares IsNot Nothing AndAlso ctx.StockShares.Count > 1 Then
                For Each share In ctx.StockShares
                    RequireTree(CInt(share.TreeID), "حساب المخزن غير مضبوط.")
                    AddQaidLineKeepZero(lines, CInt(share.TreeID), share.BaseAmount, 0D, share.CurrAmount, 0D, note)
                Next
            Else
                AddQaidLineKeepZero(lines, ctx.StoreTreeID, totalLocal, 0D, ctx.Total, 0D, note)
            End If
            If ctx.Discount <> 0D Then
                RequireTree(ctx.TreeID_AlKhasmAlMoktasab1, "حساب الخصم المكتسب للمخزون غير مضبوط في إعدادات الدفتر.")
                AddQaidLine(lines, ctx.TreeID_AlKhasmAlMoktasab1, 0D, discLocal, 0D, ctx.Discount, discNote)
            End If
            AddQaidLineKeepZero(lines, ctx.AccountId, 0D, netLocal, 0D, ctx.Net, note)

        ElseIf ctx.MainFormType = 15 Then
            ' Type 15 reverses that layout: the party is debited Net, any non-zero discount is
            ' debited to TreeID_AlKhasmAlMasmoh, and the stores are credited Total.
            RequireTree(ctx.AccountId, "حساب الطرف غير محدد.")
            RequireTree(ctx.StoreTreeID, "حساب المخزن غير مضبوط.")
            AddQaidLineKeepZero(lines, ctx.AccountId, netLocal, 0D, ctx.Net, 0D, note)
            If ctx.Discount <> 0D Then
                RequireTree(ctx.TreeID_AlKhasmAlMasmoh, "حساب الخصم المسموح غير مضبوط في إعدادات الدفتر.")
                AddQaidLine(lines, ctx.TreeID_AlKhasmAlMasmoh, discLocal, 0D, ctx.Discount, 0D, discNote)
            End If
            If ctx.StockShares IsNot Nothing AndAlso ctx.StockShares.Count > 1 Then
                For Each share In ctx.StockShares
                    RequireTree(CInt(share.TreeID), "حساب المخزن غير مضبوط.")
                    AddQaidLineKeepZero(lines, CInt(share.TreeID), 0D, share.BaseAmount, 0D, share.CurrAmount, note)
                Next
            Else
                AddQaidLineKeepZero(lines, ctx.StoreTreeID, 0D, totalLocal, 0D, ctx.Total, note)
            End If

        ElseIf ctx.MainFormType = 10 Then
            ' Type 10 moves CostTotalLocal from FromStoreTreeID to ToStoreTreeID. Example: 375 at
            ' CurrSarf 3.75 debits the receiving store and credits the sending store 375 local and
            ' 100 currency each.
            RequireTree(ctx.ToStoreTreeID, "حساب مخزن الإدخال غير مضبوط.")
            RequireTree(ctx.FromStoreTreeID, "حساب مخزن الإخراج غير مضبوط.")
            Dim exchangeFgz As Decimal = Math.Round(ctx.CostTotalLocal / If(ctx.CurrSarf <= 0D, 1D, ctx.CurrSarf), 3)
            AddQaidLineKeepZero(lines, ctx.ToStoreTreeID, ctx.CostTotalLocal, 0D, exchangeFgz, 0D, note)
            AddQaidLineKeepZero(lines, ctx.FromStoreTreeID, 0D, ctx.CostTotalLocal, 0D, exchangeFgz, note)
        End If

        ' For an unmatched type this list is empty, which ValidateQaidLines rejects.
        Return lines
    End Function

    ''' <summary>
    ''' Silently drops a line whose account id is not positive, and drops a line whose four amounts
    ''' are all effectively zero. It rounds each amount to three decimals and cleans the note before
    ''' adding the line.
    ''' </summary>
    Private Shared Sub AddQaidLine(lines As List(Of SilaInvoiceQaidLine), treeId As Integer,
                                   ma As Decimal, da As Decimal, currMa As Decimal, currDa As Decimal, note As String)
        If treeId <= 0 Then Return
        ' Each amount must be under 0.0005 in absolute value for the line to be dropped, which is
        ' about where three-decimal rounding would give zero anyway.
        If Math.Abs(ma) < 0.0005D AndAlso
           Math.Abs(da) < 0.0005D AndAlso
           Math.Abs(currMa) < 0.0005D AndAlso
           Math.Abs(currDa) < 0.0005D Then Return
        lines.Add(New SilaInvoiceQaidLine() With {
            .TreeID = treeId, .Ma = Math.Round(ma, 3), .Da = Math.Round(da, 3),
            .CurrMa = Math.Round(currMa, 3), .CurrDa = Math.Round(currDa, 3), .Note = CleanNote(note)
        })
    End Sub

    ''' <summary>
    ''' Same as AddQaidLine but keeps a line whose amounts are all zero, so such an account still
    ''' gets its row. A non-positive account id is still skipped without error.
    ''' </summary>
    Private Shared Sub AddQaidLineKeepZero(lines As List(Of SilaInvoiceQaidLine), treeId As Integer,
                                           ma As Decimal, da As Decimal, currMa As Decimal, currDa As Decimal, note As String)
        If treeId <= 0 Then Return
        lines.Add(New SilaInvoiceQaidLine() With {
            .TreeID = treeId, .Ma = Math.Round(ma, 3), .Da = Math.Round(da, 3),
            .CurrMa = Math.Round(currMa, 3), .CurrDa = Math.Round(currDa, 3), .Note = CleanNote(note)
        })
    End Sub

    ''' <summary>
    ''' Splits Net between AccountId and CardTreeID on the side chosen by debit. Example: Net 500,
    ''' CardAmount 200 and CurrSarf 1 put 300 on AccountId and 200 on the card account, so their sum
    ''' still matches the single Net line this replaces.
    ''' </summary>
    Private Shared Sub AddCardSplitLines(lines As List(Of SilaInvoiceQaidLine), ctx As SilaInvoiceApprovalContext,
                                         debit As Boolean, note As String)
        RequireTree(ctx.AccountId, "حساب الخزينة غير محدد.")
        Dim mainCurrAmount As Decimal = ctx.Net - ctx.CardAmount
        Dim mainMa As Decimal = Math.Round(mainCurrAmount * ctx.CurrSarf, 3)
        Dim cardMa As Decimal = Math.Round(ctx.CardAmount * ctx.CurrSarf, 3)
        ' The main part is added with KeepZero, so AccountId keeps a zero line when the card
        ' covers all of Net. The card part is dropped when it is zero.
        AddQaidLineKeepZero(lines, ctx.AccountId,
                            If(debit, mainMa, 0D), If(debit, 0D, mainMa),
                            If(debit, mainCurrAmount, 0D), If(debit, 0D, mainCurrAmount), note)
        AddQaidLine(lines, ctx.CardTreeID,
                    If(debit, cardMa, 0D), If(debit, 0D, cardMa),
                    If(debit, ctx.CardAmount, 0D), If(debit, 0D, ctx.CardAmount), note)
    End Sub

    ''' <summary>
    ''' Throws on a missing or empty list, then compares total Ma with total Da. A gap up to 0.01 is
    ''' allowed, so 375.004 against 375.000 passes and 375.02 against 375.00 throws.
    ''' </summary>
    Private Shared Sub ValidateQaidLines(lines As List(Of SilaInvoiceQaidLine))
        If lines Is Nothing OrElse lines.Count = 0 Then Throw New Exception("لم يتم تكوين قيد مالي للفاتورة.")
        Dim debit As Decimal = 0D
        Dim credit As Decimal = 0D
        For Each line In lines
            debit += line.Ma
            credit += line.Da
        Next
        If Math.Abs(debit - credit) > 0.01D Then Throw New Exception("القيد المالي غير متوازن، تم إلغاء الاعتماد.")
    End Sub

    ''' <summary>
    ''' The adders skip a non-positive id without error, so this check is what turns a missing
    ''' account into an error instead of a line left out of the entry.
    ''' </summary>
    Private Shared Sub RequireTree(treeId As Integer, message As String)
        If treeId <= 0 Then Throw New Exception(message)
    End Sub

    Private Shared Sub InsertInvoiceQaidRow(con As SqlConnection, tx As SqlTransaction, qaidId As Integer,
                                            documentType As Integer, documentId As Integer, treeId As Integer,
                                            treeCostId As Integer, ma As Decimal, da As Decimal,
                                            currMa As Decimal, currDa As Decimal, currId As Integer,
                                            currSarf As Decimal, note As String)
        ' Keys are case-insensitive. GarmetraAmalID, GarmetraAmalHarakaType, DocumentWait and Del are always
        ' 0, and the note is written to both Note and RecNote.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"QaidID", qaidId}, {"DocumentType", documentType}, {"DocumentID", documentId},
            {"TreeID", treeId}, {"TreeCostID", treeCostId}, {"GarmetraAmalID", 0},
            {"GarmetraAmalHarakaType", 0}, {"ma", ma}, {"da", da},
            {"Currma", currMa}, {"Currda", currDa}, {"CurrID", currId},
            {"CurrSarf", currSarf}, {"DocumentWait", 0},
            {"Note", note}, {"RecNote", note}, {"Del", 0}
        }
        ' The row goes to TblQaid through InsertRow, using the connection and transaction passed
        ' in.
        InsertRow(con, tx, "TblQaid", values, "")
    End Sub

    ''' <summary>
    ''' Reads at most 20 non-deleted sheets of one DocumentType, treating a NULL Del as not deleted.
    ''' The permission filter runs after the TOP limit, so fewer than 20 rows may remain even when
    ''' more sheets exist.
    ''' </summary>
    Private Shared Function LoadSheetsByMainFormType(mainFormType As Integer, logContext As SilaAiLogContext) As DataTable
        Return SilaPermissionService.FilterSheetRows(
            SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 20" & vbCrLf &
                "  SheetID," & vbCrLf &
                "  SheetName," & vbCrLf &
                "  DocumentType," & vbCrLf &
                "  TblNoName," & vbCrLf &
                "  FatoraStoreID," & vbCrLf &
                "  FatoraCurrID," & vbCrLf &
                "  FatoraSarType," & vbCrLf &
                "  FatoraTreeCostID," & vbCrLf &
                "  SkipSetItemOrHesabMelsavel" & vbCrLf &
                "FROM TblSheet" & vbCrLf &
                "WHERE ISNULL(Del, 0) <> 1" & vbCrLf &
                "  AND DocumentType = @document_type" & vbCrLf &
                "ORDER BY SheetID",
                New SqlParameter() {New SqlParameter("@document_type", SqlDbType.Int) With {.Value = mainFormType}},
                logContext), logContext)
    End Function

    ''' <summary>
    ''' Same columns and Del rule as the single-type query, over the listed document types, capped
    ''' at 50. Rows are ordered by the display-order expression for DocumentType, then by SheetID.
    ''' </summary>
    Private Shared Function LoadSupportedInvoiceSheets(logContext As SilaAiLogContext) As DataTable
        Return SilaPermissionService.FilterSheetRows(
            SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 50" & vbCrLf &
                "  SheetID," & vbCrLf &
                "  SheetName," & vbCrLf &
                "  DocumentType," & vbCrLf &
                "  TblNoName," & vbCrLf &
                "  FatoraStoreID," & vbCrLf &
                "  FatoraCurrID," & vbCrLf &
                "  FatoraSarType," & vbCrLf &
                "  FatoraTreeCostID," & vbCrLf &
                "  SkipSetItemOrHesabMelsavel" & vbCrLf &
                "FROM TblSheet" & vbCrLf &
                "WHERE ISNULL(Del, 0) <> 1" & vbCrLf &
                "  AND DocumentType IN (1, 2, 3, 4, 5, 6, 10, 13, 14, 15, 16, 17, 18)" & vbCrLf &
                "ORDER BY " & SilaDocumentTypeNames.DisplayOrderSql("DocumentType") & ", SheetID",
                New SqlParameter() {},
                logContext), logContext)
    End Function

    ''' <summary>
    ''' Maps a document kind to its types. One type uses the single-type query, none falls back to
    ''' all supported sheets, and several are queried together after cleaning the list.
    ''' </summary>
    Private Shared Function LoadSheetsByDocumentKind(documentKind As String, logContext As SilaAiLogContext) As DataTable
        Dim documentTypes As List(Of Integer) = SilaBusinessRules.GetInvoiceDocumentTypesForKind(documentKind)
        If documentTypes.Count = 1 Then Return LoadSheetsByMainFormType(documentTypes(0), logContext)
        If documentTypes.Count = 0 Then Return LoadSupportedInvoiceSheets(logContext)

        Dim unique As New List(Of Integer)()
        For Each documentType In documentTypes
            ' Duplicates and non-positive values are removed in order, so 2, 2, 0, 4 becomes 2, 4.
            ' If nothing is left, the supported-sheet list is used.
            If documentType > 0 AndAlso Not unique.Contains(documentType) Then unique.Add(documentType)
        Next
        If unique.Count = 0 Then Return LoadSupportedInvoiceSheets(logContext)
        ' The IN list is joined from the cleaned integer list, so the query needs no parameters.
        Return SilaPermissionService.FilterSheetRows(
            SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 50" & vbCrLf &
                "  SheetID," & vbCrLf &
                "  SheetName," & vbCrLf &
                "  DocumentType," & vbCrLf &
                "  TblNoName," & vbCrLf &
                "  FatoraStoreID," & vbCrLf &
                "  FatoraCurrID," & vbCrLf &
                "  FatoraSarType," & vbCrLf &
                "  FatoraTreeCostID," & vbCrLf &
                "  SkipSetItemOrHesabMelsavel" & vbCrLf &
                "FROM TblSheet" & vbCrLf &
                "WHERE ISNULL(Del, 0) <> 1" & vbCrLf &
                "  AND DocumentType IN (" & String.Join(",", unique.ToArray()) & ")" & vbCrLf &
                "ORDER BY " & SilaDocumentTypeNames.DisplayOrderSql("DocumentType") & ", SheetID",
                New SqlParameter() {},
                logContext), logContext)
    End Function

    ''' <summary>
    ''' Same query as LoadSupportedInvoiceSheets except for a cap of 20 rows.
    ''' </summary>
    Private Shared Function LoadApprovalInvoiceSheets(logContext As SilaAiLogContext) As DataTable
        Return SilaPermissionService.FilterSheetRows(
            SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 20" & vbCrLf &
                "  SheetID," & vbCrLf &
                "  SheetName," & vbCrLf &
                "  DocumentType," & vbCrLf &
                "  TblNoName," & vbCrLf &
                "  FatoraStoreID," & vbCrLf &
                "  FatoraCurrID," & vbCrLf &
                "  FatoraSarType," & vbCrLf &
                "  FatoraTreeCostID," & vbCrLf &
                "  SkipSetItemOrHesabMelsavel" & vbCrLf &
                "FROM TblSheet" & vbCrLf &
                "WHERE ISNULL(Del, 0) <> 1" & vbCrLf &
                "  AND DocumentType IN (1, 2, 3, 4, 5, 6, 10, 13, 14, 15, 16, 17, 18)" & vbCrLf &
                "ORDER BY " & SilaDocumentTypeNames.DisplayOrderSql("DocumentType") & ", SheetID",
                New SqlParameter() {},
                logContext), logContext)
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing or deleted sheet, or for one the current context may not use;
    ''' otherwise it returns the sheet info.
    ''' </summary>
    Private Shared Function LoadInvoiceSheetById(sheetId As Integer, logContext As SilaAiLogContext) As SilaInvoiceSheetInfo
        Dim table As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1" & vbCrLf &
            "  SheetID," & vbCrLf &
            "  SheetName," & vbCrLf &
            "  DocumentType," & vbCrLf &
            "  TblNoName," & vbCrLf &
            "  FatoraStoreID," & vbCrLf &
            "  FatoraCurrID," & vbCrLf &
            "  FatoraSarType," & vbCrLf &
            "  FatoraTreeCostID," & vbCrLf &
            "  SkipSetItemOrHesabMelsavel" & vbCrLf &
            "FROM TblSheet" & vbCrLf &
            "WHERE ISNULL(Del, 0) <> 1" & vbCrLf &
            "  AND SheetID = @id",
            New SqlParameter() {New SqlParameter("@id", SqlDbType.Int) With {.Value = sheetId}},
            logContext)
        ' With TOP 1 the query cannot return more than one row, so this rejects only the no-row
        ' case.
        If table.Rows.Count <> 1 Then Return Nothing
        ' The permission check runs only after the row is found, and a refused sheet is reported
        ' the same way as a missing one.
        If Not SilaPermissionService.CanUseSheetForCurrentContext(sheetId, logContext) Then Return Nothing
        Return BuildSheetInfo(table.Rows(0))
    End Function

    ''' <summary>
    ''' Name fields are trimmed, and the Fatora columns are read through ReadInt.
    ''' SkipSetItemOrHesabMelsavel is true when the sheet's column is 1 or when the program-wide
    ''' check says so.
    ''' </summary>
    Private Shared Function BuildSheetInfo(row As DataRow) As SilaInvoiceSheetInfo
        Return New SilaInvoiceSheetInfo() With {
            .SheetId = ToInt(row("SheetID")),
            .SheetName = Convert.ToString(row("SheetName")).Trim(),
            .MainFormType = ToInt(row("DocumentType")),
            .TblNoName = Convert.ToString(row("TblNoName")).Trim(),
            .DefaultStoreId = ReadInt(row, "FatoraStoreID"),
            .DefaultCurrId = ReadInt(row, "FatoraCurrID"),
            .DefaultSarType = ReadInt(row, "FatoraSarType"),
            .DefaultTreeCostId = ReadInt(row, "FatoraTreeCostID"),
            .SkipSetItemOrHesabMelsavel = ReadInt(row, "SkipSetItemOrHesabMelsavel") = 1 OrElse
                                       IsProgramSkipSetItemOrHesabMelsavel()
        }
    End Function

    Private Shared Function PickExactSheetForText(sheets As DataTable, userText As String, defaultName As String) As DataRow
        ' With one sheet or none there is nothing to choose between, so no row is picked.
        If sheets Is Nothing OrElse sheets.Rows.Count <= 1 Then Return Nothing
        Dim bestRow As DataRow = Nothing
        Dim bestScore As Decimal = 0D
        Dim secondScore As Decimal = 0D
        For Each row As DataRow In sheets.Rows
            Dim code As Integer = 0
            Dim score As Decimal = ScoreSpecificSheetForText(userText, Convert.ToString(row("SheetName")), code)
            ' A score equal to the current best only raises secondScore, so a tie leaves a gap of
            ' zero and no row is picked.
            If score > bestScore Then
                secondScore = bestScore
                bestScore = score
                bestRow = row
            ElseIf score > secondScore Then
                secondScore = score
            End If
        Next
        ' The best row needs a score of at least 0.9 and a lead of at least 0.05 over the
        ' runner-up. For example, 0.95 against 0.92 is a gap of 0.03, so Nothing is returned.
        If bestRow IsNot Nothing AndAlso bestScore >= 0.9D AndAlso (bestScore - secondScore) >= 0.05D Then Return bestRow
        Return Nothing
    End Function
End Class
