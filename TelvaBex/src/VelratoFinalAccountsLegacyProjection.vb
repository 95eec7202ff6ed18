''' <summary>
''' Turns the DataTables read for a final-accounts run into one DataSet of two-sided report tables:
''' trading, profit and loss, balance sheet, an optional operating table, and a combined income
''' table. Build drives everything. Each section loops over source rows, puts positive TreeMelsavel
''' balances on the Ma (debit) side and negative ones on the Da (credit) side, then appends a
''' balancing row. Results feed forward: the trading gross figure is carried into profit and loss,
''' and the income table copies the sorted trading and profit-and-loss tables. Every row holds five
''' display strings plus two Decimal __Number_ columns set through AddFinalNumberRow.
''' </summary>
Friend NotInheritable Class VelratoFinalAccountsLegacyProjection

    ''' <summary>
    ''' A private constructor with only shared members means the class cannot be instantiated from
    ''' outside.
    ''' </summary>
    Private Sub New()
    End Sub

    #Region "Core"

    ''' <summary>
    ''' Returns the named column of the first row of the table stored under kind, as text. The
    ''' result is an empty string when kind is absent, the table has no rows, the column is missing
    ''' or the cell is Nothing or DBNull. This lets callers apply a default: an absent
    ''' OpeningInventoryName read gives "" and Build falls back to its fixed label. Rows after the
    ''' first are ignored.
    ''' </summary>
    Private Shared Function Value(rows As Dictionary(Of SilaFinalAccountsRead, DataTable), kind As SilaFinalAccountsRead, field As String) As String
        Dim table As DataTable = Nothing
        If Not rows.TryGetValue(kind, table) OrElse table.Rows.Count = 0 OrElse Not table.Columns.Contains(field) Then Return ""
        Dim raw As Object = table.Rows(0)(field)
        Return If(raw Is Nothing OrElse Convert.IsDBNull(raw), "", raw.ToString)
    End Function

    ''' <summary>
    ''' Appends the two Decimal columns after the existing ones. Build always calls this after
    ''' adding the five String columns, so these columns sit at ordinals 5 and 6. The positional
    ''' nativeCells array in AddFinalNumberRow therefore fills only the text columns.
    ''' </summary>
    Private Shared Sub AddFinalNumberColumns(table As DataTable, prefix As String)
        table.Columns.Add("__Number_" & prefix & "Ma", GetType(Decimal))
        table.Columns.Add("__Number_" & prefix & "Da", GetType(Decimal))
    End Sub

    ''' <summary>
    ''' nativeCells fill the leading columns by position, and any column it does not reach starts as
    ''' DBNull. The numeric Ma and Da cells are then set from debit and credit. Passing DBNull.Value
    ''' for one side leaves that side's number null, which marks the row as debit-only or
    ''' credit-only.
    ''' </summary>
    Private Shared Sub AddFinalNumberRow(table As DataTable, prefix As String, nativeCells As Object(), debit As Object, credit As Object)
        Dim row As DataRow = table.Rows.Add(nativeCells)
        AssignFinalNumber(row, "__Number_" & prefix & "Ma", debit)
        AssignFinalNumber(row, "__Number_" & prefix & "Da", credit)
    End Sub

    ''' <summary>
    ''' Writes raw only when it is a numeric primitive, converting it with the invariant culture.
    ''' Nothing and DBNull leave the cell null. Any other type, such as a formatted string, is not
    ''' parsed: a trace warning naming the field is logged and the cell stays null, so the text
    ''' column can show an amount the numeric column lacks.
    ''' </summary>
    Private Shared Sub AssignFinalNumber(row As DataRow, field As String, raw As Object)
        If raw Is Nothing OrElse Convert.IsDBNull(raw) Then Return
        Select Case Type.GetTypeCode(raw.GetType)
            Case TypeCode.Byte, TypeCode.Decimal, TypeCode.Double, TypeCode.Int16, TypeCode.Int32,
                 TypeCode.Int64, TypeCode.SByte, TypeCode.Single, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                row(field) = Convert.ToDecimal(raw, Globalization.CultureInfo.InvariantCulture)
            Case Else
                Trace.TraceWarning("FinalReportRawNumericRequired:" & field)
        End Select
    End Sub

    ''' <summary>
    ''' Sections run in a fixed order because later ones use earlier results. Trading totals give
    ''' the gross figure, profit and loss gives inv, the balance sheet gives sumArbahCurrent, and
    ''' the income table copies the sorted trading and profit-and-loss tables. The Trading and
    ''' OperatingMovement tables in rows are changed in place. Direct indexing of rows throws
    ''' KeyNotFoundException if a needed key is absent.
    ''' </summary>
    Friend Shared Function Build(scope As SilaFinalAccountsScope, rows As Dictionary(Of SilaFinalAccountsRead, DataTable), _OBJ As SilaDataAccess) As SilaFinalAccountsResult
        Dim Ds As New DataSet
        Dim accountSettings As DataRow = scope.AccountSettings
        Dim ChartType = scope.ChartType
        ' InventoryMode 0 is the only mode that brings inventory into the report. Otherwise both
        ' inventory values stay at zero and no inventory rows are added.
        Dim includeInventory As Boolean = scope.InventoryMode = 0
        Dim includeTradingFilter As Boolean = scope.HasTradingFilter
        Dim endGoodInv As Object = _OBJ.ToDec(0, "n3")
        Dim openGoodInv As Object = _OBJ.ToDec(0, "n3")
        If includeInventory Then
            endGoodInv = _OBJ.ToDec(Value(rows, SilaFinalAccountsRead.ClosingInventory, "Almakhzon"), "n3")
            ' With a trading filter the opening figure comes from the Almakhzon column; without
            ' one it comes from ItemMelsavel.
            Dim openingField = If(includeTradingFilter, "Almakhzon", "ItemMelsavel")
            openGoodInv = _OBJ.ToDec(Value(rows, SilaFinalAccountsRead.OpeningInventory, openingField), "n3")
            ' When a booked opening figure was read, it is added to the opening value; if it is
            ' zero, the documents figure is added instead. Example: opening 100, booked 0, docs 40
            ' gives 140; booked 25 gives 125 whatever docs holds.
            If rows.ContainsKey(SilaFinalAccountsRead.OpeningInventoryBooked) Then
                Dim openingBooked = _OBJ.ToDec(Value(rows, SilaFinalAccountsRead.OpeningInventoryBooked, "Almakhzon"), "n3")
                Dim openingDocs = _OBJ.ToDec(Value(rows, SilaFinalAccountsRead.OpeningInventoryDocs, "Almakhzon"), "n3")
                openGoodInv = _OBJ.ToDec(_OBJ.ToDec(openGoodInv, Nothing) + If(_OBJ.ToDec(openingBooked, Nothing) <> 0, _OBJ.ToDec(openingBooked, Nothing), _OBJ.ToDec(openingDocs, Nothing)), "n3")
            End If
            ' As a last fallback under a trading filter, an opening value that is still zero is
            ' replaced by the journal's ma column.
            If includeTradingFilter AndAlso openGoodInv = 0 Then openGoodInv = _OBJ.ToDec(Value(rows, SilaFinalAccountsRead.OpeningInventoryJournal, "ma"), "n3")
        End If
        ' Rows added below go into the caller's Trading table itself, so they are included in the
        ' loop that follows.
        Dim tMotajara As DataTable = rows(SilaFinalAccountsRead.Trading)
        ' At most one opening-inventory row is added. This branch needs no trading filter and
        ' ChartType 1, while the next needs a trading filter. Its three values fill the table's
        ' first three columns by position.
        If Not includeTradingFilter AndAlso ChartType = 1 And includeInventory Then
            tMotajara.Rows.Add(0, "مخزون أول المدة", _OBJ.ToDec(openGoodInv, "n3"))
        End If

        If includeTradingFilter Then
            If includeInventory Then
                ' The account name read for opening inventory is used when present, and an empty
                ' result falls back to the fixed label. The id comes from the TreeID_MakhzonFirst
                ' setting.
                Dim openingInventoryName = Value(rows, SilaFinalAccountsRead.OpeningInventoryName, "TreeName")
                If openingInventoryName = "" Then openingInventoryName = "مخزون أول المدة"
                tMotajara.Rows.Add(accountSettings("TreeID_MakhzonFirst"), openingInventoryName, _OBJ.ToDec(openGoodInv, "n3"))
            End If
        End If

        ' The five String columns hold, in order, the id, Ma amount, Ma label, Da amount and Da
        ' label, matching the positional arrays passed to AddFinalNumberRow.
        Dim dtMotajara As New DataTable("MotajaraDt")
        dtMotajara.Columns.Add("MotajaraTreeID", GetType(String))
        dtMotajara.Columns.Add("MotajaraMa", GetType(String))
        dtMotajara.Columns.Add("MotajaraMaAlbayan", GetType(String))
        dtMotajara.Columns.Add("MotajaraDa", GetType(String))
        dtMotajara.Columns.Add("MotajaraDaAlbayan", GetType(String))
        AddFinalNumberColumns(dtMotajara, "Motajara")

        Dim TotalMa As Decimal = 0
        Dim TotalDa As Decimal = 0

        For i As Integer = 0 To tMotajara.Rows.Count - 1
            Dim row = tMotajara.Rows(i)

            If IsDBNull(row("TreeMelsavel")) Then row("TreeMelsavel") = 0
            ' Sign decides the side. A positive TreeMelsavel is shown as a debit, a negative one
            ' as a credit in absolute value, and a zero balance produces no row. Null balances
            ' are written back into the source table as 0.
            If (row("TreeMelsavel") < 0) Then
                TotalDa += Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing))
                AddFinalNumberRow(dtMotajara, "Motajara", {row("TreeID"), "", "", _OBJ.ToDec(Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), "n3"), row("TreeName")}, DBNull.Value, Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)))
            ElseIf (row("TreeMelsavel") > 0) Then
                TotalMa += Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing))
                AddFinalNumberRow(dtMotajara, "Motajara", {row("TreeID"), _OBJ.ToDec(Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), "n3"), row("TreeName"), "", ""}, Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), DBNull.Value)
            End If

        Next

        ' Closing inventory goes on the Da side under the fixed id 999999999. It is added to
        ' TotalDa, so it feeds the gross figure.
        If includeInventory Then AddFinalNumberRow(dtMotajara, "Motajara", {999999999, "", "", _OBJ.ToDec(endGoodInv, "n3"), "مخزون أخر المدة"}, DBNull.Value, _OBJ.ToDec(endGoodInv, Nothing)) : TotalDa += endGoodInv

        ' The sort is on String columns, so it is textual. Ma-side rows have an empty MotajaraDa
        ' and come first, and amounts compare as text, not by value. ToTable returns a new table,
        ' which replaces the reference.
        dtMotajara.DefaultView.Sort = "MotajaraDa ASC, MotajaraMa ASC"
        dtMotajara = dtMotajara.DefaultView.ToTable
        ' The gross figure is credits minus debits. Example: Da rows of 400 plus closing inventory
        ' of 100 give 500, and Ma rows of 300 leave a sumMotajara of 200.
        Dim sumMotajara As Decimal = TotalDa - TotalMa

        Dim motagmalDakhl As Object = _OBJ.ToDec((TotalDa - TotalMa), "n3")
        ' This row is added after sorting, so it stays last. It sits on the Ma side with the fixed
        ' id 88888888, which the income table uses to leave it out. Its numeric cell takes the
        ' Decimal difference directly, while the text cell takes ToDec with "n3".
        AddFinalNumberRow(dtMotajara, "Motajara", {88888888, motagmalDakhl, "مجمل الدخل", "", ""}, TotalDa - TotalMa, DBNull.Value)

        TotalMa += motagmalDakhl
        Ds.Tables.Add(dtMotajara)

        Dim tarbah As DataTable = rows(SilaFinalAccountsRead.ProfitAndLoss)
        Dim dtArbah As New DataTable("ArbahDt")
        dtArbah.Columns.Add("ArbahTreeID", GetType(String))
        dtArbah.Columns.Add("ArbahMa", GetType(String))
        dtArbah.Columns.Add("ArbahMaAlbayan", GetType(String))
        dtArbah.Columns.Add("ArbahDa", GetType(String))
        dtArbah.Columns.Add("ArbahDaAlbayan", GetType(String))
        AddFinalNumberColumns(dtArbah, "Arbah")

        Dim TotalMa2 As Decimal = 0
        Dim TotalDa2 As Decimal = 0

        For i As Integer = 0 To tarbah.Rows.Count - 1
            Dim row = tarbah.Rows(i)

            If IsDBNull(row("TreeMelsavel")) Then row("TreeMelsavel") = 0
            If (row("TreeMelsavel") < 0) Then
                TotalDa2 += Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing))
                AddFinalNumberRow(dtArbah, "Arbah", {row("TreeID"), "", "", _OBJ.ToDec(Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), "n3"), row("TreeName")}, DBNull.Value, Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)))
            ElseIf (row("TreeMelsavel") > 0) Then
                TotalMa2 += Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing))
                AddFinalNumberRow(dtArbah, "Arbah", {row("TreeID"), _OBJ.ToDec(Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), "n3"), row("TreeName"), "", ""}, Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), DBNull.Value)
            End If
        Next

        ' The gross figure is carried in on the Da side under the same id 88888888, with
        ' sumMotajara as its number. Unlike the trading table, the row is added before sorting, so
        ' it takes its sorted place among the other rows.
        AddFinalNumberRow(dtArbah, "Arbah", {88888888, "", "", motagmalDakhl, "مجمل الدخل"}, DBNull.Value, sumMotajara)

        TotalDa2 += motagmalDakhl

        dtArbah.DefaultView.Sort = "ArbahDa ASC, ArbahMa ASC"
        dtArbah = dtArbah.DefaultView.ToTable
        Dim sumArbah As Object = _OBJ.ToDec(0, "n3")

        ' inv is Da minus Ma over the profit-and-loss rows, including the carried gross figure,
        ' and is returned in the result. sumArbah holds the opposite sign.
        Dim inv As Decimal = TotalDa2 - TotalMa2
        sumArbah = _OBJ.ToDec(TotalMa2 - TotalDa2, "n3")

        ' The balancing row goes on the side that is short. Example: Ma 150 and Da 260 give a
        ' sumArbah of -110, so a 110 row is added on the Ma side. Ma 300 and Da 260 give 40 on the
        ' Da side. A zero difference falls to Else and adds a zero Da row.
        If sumArbah < 0 Then
            AddFinalNumberRow(dtArbah, "Arbah", {0, _OBJ.ToDec(Math.Abs(_OBJ.ToDec(sumArbah, Nothing)), "n3"), "صافي الدخل", "", ""}, Math.Abs(TotalMa2 - TotalDa2), DBNull.Value)
            TotalMa2 += sumArbah
        Else
            AddFinalNumberRow(dtArbah, "Arbah", {0, "", "", _OBJ.ToDec(Math.Abs(_OBJ.ToDec(sumArbah, Nothing)), "n3"), "صافي الخسارة"}, DBNull.Value, Math.Abs(TotalMa2 - TotalDa2))
            TotalDa2 += sumArbah
        End If
        Ds.Tables.Add(dtArbah)

        Dim tMezania As DataTable = rows(SilaFinalAccountsRead.BalanceSheet)
        Dim dtMezania As New DataTable("MezaniaDt")
        dtMezania.Columns.Add("MezaniaTreeID", GetType(String))
        dtMezania.Columns.Add("MezaniaMa", GetType(String))
        dtMezania.Columns.Add("MezaniaMaAlbayan", GetType(String))
        dtMezania.Columns.Add("MezaniaDa", GetType(String))
        dtMezania.Columns.Add("MezaniaDaAlbayan", GetType(String))
        AddFinalNumberColumns(dtMezania, "Mezania")

        Dim modarateMa As Decimal = 0
        Dim modarateDa As Decimal = 0

        ' Balance-sheet rows take their id and name from TreeID_3 and TreeName_3 instead of TreeID
        ' and TreeName.
        For i As Integer = 0 To tMezania.Rows.Count - 1
            Dim row = tMezania.Rows(i)

            If IsDBNull(row("TreeMelsavel")) Then row("TreeMelsavel") = 0
            If (row("TreeMelsavel") < 0) Then
                modarateDa += Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing))
                AddFinalNumberRow(dtMezania, "Mezania", {row("TreeID_3"), "", "", _OBJ.ToDec(Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), "n3"), row("TreeName_3")}, DBNull.Value, Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)))
            ElseIf (row("TreeMelsavel") > 0) Then
                modarateMa += Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing))
                AddFinalNumberRow(dtMezania, "Mezania", {row("TreeID_3"), _OBJ.ToDec(Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), "n3"), row("TreeName_3"), "", ""}, Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), DBNull.Value)
            End If
        Next

        ' Here closing inventory goes on the Ma side, opposite to its Da placement in the trading
        ' table, and is counted into modarateMa.
        If includeInventory Then
            AddFinalNumberRow(dtMezania, "Mezania", {999999999, _OBJ.ToDec(endGoodInv, "n3"), "مخزون أخر المدة", "", ""}, _OBJ.ToDec(endGoodInv, Nothing), DBNull.Value)
            modarateMa += endGoodInv
        End If
        Dim stashgeel As Object
        Dim tashgeelTahtAltashgel As Object
        ' The OperatingBalance figure is added on the Ma side whatever its sign, under the
        ' TreeID_TahtAltashgelCost setting, and counted into modarateMa.
        If scope.IncludeOperating Then
            stashgeel = _OBJ.ToDec(Value(rows, SilaFinalAccountsRead.OperatingBalance, "TreeMelsavel"), Nothing)

            tashgeelTahtAltashgel = _OBJ.ToDec(stashgeel, "n3")
            AddFinalNumberRow(dtMezania, "Mezania", {accountSettings("TreeID_TahtAltashgelCost"), tashgeelTahtAltashgel, "إنتاج تحت التشغيل أخر المدة", "", ""}, stashgeel, DBNull.Value)
            modarateMa += stashgeel
        End If

        dtMezania.DefaultView.Sort = "MezaniaDa ASC, MezaniaMa ASC"
        dtMezania = dtMezania.DefaultView.ToTable

        ' sumArbahCurrent, which is Ma minus Da before the balancing row, goes into the result.
        ' sumArbah is then reused with the opposite sign to pick the side.
        Dim sumArbahCurrent As Decimal = modarateMa - modarateDa
        sumArbah = modarateDa - modarateMa

        ' Example: Ma 1000 and Da 1200 give a sumArbah of 200, so a 200 Ma row is added. Ma 1300
        ' and Da 1200 give -100 and a 100 Da row. Zero falls to Else. The row is added after
        ' sorting, so it stays last.
        If sumArbah > 0 Then
            AddFinalNumberRow(dtMezania, "Mezania", {0, _OBJ.ToDec(sumArbah, "n3"), "صافي الخسارة", "", ""}, modarateDa - modarateMa, DBNull.Value)
            modarateMa += sumArbah
        Else
            AddFinalNumberRow(dtMezania, "Mezania", {0, "", "", _OBJ.ToDec(sumArbah * -1, "n3"), "صافي أرباح العام"}, DBNull.Value, (modarateDa - modarateMa) * -1)
            modarateDa += sumArbah
        End If

        Ds.Tables.Add(dtMezania)

        If scope.IncludeOperating Then
            Dim tashgeelMovementTable As DataTable = rows(SilaFinalAccountsRead.OperatingMovement)

            Dim costOpeningProductStart As Double = _OBJ.ToDec(Value(rows, SilaFinalAccountsRead.OperatingOpening, "TreeMelsavel"), Nothing)

            Dim dtTashgeel As New DataTable("TashgeelDt")
            dtTashgeel.Columns.Add("TashgeelTreeID", GetType(String))
            dtTashgeel.Columns.Add("TashgeelMa", GetType(String))
            dtTashgeel.Columns.Add("TashgeelMaAlbayan", GetType(String))
            dtTashgeel.Columns.Add("TashgeelDa", GetType(String))
            dtTashgeel.Columns.Add("TashgeelDaAlbayan", GetType(String))
            AddFinalNumberColumns(dtTashgeel, "Tashgeel")

            ' The opening row is appended to the source movement table with type 3 only when
            ' nonzero. Its empty name is replaced by the relabeling in the loop.
            If costOpeningProductStart <> 0 Then tashgeelMovementTable.Rows.Add({accountSettings("TreeID_TahtAltashgelCost"), "", 3, costOpeningProductStart})

            Dim costCurrentProductOperate = _OBJ.ToDec(Value(rows, SilaFinalAccountsRead.OperatingCurrent, "TreeMelsavel"), Nothing)

            ' The current figure is negated, so a positive closing balance lands on the Da side.
            ' Type -1 matches no relabel case, so this row keeps the label given here.
            tashgeelMovementTable.Rows.Add({accountSettings("TreeID_TahtAltashgelCost"), "إنتاج تحت التشغيل أخر المدة", -1, costCurrentProductOperate * -1})

            Dim totalTashgeel As Decimal = 0
            Dim totalAlgazaDa As Decimal = 0

            For i = 0 To tashgeelMovementTable.Rows.Count - 1
                Dim row = tashgeelMovementTable.Rows(i)
                If IsDBNull(row("TreeMelsavel")) Then row("TreeMelsavel") = 0

                ' Movement types 0 to 3 overwrite TreeName with fixed labels. Other types keep the
                ' name from the source row.
                If row("GarmetraAmalHarakaType") = 0 Then row("TreeName") = "مواد مباشرة"
                If row("GarmetraAmalHarakaType") = 1 Then row("TreeName") = "عمل مباشر"
                If row("GarmetraAmalHarakaType") = 2 Then row("TreeName") = "تكاليف صنع إضافية"
                If row("GarmetraAmalHarakaType") = 3 Then row("TreeName") = "رصيد أول المدة"

                If (row("TreeMelsavel") < 0) Then
                    totalAlgazaDa += Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing))
                    AddFinalNumberRow(dtTashgeel, "Tashgeel", {row("TreeID"), "", "", _OBJ.ToDec(Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), "n3"), row("TreeName")}, DBNull.Value, Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)))
                ElseIf (row("TreeMelsavel") > 0) Then
                    totalTashgeel += Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing))
                    AddFinalNumberRow(dtTashgeel, "Tashgeel", {row("TreeID"), _OBJ.ToDec(Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), "n3"), row("TreeName"), "", ""}, Math.Abs(_OBJ.ToDec(row("TreeMelsavel"), Nothing)), DBNull.Value)
                End If
            Next

            ' The summary row, under the TreeID_AltamCost setting, is debits minus credits placed
            ' on the Da side. Example: types 0 and 1 totalling 700 and a closing row of -100 give
            ' 600, which makes both sides 700. This table is not sorted.
            Dim tashgeel As Object = _OBJ.ToDec(totalTashgeel - totalAlgazaDa, "n3")
            AddFinalNumberRow(dtTashgeel, "Tashgeel", {accountSettings("TreeID_AltamCost"), "", "", tashgeel, "تكلفة الإنتاج التام خلال الفترة"}, DBNull.Value, totalTashgeel - totalAlgazaDa)
            totalAlgazaDa += tashgeel

            Ds.Tables.Add(dtTashgeel)
        End If

        Dim dtAldakhl As New DataTable("AldakhlDt")
        dtAldakhl.Columns.Add("AldakhlTreeID", GetType(String))
        dtAldakhl.Columns.Add("AldakhlMa", GetType(String))
        dtAldakhl.Columns.Add("AldakhlMaAlbayan", GetType(String))
        dtAldakhl.Columns.Add("AldakhlDa", GetType(String))
        dtAldakhl.Columns.Add("AldakhlDaAlbayan", GetType(String))
        AddFinalNumberColumns(dtAldakhl, "Aldakhl")

        ' The income table takes the sorted trading rows and then the sorted profit-and-loss rows.
        ' The five display columns are copied by position as text and the two numeric columns by
        ' name. Rows with id 88888888, the gross-figure rows of both tables, are dropped, so
        ' closing inventory and the net-result row remain.
        For Each TrowMotajara As DataRow In dtMotajara.Rows
            Dim newRowAldakhl = dtAldakhl.NewRow
            For ic = 0 To 4
                newRowAldakhl(ic) = TrowMotajara(ic).ToString
            Next
            newRowAldakhl("__Number_AldakhlMa") = TrowMotajara("__Number_MotajaraMa")
            newRowAldakhl("__Number_AldakhlDa") = TrowMotajara("__Number_MotajaraDa")
            If newRowAldakhl(0) <> 88888888 Then dtAldakhl.Rows.Add(newRowAldakhl)
        Next


        For Each TrowArbah As DataRow In dtArbah.Rows
            Dim newRowAldakhl = dtAldakhl.NewRow
            For ic = 0 To 4
                newRowAldakhl(ic) = TrowArbah(ic).ToString
            Next
            newRowAldakhl("__Number_AldakhlMa") = TrowArbah("__Number_ArbahMa")
            newRowAldakhl("__Number_AldakhlDa") = TrowArbah("__Number_ArbahDa")
            If newRowAldakhl(0) <> 88888888 Then dtAldakhl.Rows.Add(newRowAldakhl)
        Next

        Ds.Tables.Add(dtAldakhl)

        ' The result carries the DataSet, a copy of the AccountCatalog table, inv,
        ' sumArbahCurrent, the BalanceAccounts wrapper and whether a trading filter applied.
        Dim balanceAccounts = New SilaFinalAccountsBalanceAccounts(rows(SilaFinalAccountsRead.BalanceAccounts))
        Return New SilaFinalAccountsResult(
            Ds, rows(SilaFinalAccountsRead.AccountCatalog).Copy(), inv, sumArbahCurrent, balanceAccounts, scope.HasTradingFilter)
    End Function

    #End Region

End Class
