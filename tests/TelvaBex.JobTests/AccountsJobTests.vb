Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' Accounts jobs on a company made from the template, its admin signed in (SignedInCompany), on the SQL Server
' stand-in. The licence check refuses here (no activation), so the tests begin behind it: the licence's answer
' for the modules these screens name (their Tag) is what an activated licence gives.
Public Class AccountsJobTests

    Private Shared Sub Behind(licensed As String(), act As Action)
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) licensed.Contains(tag)))
        Try
            act()
        Finally
            answer.SetValue(Nothing, Nothing)
        End Try
    End Sub

    ' Runs act, closing and noting the caption of every box (modal window) it shows; the screens it opens stay.
    Private Shared Function ClosingBoxes(act As Action) As List(Of String)
        Dim shown As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            shown.Add(box.Text)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub JournalEntryOpensFromTheRibbonAsANewPendingEntry()
        SignedInCompany.Ensure()
        Dim opened As List(Of String) = Nothing
        Behind({"المحاسبة المالية"}, Sub()
                                         Using main As New FrmMain()
                                             Noting(main, AddressOf main.Show)
                                             Dim item = CType(GetType(FrmMain).GetProperty("BarQaidMaly", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
                                             opened = ClosingBoxes(Sub() item.PerformClick())
                                             Dim journal = Application.OpenForms.OfType(Of FrmQaidMaly)().Single()
                                             Try
                                                 Assert.Empty(opened)
                                                 Assert.True(journal.Visible)
                                                 Assert.Equal("1", journal.Controls.Find("DocumentWait", True).Single().Text)
                                                 Assert.Equal("", journal.Controls.Find("QaidMalyID", True).Single().Text)
                                             Finally
                                                 journal.Close()
                                             End Try
                                         End Using
                                     End Sub)
    End Sub
    ''' <summary>Runs act; answers each box it opens (Yes/OK), picks the account in an account search, and returns the boxes' texts.</summary>
    Private Shared Function Boxes(act As Action, Optional account As String = "") As String
        Dim seen As New List(Of String), picked = False, searched = Date.MinValue, giveUp = Now.AddSeconds(60)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            If TypeOf box Is FrmSearchTree AndAlso (picked OrElse Now > giveUp) Then
                                                seen.Add("account search: " & account) : box.Close() : Continue For
                                            ElseIf TypeOf box Is FrmSearchTree Then
                                                Dim list = CType(Prop(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                Dim search = box.Controls.Find("TxtSearch", True).Single()
                                                ' The search may open on the rows of the text it remembers: the account is searched for where they lack it.
                                                Dim found = Enumerable.Range(0, list.RowCount).Where(Function(r) CStr(list.GetRowCellValue(r, "TreeNum")) = account).ToList()
                                                If found.Count = 0 AndAlso Now > searched.AddSeconds(3) Then
                                                    searched = Now
                                                    search.Text = account
                                                    Press(search, Keys.Enter)
                                                End If
                                                If found.Count = 0 Then Continue For
                                                list.FocusedRowHandle = found(0)
                                                picked = True
                                                box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
                                                Continue For
                                            End If
                                            seen.Add(String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)).Concat(All(box).Select(Function(c) c.Text))))
                                            box.DialogResult = If(box.AcceptButton IsNot Nothing, DialogResult.OK, DialogResult.Yes)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        Return String.Join(" | ", seen)
    End Function

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf All))
    End Function

    Private Shared Function Prop(o As Object, name As String) As Object
        Return o.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    ' Types one line on the journal's entry row: the amount on its side, then Enter on the account cell picks the account
    ' in the search, and the line saves itself.
    Private Shared Function TypeLine(journal As FrmQaidMaly, account As String, side As String, amount As Decimal) As String
        Dim grid = CType(Prop(journal, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        Dim row = grid.RowCount - 1
        grid.FocusedRowHandle = row
        grid.SetRowCellValue(row, side, amount)
        grid.FocusedColumn = grid.Columns("TreeName")
        Dim control = CType(Prop(journal, "GridControl1"), Control)
        Return Boxes(Sub() Press(control, Keys.Enter), account)
    End Function

    Private Shared Sub Press(control As Control, key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {New KeyEventArgs(key)})
    End Sub

    <Fact>
    Public Sub JournalEntryTypedInSavesWithTheAllocatorsNumberAndRefusesPostingUnbalanced()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية"}, Sub()
                                         Using main As New FrmMain()
                                             Noting(main, AddressOf main.Show)
                                             Dim item = CType(GetType(FrmMain).GetProperty("BarQaidMaly", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
                                             ClosingBoxes(Sub() item.PerformClick())
                                             Dim journal = Application.OpenForms.OfType(Of FrmQaidMaly)().Single()
                                             Try
                                                 ' Salaries 100 on the debit side; the line saves itself once its account is picked.
                                                 journal.Controls.Find("QaidNote", True).Single().Text = "December salaries paid from the main cash box"
                                                 Assert.Equal("", TypeLine(journal, "3111", "Currma", 100D))
                                                 Assert.True(CLng(journal.Controls.Find("QaidID", True).Single().Text) > 0)
                                                 ' The journal book's next number (earlier entries of the run, a shift's or a count's, take theirs).
                                                 Dim number = journal.Controls.Find("QaidMalyID", True).Single().Text
                                                 Assert.True(Val(number) >= 1 AndAlso CStr(CLng(Val(number))) = number, number)
                                                 ' Posting it with one side only is refused with the screen's own message.
                                                 Assert.Contains("القـيـد غير متوازن", Boxes(AddressOf CType(journal.Controls.Find("BtnQaidDon", True).Single(), Button).PerformClick))
                                                 Assert.Equal("1", journal.Controls.Find("DocumentWait", True).Single().Text)
                                             Finally
                                                 Boxes(AddressOf journal.Close)
                                             End Try
                                         End Using
                                     End Sub)
    End Sub
    Private Shared Function Ribbon(main As FrmMain, name As String) As DevExpress.XtraBars.BarItem
        Return CType(GetType(FrmMain).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
    End Function

    ' Clicks a screen's button whose work runs on after the click (async), until the button is back on or the rows came.
    Private Shared Function Shown(screen As Form, button As String, view As String) As DevExpress.XtraGrid.Views.Grid.GridView
        Dim grid = CType(Prop(screen, view), DevExpress.XtraGrid.Views.Grid.GridView), click = CType(screen.Controls.Find(button, True).Single(), Button)
        Boxes(Sub()
                  click.PerformClick()
                  Dim giveUp = Now.AddSeconds(60)
                  Do
                      Application.DoEvents() : Threading.Thread.Sleep(20)
                  Loop Until click.Enabled AndAlso grid.RowCount > 0 OrElse Now > giveUp
              End Sub)
        Return grid
    End Function

    Private Shared Function Rows(view As DevExpress.XtraGrid.Views.Grid.GridView, column As String, value As String) As List(Of Integer)
        Return Enumerable.Range(0, view.RowCount).Where(Function(r) Convert.ToString(view.GetRowCellValue(r, column)) = value).ToList()
    End Function

    <Fact>
    Public Sub BalancedJournalEntryPostsAndShowsInTheStatementTheTrialBalanceAndTheFinalAccounts()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
                                                     Using main As New FrmMain()
                                                         Noting(main, AddressOf main.Show)
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarQaidMaly").PerformClick)
                                                         Dim journal = Application.OpenForms.OfType(Of FrmQaidMaly)().Single(), number As String
                                                         Try
                                                             ' Cash bonuses 250 paid from the main cash box: two lines, each saved as its account is picked.
                                                             journal.Controls.Find("QaidNote", True).Single().Text = "December cash bonuses"
                                                             Assert.Equal("", TypeLine(journal, "3112", "Currma", 250D))
                                                             Assert.Equal("", TypeLine(journal, "1111", "Currda", 250D))
                                                             number = journal.Controls.Find("DocumentNo", True).Single().Text
                                                             Assert.StartsWith("JV-", number)
                                                             Assert.Contains("هـل تريد تأكيد ترحيل القيـد", Boxes(AddressOf CType(journal.Controls.Find("BtnQaidDon", True).Single(), Button).PerformClick))
                                                             Assert.Equal("0", journal.Controls.Find("DocumentWait", True).Single().Text)
                                                         Finally
                                                             Boxes(AddressOf journal.Close)
                                                         End Try
                                                         ' The account statement of the bonuses account shows the entry by its number, its debit and the balance.
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarTreeHaraka").PerformClick)
                                                         Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                         Try
                                                             Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "3112")
                                                             Dim lines = Shown(statement, "BtnSearch", "GridView1")
                                                             Dim line = Rows(lines, "DocumentNo", number).Single()
                                                             Assert.Equal(250D, CDec(lines.GetRowCellValue(line, "ma")))
                                                             Assert.Equal(250D, CDec(lines.GetRowCellValue(line, "Melsavel")))
                                                         Finally
                                                             Boxes(AddressOf statement.Close)
                                                         End Try
                                                         ' The trial balance shows it in the period's debit of the account.
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarMezanAlmoraja").PerformClick)
                                                         Dim balance = Application.OpenForms.OfType(Of FrmMezanAlmoraja)().Single()
                                                         Try
                                                             Dim accounts = Shown(balance, "BtnSearch", "GridView1")
                                                             Dim account = Rows(accounts, "TreeNum", "3112").Single()
                                                             Assert.Equal(250D, CDec(accounts.GetRowCellValue(account, "ma")))
                                                         Finally
                                                             Boxes(AddressOf balance.Close)
                                                         End Try
                                                         ' The final accounts show it in the profit and loss account (the stock refresh they ask about first is answered yes).
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarFinalReport").PerformClick)
                                                         Dim final = Application.OpenForms.OfType(Of FrmFinalReport)().Single()
                                                         Try
                                                             Dim profitAndLoss = Shown(final, "BtnSearch", "GridView2")
                                                             Assert.Equal(250D, CDec(profitAndLoss.GetRowCellValue(Rows(profitAndLoss, "ArbahMaAlbayan", "مكافآت نقدية").Single(), "ArbahMa")))
                                                         Finally
                                                             Boxes(AddressOf final.Close)
                                                         End Try
                                                     End Using
                                                 End Sub)
    End Sub
    ' Opens a voucher from the ribbon, picks its debit (ma) and credit (da) accounts, types the amount and approves it; returns its number.
    Private Shared Function Voucher(main As FrmMain, item As String, debit As String, credit As String, amount As String, note As String) As String
        ClosingBoxes(AddressOf Ribbon(main, item).PerformClick)
        Dim esal = Application.OpenForms.OfType(Of FrmEsal)().Single(), approve = CType(esal.Controls.Find("ReceiptPostingAction", True).Single(), Button)
        Dim T = Function(name As String) esal.Controls.Find(name, True).Single()
        Try
            ' A payment's credit side comes as the user's cash box; Enter on a filled account keeps it.
            Boxes(Sub() Press(T("TreeName_ma"), Keys.Enter), debit)
            Boxes(Sub() Press(T("TreeName_da"), Keys.Enter), credit)
            ' Approving it without an amount is refused with the screen's own message.
            Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Boxes(AddressOf approve.PerformClick))
            T("CurrEsalAlQema").Text = amount
            T("EsalNote").Text = note
            Assert.Equal("", Boxes(AddressOf approve.PerformClick))
            Assert.Equal("0", T("DocumentWait").Text)
            Assert.NotEqual("", T("QaidID").Text)
            Return T("DocumentNo").Text
        Finally
            Boxes(AddressOf esal.Close)
        End Try
    End Function

    <Fact>
    Public Sub ReceiptAndPaymentVouchersMoveTheCashBox()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
                                                                  Using main As New FrmMain()
                                                                      Noting(main, AddressOf main.Show)
                                                                      ' 300 received for scrap into the main cash box, 120 paid from it for advertising.
                                                                      Dim receipt = Voucher(main, "BarEsalQabd", "1111", "4211", "300", "Scrap sold")
                                                                      Dim payment = Voucher(main, "BarEsalSarf", "3122", "1111", "120", "Leaflets printed")
                                                                      Assert.StartsWith("RV-", receipt)
                                                                      ' The cash-box statement shows the receipt in, the payment out, and the balance going down by 120 between them.
                                                                      ClosingBoxes(AddressOf Ribbon(main, "BarTreeHarakaKhazena").PerformClick)
                                                                      Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                                      Try
                                                                          Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "1111")
                                                                          Dim lines = Shown(statement, "BtnSearch", "GridView1")
                                                                          Dim inLine = Rows(lines, "DocumentNo", receipt).Single(), outLine = Rows(lines, "DocumentNo", payment).Single()
                                                                          Assert.Equal(300D, CDec(lines.GetRowCellValue(inLine, "ma")))
                                                                          Assert.Equal(120D, CDec(lines.GetRowCellValue(outLine, "da")))
                                                                          Assert.Equal(inLine + 1, outLine)
                                                                          Assert.Equal(CDec(lines.GetRowCellValue(inLine, "Melsavel")) - 120D, CDec(lines.GetRowCellValue(outLine, "Melsavel")))
                                                                      Finally
                                                                          Boxes(AddressOf statement.Close)
                                                                      End Try
                                                                  End Using
                                                              End Sub)
    End Sub
    <Fact>
    Public Sub DepreciationRunOfAFixedAssetPostsItsEntry()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الأصول الثابتة"}, Sub()
                                                                       Using main As New FrmMain()
                                                                           Noting(main, AddressOf main.Show)
                                                                           ClosingBoxes(AddressOf Ribbon(main, "BarFixedAssetCard").PerformClick)
                                                                           Dim card = Application.OpenForms.OfType(Of FrmFixedAssetCard)().Single()
                                                                           Dim T = Function(name As String) card.Controls.Find(name, True).Single()
                                                                           Try
                                                                               ' Saving a card without a name is refused with the card's message.
                                                                               Assert.Contains("الرجاء إدخال اسم الأصل", Boxes(AddressOf CType(T("BtnSave"), Button).PerformClick))
                                                                               ' A van of 12,000 over 60 months, in service since the first of last month; the template's chart has no
                                                                               ' depreciation accounts, so the provisions and bank charges accounts stand for them.
                                                                               T("AssetName").Text = "Delivery van"
                                                                               T("OriginalCost").Text = "12000"
                                                                               T("UsefulLifeMonths").Text = "60"
                                                                               CType(T("AcquisitionDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today.AddDays(1 - Today.Day).AddMonths(-1)
                                                                               CType(T("InServiceDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today.AddDays(1 - Today.Day).AddMonths(-1)
                                                                               Boxes(Sub() Press(T("AccumDepTreeName"), Keys.Down), "214")
                                                                               Boxes(Sub() Press(T("DepExpenseTreeName"), Keys.Down), "3114")
                                                                               Assert.Equal("", Boxes(AddressOf CType(T("BtnSave"), Button).PerformClick))
                                                                               Assert.NotEqual("", T("FixedAssetID").Text)
                                                                           Finally
                                                                               Boxes(AddressOf card.Close)
                                                                           End Try
                                                                           ' This month's run: previewed at 200 (12,000 / 60), posted with its journal entry.
                                                                           ClosingBoxes(AddressOf Ribbon(main, "BarFixedAssetDepreciation").PerformClick)
                                                                           Dim run = Application.OpenForms.OfType(Of FrmFixedAssetDepreciation)().Single(), qaid As String
                                                                           Try
                                                                               Boxes(AddressOf CType(run.Controls.Find("BtnPreview", True).Single(), Button).PerformClick)
                                                                               Dim lines = CType(Prop(run, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                                               Assert.Equal(200D, CDec(lines.GetRowCellValue(Rows(lines, "AssetName", "Delivery van").Single(), "DepreciationAmount")))
                                                                               Assert.Contains("تم ترحيل الإهلاك بقيد رقم", Boxes(AddressOf CType(run.Controls.Find("BtnPost", True).Single(), Button).PerformClick))
                                                                               Dim runs = CType(Prop(run, "GridView2"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                                               Dim posted = Rows(runs, "DepMonth", CStr(Today.Month)).Single()
                                                                               Assert.Equal("Posted", runs.GetRowCellValue(posted, "RunStatus"))
                                                                               qaid = Convert.ToString(runs.GetRowCellValue(posted, "QaidID"))
                                                                           Finally
                                                                               Boxes(AddressOf run.Close)
                                                                           End Try
                                                                           ' The entry shows in the expense account's statement.
                                                                           ClosingBoxes(AddressOf Ribbon(main, "BarTreeHaraka").PerformClick)
                                                                           Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                                           Try
                                                                               Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "3114")
                                                                               Dim entries = Shown(statement, "BtnSearch", "GridView1")
                                                                               Assert.Equal(200D, CDec(entries.GetRowCellValue(Rows(entries, "QaidID", qaid).Single(), "ma")))
                                                                           Finally
                                                                               Boxes(AddressOf statement.Close)
                                                                           End Try
                                                                       End Using
                                                                   End Sub)
    End Sub
    <Fact>
    Public Sub CashTransferFromTheBankShowsInTheCashBoxAndBankStatements()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
                                                                  Using main As New FrmMain()
                                                                      Noting(main, AddressOf main.Show)
                                                                      ' 500 drawn from the bank account into the main cash box.
                                                                      Dim transfer = Voucher(main, "BarEsalTahweel", "1111", "1122", "500", "Cash drawn from the bank")
                                                                      ' The cash box's statement lists cash boxes only: the bank's side shows in the account statement.
                                                                      For Each side In {({"1111", "ma", "BarTreeHarakaKhazena"}), ({"1122", "da", "BarTreeHaraka"})}
                                                                          ClosingBoxes(AddressOf Ribbon(main, side(2)).PerformClick)
                                                                          Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                                          Try
                                                                              ' The statement opens on the user's cash box; Down searches for another.
                                                                              Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Down), side(0))
                                                                              Dim lines = Shown(statement, "BtnSearch", "GridView1")
                                                                              Assert.Equal(500D, CDec(lines.GetRowCellValue(Rows(lines, "DocumentNo", transfer).Single(), side(1))))
                                                                          Finally
                                                                              Boxes(AddressOf statement.Close)
                                                                          End Try
                                                                      Next
                                                                  End Using
                                                              End Sub)
    End Sub
    <Fact>
    Public Sub CurrencyWithItsRateSavesAndShowsInTheList()
        SignedInCompany.Ensure()
        Behind({"تعدد العملات"}, Sub()
                                    Using main As New FrmMain()
                                        Noting(main, AddressOf main.Show)
                                        ClosingBoxes(AddressOf Ribbon(main, "BarCurrencySarf").PerformClick)
                                        Dim screen = Application.OpenForms.OfType(Of FrmCurrencySarf)().Single()
                                        Dim T = Function(name As String) screen.Controls.Find(name, True).Single()
                                        Try
                                            ' Saving without a name is refused with the screen's own message.
                                            T("CurrSarf").Text = "3.75"
                                            Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Boxes(AddressOf CType(T("BtnSave"), Button).PerformClick))
                                            T("CurrName").Text = "US dollar"
                                            Assert.Equal("", Boxes(AddressOf CType(T("BtnSave"), Button).PerformClick))
                                            ' The list shows it with its rate; opening it reads the rate back.
                                            Dim list = CType(Prop(screen, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                            Dim row = Rows(list, "CurrName", "US dollar").Single()
                                            Assert.Equal(3.75D, CDec(list.GetRowCellValue(row, "CurrSarf")))
                                            screen.GetType().GetMethod("OpenArchiveRecord", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(screen, {CLng(list.GetRowCellValue(row, "CurrID"))})
                                            Assert.Equal(3.75D, CDec(T("CurrSarf").Text))
                                        Finally
                                            Boxes(AddressOf screen.Close)
                                        End Try
                                    End Using
                                End Sub)
    End Sub
    <Fact>
    Public Sub ForeignCurrencyPurchaseOpensOnItsBookAndRefusesApprovingWithoutAccounts()
        SignedInCompany.Ensure()
        Behind({"تعدد العملات"}, Sub()
                                    Using main As New FrmMain()
                                        Noting(main, AddressOf main.Show)
                                        Dim opened = Boxes(AddressOf Ribbon(main, "BarCurrencyEsalShra").PerformClick)
                                        Dim screen = Application.OpenForms.OfType(Of FrmCurrencyEsal)().Single()
                                        Dim T = Function(name As String) screen.Controls.Find(name, True).Single()
                                        Try
                                            ' It opens on the template's purchase book, on the company's currency; approving it empty is refused.
                                            Assert.Equal("", opened)
                                            Assert.NotEqual("", T("CurrName_ma").Text)
                                            Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Boxes(AddressOf CType(T("ReceiptPostingAction"), Button).PerformClick))
                                        Finally
                                            Boxes(AddressOf screen.Close)
                                        End Try
                                    End Using
                                End Sub)
    End Sub
End Class
