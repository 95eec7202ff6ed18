' Drives the accounting screens of a signed-in company through their own WinForms handlers and
' checks what they save, post, show and refuse. Most tests run inside Behind, open FrmMain, and
' reach screens through non-public ribbon items and members read by reflection. Around each action
' a 100 ms WinForms timer ticks inside the modal loops the action enters and handles the modal
' windows it finds: ClosingBoxes closes them, Boxes answers them and picks accounts in the account
' search, and Dialog hands one named window to a callback. The company is shared, so tests compare
' with figures read before, use fresh names and put back settings they change.
Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' Accounts tests on a company made from the template, its admin signed in (SignedInCompany), on the SQL Server
' stand-in. The licence check refuses here (no activation), so the tests begin behind it: the licence's answer
' for the modules these screens name (their Tag) is what an activated licence gives.
Public Class AccountsTests

    ''' <summary>
    ''' Swaps in a licence answer for as long as act runs: a function that says True for each tag in
    ''' licensed and False for any other. Contains gives a plain Boolean, so the answer is never
    ''' Nothing while act runs; with {"A"} licensed, tag "A" gets True and tag "B" gets False.
    ''' </summary>
    Private Shared Sub Behind(licensed As String(), act As Action)
        ' GetType with True throws at once when the type is missing; the field is then looked up
        ' by name on it, and a missing field would surface as a NullReferenceException on
        ' SetValue.
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) licensed.Contains(tag)))
        Try
            act()
        Finally
            ' Cleared in Finally, so this shared static field does not carry one test's licensed
            ' modules into the next, even when act throws.
            answer.SetValue(Nothing, Nothing)
        End Try
    End Sub

    ' Runs act, closing and noting the caption of every box (modal window) it shows; the screens it opens stay.
    Private Shared Function ClosingBoxes(act As Action) As List(Of String)
        ' Captions are gathered in the order the ticks find the boxes.
        Dim shown As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' Only Modal forms are closed, so a screen act shows
                                        ' without ShowDialog stays open for the test to find in
                                        ' Application.OpenForms. ToList copies the matches because
                                        ' closing a form changes that collection mid-loop.
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            shown.Add(box.Text)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            ' A box shown with ShowDialog runs its own message loop on this thread, and this
            ' WinForms timer keeps ticking there and closes the box, which is what lets act
            ' return. The DoEvents after act gives a box raised at its very end one more chance
            ' before the Using disposes the timer.
            act()
            Application.DoEvents()
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub JournalEntryOpensFromTheRibbonAsANewPendingEntry()
        SignedInCompany.Ensure()
        Dim opened As List(Of String) = Nothing
        ' Only the one module tag passed here gets True from the licence answer while the lambda
        ' runs.
        Behind({"المحاسبة المالية"}, Sub()
                                         Using main As New FrmMain()
                                             Noting(main, AddressOf main.Show)
                                             ' BarQaidMaly is a non-public property of FrmMain, so
                                             ' it is read by reflection and cast to BarItem;
                                             ' PerformClick raises the item's click as a user's
                                             ' would.
                                             Dim item = CType(GetType(FrmMain).GetProperty("BarQaidMaly", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
                                             ' Boxes raised while the journal opens are closed and
                                             ' their captions kept in opened, which is checked to
                                             ' be empty only after the journal has been found.
                                             opened = ClosingBoxes(Sub() item.PerformClick())
                                             ' Single throws unless exactly one FrmQaidMaly is
                                             ' open, so a journal left open by another test also
                                             ' fails here.
                                             Dim journal = Application.OpenForms.OfType(Of FrmQaidMaly)().Single()
                                             Try
                                                 Assert.Empty(opened)
                                                 Assert.True(journal.Visible)
                                                 ' DocumentWait "1" with an empty QaidMalyID is a new
                                                 ' entry that awaits posting and has no number yet;
                                                 ' after a posting the tests below read "0" here.
                                                 Assert.Equal("1", journal.Controls.Find("DocumentWait", True).Single().Text)
                                                 Assert.Equal("", journal.Controls.Find("QaidMalyID", True).Single().Text)
                                             Finally
                                                 ' Closed in Finally so that a failed assertion
                                                 ' cannot leave a journal open, which would make the
                                                 ' next test's Single fail.
                                                 journal.Close()
                                             End Try
                                         End Using
                                     End Sub)
    End Sub
    ''' <summary>Runs act; answers each box it opens (Yes/OK), picks the account in an account search, and returns the boxes' texts.
    ''' A window open before act (the dialog a caller works in) is not its to answer: a tick that came once a slow act was done closed it.</summary>
    Private Shared Function Boxes(act As Action, Optional account As String = "") As String
        ' seen gathers the text of each answered box, and picked turns True once a row is chosen
        ' in the account search. searched holds when the search text was last typed; it starts at
        ' Date.MinValue so the first tick may type at once. giveUp bounds the account search at 60
        ' s, and before snapshots the forms already open, none of which is answered here.
        Dim seen As New List(Of String), picked = False, searched = Date.MinValue, giveUp = Now.AddSeconds(60), before = Application.OpenForms.Cast(Of Form)().ToList()
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' Only modal windows opened after the snapshot are
                                        ' handled. They are copied with ToList first because
                                        ' closing forms changes Application.OpenForms during the
                                        ' loop.
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso Not before.Contains(f)).ToList()
                                            ' A search reached again after the pick, or still open
                                            ' past giveUp, is closed and recorded as "account
                                            ' search: " plus the account. A caller expecting ""
                                            ' thus learns when the search did not close itself on
                                            ' the pick, or never showed the account.
                                            If TypeOf box Is FrmSearchTree AndAlso (picked OrElse Now > giveUp) Then
                                                seen.Add("account search: " & account) : box.Close() : Continue For
                                            ElseIf TypeOf box Is FrmSearchTree Then
                                                ' The search's grid view is a non-public property
                                                ' read with Prop. Its TreeNum cells are compared as
                                                ' strings with account, so "3111" matches only a
                                                ' cell whose text is exactly that.
                                                Dim list = CType(Prop(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                Dim search = box.Controls.Find("TxtSearch", True).Single()
                                                ' The search may open on the rows of the text it remembers: the account is searched for where they lack it.
                                                Dim found = Enumerable.Range(0, list.RowCount).Where(Function(r) CStr(list.GetRowCellValue(r, "TreeNum")) = account).ToList()
                                                ' Typing is limited to once in 3 s. The first tick
                                                ' types at once because searched starts at
                                                ' Date.MinValue; a tick 100 ms later that still
                                                ' finds no row waits instead of typing over a lookup
                                                ' that may still be loading.
                                                If found.Count = 0 AndAlso Now > searched.AddSeconds(3) Then
                                                    searched = Now
                                                    search.Text = account
                                                    ' Enter is delivered through Press, so the search
                                                    ' box's own KeyDown handling runs the lookup for the
                                                    ' typed text.
                                                    Press(search, Keys.Enter)
                                                End If
                                                ' With no match yet the box is left open for a later
                                                ' tick; the timer keeps ticking while the search is
                                                ' shown modally.
                                                If found.Count = 0 Then Continue For
                                                ' The first matching row is focused, because the key
                                                ' handler invoked below takes the focused row as the
                                                ' choice.
                                                list.FocusedRowHandle = found(0)
                                                ' picked is set before the handler runs, so a search
                                                ' still open on the next tick is closed and recorded
                                                ' instead of being searched again.
                                                picked = True
                                                ' The search's private GridView1_KeyDown handler is
                                                ' invoked with Nothing for both sender and event
                                                ' arguments; the call works only as long as that
                                                ' handler reads neither.
                                                box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
                                                Continue For
                                            End If
                                            ' Any other new modal window is recorded through Said
                                            ' before it is closed, so callers can assert on the
                                            ' message it carried.
                                            seen.Add(Said(box))
                                            ' A box with an AcceptButton gets OK and any other box
                                            ' gets Yes. The result set before Close is what the
                                            ' caller's ShowDialog returns, so a question such as a
                                            ' posting confirmation is taken as agreed.
                                            box.DialogResult = If(box.AcceptButton IsNot Nothing, DialogResult.OK, DialogResult.Yes)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        ' Texts are joined with " | ". An empty result means no box appeared, and a result without
        ' the separator means at most one did.
        Return String.Join(" | ", seen)
    End Function

    ''' <summary>What a box says: its text fields and its controls' texts.</summary>
    Private Shared Function Said(box As Form) As String
        ' Private string fields are read as well as control texts, since a box may keep its
        ' message in a field rather than in a control; a field holding Nothing joins as empty
        ' text. The control texts come from All: the box's own caption first, then its controls
        ' depth-first.
        Return String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)).Concat(All(box).Select(Function(c) c.Text)))
    End Function

    ''' <summary>Runs act; the modal window of the named type it opens is handed to use (closed after if still open), every other box but one of the type named leave is answered as Boxes does (byDefault: by its default button); returns the boxes' texts.</summary>
    Friend Shared Function Dialog(act As Action, name As String, use As Action(Of Form), Optional byDefault As Boolean = False, Optional leave As String = "") As String
        ' used lets use run only for the first window of the named type that is found. A later
        ' window of that type is left as it is, neither answered nor handed over.
        Dim seen As New List(Of String), used = False
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' A window whose type name equals leave is skipped
                                        ' entirely, so that a helper run inside use can answer it
                                        ' itself. With leave "" no type name matches, and nothing
                                        ' is skipped.
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.GetType().Name <> leave).ToList()
                                            If box.GetType().Name <> name Then
                                                seen.Add(Said(box))
                                                ' With byDefault and an AcceptButton, the button is
                                                ' clicked so the box's own handler does its work;
                                                ' otherwise DialogResult is set as Boxes does. Close
                                                ' follows in both cases.
                                                If byDefault AndAlso box.AcceptButton IsNot Nothing Then box.AcceptButton.PerformClick() Else box.DialogResult = If(box.AcceptButton IsNot Nothing, DialogResult.OK, DialogResult.Yes)
                                                box.Close()
                                            ElseIf Not used Then
                                                ' Run from the message loop, not this tick (a tick doesn't come again while one runs).
                                                used = True
                                                ' Since use runs later from the message loop, a box
                                                ' it raises while working is answered by a later
                                                ' tick and lands in seen. This is how tests read the
                                                ' messages shown by a dialog's own buttons.
                                                box.BeginInvoke(Sub()
                                                                    Try
                                                                        use(box)
                                                                    Finally
                                                                        ' A window that use left open is closed here, so the
                                                                        ' modal call waiting in act can return and the Using
                                                                        ' can end.
                                                                        If box.Visible Then box.Close()
                                                                    End Try
                                                                End Sub)
                                            End If
                                        Next
                                    End Sub
            closer.Start()
            ' act must still be inside its modal call, or waiting, when the named window appears.
            ' If act returns first, only the single DoEvents after it is left to find the window
            ' before the timer is disposed; Read below adds such a wait.
            act()
            Application.DoEvents()
        End Using
        Return String.Join(" | ", seen)
    End Function

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        ' Pre-order walk: the control itself, then each child's subtree in Controls order. A form
        ' holding a panel with one button yields form, panel, button.
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf All))
    End Function

    Private Shared Function Prop(o As Object, name As String) As Object
        ' Public and non-public instance properties are both searched. A name the type lacks makes
        ' GetProperty return Nothing, and the call then throws a NullReferenceException.
        Return o.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    ' Types one line on the journal's entry row: the amount on its side, then Enter on the account cell picks the account
    ' in the search, and the line saves itself.
    Friend Shared Function TypeLine(journal As FrmQaidMaly, account As String, side As String, amount As Decimal) As String
        ' The journal's grid view and its grid control are non-public properties, both read
        ' through Prop.
        Dim grid = CType(Prop(journal, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        ' RowCount - 1 is the last row, taken as the entry row: with RowCount 4, handle 3 is
        ' focused and gets the amount in the side column (Currma or Currda, as the tests pass).
        Dim row = grid.RowCount - 1
        grid.FocusedRowHandle = row
        grid.SetRowCellValue(row, side, amount)
        ' Enter on the grid acts on the focused cell; on the TreeName cell it opens the account
        ' search that Boxes answers with account.
        grid.FocusedColumn = grid.Columns("TreeName")
        Dim control = CType(Prop(journal, "GridControl1"), Control)
        ' Enter goes to the grid control rather than to the view. The result is the text of any
        ' box raised while the line is typed, so "" means the account was picked and the line
        ' saved without a message.
        Return Boxes(Sub() Press(control, Keys.Enter), account)
    End Function

    Private Shared Sub Press(control As Control, key As Keys)
        ' OnKeyDown is protected, so it is invoked by reflection with a KeyEventArgs for the key.
        ' MethodInfo.Invoke dispatches to the control's own override, and the KeyDown handlers it
        ' raises run as for a real key. No KeyPress or KeyUp is sent, so code listening only to
        ' those sees nothing.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {New KeyEventArgs(key)})
    End Sub

    <Fact>
    Public Sub JournalEntryTypedInSavesWithTheAllocatorsNumberAndRefusesPostingUnbalanced()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية"}, Sub()
                                         Using main As New FrmMain()
                                             Noting(main, AddressOf main.Show)
                                             Dim item = CType(GetType(FrmMain).GetProperty("BarQaidMaly", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
                                             ' The ribbon click runs inside ClosingBoxes, so any
                                             ' box raised while the journal opens is closed; their
                                             ' captions are not checked here.
                                             ClosingBoxes(Sub() item.PerformClick())
                                             Dim journal = Application.OpenForms.OfType(Of FrmQaidMaly)().Single()
                                             Try
                                                 ' Salaries 100 on the debit side; the line saves itself once its account is picked.
                                                 journal.Controls.Find("QaidNote", True).Single().Text = "December salaries paid from the main cash box"
                                                 ' Account 3111 with 100 on Currma. An empty result
                                                 ' means the amount, the account search and the
                                                 ' line's save raised no box.
                                                 Assert.Equal("", TypeLine(journal, "3111", "Currma", 100D))
                                                 ' A positive QaidID after the first line shows that
                                                 ' the line's save created the entry before any
                                                 ' posting.
                                                 Assert.True(CLng(journal.Controls.Find("QaidID", True).Single().Text) > 0)
                                                 ' The journal book's next number (earlier entries of the run, a shift's or a count's, take theirs).
                                                 Dim number = journal.Controls.Find("QaidMalyID", True).Single().Text
                                                 ' The number must be a whole number of at least 1,
                                                 ' written plainly. CStr(CLng(Val(number))) rebuilds
                                                 ' it, so "12" passes while "012" or "12.5" fails;
                                                 ' the number itself is the failure message.
                                                 Assert.True(Val(number) >= 1 AndAlso CStr(CLng(Val(number))) = number, number)
                                                 ' Posting it with one side only is refused with the screen's own message.
                                                 Assert.Contains("القـيـد غير متوازن", Boxes(AddressOf CType(journal.Controls.Find("BtnQaidDon", True).Single(), Button).PerformClick))
                                                 ' The refused posting leaves the entry pending, with
                                                 ' DocumentWait still "1".
                                                 Assert.Equal("1", journal.Controls.Find("DocumentWait", True).Single().Text)
                                             Finally
                                                 ' Closing inside Boxes answers any box the screen
                                                 ' raises while closing, so Close returns instead of
                                                 ' waiting on a modal question.
                                                 Boxes(AddressOf journal.Close)
                                             End Try
                                         End Using
                                     End Sub)
    End Sub
    <Fact>
    Public Sub JournalLineWithANegativeDebitBesideItsCreditIsRefused()
        ' A line of -5 debit and 10 credit has both sides filled: the line check refuses it.
        Dim program = GetType(FrmLogin).Assembly, line = Activator.CreateInstance(program.GetType("TelvaBex.VelratoQaidLineDraft", True), True)
        line.Currma = -5D : line.Currda = 10D
        ' Validate is a static method called with the draft and Nothing. The ErrorCode of what it
        ' returns is read by late binding and compared with "AMOUNT_SIDE".
        Assert.Equal("AMOUNT_SIDE", program.GetType("TelvaBex.VelratoQaidLineValidator", True).GetMethod("Validate").Invoke(Nothing, {line, Nothing}).ErrorCode)
    End Sub

    <Fact>
    Public Sub JournalNewRecordAfterPostingTakesTheNextEntry()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية"}, Sub()
                                         Using main As New FrmMain()
                                             Noting(main, AddressOf main.Show)
                                             ' AddressOf on the BarItem that Ribbon returns binds
                                             ' that object's PerformClick, so the item is looked
                                             ' up before ClosingBoxes starts its timer.
                                             ClosingBoxes(AddressOf Ribbon(main, "BarQaidMaly").PerformClick)
                                             Dim journal = Application.OpenForms.OfType(Of FrmQaidMaly)().Single()
                                             ' T finds a control by name anywhere under the
                                             ' journal and throws unless exactly one matches.
                                             Dim T = Function(name As String) journal.Controls.Find(name, True).Single()
                                             Try
                                                 ' Cash from the bank card into the main cash box, posted.
                                                 T("QaidNote").Text = "Cash drawn from the bank card"
                                                 ' 50 on Currma for 1111 here and 50 on Currda for
                                                 ' 1121 next make the two sides equal, so the posting
                                                 ' below is not refused as unbalanced.
                                                 Assert.Equal("", TypeLine(journal, "1111", "Currma", 50D))
                                                 Assert.Equal("", TypeLine(journal, "1121", "Currda", 50D))
                                                 ' The QaidID is kept as text, to compare numerically
                                                 ' with the next entry's once the screen has been
                                                 ' emptied.
                                                 Dim posted = T("QaidID").Text
                                                 ' The posting's confirmation is answered inside
                                                 ' Boxes, so the entry gets posted.
                                                 Boxes(AddressOf CType(T("BtnQaidDon"), Button).PerformClick)
                                                 ' "0" in DocumentWait shows that the entry has left
                                                 ' the pending state.
                                                 Assert.Equal("0", T("DocumentWait").Text)
                                                 ' The new-record button empties the screen; its grid takes the next entry's first line.
                                                 Boxes(AddressOf CType(T("BtnNew"), Button).PerformClick)
                                                 Assert.Equal("", T("QaidID").Text)
                                                 T("QaidNote").Text = "Cash paid back to the bank card"
                                                 ' The first line typed on the emptied screen is what
                                                 ' gives the new entry its QaidID.
                                                 Assert.Equal("", TypeLine(journal, "1121", "Currma", 50D))
                                                 ' Val makes the comparison numeric: "10" against "9"
                                                 ' passes, where comparing the strings would not.
                                                 Assert.True(Val(T("QaidID").Text) > Val(posted), T("QaidID").Text)
                                             Finally
                                                 Boxes(AddressOf journal.Close)
                                             End Try
                                         End Using
                                     End Sub)
    End Sub
    Private Shared Function Ribbon(main As FrmMain, name As String) As DevExpress.XtraBars.BarItem
        ' Reads the named non-public BarItem property of FrmMain; a name FrmMain lacks fails with
        ' a NullReferenceException.
        Return CType(GetType(FrmMain).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
    End Function

    ' Clicks a screen's button whose work runs on after the click (async), until the button is back on or the rows came.
    Private Shared Function Shown(screen As Form, button As String, view As String) As DevExpress.XtraGrid.Views.Grid.GridView
        ' The grid view is read before the click so the loop can watch its RowCount.
        Dim grid = CType(Prop(screen, view), DevExpress.XtraGrid.Views.Grid.GridView), click = CType(screen.Controls.Find(button, True).Single(), Button)
        ' The click and the wait run inside Boxes, so a box the search raises meanwhile is
        ' answered instead of blocking it; the box texts are dropped.
        Boxes(Sub()
                  click.PerformClick()
                  Dim giveUp = Now.AddSeconds(60)
                  ' AndAlso binds tighter than OrElse. The loop ends once the button is enabled
                  ' again with at least one row, or after 60 s whatever the state, so a search
                  ' that finds no rows costs the full minute and returns an empty view.
                  Do
                      ' DoEvents lets the click's asynchronous work finish and the grid update on
                      ' this thread; the 20 ms sleep keeps the loop from spinning.
                      Application.DoEvents() : Threading.Thread.Sleep(20)
                  Loop Until click.Enabled AndAlso grid.RowCount > 0 OrElse Now > giveUp
              End Sub)
        ' The view is returned as it stands, rows or not; callers then find their rows with Rows.
        Return grid
    End Function

    Private Shared Function Rows(view As DevExpress.XtraGrid.Views.Grid.GridView, column As String, value As String) As List(Of Integer)
        ' Returns the handles 0 to RowCount - 1 whose cell, as text, equals value.
        ' Convert.ToString turns Nothing and DBNull into "", so value "" matches empty cells.
        ' Decimals compare by their default text, so a cell holding 250.00 does not match "250".
        Return Enumerable.Range(0, view.RowCount).Where(Function(r) Convert.ToString(view.GetRowCellValue(r, column)) = value).ToList()
    End Function

    <Fact>
    Public Sub BalancedJournalEntryPostsAndShowsInTheStatementTheTrialBalanceAndTheFinalAccounts()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
                                                     Using main As New FrmMain()
                                                         Noting(main, AddressOf main.Show)
                                                         ' The bonuses account's period debit in the trial balance and its line in the profit and loss account
                                                         ' (other tests post to it too; the stock refresh the final accounts ask about first is answered yes).
                                                         Dim Figures = Function() As Decimal()
                                                                           ' Figures opens both screens afresh on each call and
                                                                           ' closes them again, so the numbers it reads are the
                                                                           ' current ones. It returns the trial balance debit
                                                                           ' of 3112 first and the profit and loss amount of
                                                                           ' the bonuses line second.
                                                                           ClosingBoxes(AddressOf Ribbon(main, "BarMezanAlmoraja").PerformClick)
                                                                           ' debit starts at 0, so an account with no row yet
                                                                           ' in the trial balance counts as 0 rather than
                                                                           ' failing.
                                                                           Dim balance = Application.OpenForms.OfType(Of FrmMezanAlmoraja)().Single(), debit = 0D
                                                                           Try
                                                                               ' Shown clicks the search and waits for rows. Single
                                                                               ' on the matches below then throws if 3112 is listed
                                                                               ' twice.
                                                                               Dim accounts = Shown(balance, "BtnSearch", "GridView1"), account = Rows(accounts, "TreeNum", "3112")
                                                                               If account.Count > 0 Then debit = CDec(accounts.GetRowCellValue(account.Single(), "ma"))
                                                                           Finally
                                                                               ' The trial balance is closed inside Boxes even when
                                                                               ' reading fails, so the final accounts open next
                                                                               ' without it.
                                                                               Boxes(AddressOf balance.Close)
                                                                           End Try
                                                                           ClosingBoxes(AddressOf Ribbon(main, "BarFinalReport").PerformClick)
                                                                           Dim final = Application.OpenForms.OfType(Of FrmFinalReport)().Single()
                                                                           Try
                                                                               ' The profit and loss view is GridView2 of the final
                                                                               ' accounts screen, searched by its caption column
                                                                               ' ArbahMaAlbayan.
                                                                               Dim profitAndLoss = Shown(final, "BtnSearch", "GridView2"), line = Rows(profitAndLoss, "ArbahMaAlbayan", "مكافآت نقدية")
                                                                               ' A missing line counts as 0, otherwise its ArbahMa
                                                                               ' is read. The Return inside Try still runs Finally
                                                                               ' and closes the screen.
                                                                               Return {debit, If(line.Count = 0, 0D, CDec(profitAndLoss.GetRowCellValue(line.Single(), "ArbahMa")))}
                                                                           Finally
                                                                               Boxes(AddressOf final.Close)
                                                                           End Try
                                                                       End Function
                                                         ' The baseline pair, read before anything is posted
                                                         ' here.
                                                         Dim before = Figures()
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarQaidMaly").PerformClick)
                                                         ' number is declared outside the Try so the
                                                         ' statement check, made after the journal closes,
                                                         ' can use it.
                                                         Dim journal = Application.OpenForms.OfType(Of FrmQaidMaly)().Single(), number As String
                                                         Try
                                                             ' Cash bonuses 250 paid from the main cash box: two lines, each saved as its account is picked.
                                                             journal.Controls.Find("QaidNote", True).Single().Text = "December cash bonuses"
                                                             Assert.Equal("", TypeLine(journal, "3112", "Currma", 250D))
                                                             ' After the second line the entry carries 250 on
                                                             ' each side, so posting asks for confirmation rather
                                                             ' than refusing.
                                                             Assert.Equal("", TypeLine(journal, "1111", "Currda", 250D))
                                                             ' DocumentNo is read before the screen closes; the
                                                             ' statement is searched by it below.
                                                             number = journal.Controls.Find("DocumentNo", True).Single().Text
                                                             Assert.StartsWith("JV-", number)
                                                             ' The confirmation is answered by Boxes with Yes or
                                                             ' OK, so the posting goes ahead; its text must
                                                             ' contain the screen's question.
                                                             Assert.Contains("هـل تريد تأكيد ترحيل القيـد", Boxes(AddressOf CType(journal.Controls.Find("BtnQaidDon", True).Single(), Button).PerformClick))
                                                             ' "0" confirms that the posting took effect on the
                                                             ' screen.
                                                             Assert.Equal("0", journal.Controls.Find("DocumentWait", True).Single().Text)
                                                         Finally
                                                             Boxes(AddressOf journal.Close)
                                                         End Try
                                                         ' The account statement of the bonuses account shows the entry by its number, its debit and the balance.
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarTreeHaraka").PerformClick)
                                                         Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                         Try
                                                             ' Enter on the statement's TreeName opens the
                                                             ' account search, which is answered with 3112.
                                                             Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "3112")
                                                             Dim lines = Shown(statement, "BtnSearch", "GridView1")
                                                             ' Single means the entry shows exactly once in the
                                                             ' statement of 3112.
                                                             Dim line = Rows(lines, "DocumentNo", number).Single()
                                                             Assert.Equal(250D, CDec(lines.GetRowCellValue(line, "ma")))
                                                             ' Melsavel runs on from row to row. The line's value
                                                             ' must be the row above's plus 250, or 250 when the
                                                             ' line comes first: with 1,000 on the row above, it
                                                             ' must read 1,250.
                                                             Assert.Equal(If(line = 0, 0D, CDec(lines.GetRowCellValue(line - 1, "Melsavel"))) + 250D, CDec(lines.GetRowCellValue(line, "Melsavel")))
                                                         Finally
                                                             Boxes(AddressOf statement.Close)
                                                         End Try
                                                         ' The trial balance shows it in the period's debit of the account, the final accounts in the profit and loss account.
                                                         Assert.Equal({before(0) + 250D, before(1) + 250D}, Figures())
                                                     End Using
                                                 End Sub)
    End Sub
    ' Opens a voucher from the ribbon, picks its debit (ma) and credit (da) accounts, types the amount and approves it; returns its number.
    Private Shared Function Voucher(main As FrmMain, item As String, debit As String, credit As String, amount As String, note As String) As String
        ' The voucher screen opens through its ribbon item, and boxes raised while it opens are
        ' closed.
        ClosingBoxes(AddressOf Ribbon(main, item).PerformClick)
        ' The same ReceiptPostingAction button is used to approve whichever voucher item the
        ' caller names.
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
            ' The second approval, with amount and note typed, must raise no box at all.
            Assert.Equal("", Boxes(AddressOf approve.PerformClick))
            ' DocumentWait "0" and a filled QaidID show the voucher approved with its journal
            ' entry.
            Assert.Equal("0", T("DocumentWait").Text)
            Assert.NotEqual("", T("QaidID").Text)
            ' The Return inside Try still runs Finally, so the voucher screen is closed before its
            ' number reaches the caller.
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
                                                                      ' Only the receipt's prefix is checked; the
                                                                      ' payment's number is used just to find its line.
                                                                      Assert.StartsWith("RV-", receipt)
                                                                      ' The cash-box statement shows the receipt in, the payment out, and the balance going down by 120 between them.
                                                                      ClosingBoxes(AddressOf Ribbon(main, "BarTreeHarakaKhazena").PerformClick)
                                                                      Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                                      Try
                                                                          Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "1111")
                                                                          Dim lines = Shown(statement, "BtnSearch", "GridView1")
                                                                          ' Single on each lookup means each voucher shows
                                                                          ' exactly once in the cash box's statement.
                                                                          Dim inLine = Rows(lines, "DocumentNo", receipt).Single(), outLine = Rows(lines, "DocumentNo", payment).Single()
                                                                          Assert.Equal(300D, CDec(lines.GetRowCellValue(inLine, "ma")))
                                                                          Assert.Equal(120D, CDec(lines.GetRowCellValue(outLine, "da")))
                                                                          ' The payment's line must come right after the
                                                                          ' receipt's, with no other line between them.
                                                                          Assert.Equal(inLine + 1, outLine)
                                                                          ' The balance falls by the payment: with 1,300 on
                                                                          ' the receipt's line, the payment's line must read
                                                                          ' 1,180.
                                                                          Assert.Equal(CDec(lines.GetRowCellValue(inLine, "Melsavel")) - 120D, CDec(lines.GetRowCellValue(outLine, "Melsavel")))
                                                                      Finally
                                                                          Boxes(AddressOf statement.Close)
                                                                      End Try
                                                                  End Using
                                                              End Sub)
    End Sub
    <Fact>
    Public Sub VoucherNumberRangeListsItsVoucherWhateverDatesAreLeftInTheStatement()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
                                                                  Using main As New FrmMain()
                                                                      Noting(main, AddressOf main.Show)
                                                                      ' A fresh receipt of 75, whose journal number then
                                                                      ' serves as the range.
                                                                      Dim receipt = Voucher(main, "BarEsalQabd", "1111", "4211", "75", "Key deposit")
                                                                      ClosingBoxes(AddressOf Ribbon(main, "BarTreeHarakaKhazena").PerformClick)
                                                                      Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                                      Dim T = Function(name As String) statement.Controls.Find(name, True).Single()
                                                                      Try
                                                                          ' The statement first searches account 1111 over its
                                                                          ' default dates, to find the receipt's line.
                                                                          Boxes(Sub() Press(T("TreeName"), Keys.Enter), "1111")
                                                                          Dim lines = Shown(statement, "BtnSearch", "GridView1")
                                                                          ' The QaidID on the receipt's own line becomes both
                                                                          ' ends of the number range.
                                                                          Dim qaid = Convert.ToString(lines.GetRowCellValue(Rows(lines, "DocumentNo", receipt).Single(), "QaidID"))
                                                                          ' The dates are left on last month while the receipt's voucher number is typed: the number chooses the lines.
                                                                          CType(T("FromDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today.AddMonths(-1)
                                                                          CType(T("ToDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today.AddMonths(-1)
                                                                          ' The same QaidID in From and To makes a range of
                                                                          ' one entry.
                                                                          T("FromQaidID").Text = qaid
                                                                          T("ToQaidID").Text = qaid
                                                                          ' The second search has its dates left on last
                                                                          ' month, so the receipt, made today, can be found
                                                                          ' only through its number.
                                                                          lines = Shown(statement, "BtnSearch", "GridView1")
                                                                          ' The receipt's line, found by its DocumentNo, must
                                                                          ' carry the 75 in ma.
                                                                          Assert.Equal(75D, CDec(lines.GetRowCellValue(Rows(lines, "DocumentNo", receipt).Single(), "ma")))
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
                                                                           ' The asset card opens through its ribbon item, and
                                                                           ' boxes raised while it opens are closed.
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
                                                                               ' Today.AddDays(1 - Today.Day) is the first of this
                                                                               ' month, and AddMonths(-1) moves it back one month:
                                                                               ' on the 17th, AddDays(-16) gives the 1st, then the
                                                                               ' month before follows.
                                                                               CType(T("AcquisitionDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today.AddDays(1 - Today.Day).AddMonths(-1)
                                                                               CType(T("InServiceDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today.AddDays(1 - Today.Day).AddMonths(-1)
                                                                               ' Down on each account name opens the account
                                                                               ' search, answered with 214 and then with 3114.
                                                                               Boxes(Sub() Press(T("AccumDepTreeName"), Keys.Down), "214")
                                                                               Boxes(Sub() Press(T("DepExpenseTreeName"), Keys.Down), "3114")
                                                                               ' The named save raises no box, and FixedAssetID is
                                                                               ' filled after it.
                                                                               Assert.Equal("", Boxes(AddressOf CType(T("BtnSave"), Button).PerformClick))
                                                                               Assert.NotEqual("", T("FixedAssetID").Text)
                                                                           Finally
                                                                               Boxes(AddressOf card.Close)
                                                                           End Try
                                                                           ' This month's run: previewed at 200 (12,000 / 60), posted with its journal entry.
                                                                           ClosingBoxes(AddressOf Ribbon(main, "BarFixedAssetDepreciation").PerformClick)
                                                                           Dim run = Application.OpenForms.OfType(Of FrmFixedAssetDepreciation)().Single(), qaid As String, total As Decimal
                                                                           Try
                                                                               ' The preview runs inside Boxes; any box it raises
                                                                               ' is answered, and its text is dropped.
                                                                               Boxes(AddressOf CType(run.Controls.Find("BtnPreview", True).Single(), Button).PerformClick)
                                                                               Dim lines = CType(Prop(run, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                                               ' The van's line must read 200, that is 12000 spread
                                                                               ' over 60 months.
                                                                               Assert.Equal(200D, CDec(lines.GetRowCellValue(Rows(lines, "AssetName", "Delivery van").Single(), "DepreciationAmount")))
                                                                               ' Other tests' assets in the shared company are in the same run and its one entry.
                                                                               total = Enumerable.Range(0, lines.DataRowCount).Sum(Function(i) CDec(lines.GetRowCellValue(i, "DepreciationAmount")))
                                                                               ' The posting's message, answered by Boxes, must
                                                                               ' contain the screen's text naming the entry.
                                                                               Assert.Contains("تم ترحيل الإهلاك بقيد رقم", Boxes(AddressOf CType(run.Controls.Find("BtnPost", True).Single(), Button).PerformClick))
                                                                               Dim runs = CType(Prop(run, "GridView2"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                                               ' Single on DepMonth equal to this month's number
                                                                               ' means exactly one run row for this month in
                                                                               ' GridView2.
                                                                               Dim posted = Rows(runs, "DepMonth", CStr(Today.Month)).Single()
                                                                               Assert.Equal("Posted", runs.GetRowCellValue(posted, "RunStatus"))
                                                                               ' The run's QaidID is kept, to find its entry in the
                                                                               ' expense statement.
                                                                               qaid = Convert.ToString(runs.GetRowCellValue(posted, "QaidID"))
                                                                           Finally
                                                                               Boxes(AddressOf run.Close)
                                                                           End Try
                                                                           ' The entry, the van's 200 with the other assets' months, shows in the expense account's statement.
                                                                           ClosingBoxes(AddressOf Ribbon(main, "BarTreeHaraka").PerformClick)
                                                                           Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                                           Try
                                                                               ' Enter on TreeName opens the account search, which
                                                                               ' is answered with 3114.
                                                                               Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "3114")
                                                                               Dim entries = Shown(statement, "BtnSearch", "GridView1")
                                                                               ' The entry's ma on 3114 must equal the whole run's
                                                                               ' total, not the van's 200 alone.
                                                                               Assert.Equal(total, CDec(entries.GetRowCellValue(Rows(entries, "QaidID", qaid).Single(), "ma")))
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
                                                                          ' Each side is {account, column, ribbon item}: 1111
                                                                          ' is read in ma through the cash box statement, then
                                                                          ' 1122 in da through the account statement, both
                                                                          ' opening as FrmTreeHaraka.
                                                                          ClosingBoxes(AddressOf Ribbon(main, side(2)).PerformClick)
                                                                          Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                                          Try
                                                                              ' The statement opens on the user's cash box; Down searches for another.
                                                                              Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Down), side(0))
                                                                              ' Shown searches and waits for rows.
                                                                              Dim lines = Shown(statement, "BtnSearch", "GridView1")
                                                                              ' The transfer's line, found by its DocumentNo, must
                                                                              ' hold 500 in the side's column.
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
                                        ' The exchange-rate screen opens through its ribbon item.
                                        ClosingBoxes(AddressOf Ribbon(main, "BarCurrencySarf").PerformClick)
                                        Dim screen = Application.OpenForms.OfType(Of FrmCurrencySarf)().Single()
                                        Dim T = Function(name As String) screen.Controls.Find(name, True).Single()
                                        Try
                                            ' Saving without a name is refused with the screen's own message.
                                            T("CurrSarf").Text = "3.75"
                                            Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Boxes(AddressOf CType(T("BtnSave"), Button).PerformClick))
                                            T("CurrName").Text = "US dollar"
                                            ' With the name typed, the save raises no box.
                                            Assert.Equal("", Boxes(AddressOf CType(T("BtnSave"), Button).PerformClick))
                                            ' The list shows it with its rate; opening it reads the rate back.
                                            Dim list = CType(Prop(screen, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                            ' Single means the currency is listed exactly once
                                            ' under its name.
                                            Dim row = Rows(list, "CurrName", "US dollar").Single()
                                            ' The list holds the rate as typed: 3.75.
                                            Assert.Equal(3.75D, CDec(list.GetRowCellValue(row, "CurrSarf")))
                                            ' The private OpenArchiveRecord is invoked with the
                                            ' row's CurrID as a Long, to load the stored currency
                                            ' into the screen's fields.
                                            screen.GetType().GetMethod("OpenArchiveRecord", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(screen, {CLng(list.GetRowCellValue(row, "CurrID"))})
                                            ' The rate read back into CurrSarf must be 3.75 again.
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
                                        ' The opening itself runs inside Boxes, so any box raised
                                        ' is answered and returned; "" is expected below.
                                        Dim opened = Boxes(AddressOf Ribbon(main, "BarCurrencyEsalShra").PerformClick)
                                        Dim screen = Application.OpenForms.OfType(Of FrmCurrencyEsal)().Single()
                                        Dim T = Function(name As String) screen.Controls.Find(name, True).Single()
                                        Try
                                            ' It opens on the template's purchase book, on the company's currency; approving it empty is refused.
                                            Assert.Equal("", opened)
                                            ' CurrName_ma is already filled when the screen opens.
                                            Assert.NotEqual("", T("CurrName_ma").Text)
                                            ' Approving with no accounts picked is refused with
                                            ' the screen's message.
                                            Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Boxes(AddressOf CType(T("ReceiptPostingAction"), Button).PerformClick))
                                        Finally
                                            Boxes(AddressOf screen.Close)
                                        End Try
                                    End Using
                                End Sub)
    End Sub
    <Fact>
    Public Sub ChartOfAccountsAddsAnAccountThroughItsDialogAndShowsIt()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
                                                     Using main As New FrmMain()
                                                         Noting(main, AddressOf main.Show)
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarTree").PerformClick)
                                                         ' The chart screen is found by its type name among
                                                         ' the open forms; Single throws unless exactly one
                                                         ' is open.
                                                         Dim chart = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmChartOfAccounts")
                                                         Try
                                                             ' The chart's TreeList1 is read through Member.
                                                             Dim tree = CType(Member(chart, "TreeList1"), DevExpress.XtraTreeList.TreeList)
                                                             ' Focusing 311 makes it the parent under which the
                                                             ' NewChild item adds.
                                                             tree.FocusedNode = tree.FindNodeByFieldValue("TreeNum", "311")
                                                             ' (other tests may have added expense accounts under it)
                                                             Dim last = tree.FocusedNode.Nodes.Select(Function(n) CLng(n.GetValue("TreeNum"))).DefaultIfEmpty(3110L).Max()
                                                             ' A child of the administrative expenses: saved first with no name (the dialog's message), then named.
                                                             Dim said = Dialog(AddressOf CType(Member(chart, "NewChild"), DevExpress.XtraBars.BarItem).PerformClick, "FrmChartAccountDialog",
                                                                               Sub(dialog)
                                                                                   ' Both saves use the dialog's SaveAccount button.
                                                                                   ' The first, with no name typed, raises the dialog's
                                                                                   ' message, which a timer tick answers and adds to
                                                                                   ' said; the second saves the named account.
                                                                                   Dim save = CType(Field(dialog, "SaveAccount"), Button)
                                                                                   save.PerformClick()
                                                                                   Field(dialog, "ChartAccountName").Text = "Office rent"
                                                                                   Field(dialog, "TreeNote").Text = "Paid quarterly"
                                                                                   save.PerformClick()
                                                                               End Sub)
                                                             ' said holds that first message, read through Said.
                                                             Assert.Contains("أدخل اسم الحساب ونوعه.", said)
                                                             ' The chart shows it under its parent, numbered after the parent's last child.
                                                             Dim node = tree.FindNodeByFieldValue("TreeName", "Office rent")
                                                             ' said is the failure message, so a refusal on the
                                                             ' second save shows in it.
                                                             Assert.True(node IsNot Nothing, said)
                                                             ' last is the highest child number under 311, read
                                                             ' before the dialog, or 3110 when 311 has no
                                                             ' children. With children up to 3114 the new account
                                                             ' must be 3115; with none it must be 3111.
                                                             Assert.Equal(CStr(last + 1), CStr(node.GetValue("TreeNum")))
                                                             ' The new node's parent must be 311.
                                                             Assert.Equal("311", CStr(node.ParentNode.GetValue("TreeNum")))
                                                         Finally
                                                             Boxes(AddressOf chart.Close)
                                                         End Try
                                                     End Using
                                                 End Sub)
    End Sub
    <Fact>
    Public Sub LegacyChartIsOfferedOnTheChartToTheMaintenanceSessionOnlyAndListsTheAccounts()
        SignedInCompany.Ensure()
        ' User is a static property read by reflection; was keeps the admin's value so it can be
        ' put back.
        Dim user = GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetProperty("User"), was = user.GetValue(Nothing)
        ' offered collects, for each user in turn, whether the legacy item shows; listed records
        ' whether the legacy chart lists 311.
        Dim offered As New List(Of Boolean), listed As Boolean
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
                                                     Using main As New FrmMain()
                                                         Noting(main, AddressOf main.Show)
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarTree").PerformClick)
                                                         Dim chart = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmChartOfAccounts")
                                                         ' LegacyItem and MoreActions are read through
                                                         ' Member.
                                                         Dim legacy = CType(Member(chart, "LegacyItem"), DevExpress.XtraBars.BarItem), tools = CType(Member(chart, "MoreActions"), Button)
                                                         Try
                                                             ' «أدوات» as the admin, then as the maintenance session (user 0): «الدليل السابق» only for the latter, which opens the legacy chart.
                                                             For Each number In {CStr(was), "0"}
                                                                 ' The user is set first and the tools button clicked
                                                                 ' after, so the item's visibility is decided for the
                                                                 ' user now set.
                                                                 user.SetValue(Nothing, number)
                                                                 tools.PerformClick()
                                                                 ' The item counts as offered only when its
                                                                 ' Visibility is Always.
                                                                 offered.Add(legacy.Visibility = DevExpress.XtraBars.BarItemVisibility.Always)
                                                             Next
                                                             ' The legacy chart is opened while user "0", the
                                                             ' last value the loop left, is still set.
                                                             Dialog(AddressOf legacy.PerformClick, "FrmTree",
                                                                    Sub(tree)
                                                                        ' The legacy tree fills after it opens, so the
                                                                        ' callback polls for node 311 for up to 30 s.
                                                                        Dim accounts = CType(Member(tree, "TreeList1"), DevExpress.XtraTreeList.TreeList), giveUp = Now.AddSeconds(30)
                                                                        Do
                                                                            Application.DoEvents() : Threading.Thread.Sleep(20)
                                                                        Loop Until accounts.FindNodeByFieldValue("TreeNum", "311") IsNot Nothing OrElse Now > giveUp
                                                                        ' listed is read once more after the loop, so a
                                                                        ' timeout leaves it False.
                                                                        listed = accounts.FindNodeByFieldValue("TreeNum", "311") IsNot Nothing
                                                                    End Sub)
                                                         Finally
                                                             ' The admin's user is put back before the chart
                                                             ' closes, even when an assertion fails.
                                                             user.SetValue(Nothing, was)
                                                             Boxes(AddressOf chart.Close)
                                                         End Try
                                                     End Using
                                                 End Sub)
        ' The admin is not offered the item; user "0" is.
        Assert.Equal({False, True}, offered)
        Assert.True(listed)
    End Sub
    <Fact>
    Public Sub CashBoxCardSavesACashBoxWithItsSettlementAccountAndLoadsItBack()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
                                                     Using main As New FrmMain()
                                                         Noting(main, AddressOf main.Show)
                                                         ' Card opens the cash box card through its ribbon
                                                         ' item and finds it by type name, throwing unless
                                                         ' exactly one is open.
                                                         Dim Card = Function() As Form
                                                                        ClosingBoxes(AddressOf Ribbon(main, "BarKhazena").PerformClick)
                                                                        Return Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmAccountCard")
                                                                    End Function
                                                         Dim box = Card()
                                                         Try
                                                             ' No name: the card's message; then a named cash box whose shift shortages settle into the main cash box.
                                                             Assert.Contains("أدخل اسم الحساب ونوعه.", Boxes(AddressOf CType(Field(box, "SaveAccount"), Button).PerformClick))
                                                             ' The name typed here is what the second opening
                                                             ' searches for.
                                                             Field(box, "TreeName").Text = "Branch cash box"
                                                             ' The mobile number is typed so that it can be
                                                             ' checked when read back.
                                                             Field(box, "MobileNo").Text = "0912345678"
                                                             ' Down on the settlement account's name opens the
                                                             ' account search, which is answered with 1111.
                                                             Boxes(Sub() Press(Field(box, "ShiftSettlementTreeName"), Keys.Down), "1111")
                                                             ' The named save raises no box.
                                                             Assert.Equal("", Boxes(AddressOf CType(Field(box, "SaveAccount"), Button).PerformClick))
                                                         Finally
                                                             Boxes(AddressOf box.Close)
                                                         End Try
                                                         ' Opened again, the card lists it among the cash boxes and loads its settlement account.
                                                         box = Card()
                                                         Try
                                                             Dim list = CType(Member(box, "TreeList1"), DevExpress.XtraTreeList.TreeList)
                                                             ' The node focused by name is the account that
                                                             ' CardMenuOpen then opens.
                                                             list.FocusedNode = list.FindNodeByFieldValue("TreeName", "Branch cash box")
                                                             ' The new cash box sits under 111.
                                                             Assert.Equal("111", CStr(list.FocusedNode.ParentNode.GetValue("TreeNum")))
                                                             ' CardMenuOpen is clicked inside Boxes; the fields
                                                             ' are read from the card after it.
                                                             Boxes(AddressOf CType(Member(box, "CardMenuOpen"), DevExpress.XtraBars.BarItem).PerformClick)
                                                             Assert.Equal("13", Field(box, "ShiftSettlementTreeID").Text)
                                                             ' The mobile number comes back as typed.
                                                             Assert.Equal("0912345678", Field(box, "MobileNo").Text)
                                                         Finally
                                                             Boxes(AddressOf box.Close)
                                                         End Try
                                                     End Using
                                                 End Sub)
    End Sub
    <Fact>
    Public Sub ChartSettingsSaveTheCardRootsAndReadThemBack()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
                                                     Using main As New FrmMain()
                                                         Noting(main, AddressOf main.Show)
                                                         ' Settings opens the chart settings screen through
                                                         ' its ribbon item; Single throws unless exactly one
                                                         ' FrmTreeStatic is open.
                                                         Dim Settings = Function() As FrmTreeStatic
                                                                            ClosingBoxes(AddressOf Ribbon(main, "BarTreeStatic").PerformClick)
                                                                            Return Application.OpenForms.OfType(Of FrmTreeStatic)().Single()
                                                                        End Function
                                                         ' Picks a root in the account search opened by the name box's button.
                                                         Dim Pick = Sub(form As Form, root As String, account As String)
                                                                        ' Each root has a name editor called TreeName_ plus
                                                                        ' the root's name.
                                                                        Dim name = CType(Field(form, "TreeName_" & root), DevExpress.XtraEditors.ButtonEdit)
                                                                        ' Clicking the editor's first button opens the
                                                                        ' account search, which is answered with account.
                                                                        Boxes(Sub() name.PerformClick(name.Properties.Buttons(0)), account)
                                                                    End Sub
                                                         ' The first opening reads the settings as the
                                                         ' company has them.
                                                         Dim screen = Settings()
                                                         Try
                                                             ' It opens on the company's roots: the expense cards under the administrative expenses.
                                                             Assert.Equal("27", Field(screen, "TreeID_Masrof").Text)
                                                             ' The name shown beside TreeID_Masrof is checked as
                                                             ' well as its id.
                                                             Assert.Equal("مصروفات إدارية وعمومية", Field(screen, "TreeName_Masrof").Text)
                                                             ' Expense cards under the marketing expenses, representatives under the other debtors.
                                                             Pick(screen, "Masrof", "312")
                                                             ' Masrof moves to 312 and Mandob to 116 before the
                                                             ' save.
                                                             Pick(screen, "Mandob", "116")
                                                             ' The save raises no box.
                                                             Assert.Equal("", Boxes(AddressOf CType(Field(screen, "BtnSave"), Button).PerformClick))
                                                         Finally
                                                             Boxes(AddressOf screen.Close)
                                                         End Try
                                                         ' Reopened, the screen shows what was saved.
                                                         screen = Settings()
                                                         Try
                                                             Assert.Equal("28", Field(screen, "TreeID_Masrof").Text)
                                                             Assert.Equal("12", Field(screen, "TreeID_Mandob").Text)
                                                             ' The signed-in session's TreeDr row must hold the
                                                             ' same value, so the save reached it and not only
                                                             ' the screen.
                                                             Assert.Equal(28D, CDec(SignedInCompany.Session("TreeDr")("TreeID_Masrof")))
                                                             ' Put back for the other tests.
                                                             Pick(screen, "Masrof", "311")
                                                             ' The roots are put back to 311 and 117.
                                                             Pick(screen, "Mandob", "117")
                                                             ' Putting them back must also save without a box.
                                                             Assert.Equal("", Boxes(AddressOf CType(Field(screen, "BtnSave"), Button).PerformClick))
                                                         Finally
                                                             Boxes(AddressOf screen.Close)
                                                         End Try
                                                     End Using
                                                 End Sub)
    End Sub
    <Fact>
    Public Sub CardSettlementPostsTheCountedAmountIntoTheBank()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
                                                                  Using main As New FrmMain()
                                                                      Noting(main, AddressOf main.Show)
                                                                      ' The admin has no card box of his own: the screen says so and the account is picked by hand.
                                                                      Boxes(AddressOf Ribbon(main, "BarQaidTaswyaCard").PerformClick)
                                                                      ' The card settlement opens as a FrmQaidMaly; number
                                                                      ' is declared outside the Try for the statement
                                                                      ' check below.
                                                                      Dim screen = Application.OpenForms.OfType(Of FrmQaidMaly)().Single(), number As String
                                                                      ' T finds a control by name anywhere under the
                                                                      ' screen.
                                                                      Dim T = Function(name As String) screen.Controls.Find(name, True).Single()
                                                                      Try
                                                                          ' The bank itself is where the card money goes: picking it is refused; the card account is taken.
                                                                          Dim name = CType(T("TreeName"), DevExpress.XtraEditors.ButtonEdit)
                                                                          ' Picking 1122 through the editor's first button
                                                                          ' must be refused with the screen's message.
                                                                          Assert.Contains("لا يـمكن إختيار نفس الحسـاب", Boxes(Sub() name.PerformClick(name.Properties.Buttons(0)), "1122"))
                                                                          ' A second pick through the same button takes 1121.
                                                                          Boxes(Sub() name.PerformClick(name.Properties.Buttons(0)), "1121")
                                                                          ' 60 counted in card slips: posted into the bank, the surplus over the card account's book balance to the variance account.
                                                                          T("Currda").Text = "60"
                                                                          ' A note is typed together with the counted amount.
                                                                          T("Note").Text = "Card slips of the day"
                                                                          ' BtnAddQaidRow adds and saves the settlement
                                                                          ' without raising any box.
                                                                          Assert.Equal("", Boxes(AddressOf CType(T("BtnAddQaidRow"), Button).PerformClick))
                                                                          ' "0" shows that the settlement has been posted.
                                                                          Assert.Equal("0", T("DocumentWait").Text)
                                                                          ' Its DocumentNo is kept, to find its line in the
                                                                          ' bank's statement.
                                                                          number = T("DocumentNo").Text
                                                                      Finally
                                                                          Boxes(AddressOf screen.Close)
                                                                      End Try
                                                                      ClosingBoxes(AddressOf Ribbon(main, "BarTreeHaraka").PerformClick)
                                                                      Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                                      Try
                                                                          ' Enter on TreeName opens the account search, which
                                                                          ' is answered with 1122.
                                                                          Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "1122")
                                                                          Dim lines = Shown(statement, "BtnSearch", "GridView1")
                                                                          ' The settlement's line, found by its DocumentNo,
                                                                          ' must carry the 60 in ma.
                                                                          Assert.Equal(60D, CDec(lines.GetRowCellValue(Rows(lines, "DocumentNo", number).Single(), "ma")))
                                                                      Finally
                                                                          Boxes(AddressOf statement.Close)
                                                                      End Try
                                                                  End Using
                                                              End Sub)
    End Sub
    ' Opens an account card from its ribbon item.
    Private Shared Function Card(main As FrmMain, item As String) As Form
        ' Opens the card through its ribbon item, closing any box raised meanwhile, and finds it
        ' by type name; Single throws unless exactly one FrmAccountCard is open.
        ClosingBoxes(AddressOf Ribbon(main, item).PerformClick)
        Return Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmAccountCard")
    End Function

    ' Saves a new account under the card's root; returns its number.
    Private Shared Function NewAccount(main As FrmMain, item As String, name As String) As String
        ' The card is opened afresh for each account, so one save does not see another's typing.
        Dim box = Card(main, item)
        Try
            Field(box, "TreeName").Text = name
            ' Where other tests have posted on the root itself (the fixed asset tests post on other debtors), the card first asks
            ' to move those postings to the new account: yes.
            Dim said = LedgerTests.Boxes(AddressOf CType(Field(box, "SaveAccount"), Button).PerformClick)
            ' AndAlso binds tighter than OrElse. The save passes when it raised no box, or when it
            ' raised exactly one holding the screen's message about postings on the root; " | "
            ' appears only when two or more boxes were answered.
            Assert.True(said = "" OrElse said.Contains("الحساب الرئيسي لديه حركة") AndAlso Not said.Contains(" | "), said)
            ' TreeNum is read after the save and returned to the caller.
            Return Field(box, "TreeNum").Text
        Finally
            ' The Return inside Try still runs Finally, so the card is closed before the number
            ' reaches the caller.
            Boxes(AddressOf box.Close)
        End Try
    End Function

    <Fact>
    Public Sub RepresentativeAndBankCardsSaveUnderTheirRoots()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
                                                     Using main As New FrmMain()
                                                         Noting(main, AddressOf main.Show)
                                                         ' Guid "N" gives 32 hex digits with no hyphens. The
                                                         ' first six make the names differ between runs, so
                                                         ' each name is found once in the shared company.
                                                         Dim rep = "Rep " & Guid.NewGuid().ToString("N").Substring(0, 6), bank = "Bank " & Guid.NewGuid().ToString("N").Substring(0, 6)
                                                         ' No name: the representative card's message; then a named representative and a bank.
                                                         Dim box = Card(main, "BarMandob")
                                                         Try
                                                             ' The save of an unnamed card must be refused with
                                                             ' the card's message.
                                                             Assert.Contains("أدخل اسم الحساب ونوعه.", Boxes(AddressOf CType(Field(box, "SaveAccount"), Button).PerformClick))
                                                         Finally
                                                             Boxes(AddressOf box.Close)
                                                         End Try
                                                         ' A fresh representative card saves the named
                                                         ' account.
                                                         NewAccount(main, "BarMandob", rep)
                                                         ' The bank is saved the same way on its own card.
                                                         NewAccount(main, "BarBank", bank)
                                                         ' The other debtors, other creditors and expense cards are the same card on their own roots: one each.
                                                         Dim others = {({"BarOtherMaden", "Debtor ", "116"}), ({"BarOtherDaen", "Creditor ", "222"}), ({"BarMasrof", "Expense ", "311"})}.Select(Function(c) {c(0), c(1) & Guid.NewGuid().ToString("N").Substring(0, 6), c(2)}).ToArray()
                                                         ' Each entry is {ribbon item, name with its own
                                                         ' suffix, expected root}. The entries are made once,
                                                         ' so the same names are searched for below.
                                                         For Each other In others
                                                             ' One account is saved on each of the three cards.
                                                             NewAccount(main, other(0), other(1))
                                                         Next
                                                         ' Opened again, each card lists its account under its root.
                                                         For Each saved In {({"BarMandob", rep, "117"}), ({"BarBank", bank, "112"})}.Concat(others)
                                                             ' The representative's and bank's entries, with
                                                             ' roots 117 and 112, are checked together with the
                                                             ' other three.
                                                             box = Card(main, saved(0))
                                                             Try
                                                                 ' The card's TreeList1 is read through Member.
                                                                 Dim list = CType(Member(box, "TreeList1"), DevExpress.XtraTreeList.TreeList)
                                                                 ' The saved account's parent number must be the root
                                                                 ' its entry names; a name that is not found gives
                                                                 ' Nothing and fails with an exception.
                                                                 Assert.Equal(saved(2), CStr(list.FindNodeByFieldValue("TreeName", saved(1)).ParentNode.GetValue("TreeNum")))
                                                             Finally
                                                                 Boxes(AddressOf box.Close)
                                                             End Try
                                                         Next
                                                     End Using
                                                 End Sub)
    End Sub
    <Fact>
    Public Sub CashSettlementPostsTheCountedCashIntoTheMainCashBox()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
                                                                  Using main As New FrmMain()
                                                                      Noting(main, AddressOf main.Show)
                                                                      ' A cashier's till, made on the cash box card, is counted and settled.
                                                                      Dim tillName = "Till " & Guid.NewGuid().ToString("N").Substring(0, 6), till = NewAccount(main, "BarKhazena", tillName)
                                                                      ' The till's number must begin with 111, under the
                                                                      ' cash boxes' root where the card saved it.
                                                                      Assert.StartsWith("111", till)
                                                                      ' The settlement screen opens inside Boxes, so any
                                                                      ' message it raises on opening is answered.
                                                                      Boxes(AddressOf Ribbon(main, "BarQaidTaswya").PerformClick)
                                                                      ' number is declared outside the Try, to be used
                                                                      ' after the screen closes.
                                                                      Dim screen = Application.OpenForms.OfType(Of FrmQaidMaly)().Single(), number As String
                                                                      Dim T = Function(name As String) screen.Controls.Find(name, True).Single()
                                                                      Try
                                                                          ' The main cash box is where the cash goes: picking it is refused; the till is taken.
                                                                          Dim name = CType(T("TreeName"), DevExpress.XtraEditors.ButtonEdit)
                                                                          ' Picking 1111 through the editor's first button
                                                                          ' must be refused with the screen's message.
                                                                          Assert.Contains("لا يـمكن إختيار نفس الحسـاب", Boxes(Sub() name.PerformClick(name.Properties.Buttons(0)), "1111"))
                                                                          ' The till is searched for by the number that
                                                                          ' NewAccount returned.
                                                                          Boxes(Sub() name.PerformClick(name.Properties.Buttons(0)), till)
                                                                          ' The name editor then shows the till's name.
                                                                          Assert.Equal(tillName, name.Text)
                                                                          ' 40 counted in the till: posted into the main cash box.
                                                                          T("Currda").Text = "40"
                                                                          ' A note is typed together with the counted amount.
                                                                          T("Note").Text = "Till counted at closing"
                                                                          ' BtnAddQaidRow saves and posts the settlement
                                                                          ' without raising any box.
                                                                          Assert.Equal("", Boxes(AddressOf CType(T("BtnAddQaidRow"), Button).PerformClick))
                                                                          ' "0" shows that it has been posted.
                                                                          Assert.Equal("0", T("DocumentWait").Text)
                                                                          number = T("DocumentNo").Text
                                                                      Finally
                                                                          Boxes(AddressOf screen.Close)
                                                                      End Try
                                                                      ClosingBoxes(AddressOf Ribbon(main, "BarTreeHaraka").PerformClick)
                                                                      Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                                      Try
                                                                          ' Enter on TreeName opens the account search, which
                                                                          ' is answered with 1111.
                                                                          Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "1111")
                                                                          Dim lines = Shown(statement, "BtnSearch", "GridView1")
                                                                          ' The settlement's line, found by its DocumentNo,
                                                                          ' carries the 40 in ma.
                                                                          Assert.Equal(40D, CDec(lines.GetRowCellValue(Rows(lines, "DocumentNo", number).Single(), "ma")))
                                                                      Finally
                                                                          Boxes(AddressOf statement.Close)
                                                                      End Try
                                                                  End Using
                                                              End Sub)
    End Sub
    <Fact>
    Public Sub FinancialVoucherPaysTwoExpensesFromTheCashBox()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
                                                                  Using main As New FrmMain()
                                                                      Noting(main, AddressOf main.Show)
                                                                      ' The financial voucher screen opens through its
                                                                      ' ribbon item.
                                                                      ClosingBoxes(AddressOf Ribbon(main, "BarFinancialTxn").PerformClick)
                                                                      ' qaid is declared outside the Try for the statement
                                                                      ' check made after closing.
                                                                      Dim screen = Application.OpenForms.OfType(Of FrmFinancialVoucher)().Single(), qaid As String
                                                                      ' M reads a member of the voucher screen by name,
                                                                      ' through Member.
                                                                      Dim M = Function(n As String) Member(screen, n)
                                                                      Try
                                                                          ' The template has no book of financial vouchers: the screen's own button makes one.
                                                                          If M("BookEditor").Text = "" Then Boxes(Sub() M("BtnCreateBook").PerformClick())
                                                                          ' The main account editor's first button opens the
                                                                          ' account search, which is answered with 1111.
                                                                          Boxes(Sub() M("MainAccountEditor").PerformClick(M("MainAccountEditor").Properties.Buttons(0)), "1111")
                                                                          ' Each line's account is picked with the account cell's button; a negative amount leaves the main cash box.
                                                                          Dim lines = CType(M("LinesView"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                                          ' Line focuses the first row that is neither a
                                                                          ' header nor given an account yet, on its TreeName
                                                                          ' column; it picks account there and returns that
                                                                          ' row's handle.
                                                                          Dim Line = Function(account As String) As Integer
                                                                                         ' First throws when no such row is left.
                                                                                         lines.FocusedRowHandle = Enumerable.Range(0, lines.RowCount).First(Function(r) Not CBool(lines.GetRowCellValue(r, "IsHeader")) AndAlso Convert.ToString(lines.GetRowCellValue(r, "TreeName")) = "")
                                                                                         lines.FocusedColumn = lines.Columns("TreeName")
                                                                                         ' The arguments carry an Ellipsis editor button,
                                                                                         ' which the account cell's button handler takes as a
                                                                                         ' request to search.
                                                                                         Dim ellipsis As New DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
                                                                                         ' The private RepoAccountButton handler is invoked
                                                                                         ' with the repository item and those arguments
                                                                                         ' inside Boxes, which answers the search with
                                                                                         ' account.
                                                                                         Boxes(Sub() screen.GetType().GetMethod("RepoAccountButton", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(screen, {M("RepoAccount"), ellipsis}), account)
                                                                                         Return lines.FocusedRowHandle
                                                                                     End Function
                                                                          ' 3122 is picked first, before any amount is typed.
                                                                          Dim advertising = Line("3122")
                                                                          ' Saved with no amount on the line: the screen's message.
                                                                          Assert.Contains("لا يُقبل صفر", Boxes(Sub() M("BtnVoucherPostingAction").PerformClick()))
                                                                          ' Amounts go on the handles Line returned: -80 on
                                                                          ' the 3122 row, and -20 on the 3121 row picked next.
                                                                          lines.SetRowCellValue(advertising, "Amount", -80D)
                                                                          lines.SetRowCellValue(Line("3121"), "Amount", -20D)
                                                                          M("NoteEditor").Text = "Leaflets and sales commissions"
                                                                          ' With amounts and a note, saving and approving
                                                                          ' raises no box.
                                                                          Assert.Equal("", Boxes(Sub() M("BtnVoucherPostingAction").PerformClick()))
                                                                          ' The status label must report the voucher saved and
                                                                          ' approved.
                                                                          Assert.Contains("حُفظ واعتُمد", M("StatusLabel").Text)
                                                                          ' The entry's number is read from QaidNumberEditor
                                                                          ' before the screen closes.
                                                                          qaid = M("QaidNumberEditor").Text
                                                                      Finally
                                                                          Boxes(AddressOf screen.Close)
                                                                      End Try
                                                                      ' Its journal entry shows in the advertising account's statement.
                                                                      ClosingBoxes(AddressOf Ribbon(main, "BarTreeHaraka").PerformClick)
                                                                      Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                                                                      Try
                                                                          ' Enter on TreeName opens the account search, which
                                                                          ' is answered with 3122.
                                                                          Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "3122")
                                                                          Dim entries = Shown(statement, "BtnSearch", "GridView1")
                                                                          ' The entry's line on 3122, found by its QaidID,
                                                                          ' must carry the 80 in ma.
                                                                          Assert.Equal(80D, CDec(entries.GetRowCellValue(Rows(entries, "QaidID", qaid).Single(), "ma")))
                                                                      Finally
                                                                          Boxes(AddressOf statement.Close)
                                                                      End Try
                                                                  End Using
                                                              End Sub)
    End Sub
    <Fact>
    Public Sub DailyJournalMovementListsAPostedEntryWithItsLines()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
                                                     Using main As New FrmMain()
                                                         Noting(main, AddressOf main.Show)
                                                         ' An entry of 45: fuel paid from the main cash box, posted.
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarQaidMaly").PerformClick)
                                                         ' number is declared outside the Try for the
                                                         ' movement check below.
                                                         Dim journal = Application.OpenForms.OfType(Of FrmQaidMaly)().Single(), number As String
                                                         Try
                                                             journal.Controls.Find("QaidNote", True).Single().Text = "Fuel for the delivery van"
                                                             ' The results of the two lines are not checked here;
                                                             ' only the movement report is.
                                                             TypeLine(journal, "3221", "Currma", 45D)
                                                             TypeLine(journal, "1111", "Currda", 45D)
                                                             ' The journal's DocumentNo is read before posting.
                                                             number = journal.Controls.Find("DocumentNo", True).Single().Text
                                                             ' The posting's confirmation is answered inside
                                                             ' Boxes.
                                                             Boxes(AddressOf CType(journal.Controls.Find("BtnQaidDon", True).Single(), Button).PerformClick)
                                                         Finally
                                                             Boxes(AddressOf journal.Close)
                                                         End Try
                                                         ' The day's journal movement lists both lines of it.
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarQaidHaraka").PerformClick)
                                                         ' The daily movement screen opens as FrmQaidHaraka
                                                         ' through its ribbon item.
                                                         Dim movement = Application.OpenForms.OfType(Of FrmQaidHaraka)().Single()
                                                         Try
                                                             ' Shown searches with the screen's defaults and
                                                             ' waits for rows.
                                                             Dim lines = Shown(movement, "BtnSearch", "GridView1")
                                                             Dim mine = Rows(lines, "DocumentNo", number)
                                                             ' On failure, the message gives the number, the
                                                             ' view's column field names and its row count, to
                                                             ' show what the report returned.
                                                             Assert.True(mine.Count = 2, number & ": " & String.Join(",", lines.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Select(Function(c) c.FieldName)) & " rows " & lines.RowCount)
                                                             ' For each of the two lines, ma plus da must give
                                                             ' 45, whichever side the amount sits on.
                                                             Assert.Equal({45D, 45D}, mine.Select(Function(r) CDec(lines.GetRowCellValue(r, "ma")) + CDec(lines.GetRowCellValue(r, "da"))))
                                                         Finally
                                                             Boxes(AddressOf movement.Close)
                                                         End Try
                                                     End Using
                                                 End Sub)
    End Sub
    <Fact>
    Public Sub GroupedMovementReportForOneAccountInOneCurrencyListsThatAccount()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
                                                     Using main As New FrmMain()
                                                         Noting(main, AddressOf main.Show)
                                                         ' Stationery of 12 paid from the main cash box, posted.
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarQaidMaly").PerformClick)
                                                         ' The journal is found as the single open
                                                         ' FrmQaidMaly.
                                                         Dim journal = Application.OpenForms.OfType(Of FrmQaidMaly)().Single()
                                                         Try
                                                             journal.Controls.Find("QaidNote", True).Single().Text = "Stationery for the office"
                                                             ' The debit line on 3112, then the credit line on
                                                             ' 1111; their results are not checked here.
                                                             TypeLine(journal, "3112", "Currma", 12D)
                                                             TypeLine(journal, "1111", "Currda", 12D)
                                                             ' The posting's confirmation is answered inside
                                                             ' Boxes.
                                                             Boxes(AddressOf CType(journal.Controls.Find("BtnQaidDon", True).Single(), Button).PerformClick)
                                                         Finally
                                                             Boxes(AddressOf journal.Close)
                                                         End Try
                                                         ' The grouped report for that account in its line's currency has the account's one row.
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarQaidHaraka").PerformClick)
                                                         ' report is filled by the Dialog callback and read
                                                         ' after the dialog closes.
                                                         Dim movement = Application.OpenForms.OfType(Of FrmQaidHaraka)().Single(), report As DataTable = Nothing
                                                         Try
                                                             Dim lines = Shown(movement, "BtnSearch", "GridView1")
                                                             ' First throws when no row's TreeName starts with
                                                             ' "3112-". The account's TreeID and CurrID are taken
                                                             ' from that row.
                                                             Dim line = Enumerable.Range(0, lines.RowCount).First(Function(r) Convert.ToString(lines.GetRowCellValue(r, "TreeName")).StartsWith("3112-"))
                                                             ' TreeID and CurrID are typed into the screen's
                                                             ' filter fields, so the grouped print covers this
                                                             ' account in this currency.
                                                             movement.Controls.Find("TreeID", True).Single().Text = CStr(lines.GetRowCellValue(line, "TreeID"))
                                                             movement.Controls.Find("CurrID", True).Single().Text = CStr(lines.GetRowCellValue(line, "CurrID"))
                                                             ' The print item is a non-public property read with
                                                             ' Prop. The report window, opened as FrmReport, is
                                                             ' handed to the callback, which reads the DataTable
                                                             ' under the previewed report.
                                                             Dialog(AddressOf CType(Prop(movement, "ReportActionBtnGroupPrint"), DevExpress.XtraBars.BarItem).PerformClick, "FrmReport",
                                                                    Sub(f) report = CType(CType(CType(Prop(f, "docViewer"), DevExpress.XtraPrinting.Preview.DocumentViewer).DocumentSource, DevExpress.XtraReports.UI.XtraReport).DataSource, DataTable))
                                                             ' The report's rows must come down to one, numbered
                                                             ' 3112.
                                                             Assert.Equal({"3112"}, report.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("TreeNum"))))
                                                         Finally
                                                             Boxes(AddressOf movement.Close)
                                                         End Try
                                                     End Using
                                                 End Sub)
    End Sub
    <Fact>
    Public Sub AccountBalancesShowAnAccountsPostedBalance()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
                                                     Using main As New FrmMain()
                                                         Noting(main, AddressOf main.Show)
                                                         ' Customs duties of 70 paid from the main cash box, posted.
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarQaidMaly").PerformClick)
                                                         ' The journal is found as the single open
                                                         ' FrmQaidMaly.
                                                         Dim journal = Application.OpenForms.OfType(Of FrmQaidMaly)().Single()
                                                         Try
                                                             journal.Controls.Find("QaidNote", True).Single().Text = "Customs duties paid"
                                                             ' 3224 goes on the debit side and 1111 on the credit
                                                             ' side.
                                                             TypeLine(journal, "3224", "Currma", 70D)
                                                             TypeLine(journal, "1111", "Currda", 70D)
                                                             ' The posting's confirmation is answered inside
                                                             ' Boxes.
                                                             Boxes(AddressOf CType(journal.Controls.Find("BtnQaidDon", True).Single(), Button).PerformClick)
                                                         Finally
                                                             Boxes(AddressOf journal.Close)
                                                         End Try
                                                         ' The balances screen opens as FrmTreeMelsavel.
                                                         ClosingBoxes(AddressOf Ribbon(main, "BarTreeMelsavel").PerformClick)
                                                         Dim balances = Application.OpenForms.OfType(Of FrmTreeMelsavel)().Single()
                                                         Try
                                                             ' The customs account carries the posted 70.
                                                             Dim accounts = Shown(balances, "BtnSearch", "GridView1")
                                                             ' The row for 3224 must show exactly 70 in
                                                             ' TreeMelsavel.
                                                             Assert.Equal(70D, CDec(accounts.GetRowCellValue(Rows(accounts, "TreeNum", "3224").Single(), "TreeMelsavel")))
                                                         Finally
                                                             Boxes(AddressOf balances.Close)
                                                         End Try
                                                     End Using
                                                 End Sub)
    End Sub
    <Fact>
    Public Sub InventoryItemTransferredIntoAFixedAssetPostsItsEntry()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الأصول الثابتة", "المخزون", "الفواتير"}, Sub()
            Using main As New FrmMain()
                Noting(main, AddressOf main.Show)
                ' Two copiers bought in at 900 on an approved purchase invoice.
                StoresTests.SaveItem(main, "Copier XR-20", "900", "6221000000614")
                ' Two copiers at 900 each are entered on the approved purchase invoice.
                SalesTests.Approved(main, "BarFatoraShra", {"6221000000614", "2", "900"})
                ' The transfer screen opens through its ribbon item; qaid is declared outside the
                ' Try for the statement check below.
                ClosingBoxes(AddressOf Ribbon(main, "BarFixedAssetInventoryTransfer").PerformClick)
                Dim screen = Application.OpenForms.OfType(Of FrmFixedAssetInventoryTransfer)().Single(), qaid As String
                Dim T = Function(name As String) screen.Controls.Find(name, True).Single()
                Try
                    ' The copier picked in the item search, the store in its list, the asset, stock and depreciation accounts in
                    ' the account search (other debtors stands for the asset account, as the chart has no fixed assets account;
                    ' provisions and bank charges for the depreciation ones, as in the depreciation test).
                    SalesTests.Boxes(Sub() Press(T("ItemName"), Keys.Down), Function() T("ItemName").Text <> "", pick:=Function(box) StoresTests.Pick(box, "Copier XR-20"))
                    ' The item name shows the copier that was picked.
                    Assert.Equal("Copier XR-20", T("ItemName").Text)
                    ' The store's search is answered with "1".
                    LedgerTests.Boxes(Sub() Press(T("StoreName"), Keys.Down), "1")
                    ' Down on each account name opens the account search: 116, 1142, 214 and 3114
                    ' in turn.
                    Boxes(Sub() Press(T("AssetTreeName"), Keys.Down), "116")
                    Boxes(Sub() Press(T("InventoryTreeName"), Keys.Down), "1142")
                    Boxes(Sub() Press(T("AccumDepTreeName"), Keys.Down), "214")
                    Boxes(Sub() Press(T("DepExpenseTreeName"), Keys.Down), "3114")
                    T("AssetName").Text = "Copier, front office"
                    T("UnitCost").Text = "900"
                    T("UsefulLifeMonths").Text = "60"
                    ' Three of the two in stock: refused with the screen's message; then one, posted with its entry.
                    T("Quantity").Text = "3"
                    ' A quantity of 3 against 2 in stock must be refused with the screen's
                    ' message.
                    Assert.Contains("رصيد المخزن لا يكفي للتحويل إلى أصل", Boxes(AddressOf CType(T("BtnConvertToAsset"), Button).PerformClick))
                    T("Quantity").Text = "1"
                    ' A quantity of 1 converts, and the message reports the entry's number.
                    Dim said = Boxes(AddressOf CType(T("BtnConvertToAsset"), Button).PerformClick)
                    Assert.Contains("تم التحويل بقيد رقم", said)
                    ' The regex takes the digits after the message's colon and space, so a message
                    ' ending ": 412" gives "412". With no match Value is "", and the statement
                    ' lookup below then finds no row.
                    qaid = Text.RegularExpressions.Regex.Match(said, "تم التحويل بقيد رقم: (\d+)").Groups(1).Value
                    ' The screen's list shows the transfer at its cost.
                    Dim list = CType(Prop(screen, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    ' The asset's name in the list ends with "-" followed by the typed name;
                    ' Single throws unless exactly one row does.
                    Dim row = Enumerable.Range(0, list.RowCount).Single(Function(r) Convert.ToString(list.GetRowCellValue(r, "FixedAssetName")).EndsWith("-Copier, front office"))
                    ' Cost and quantity are compared as one pair: 900 for one copier.
                    Assert.Equal({900D, 1D}, {CDec(list.GetRowCellValue(row, "CostAmount")), CDec(list.GetRowCellValue(row, "Quantity"))})
                Finally
                    Boxes(AddressOf screen.Close)
                End Try
                ' Its entry puts the 900 on the asset account's statement.
                ClosingBoxes(AddressOf Ribbon(main, "BarTreeHaraka").PerformClick)
                Dim statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                Try
                    ' Enter on TreeName opens the account search, which is answered with 116.
                    Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "116")
                    Dim entries = Shown(statement, "BtnSearch", "GridView1")
                    ' The conversion's entry, found by its QaidID, must carry 900 in ma on 116.
                    Assert.Equal(900D, CDec(entries.GetRowCellValue(Rows(entries, "QaidID", qaid).Single(), "ma")))
                Finally
                    Boxes(AddressOf statement.Close)
                End Try
                ' The cash box's statement lists the cash purchase invoice, its lines made ready to show under it.
                ClosingBoxes(AddressOf Ribbon(main, "BarTreeHaraka").PerformClick)
                ' The statement screen is opened afresh, for the cash box.
                statement = Application.OpenForms.OfType(Of FrmTreeHaraka)().Single()
                Try
                    ' Enter on TreeName opens the account search, which is answered with 1111.
                    Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Enter), "1111")
                    ' Single throws unless exactly one row has FormType_Number "2"; that row's
                    ' details are what the toggle should bring.
                    Dim lines = Shown(statement, "BtnSearch", "GridView1"), invoice = Rows(lines, "FormType_Number", "2").Single()
                    ' The toggle is switched on after the rows are shown, which is what expands
                    ' the invoice's master row.
                    CType(statement.Controls.Find("ChShowFatoraDetails", True).Single(), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
                    Dim giveUp = Now.AddSeconds(30)
                    ' The expansion may follow on later messages, so the loop pumps them for up to
                    ' 30 s before the check.
                    Do While Not lines.GetMasterRowExpanded(invoice) AndAlso Now < giveUp
                        Application.DoEvents() : Threading.Thread.Sleep(20)
                    Loop
                    Assert.True(lines.GetMasterRowExpanded(invoice))
                Finally
                    Boxes(AddressOf statement.Close)
                End Try
            End Using
        End Sub)
    End Sub

    <Fact>
    Public Sub FixedAssetsDashboardCountsANewAssetAfterItsRefresh()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات", "الأصول الثابتة"}, Sub()
            ' Only board is used in the callback; its members are read through Member.
            LedgerTests.InModule("OpenWorkspaceFixedAssetsDashboard", Sub(workspace, board)
                ' Its assets and their capitalized cost, after its own refresh button (until they show what is expected).
                Dim Indicators = Function() {"pnlMetric1", "pnlMetric3"}.Select(Function(metric) Decimal.Parse(CType(Member(Member(board, metric), "lblValue"), Control).Text, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture)).ToArray()
                ' Refreshed clicks the dashboard's refresh and waits up to 5 s for the indicators
                ' to equal expected, then returns what they show.
                Dim Refreshed = Function(expected As Decimal()) As Decimal()
                                    Dim giveUp = Now.AddSeconds(5)
                                    ' The refresh and the wait run inside Boxes, so any box the
                                    ' refresh raises is answered.
                                    LedgerTests.Boxes(Sub()
                                                             CType(Member(Member(board, "workspaceFilterBar"), "btnRefresh"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                                                             ' AndAlso binds tighter than OrElse. With expected
                                                             ' Nothing only the time ends the loop, so the
                                                             ' baseline read waits the full 5 s.
                                                             Do
                                                                 Application.DoEvents() : Threading.Thread.Sleep(20)
                                                             Loop Until Now > giveUp OrElse expected IsNot Nothing AndAlso Indicators().SequenceEqual(expected)
                                                         End Sub)
                                    Return Indicators()
                                End Function
                ' The baseline {assets, cost}, read with no expected values.
                Dim before = Refreshed(Nothing)
                ' A generator of 7,500 over 60 months bought today, saved on the asset card with its depreciation accounts as
                ' the depreciation test gives them: one asset more and 7,500 more cost.
                Dim card = LedgerTests.Open(Of FrmFixedAssetCard)("BarFixedAssetCard")
                ' T finds a control by name anywhere under the card.
                Dim T = Function(name As String) card.Controls.Find(name, True).Single()
                Try
                    T("AssetName").Text = "Standby generator"
                    T("OriginalCost").Text = "7500"
                    T("UsefulLifeMonths").Text = "60"
                    ' Acquired and in service today, so the purchase falls in today's movement
                    ' list.
                    CType(T("AcquisitionDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today
                    CType(T("InServiceDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today
                    ' Down on each depreciation account name opens the account search, answered
                    ' with 214 and then with 3114.
                    Boxes(Sub() Press(T("AccumDepTreeName"), Keys.Down), "214")
                    Boxes(Sub() Press(T("DepExpenseTreeName"), Keys.Down), "3114")
                    ' The save raises no box.
                    Assert.Equal("", Boxes(AddressOf CType(T("BtnSave"), Button).PerformClick))
                Finally
                    Boxes(AddressOf card.Close)
                End Try
                ' A baseline of {4, 30000} must read {5, 37500}: one asset and 7,500 more.
                Assert.Equal({before(0) + 1D, before(1) + 7500D}, Refreshed({before(0) + 1D, before(1) + 7500D}))
                ' Its purchase today is in the movement list with its cost (the list may be filled after the indicators).
                Dim movements = CType(Member(board, "gvDetails"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' The list gets 30 s, polled every 50 ms, to show the generator's row.
                Dim listed = Now.AddSeconds(30)
                Do While Not Rows(movements, "الأصل", "Standby generator").Any() AndAlso Now < listed : Application.DoEvents() : Threading.Thread.Sleep(50) : Loop
                ' The row, found by its asset column, must carry 7,500 in the cost column.
                Assert.Equal(7500D, CDec(movements.GetRowCellValue(Rows(movements, "الأصل", "Standby generator").Single(), "التكلفة")))
            End Sub)
        End Sub)
    End Sub

    <Fact>
    Public Sub ReceiptsAndForeignCurrencyDashboardsShowApprovedVouchersAfterTheirRefresh()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"تعدد العملات", "المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            ' A Swiss franc at 3.9, saved on the exchange-rate screen.
            Dim rates = LedgerTests.Open(Of FrmCurrencySarf)("BarCurrencySarf")
            ' The rate is saved, and the screen is closed in Finally even when the save check
            ' fails.
            Try
                rates.Controls.Find("CurrName", True).Single().Text = "Swiss franc"
                rates.Controls.Find("CurrSarf", True).Single().Text = "3.9"
                ' The save must raise no box.
                Assert.Equal("", LedgerTests.Click(rates, "BtnSave"))
            Finally
                LedgerTests.Boxes(AddressOf rates.Close)
            End Try
            ' The collections, payments and settlements modules, each opened from its home tile: a receipt of 263 for scrap into
            ' the main cash box, a payment of 74 for advertising from it, a settlement of 58 drawn from the bank into it (the
            ' voucher test's typing; approving before the amount is refused).
            For Each kind In {({"Collections", "BarEsalQabd", "1111", "4211", "263", "Pallets sold"}), ({"Payments", "BarEsalSarf", "3122", "1111", "74", "Posters printed"}), ({"Settlements", "BarEsalTahweel", "1111", "1122", "58", "Change drawn from the bank"})}
                ' kind(0) is passed along, naming the module of this row.
                LedgerTests.InModule("workspaceHome_ModuleDefinitionRequested", Sub(workspace, board)
                    ' Its approved value and approved vouchers, after its own refresh button (until they show what is expected and its
                    ' movement list, loaded after them, the voucher).
                    Dim Indicators = Function() {"pnlMetric1", "pnlMetric2"}.Select(Function(metric) Decimal.Parse(CType(Member(Member(board, metric), "lblValue"), Control).Text, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture)).ToArray()
                    ' document starts as "" and is set after the baseline. The refresh loop below
                    ' captures the variable, so reads made after the voucher see its number.
                    Dim movements = CType(Member(board, "gvMovement"), DevExpress.XtraGrid.Views.Grid.GridView), document = ""
                    ' Refreshed clicks the refresh and waits up to 5 s until the indicators equal
                    ' expected and a movement row carries document; it returns the indicators as
                    ' shown.
                    Dim Refreshed = Function(expected As Decimal()) As Decimal()
                                        Dim giveUp = Now.AddSeconds(5)
                                        ' The wait runs inside Boxes, so any box the refresh
                                        ' raises is answered.
                                        LedgerTests.Boxes(Sub()
                                                                 CType(Member(Member(board, "workspaceFilterBar"), "btnRefresh"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                                                                 ' With expected Nothing only the 5 s end the loop,
                                                                 ' so the baseline read waits the full time.
                                                                 Do
                                                                     Application.DoEvents() : Threading.Thread.Sleep(20)
                                                                 Loop Until Now > giveUp OrElse expected IsNot Nothing AndAlso Indicators().SequenceEqual(expected) AndAlso Rows(movements, "DocumentNo", document).Count > 0
                                                             End Sub)
                                        Return Indicators()
                                    End Function
                    ' amount is the row's text converted to a decimal: "263" gives 263.
                    Dim before = Refreshed(Nothing), amount = CDec(kind(4))
                    ' Approved: its amount more approved value and one voucher more, listed with its amount.
                    document = Voucher(LedgerTests._main, kind(1), kind(2), kind(3), kind(4), kind(5))
                    ' With a baseline of {1000, 10} and 263 approved, the indicators must read
                    ' {1263, 11}.
                    Assert.Equal({before(0) + amount, before(1) + 1D}, Refreshed({before(0) + amount, before(1) + 1D}))
                    ' The voucher's row, found by its DocumentNo, must show its amount.
                    Assert.Equal(amount, CDec(movements.GetRowCellValue(Rows(movements, "DocumentNo", document).Single(), "Amount")))
                End Sub, kind(0))
            Next
            ' 50 francs bought into the main cash box from the bank (the foreign-currency test's typing): the foreign-currency
            ' module, refreshed, lists the purchase with its 50 francs and their 195.
            Dim bought = LedgerTests.Open(Of FrmCurrencyEsal)("BarCurrencyEsalShra"), number = ""
            ' F finds a control by name anywhere under the purchase screen.
            Dim F = Function(name As String) bought.Controls.Find(name, True).Single()
            Try
                ' Down on each account name opens the account search: 1111 for the ma side, then
                ' 1122 for the da side.
                LedgerTests.Boxes(Sub() LedgerTests.Press(F("TreeName_ma"), Keys.Down), "1111")
                LedgerTests.Boxes(Sub() LedgerTests.Press(F("TreeName_da"), Keys.Down), "1122")
                ' Enter on the currency name opens the search, which is answered with the franc
                ' saved above.
                LedgerTests.Boxes(Sub() LedgerTests.Press(F("CurrName_ma"), Keys.Enter), "Swiss franc")
                LedgerTests.Type(F("CurrEsalAlQema_ma"), "50")
                LedgerTests.Type(F("EsalNote"), "Francs bought")
                ' Approving must raise no box.
                Assert.Equal("", LedgerTests.Click(bought, "ReceiptPostingAction"))
                ' The number is read before the screen closes and searched for in the dashboard
                ' below.
                number = F("DocumentNo").Text
            Finally
                LedgerTests.Boxes(AddressOf bought.Close)
            End Try
            LedgerTests.InModule("OpenWorkspaceForeignCurrencyDashboard", Sub(workspace, board)
                ' list is the dashboard's details grid; giveUp allows 5 s for the refresh.
                Dim list = CType(Member(board, "gvDetails"), DevExpress.XtraGrid.Views.Grid.GridView), giveUp = Now.AddSeconds(5)
                ' The refresh and the wait run inside Boxes. The loop ends once the purchase's row
                ' appears or the time is up.
                LedgerTests.Boxes(Sub()
                                         CType(Member(Member(board, "workspaceFilterBar"), "btnRefresh"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                                         Do
                                             Application.DoEvents() : Threading.Thread.Sleep(20)
                                         Loop Until Now > giveUp OrElse Rows(list, "الرقم", number).Count > 0
                                     End Sub)
                ' Single throws unless the purchase is listed exactly once.
                Dim mine = Rows(list, "الرقم", number).Single()
                ' 50 francs at 3.9 make the 195.
                Assert.Equal({50D, 195D}, {CDec(list.GetRowCellValue(mine, "قيمة العملة")), CDec(list.GetRowCellValue(mine, "القيمة المقابلة"))})
            End Sub)
        End Sub)
    End Sub

    ''' <summary>Clicks the screen's button whose dialog of the named type opens after its work (async); use is given the dialog.</summary>
    Private Shared Function Read(screen As Form, button As String, name As String, use As Action(Of Form)) As String
        ' done is set by the callback, which ends the wait inside act.
        Dim done = False
        ' act clicks and then pumps messages until the named window has been handled or 30 s pass.
        ' A window that opens only after the button's work is thus still found while the timer
        ' lives.
        Return Dialog(Sub()
                          CType(screen.Controls.Find(button, True).Single(), Button).PerformClick()
                          Dim giveUp = Now.AddSeconds(30)
                          Do Until done OrElse Now > giveUp : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop
                      End Sub, name, Sub(box)
                                         ' use runs first and done is set after it, so a Dialog
                                         ' that did not time out returns after use has read the
                                         ' window.
                                         use(box)
                                         done = True
                                     End Sub)
    End Function

    <Fact>
    Public Sub TrialBalanceAccountDetailsListAPostedEntrysLine()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات"}, Sub()
            ' Window cleaning of 45 paid from the main cash box, typed in and posted, shows in the account's details by its number.
            Dim number = LedgerTests.Posted("Shop windows cleaned", "3122", "1111", 45D)
            ' The trial balance opens through its ribbon item.
            Dim balance = LedgerTests.Open(Of FrmMezanAlmoraja)("BarMezanAlmoraja")
            Try
                ' The accounts are searched once, before both passes.
                Dim accounts = LedgerTests.Shown(balance, "BtnSearch", "GridView1")
                ' Two passes. The first expects the first text; the second expects the text the
                ' details show after the extra posting made at the end of the first pass.
                For Each reconciled In {"الحركة مطابقة لنتيجة الحساب المحمّلة", "تغيرت البيانات؛ يجب تحديث الميزان"}
                    ' The row is focused anew on each pass, because BtnDetails opens the details
                    ' for the focused account.
                    accounts.FocusedRowHandle = LedgerTests.Rows(accounts, "TreeNum", "3122").Single()
                    ' said and debit are reset on each pass and filled by the callback.
                    Dim said = "", debit = 0D
                    ' Read clicks BtnDetails and waits for the details window; its label and grid
                    ' are read inside the callback.
                    Read(balance, "BtnDetails", "FrmTrialBalanceAccountDetails", Sub(box)
                                                                                     said = box.Controls.Find("LblReconciliation", True).Single().Text
                                                                                     Dim lines = CType(Prop(box, "ViewDetails"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                                                     ' The posted entry's line, found by its DocumentNo,
                                                                                     ' gives its ma.
                                                                                     debit = CDec(lines.GetRowCellValue(Rows(lines, "DocumentNo", number).Single(), "ma"))
                                                                                 End Sub)
                    Assert.Equal(reconciled, said)
                    ' The first entry's line still reads 45 on the second pass; the 15 is another
                    ' entry.
                    Assert.Equal(45D, debit)
                    ' Another entry posted while the balance is open: the details then say it is out of date (the screen's own check).
                    If reconciled.StartsWith("الحركة") Then LedgerTests.Posted("Shop windows cleaned again", "3122", "1111", 15D)
                Next
            Finally
                ' The balance is closed inside Boxes even when a check fails.
                LedgerTests.Boxes(AddressOf balance.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub JournalSearchFindsAPostedEntryAndItsLineOptionsShowItReadOnly()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات"}, Sub()
            ' An entry of 35 on 3122 against 1111; its number is searched for below.
            Dim number = LedgerTests.Posted("Courier for the bank papers", "3122", "1111", 35D)
            ' The journal opens through its ribbon item.
            Dim journal = LedgerTests.Open(Of FrmQaidMaly)("BarQaidMaly")
            Dim T = Function(name As String) journal.Controls.Find(name, True).Single()
            Try
                ' An entry number that is not in the book: the screen's message.
                T("QaidMalyID").Text = "987654"
                ' Enter on QaidMalyID, sent inside Boxes, must raise the screen's message for a
                ' number not in the book.
                Assert.Contains("تعذر العثور على القيد المطلوب", LedgerTests.Boxes(Sub() LedgerTests.Press(T("QaidMalyID"), Keys.Enter)))
                ' The search lists today's entries; the posted one picked by its number loads with its note and lines.
                Dialog(AddressOf CType(T("BtnSearchQaid"), Button).PerformClick, "FrmSearchQaid", Sub(box)
                    ' The search window's grid is read through Prop. Its rows may fill after it
                    ' opens, so the callback polls for up to 30 s.
                    Dim list = CType(Prop(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView), giveUp = Now.AddSeconds(30)
                    Do While Rows(list, "DocumentNo", number).Count = 0 AndAlso Now < giveUp : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop
                    ' Single throws unless the entry is listed exactly once.
                    list.FocusedRowHandle = Rows(list, "DocumentNo", number).Single()
                    ' The private GridView1_KeyDown handler is invoked with Nothing for sender and
                    ' arguments, so the focused entry is taken.
                    box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
                End Sub)
                ' Number, note and DocumentWait "0" are compared together, as one array.
                Assert.Equal({number, "Courier for the bank papers", "0"}, {T("DocumentNo").Text, T("QaidNote").Text, T("DocumentWait").Text})
                Dim lines = CType(Prop(journal, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' The first line carries the 35 on Currma.
                Assert.Equal(35D, CDec(lines.GetRowCellValue(0, "Currma")))
                ' A click on the first line's options cell: the options of a posted entry are shown for reading only.
                Dim status = ""
                ' status is filled by the callback. The act waits for it, because the options
                ' window opens only from the click's handler.
                Dialog(Sub()
                           ' The click arguments are built by hand: left button, one click at 0,0,
                           ' row handle 0, the colLineOptions column read through Member, and
                           ' Nothing for the last two arguments.
                           Dim click = New DevExpress.XtraGrid.Views.Grid.RowCellClickEventArgs(New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0), 0, CType(Member(journal, "colLineOptions"), DevExpress.XtraGrid.Columns.GridColumn), Nothing, Nothing)
                           ' RaiseRowCellClick is non-public on the view, so it is invoked by
                           ' reflection, as the grid itself would on a real click.
                           lines.GetType().GetMethod("RaiseRowCellClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(lines, {click})
                           Dim giveUp = Now.AddSeconds(10)
                           ' The wait pumps messages for up to 10 s until the callback has read
                           ' the status label.
                           Do Until status <> "" OrElse Now > giveUp : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop
                       End Sub, "FrmQaidLineOptions", Sub(box) status = box.Controls.Find("StatusLabel", True).Single().Text)
                ' The label must hold the screen's read-only text.
                Assert.Equal("القيد غير قابل للتعديل؛ الخيارات للعرض فقط.", status)
            Finally
                LedgerTests.Boxes(AddressOf journal.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub JournalAccountSearchShowsAPostedAccountsBalance()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات"}, Sub()
            ' The account search as the journal opens it (Enter on a line's account cell), searched for the main cash box:
            ' the figure its balance column shows for it once read.
            Dim Searched = Function() As String
                               ' The journal is opened afresh on each call, so each reading comes
                               ' from a new search.
                               Dim journal = LedgerTests.Open(Of FrmQaidMaly)("BarQaidMaly"), shown = ""
                               Dim lines = CType(Prop(journal, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                               Try
                                   ' The last row is focused on its TreeName column, where Enter
                                   ' opens the account search.
                                   lines.FocusedRowHandle = lines.RowCount - 1
                                   lines.FocusedColumn = lines.Columns("TreeName")
                                   ' The account search, opened as FrmSearchTree by Enter on the
                                   ' grid control, is handed to the callback instead of being
                                   ' answered.
                                   Dialog(Sub() LedgerTests.Press(CType(Prop(journal, "GridControl1"), Control), Keys.Enter), "FrmSearchTree", Sub(box)
                                       Dim list = CType(Prop(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView), search = box.Controls.Find("TxtSearch", True).Single(), giveUp = Now.AddSeconds(30)
                                       ' The search text is typed and Enter is sent through Press,
                                       ' so the search's own handler looks it up.
                                       search.Text = "1111"
                                       LedgerTests.Press(search, Keys.Enter)
                                       ' The loop pumps messages while shown is one of the three
                                       ' texts listed in its condition, and stops after 30 s
                                       ' whatever it shows.
                                       Do
                                           Application.DoEvents() : Threading.Thread.Sleep(20)
                                           ' The row for 1111 is looked up afresh on each pass, as
                                           ' the search may refill its rows.
                                           Dim row = Rows(list, "TreeNum", "1111")
                                           ' shown takes the display text of the balance column
                                           ' for that row, or "" when the row is not listed yet.
                                           shown = If(row.Count = 0, "", list.GetRowCellDisplayText(row(0), CType(Member(box, "colTreeMelsavel"), DevExpress.XtraGrid.Columns.GridColumn)))
                                       Loop While {"", "…", "غير متاح"}.Contains(shown) AndAlso Now < giveUp
                                   End Sub)
                               Finally
                                   ' The journal is closed inside Boxes even when the search
                                   ' fails.
                                   LedgerTests.Boxes(AddressOf journal.Close)
                               End Try
                               ' Returns the last display text read.
                               Return shown
                           End Function
            ' The first reading, taken before the posting below.
            Dim before = Searched()
            ' The first reading must not be the last of the three texts the loop waits past.
            Assert.NotEqual("غير متاح", before)
            ' 50 drawn from the bank into the main cash box, posted: the search shows 50 more.
            LedgerTests.Posted("Cash drawn from the bank", "1111", "1121", 50D)
            ' Figure parses the first space-separated word of a display text in the current
            ' culture, with grouping allowed. Under a culture with comma grouping and point
            ' decimals, "1,250.00" followed by more words gives 1250.
            Dim Figure = Function(text As String) Decimal.Parse(text.Split(" "c)(0), Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture)
            ' The second reading must be the first plus 50: 1250 before gives 1300 after.
            Assert.Equal(Figure(before) + 50D, Figure(Searched()))
        End Sub)
    End Sub

    <Fact>
    Public Sub FinancialStatementsIssueIsPreparedOnceTheNotesAreFilled()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات"}, Sub()
            ' The financial statements screen opens through its ribbon item.
            Dim screen = LedgerTests.Open(Of FrmFinancialStatements)("BarFinancialStatements")
            ' F finds a control by name under a form; S reads a member through Member and casts it
            ' to Control.
            Dim F = Function(form As Form, name As String) form.Controls.Find(name, True).Single()
            Dim S = Function(form As Form, name As String) CType(Member(form, name), Control)
            ' The setup (its button) on its notes page: the text of each note the draft names incomplete written and marked complete, or
            ' the first note emptied back.
            Dim incomplete As New List(Of String)
            ' Notes opens the setup through BtnSetup and hands it to the callback; its result is
            ' the text of the boxes answered meanwhile. fill chooses between filling the
            ' incomplete notes and emptying the first one.
            Dim Notes = Function(fill As Boolean) Dialog(AddressOf CType(F(screen, "BtnSetup"), Button).PerformClick, "FrmFinancialStatementSetup", Sub(setup)
                ' The notes page is selected first, because the note fields read below belong to
                ' it.
                CType(Member(setup, "TabSetup"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(setup, "PageNotes"), DevExpress.XtraTab.XtraTabPage)
                Dim list = CType(Member(setup, "ViewNoteSetup"), DevExpress.XtraGrid.Views.Grid.GridView)
                If fill Then
                    ' A note marked not applicable without a reason: the screen's message.
                    list.FocusedRowHandle = 0
                    ' Not applicable is checked on row 0 and saved with no reason given, which
                    ' raises the screen's message that Notes returns.
                    CType(S(setup, "NoteNotApplicable"), DevExpress.XtraEditors.CheckEdit).Checked = True
                    CType(S(setup, "BtnSaveNote"), Button).PerformClick()
                End If
                ' With fill the loop runs over all rows, 0 to RowCount - 1. Without fill the bound
                ' If(fill, …, 1) - 1 is 0, so only row 0 is emptied.
                For row = 0 To If(fill, list.RowCount, 1) - 1
                    ' With fill, a row whose NoteCode is not among the incomplete codes is
                    ' skipped.
                    If fill AndAlso Not incomplete.Contains(CStr(list.GetRowCellValue(row, "NoteCode"))) Then Continue For
                    list.FocusedRowHandle = row
                    ' The filled text ends with the note's own title, read from NoteTitleText;
                    ' without fill the text is "".
                    S(setup, "NoteText").Text = If(fill, "Prepared on the accrual basis; see the accounting policies of " & S(setup, "NoteTitleText").Text, "")
                    ' Not applicable is cleared on every row written, which undoes the check made
                    ' on row 0.
                    CType(S(setup, "NoteNotApplicable"), DevExpress.XtraEditors.CheckEdit).Checked = False
                    ' Completed follows fill: checked when filling, cleared when emptying.
                    CType(S(setup, "NoteCompleted"), DevExpress.XtraEditors.CheckEdit).Checked = fill
                    ' Each row is saved before the loop moves on.
                    CType(S(setup, "BtnSaveNote"), Button).PerformClick()
                Next
            End Sub)
            ' The issue lookup is read before the Try, to check the prepared version afterwards.
            Dim issue = CType(F(screen, "IssueLookup"), DevExpress.XtraEditors.LookUpEdit)
            Try
                ' The draft shown: its remarks name the notes not yet complete.
                SalesTests.Click(screen, "BtnShow", Function() CType(Prop(screen, "ViewPosition"), DevExpress.XtraGrid.Views.Grid.GridView).RowCount > 0)
                ' The diagnostics view holds the draft's remarks.
                Dim remarks = CType(Prop(screen, "ViewDiagnostics"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' Each NOTES_INCOMPLETE message gives its first run of digits as the note's code:
                ' a message naming note 7 yields "7".
                incomplete.AddRange(Rows(remarks, "DiagnosticCode", "NOTES_INCOMPLETE").Select(Function(r) Text.RegularExpressions.Regex.Match(CStr(remarks.GetRowCellValue(r, "Message")), "\d+").Value))
                ' At least one note must be incomplete, so that filling them has something to
                ' change.
                Assert.NotEmpty(incomplete)
                ' The message raised by the missing reason must be among the texts Notes returns.
                Assert.Contains("أدخل سبب عدم انطباق الإيضاح.", Notes(True))
                ' With every note filled (the periods reloaded after the setup), the issue saves with no note left incomplete and the screen
                ' shows it as the selected version.
                SalesTests.Boxes(Sub() Application.DoEvents(), Function() CType(F(screen, "BtnPrepare"), Button).Enabled)
                ' The prepare click and its wait run inside Boxes, whose text must report the
                ' prepared version.
                Dim said = LedgerTests.Boxes(Sub()
                                                    CType(F(screen, "BtnPrepare"), Button).PerformClick()
                                                    Dim giveUp = Now.AddSeconds(30)
                                                    ' AndAlso binds tighter than OrElse. The wait ends
                                                    ' once the issue has a value and BtnPrepare is
                                                    ' enabled again, or after 30 s.
                                                    Do Until issue.EditValue IsNot Nothing AndAlso CType(F(screen, "BtnPrepare"), Button).Enabled OrElse Now > giveUp : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop
                                                End Sub)
                Assert.True(said.Contains("تم إعداد الإصدار رقم"), said)
                ' The lookup's text must begin with the word checked here, followed by a space.
                Assert.StartsWith("نسخة ", issue.Text)
                ' The remarks no longer list any incomplete note.
                Assert.Empty(Rows(remarks, "DiagnosticCode", "NOTES_INCOMPLETE"))
            Finally
                ' The first note is put back empty, as the company had it.
                Notes(False)
                ' The screen is closed after the note has been put back.
                LedgerTests.Boxes(AddressOf screen.Close)
            End Try
        End Sub)
    End Sub

    ''' <summary>A double-click on a row of a shown grid as the user makes it: the pointer over the row, then the grid's double-click.</summary>
    Private Shared Sub DoubleClickRow(view As DevExpress.XtraGrid.Views.Grid.GridView, row As Integer)
        ' The grid control's inner grid is read through Member as a DataGridView; its rows and its
        ' double-click are used below.
        Dim grid = CType(Member(view.GridControl, "grid"), DataGridView)
        ' The row is focused and messages are pumped, so the grid has laid out the row before its
        ' rectangle is read.
        view.FocusedRowHandle = row
        Application.DoEvents()
        ' With cutOverflow True, GetRowDisplayRectangle gives only the row's visible part.
        Dim r = grid.GetRowDisplayRectangle(row, True)
        ' The pointer is moved to the centre of the rectangle, in screen coordinates, in case the
        ' double-click handler looks at where the pointer is: Left 10, Width 200, Top 40 and
        ' Height 22 give 110, 51 in grid coordinates.
        Cursor.Position = grid.PointToScreen(New Drawing.Point(r.Left + r.Width \ 2, r.Top + r.Height \ 2))
        ' The protected OnDoubleClick is invoked by reflection and raises the grid's DoubleClick
        ' as a user's double-click does.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub FinancialStatementAndCashFlowLinesListTheirEntriesOnADoubleClick()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            ' A receipt of 310; its number is searched for in the details below.
            Dim number = LedgerTests.Receipt("310", "Stall let at the fair")
            Dim screen = LedgerTests.Open(Of FrmFinancialStatements)("BarFinancialStatements")
            ' A line of a statement double-clicked: the details window it opens, its lines (the columns named joined) and the sum of its amounts.
            Dim Details = Function(view As DevExpress.XtraGrid.Views.Grid.GridView, line As Integer, name As String, columns As String(), amount As Func(Of DevExpress.XtraGrid.Views.Grid.GridView, Integer, Decimal))
                              ' lines gathers each detail row's chosen columns joined with spaces;
                              ' total adds up amount over the rows.
                              Dim lines As New List(Of String), total = 0D
                              ' The double-click runs as Dialog's act, and the window of the named
                              ' type that it opens is handed to the callback.
                              Dialog(Sub() DoubleClickRow(view, line), name, Sub(box)
                                  ' Single throws unless the details window holds exactly one grid
                                  ' control; its main view is read as a GridView.
                                  Dim list = CType(All(box).OfType(Of DevExpress.XtraGrid.GridControl)().Single().MainView, DevExpress.XtraGrid.Views.Grid.GridView)
                                  ' DataRowCount covers data rows only, so group or summary rows
                                  ' stay out of the total.
                                  For r = 0 To list.DataRowCount - 1
                                      ' Convert.ToString renders each cell, so a decimal of
                                      ' 310.000 keeps its three places in the text.
                                      lines.Add(String.Join(" ", columns.Select(Function(c) Convert.ToString(list.GetRowCellValue(r, c)))))
                                      total += amount(list, r)
                                  Next
                              End Sub)
                              ' Item1 is searched for the receipt's line, and Item2 is compared
                              ' with the statement line's amount.
                              Return Tuple.Create(lines, total)
                          End Function
            Try
                ' The cash line of the financial position: its details list the receipt's cash line, and add up to the line's amount.
                Dim position = LedgerTests.Shown(screen, "BtnShow", "ViewPosition")
                ' Single throws unless the position view has exactly one cash line.
                Dim cash = LedgerTests.Rows(position, "StatementLine", "النقد وما في حكمه").Single()
                ' The cash details are read as DocumentNo, ma and da, and each row adds ma minus
                ' da to the total.
                Dim shown = Details(position, cash, "FrmFinancialStatementDetails", {"DocumentNo", "ma", "da"}, Function(list, r) CDec(list.GetRowCellValue(r, "ma")) - CDec(list.GetRowCellValue(r, "da")))
                ' The receipt's line must read its number, 310.000 in ma and 0.000 in da.
                Assert.Contains(number & " 310.000 0.000", shown.Item1)
                ' The details must add up to the position line's CurrentAmount.
                Assert.Equal(CDec(position.GetRowCellValue(cash, "CurrentAmount")), shown.Item2)
                ' The cash flow's line of other operating flows (the receipt's other income) lists the receipt the same way.
                CType(Member(screen, "TabStatements"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(screen, "PageCash"), DevExpress.XtraTab.XtraTabPage)
                ' The cash flow view is read through Member after its page has been selected.
                Dim flows = CType(Member(screen, "ViewCash"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' Single throws unless exactly one line has the caption searched for.
                Dim other = LedgerTests.Rows(flows, "StatementLine", "تدفقات تشغيلية أخرى").Single()
                ' The flow details are read as DocumentNo and NetAmount, and each row adds its
                ' NetAmount.
                shown = Details(flows, other, "FrmCashFlowDetails", {"DocumentNo", "NetAmount"}, Function(list, r) CDec(list.GetRowCellValue(r, "NetAmount")))
                ' The receipt's line must read its number and 310.000.
                Assert.Contains(number & " 310.000", shown.Item1)
                ' The flow's details must add up to the line's CurrentAmount.
                Assert.Equal(CDec(flows.GetRowCellValue(other, "CurrentAmount")), shown.Item2)
            Finally
                LedgerTests.Boxes(AddressOf screen.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub CashFlowSetupPutsAnAccountsFlowsOnALineOfTheirOwn()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            ' A receipt of 120 to classify below.
            LedgerTests.Receipt("120", "Deposit on a hired stand")
            Dim screen = LedgerTests.Open(Of FrmFinancialStatements)("BarFinancialStatements")
            ' The cash flow view is shown once here; it is read again after the setup closes.
            Dim flows = LedgerTests.Shown(screen, "BtnShow", "ViewCash")
            ' The cash-flow setup (its button), with the account of the number given focused in its tree.
            ' The statement is shown again after each setup (its buttons off meanwhile).
            Dim Opened = Function(account As String, use As Action(Of Form))
                             ' Opened first waits up to 30 s for PanelActions to be enabled again.
                             Dim giveUp = Now.AddSeconds(30)
                             Do Until CType(Member(screen, "PanelActions"), Control).Enabled OrElse Now > giveUp : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop
                             ' The setup is opened through its button and handed to the callback;
                             ' the returned text holds the boxes answered meanwhile.
                             Return Dialog(AddressOf CType(screen.Controls.Find("BtnCashFlowSetup", True).Single(), Button).PerformClick, "FrmCashFlowSetup", Sub(box)
                                 Dim tree = CType(Member(box, "TreeListAccounts"), DevExpress.XtraTreeList.TreeList)
                                 ' The account's node is focused before use, so the setup's fields
                                 ' act on that account.
                                 tree.FocusedNode = tree.FindNodeByFieldValue("TreeNum", account)
                                 use(box)
                             End Sub)
                         End Function
            ' Saved sets the activity through EditValue, types the line caption and saves.
            Dim Saved = Sub(box As Form, activity As String, caption As String)
                            CType(Member(box, "ActivityName"), DevExpress.XtraEditors.ComboBoxEdit).EditValue = activity
                            CType(Member(box, "LineCaption"), Control).Text = caption
                            CType(Member(box, "BtnSave"), Button).PerformClick()
                        End Sub
            Try
                ' The main cash box as an investing flow: the screen's message; other income (the receipt's) as an investing flow
                ' on a line of its own.
                Dim effective = ""
                ' Classing 1111 as an investing flow must raise the screen's message.
                Assert.Contains("هذا الحساب نقد في قائمة المركز المالي", Opened("1111", Sub(box) Saved(box, "أنشطة استثمارية", "")))
                ' Classing 4211 on a line of its own must raise no box.
                Assert.Equal("", Opened("4211", Sub(box)
                                                    Saved(box, "أنشطة استثمارية", "Stands and halls let")
                                                    ' The effective classification is read inside the
                                                    ' callback, after the save.
                                                    effective = CType(Member(box, "EffectiveActivity"), Control).Text
                                                End Sub))
                Assert.StartsWith("التصنيف الفعلي: أنشطة استثمارية", effective)
                ' The statement shown again on closing the setup: the receipt's flow on that line among the investing ones.
                Dim giveUp = Now.AddSeconds(20)
                ' The new line is polled for up to 20 s while the statement is shown again.
                Do While LedgerTests.Rows(flows, "StatementLine", "Stands and halls let").Count = 0 AndAlso Now < giveUp : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop
                ' Single throws unless the caption names exactly one line.
                Dim line = LedgerTests.Rows(flows, "StatementLine", "Stands and halls let").Single()
                Assert.StartsWith("3|", CStr(flows.GetRowCellValue(line, "LineKey")))
                ' At least 120, as other receipts to 4211 can land on the same line.
                Assert.True(CDec(flows.GetRowCellValue(line, "CurrentAmount")) >= 120D)
            Finally
                ' Other income's own classification cleared (asked first), as the company had it.
                Opened("4211", Sub(box) CType(Member(box, "BtnClear"), Button).PerformClick())
                ' The screen is closed after the classification has been cleared.
                LedgerTests.Boxes(AddressOf screen.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub FinancialStatementsIssueWithAccountingRemarksIsApprovedWithAReason()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات"}, Sub()
            Dim screen = LedgerTests.Open(Of FrmFinancialStatements)("BarFinancialStatements")
            ' F finds a button by name anywhere under the screen.
            Dim F = Function(name As String) CType(screen.Controls.Find(name, True).Single(), Button)
            Dim issue = CType(screen.Controls.Find("IssueLookup", True).Single(), DevExpress.XtraEditors.LookUpEdit)
            ' Clicks a button whose work runs on after the click, until the buttons are back on with another version shown.
            Dim Clicked = Sub(button As String)
                              ' before keeps the issue text shown before the click, so the wait
                              ' can tell when a new version appears.
                              Dim before = issue.Text, giveUp = Now.AddSeconds(30)
                              F(button).PerformClick()
                              ' AndAlso binds tighter than OrElse. The wait ends once PanelActions
                              ' is enabled again and the issue text has changed, or after 30 s.
                              Do : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop Until CType(Member(screen, "PanelActions"), Control).Enabled AndAlso issue.Text <> before OrElse Now > giveUp
                          End Sub
            Try
                ' The draft, with notes not yet complete (accounting remarks), is prepared as it is.
                LedgerTests.Shown(screen, "BtnShow", "ViewPosition")
                ' Preparing must raise the screen's message reporting the prepared version.
                Assert.Contains("تم إعداد الإصدار رقم", LedgerTests.Boxes(Sub() Clicked("BtnPrepare")))
                ' Approving it asks the accountant's decision: confirming waits for the acknowledgement and a reason.
                Dim offered As Boolean() = Nothing
                ' The approval's wait runs as Dialog's act, and the override window is handed to
                ' the callback. byDefault clicks the accept button of any other box, so the box's
                ' own handler runs.
                Dim said = Dialog(Sub() Clicked("BtnApprove"), "FrmFinancialValidationOverride", Sub(box)
                    Dim confirm = CType(Member(box, "BtnConfirm"), Button)
                    ' Read before the reason and the acknowledgement are filled: whether confirm
                    ' is enabled, and whether diagnostics are listed.
                    offered = {confirm.Enabled, CType(Member(box, "ViewDiagnostics"), DevExpress.XtraGrid.Views.Grid.GridView).RowCount > 0}
                    CType(Member(box, "MemoReason"), Control).Text = "Notes are written after the audit"
                    CType(Member(box, "CheckAcknowledgement"), DevExpress.XtraEditors.CheckEdit).Checked = True
                    ' With both filled, confirm is clicked.
                    confirm.PerformClick()
                End Sub, byDefault:=True)
                ' Confirm starts disabled while remarks are listed.
                Assert.Equal({False, True}, offered)
                ' The approval's message must be among the answered boxes.
                Assert.Contains("تم اعتماد القوائم المالية بتجاوز محاسبي مسجل.", said)
                ' The issue's text must end with the status text checked here.
                Assert.EndsWith("معتمد بتجاوز محاسبي", issue.Text)
            Finally
                LedgerTests.Boxes(AddressOf screen.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub ComparativeImportSavesLastYearFromACompanysDatabase()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات"}, Sub()
            Dim screen = LedgerTests.Open(Of FrmFinancialStatements)("BarFinancialStatements")
            Try
                ' The import (its button) refuses to start without a database; the company's own database, listed among the
                ' companies' databases, gives last year (its dates by default) as this year's comparative.
                Dim listed = False, status = "", start = CType(screen.Controls.Find("BtnImport", True).Single(), Button), giveUp = Now.AddSeconds(30)
                ' The import button may be disabled while the screen loads, so the wait pumps
                ' messages for up to 30 s until it is enabled.
                Do Until start.Enabled OrElse Now > giveUp : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop
                ' The import window is handed to the callback; byDefault clicks the accept button
                ' of any other box.
                Dim said = Dialog(AddressOf start.PerformClick, "FrmFinancialComparativeImport", Sub(box)
                    Dim source = CType(Member(box, "SourceDatabase"), DevExpress.XtraEditors.ComboBoxEdit), import = CType(Member(box, "BtnImport"), Button)
                    ' The first import, with no database chosen, raises the screen's message,
                    ' which said must hold.
                    import.PerformClick()
                    ' listed tells whether the value returned by Ensure is among the source
                    ' database names offered.
                    listed = source.Properties.Items.Contains(SignedInCompany.Ensure())
                    ' That same value is typed in as the source.
                    source.Text = SignedInCompany.Ensure()
                    ' The second import runs with the database named and the comparison range left
                    ' at its defaults.
                    import.PerformClick()
                    Dim importing = Now.AddSeconds(60)
                    ' The window is polled for up to 60 s while it stays visible.
                    Do While box.Visible AndAlso Now < importing : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop
                    ' The status label is read at the end of the wait, whether the window has
                    ' closed or not.
                    status = CType(Member(box, "ImportStatus"), Control).Text
                End Sub, byDefault:=True)
                Assert.Contains("أكمل اسم قاعدة البيانات ونطاق المقارنة.", said)
                Assert.True(listed)
                Assert.Equal("تم استيراد فترة المقارنة وحفظ لقطة قراءة فقط.", status)
            Finally
                LedgerTests.Boxes(AddressOf screen.Close)
            End Try
        End Sub)
    End Sub

    ''' <summary>The item of the shortcut menu on show, as the user clicks it.</summary>
    Private Shared Function MenuItem(text As String) As ToolStripItem
        ' ToolStripManager's non-public static toolstrips field is read by reflection as weak
        ' references; a strip that has been collected gives Nothing and is dropped by the TryCast
        ' filter.
        Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), IEnumerable(Of WeakReference))
        ' Only visible context menus count. Their items are searched in order, and First throws
        ' when no item has the text.
        Return strips.Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Where(Function(m) m IsNot Nothing AndAlso m.Visible).SelectMany(Function(m) m.Items.Cast(Of ToolStripItem)()).First(Function(i) i.Text = text)
    End Function

    <Fact>
    Public Sub AccountTransactionCategoryIsSavedAndPicksALinesAccount()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            ' The account transactions item opens the same FrmFinancialVoucher screen type.
            Dim screen = LedgerTests.Open(Of FrmFinancialVoucher)("BarAccountTransactions")
            ' M reads a member of a form by name, through Member.
            Dim M = Function(form As Form, n As String) Member(form, n)
            ' Pressed invokes a form's private RepoAccountButton handler with its RepoAccount
            ' repository and a button of the given kind. Glyph opens the categories menu and
            ' Ellipsis the account search.
            Dim Pressed = Sub(form As Form, kind As DevExpress.XtraEditors.Controls.ButtonPredefines) form.GetType().GetMethod("RepoAccountButton", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {M(form, "RepoAccount"), New DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(New DevExpress.XtraEditors.Controls.EditorButton(kind))})
            Try
                ' A book is made only when none is shown.
                If M(screen, "BookEditor").Text = "" Then Boxes(Sub() M(screen, "BtnCreateBook").PerformClick())
                ' The main account editor's first button opens the account search, which is
                ' answered with 1111.
                Boxes(Sub() M(screen, "MainAccountEditor").PerformClick(M(screen, "MainAccountEditor").Properties.Buttons(0)), "1111")
                Dim lines = CType(M(screen, "LinesView"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' The first row that is neither a header nor given an account yet is focused, on
                ' its TreeName column.
                lines.FocusedRowHandle = Enumerable.Range(0, lines.RowCount).First(Function(r) Not CBool(lines.GetRowCellValue(r, "IsHeader")) AndAlso Convert.ToString(lines.GetRowCellValue(r, "TreeName")) = "")
                lines.FocusedColumn = lines.Columns("TreeName")
                ' The account cell's category button opens its menu; its last item opens the definitions, where a category named
                ' without its account is refused with the screen's message (a category with its account before it is sent), then
                ' saved with the fuel account picked in the search, without sending the one before it again.
                Dim status = "", account = ""
                ' Dialog's act presses the category button and clicks the menu's last item.
                ' Setting leave to FrmSearchTree keeps Dialog's timer away from the account
                ' search, which the inner Boxes calls answer with 3221.
                Dialog(Sub()
                           Pressed(screen, DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
                           MenuItem("تعريف التصنيفات...").PerformClick()
                       End Sub, "FrmAccountTxnCategories", Sub(box)
                                                                Dim list = CType(M(box, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                                ' BtnNew adds a row and focuses it, so the name is
                                                                ' set on the focused row.
                                                                M(box, "BtnNew").PerformClick()
                                                                list.SetRowCellValue(list.FocusedRowHandle, "CategoryName", "Van tolls")
                                                                ' The ellipsis opens the account search, answered
                                                                ' with 3221 for the tolls category.
                                                                LedgerTests.Boxes(Sub() Pressed(box, DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis), "3221")
                                                                M(box, "BtnNew").PerformClick()
                                                                list.SetRowCellValue(list.FocusedRowHandle, "CategoryName", "Van fuel")
                                                                ' Saving while the fuel category has no account yet
                                                                ' leaves the screen's message in the status label.
                                                                M(box, "BtnSave").PerformClick()
                                                                status = M(box, "StatusLabel").Text
                                                                ' 3221 is picked for the fuel row, now focused, and
                                                                ' the second save stores it.
                                                                LedgerTests.Boxes(Sub() Pressed(box, DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis), "3221")
                                                                M(box, "BtnSave").PerformClick()
                                                                ' status gathers each label and count with " | "
                                                                ' between them, so one assertion compares them all.
                                                                status &= " | " & M(box, "StatusLabel").Text
                                                                ' The fuel row's account name is kept, to check the
                                                                ' line that the category fills.
                                                                account = Convert.ToString(list.GetRowCellValue(Rows(list, "CategoryName", "Van fuel").Single(), "TreeName"))
                                                                ' A stored category deleted (and confirmed) keeps a new one not saved yet.
                                                                M(box, "BtnNew").PerformClick()
                                                                list.SetRowCellValue(list.FocusedRowHandle, "CategoryName", "Van wash")
                                                                ' Tolls is focused and then deleted inside Boxes,
                                                                ' which answers the delete's confirmation.
                                                                list.FocusedRowHandle = Rows(list, "CategoryName", "Van tolls").Single()
                                                                LedgerTests.Boxes(Sub() M(box, "BtnDelete").PerformClick())
                                                                ' The counts of tolls and wash rows left after the
                                                                ' delete are appended, expected as "0 1".
                                                                status &= " | " & Rows(list, "CategoryName", "Van tolls").Count & " " & Rows(list, "CategoryName", "Van wash").Count
                                                            End Sub, byDefault:=True, leave:="FrmSearchTree")
                ' The three parts in order: the first save's label, the second save's label, then
                ' "0 1".
                Assert.Equal("اختر الحساب المقابل للتصنيف «Van fuel». | حُفظ 1 تصنيف. | 0 1", status)
                ' The category picked from the menu puts its account on the line, which is paid from the main cash box and approved.
                Pressed(screen, DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
                ' Picking the category from the menu puts its account on the focused line.
                MenuItem("Van fuel").PerformClick()
                ' The line checked is the one still focused after the menu item.
                Dim line = lines.FocusedRowHandle
                Assert.Equal(account, Convert.ToString(lines.GetRowCellValue(line, "TreeName")))
                ' -30 is paid from the main cash box.
                lines.SetRowCellValue(line, "Amount", -30D)
                M(screen, "NoteEditor").Text = "Van filled up"
                ' Approving must raise no box.
                Assert.Equal("", Boxes(Sub() M(screen, "BtnVoucherPostingAction").PerformClick()))
                Assert.Contains("حُفظ واعتُمد", M(screen, "StatusLabel").Text)
            Finally
                Boxes(AddressOf screen.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub SubLedgerTypeNewAddsAPartyTypeToTheSetup()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات"}, Sub()
            Dim setup = LedgerTests.Open(Of FrmSubLedgerSetup)("BarSubLedgerSetup")
            Try
                ' The new type's dialog (its button) refuses a type without a name with its message, then saves one named.
                Dim status = ""
                ' The new-type dialog is handed to the callback, which saves twice: first unnamed,
                ' then named.
                Dialog(AddressOf CType(Member(setup, "BtnNewType"), Button).PerformClick, "FrmSubLedgerTypeNew", Sub(box)
                                                                                                               CType(Member(box, "BtnSave"), Button).PerformClick()
                                                                                                               ' The label is read between the saves, so it holds
                                                                                                               ' the refusal.
                                                                                                               status = CType(Member(box, "StatusLabel"), Control).Text
                                                                                                               CType(Member(box, "NameEditor"), Control).Text = "Franchisees"
                                                                                                               CType(Member(box, "BtnSave"), Button).PerformClick()
                                                                                                           End Sub)
                Assert.Equal("اكتب اسم النوع.", status)
                ' The setup tells of it and offers it among the account types.
                Assert.Equal("أُضيف النوع «Franchisees». اختره في «نوع الحسابات» ثم احفظ الإعداد.", CType(Member(setup, "StatusLabel"), Control).Text)
                ' The combo repository's items are compared as strings.
                Assert.Contains("Franchisees", CType(Member(setup, "PartyTypeRepository"), DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Items.Cast(Of Object)().Select(Function(i) CStr(i)))
            Finally
                LedgerTests.Boxes(AddressOf setup.Close)
            End Try
        End Sub)
    End Sub

    ''' <summary>The sub-ledger setup (BarSubLedgerSetup) with act done on it, saved (the work of its save runs on after the click).</summary>
    Private Shared Sub SubLedgerSetup(act As Action(Of FrmSubLedgerSetup))
        ' The setup opens through its ribbon item.
        Dim setup = LedgerTests.Open(Of FrmSubLedgerSetup)("BarSubLedgerSetup")
        Try
            ' act works on the open setup before the save.
            act(setup)
            ' The save runs inside Boxes, so the boxes it raises are answered.
            LedgerTests.Boxes(Sub()
                                     CType(Member(setup, "BtnSave"), Button).PerformClick()
                                     ' The save's work runs on after the click, so messages are
                                     ' pumped for a fixed 2 s before closing; nothing is checked
                                     ' about its outcome.
                                     Dim giveUp = Now.AddSeconds(2)
                                     Do Until Now > giveUp : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop
                                 End Sub)
        Finally
            ' The setup is closed inside Boxes even when act throws.
            LedgerTests.Boxes(AddressOf setup.Close)
        End Try
    End Sub

    <Fact>
    Public Sub PartyCardAddsItsAccountUnderAControlAccountPickedFromTheList()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            ' The sub-ledger switched on with the control accounts its setup suggests (the chart settings' customers and suppliers).
            SubLedgerSetup(Sub(setup)
                               ' The toggle is switched on and the suggestions taken in the same
                               ' setup, before its one save.
                               CType(Member(setup, "UseSubLedgerToggle"), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
                               LedgerTests.Click(setup, "BtnSuggest")
                           End Sub)
            ' This Try makes its Finally put the setup back even when a check fails.
            Try
                Dim card = LedgerTests.Open(Of FrmParty)("BarParty")
                ' C reads a member of the card by name, through Member, as a Control.
                Dim C = Function(name As String) CType(Member(card, name), Control)
                Try
                    LedgerTests.Type(C("PartyName"), "Nour Catering")
                    ' Its account added before the card is saved: the screen's message.
                    LedgerTests.Boxes(AddressOf CType(C("BtnAddAccount"), Button).PerformClick)
                    ' Adding an account to an unsaved card must leave the screen's message in the
                    ' status label.
                    Assert.Equal("خزّن بطاقة الأستاذ المساعد أولًا ثم أضف حسابها التحليلي.", C("StatusLabel").Text)
                    Dim saved = LedgerTests.Click(card, "BtnSave")
                    ' The save's box texts serve as the failure message.
                    Assert.True(saved = "", saved)
                    ' Saved, the picker lists the control accounts; the first is picked, and the card's accounts show one under it.
                    Dim control = 0L
                    ' The picker is handed to the callback, which focuses the first row, keeps its
                    ' Key and clicks BtnPick.
                    Dialog(AddressOf CType(C("BtnAddAccount"), Button).PerformClick, "FrmPartyControlPick", Sub(pick)
                                                                                                              Dim list = CType(Member(pick, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                                                                              list.FocusedRowHandle = 0
                                                                                                              ' Key is the control account's id, compared with the
                                                                                                              ' new account's parent below.
                                                                                                              control = CLng(list.GetRowCellValue(0, "Key"))
                                                                                                              CType(Member(pick, "BtnPick"), Button).PerformClick()
                                                                                                          End Sub)
                    ' The label must report that the account was added.
                    Assert.Equal("أُضيف الحساب التحليلي إلى حسابات البطاقة.", C("StatusLabel").Text)
                    Dim accounts = CType(Member(card, "AccountsView"), DevExpress.XtraGrid.Views.Grid.GridView)
                    ' The card must list exactly one account, whose TreeParentID is the Key that
                    ' was picked.
                    Assert.Equal({control}, Enumerable.Range(0, accounts.RowCount).Select(Function(r) CLng(accounts.GetRowCellValue(r, "TreeParentID"))).ToArray())
                Finally
                    LedgerTests.Boxes(AddressOf card.Close)
                End Try
            Finally
                ' Put back: the sub-ledger off, no control accounts.
                SubLedgerSetup(Sub(setup)
                                   ' The toggle is switched off and each control account removed
                                   ' before the one save.
                                   CType(Member(setup, "UseSubLedgerToggle"), DevExpress.XtraEditors.ToggleSwitch).IsOn = False
                                   Dim controls = CType(Member(setup, "ControlsView"), DevExpress.XtraGrid.Views.Grid.GridView)
                                   ' Rows are visited from last to first, so removing one does not
                                   ' shift the handles still to be visited: with three rows, 2, 1
                                   ' and 0 are removed in turn.
                                   For Each row In Enumerable.Range(0, controls.RowCount).Reverse()
                                       controls.FocusedRowHandle = row
                                       LedgerTests.Click(setup, "BtnRemove")
                                   Next
                               End Sub)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub ChartRenumberPreviewListsTheChildrensNewNumbers()
        SignedInCompany.Ensure()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات"}, Sub()
            ' BarTree is read through Member and clicked inside Boxes.
            LedgerTests.Boxes(AddressOf CType(Member(LedgerTests._main, "BarTree"), DevExpress.XtraBars.BarItem).PerformClick)
            ' The chart is found by its type name; Single throws unless exactly one is open.
            Dim chart = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmChartOfAccounts")
            Try
                ' The administrative expenses focused, its children's renumbering previewed (its menu item): a first number
                ' outside the parent's is refused with the screen's message; from 31101 each child gets its new number in
                ' order. The preview is closed, not confirmed: the other tests type these accounts by their numbers.
                Dim tree = CType(Member(chart, "TreeList1"), DevExpress.XtraTreeList.TreeList)
                ' 311 is focused, the parent whose children the renumbering covers.
                tree.FocusedNode = tree.FindNodeByFieldValue("TreeNum", "311")
                ' Its children's numbers, sorted as text, are the old numbers expected in the
                ' preview.
                Dim children = tree.FocusedNode.Nodes.Select(Function(n) CStr(n.GetValue("TreeNum"))).OrderBy(Function(n) n).ToList()
                Dim count = "", numbers As New List(Of String())
                ' The preview window is handed to the callback; its refusal is read from the
                ' returned box texts.
                Dim said = Dialog(AddressOf CType(Member(chart, "RenumberItem"), DevExpress.XtraBars.BarItem).PerformClick, "FrmTreeRenumberPreview", Sub(preview)
                    Dim number = CType(Member(preview, "NumberEdit"), Control), show = CType(Member(preview, "PreviewButton"), Button)
                    ' 4101 does not begin with 311, so it is refused with the screen's message.
                    number.Text = "4101"
                    show.PerformClick()
                    ' 31101 is accepted, and the preview lists the changes.
                    number.Text = "31101"
                    show.PerformClick()
                    count = CType(Member(preview, "CountLabel"), Control).Text
                    Dim changes = CType(Member(preview, "ChangesView"), DevExpress.XtraGrid.Views.Grid.GridView)
                    ' Each change is kept as {OldNumber, NewNumber}.
                    numbers = Enumerable.Range(0, changes.RowCount).Select(Function(r) {CStr(changes.GetRowCellValue(r, "OldNumber")), CStr(changes.GetRowCellValue(r, "NewNumber"))}).ToList()
                End Sub)
                Assert.Contains("لا يبدأ رقم الحساب الفرعي برقم أبيه", said)
                ' The count label must read the number of children formatted with "n0", so 12
                ' children read "12".
                Assert.Equal("عدد الحسابات التي ستتغير: " & children.Count.ToString("n0"), count)
                ' The i-th child in text order must get 311 followed by i + 1 in two digits: the
                ' first gets 31101, the second 31102, the tenth 31110.
                Assert.Equal(children.Select(Function(n, i) {n, "311" & (i + 1).ToString("00")}), numbers.OrderBy(Function(n) n(0)))
                ' 3111 is still under 311, so the preview changed nothing.
                Assert.Equal("311", CStr(tree.FindNodeByFieldValue("TreeNum", "3111").ParentNode.GetValue("TreeNum")))
            Finally
                ' The chart is closed without confirming the preview.
                LedgerTests.Boxes(AddressOf chart.Close)
            End Try
        End Sub)
    End Sub
    ' The full chart (tree type 2, the wizard's default): the closing accounts under 76 all sit one level below it.
    <Fact>
    Public Sub NewCompanyClosingAccountsSitOneLevelBelowTheirParent()
        SignedInCompany.Ensure()
        ' The rows under parent 76 are read, ordered by TreeID, through the session's
        ' SilaDataAccess object.
        Dim rows = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).GetDataTable("SELECT TreeID, TreeLevel FROM TblTree WHERE TreeParentID=76 ORDER BY TreeID").Rows.Cast(Of DataRow)()
        ' Each row becomes TreeID:TreeLevel and the rows are joined with spaces; a row 77 at level
        ' 1 gives "77:1", and the whole string must match.
        Assert.Equal("77:1 78:1 79:1 80:1 81:1 84:1", String.Join(" ", rows.Select(Function(r) CLng(r("TreeID")) & ":" & CLng(r("TreeLevel")))))
    End Sub

    <Fact>
    Public Sub CashEquivalentNamedWithThePluralBankWordIsClassedAsBank()
        ' The cash-equivalents code, with an empty second argument and the plural bank word as the
        ' name, must be classified as Bank.
        Assert.Equal(VelratoAccountClassifier.Bank, VelratoAccountClassifier.FinancialMapCode("CASH_EQUIVALENTS", "", "بنوك محلية"))
    End Sub
End Class
