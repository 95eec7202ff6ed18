' Code here drives the account-tree form: it loads the dialing-code lookup, queries the account
' tree and binds it, and decorates or hides accounts for sub-ledger control. FillTree has two
' query paths. When TempParentTreeID is set, it reads the children of that parent from a joined
' view. Otherwise it reads the whole chart from TblTree and, on that path only, runs
' ApplySubLedgerChartView before binding. ConfigureSubLedgerChart must run first, because it fills
' the _subLedgerEnabled and _subLedgerControls fields that the view step and BlocksSubLedgerChild
' read. The form's Load handler runs the real load inside an ambient connection.
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns.TreeListColumn
Imports ZaldaTor
Imports DevExpress.XtraEditors.CalcEdit

Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Rebuilds countriesTable from scratch on every call, so calling it again replaces the
    ''' ContCode data source rather than appending rows to it.
    ''' </summary>
    Public Sub fillCounturyCodes()
        countriesTable = New DataTable()
        countriesTable.Columns.Add("Country", GetType(String))
        countriesTable.Columns.Add("DialingCode", GetType(String))
        countriesTable.Rows.Add("Afghanistan", "+93")
        countriesTable.Rows.Add("Albania", "+355")
        countriesTable.Rows.Add("Algeria", "+213")
        countriesTable.Rows.Add("Andorra", "+376")
        countriesTable.Rows.Add("Angola", "+244")
        countriesTable.Rows.Add("Antigua and Barbuda", "+1-268")
        countriesTable.Rows.Add("Argentina", "+54")
        countriesTable.Rows.Add("Armenia", "+374")
        countriesTable.Rows.Add("Australia", "+61")
        countriesTable.Rows.Add("Austria", "+43")
        countriesTable.Rows.Add("Azerbaijan", "+994")
        countriesTable.Rows.Add("Bahamas", "+1-242")
        countriesTable.Rows.Add("Bahrain", "+973")
        countriesTable.Rows.Add("Bangladesh", "+880")
        countriesTable.Rows.Add("Barbados", "+1-246")
        countriesTable.Rows.Add("Belarus", "+375")
        countriesTable.Rows.Add("Belgium", "+32")
        countriesTable.Rows.Add("Belize", "+501")
        countriesTable.Rows.Add("Benin", "+229")
        countriesTable.Rows.Add("Bhutan", "+975")
        countriesTable.Rows.Add("Bolivia", "+591")
        countriesTable.Rows.Add("Bosnia and Herzegovina", "+387")
        countriesTable.Rows.Add("Botswana", "+267")
        countriesTable.Rows.Add("Brazil", "+55")
        countriesTable.Rows.Add("Brunei", "+673")
        countriesTable.Rows.Add("Bulgaria", "+359")
        countriesTable.Rows.Add("Burkina Faso", "+226")
        countriesTable.Rows.Add("Burundi", "+257")
        countriesTable.Rows.Add("Côte d'Ivoire", "+225")
        countriesTable.Rows.Add("Cabo Verde", "+238")
        countriesTable.Rows.Add("Cambodia", "+855")
        countriesTable.Rows.Add("Cameroon", "+237")
        countriesTable.Rows.Add("Canada", "+1")
        countriesTable.Rows.Add("Central African Republic", "+236")
        countriesTable.Rows.Add("Chad", "+235")
        countriesTable.Rows.Add("Chile", "+56")
        countriesTable.Rows.Add("China", "+86")
        countriesTable.Rows.Add("Colombia", "+57")
        countriesTable.Rows.Add("Comoros", "+269")
        countriesTable.Rows.Add("Congo (Congo-Brazzaville)", "+242")
        countriesTable.Rows.Add("Costa Rica", "+506")
        countriesTable.Rows.Add("Croatia", "+385")
        countriesTable.Rows.Add("Cuba", "+53")
        countriesTable.Rows.Add("Cyprus", "+357")
        countriesTable.Rows.Add("Czech Republic", "+420")
        countriesTable.Rows.Add("Democratic Republic of the Congo", "+243")
        countriesTable.Rows.Add("Denmark", "+45")
        countriesTable.Rows.Add("Djibouti", "+253")
        countriesTable.Rows.Add("Dominica", "+1-767")
        ' This row keeps three codes in one string, so choosing it stores the whole
        ' comma-separated text as the value.
        countriesTable.Rows.Add("Dominican Republic", "+1-809, +1-829, +1-849")
        countriesTable.Rows.Add("Ecuador", "+593")
        countriesTable.Rows.Add("Egypt", "+20")
        countriesTable.Rows.Add("El Salvador", "+503")
        countriesTable.Rows.Add("Equatorial Guinea", "+240")
        countriesTable.Rows.Add("Eritrea", "+291")
        countriesTable.Rows.Add("Estonia", "+372")
        countriesTable.Rows.Add("Eswatini (fmr. Swaziland)", "+268")
        countriesTable.Rows.Add("Ethiopia", "+251")
        countriesTable.Rows.Add("Fiji", "+679")
        countriesTable.Rows.Add("Finland", "+358")
        countriesTable.Rows.Add("France", "+33")
        countriesTable.Rows.Add("Gabon", "+241")
        countriesTable.Rows.Add("Gambia", "+220")
        countriesTable.Rows.Add("Georgia", "+995")
        countriesTable.Rows.Add("Germany", "+49")
        countriesTable.Rows.Add("Ghana", "+233")
        countriesTable.Rows.Add("Greece", "+30")
        countriesTable.Rows.Add("Grenada", "+1-473")
        countriesTable.Rows.Add("Guatemala", "+502")
        countriesTable.Rows.Add("Guinea", "+224")
        countriesTable.Rows.Add("Guinea-Bissau", "+245")
        countriesTable.Rows.Add("Guyana", "+592")
        countriesTable.Rows.Add("Haiti", "+509")
        countriesTable.Rows.Add("Holy See", "+379")
        countriesTable.Rows.Add("Honduras", "+504")
        countriesTable.Rows.Add("Hungary", "+36")
        countriesTable.Rows.Add("Iceland", "+354")
        countriesTable.Rows.Add("India", "+91")
        countriesTable.Rows.Add("Indonesia", "+62")
        countriesTable.Rows.Add("Iran", "+98")
        countriesTable.Rows.Add("Iraq", "+964")
        countriesTable.Rows.Add("Ireland", "+353")
        countriesTable.Rows.Add("Israel", "+972")
        countriesTable.Rows.Add("Italy", "+39")
        countriesTable.Rows.Add("Jamaica", "+1-876")
        countriesTable.Rows.Add("Japan", "+81")
        countriesTable.Rows.Add("Jordan", "+962")
        ' The same code appears on this row and on the row for Russia, and "+1" is shared by
        ' Canada and the United States. A lookup by value therefore cannot tell those rows apart.
        countriesTable.Rows.Add("Kazakhstan", "+7")
        countriesTable.Rows.Add("Kenya", "+254")
        countriesTable.Rows.Add("Kiribati", "+686")
        countriesTable.Rows.Add("Kuwait", "+965")
        countriesTable.Rows.Add("Kyrgyzstan", "+996")
        countriesTable.Rows.Add("Laos", "+856")
        countriesTable.Rows.Add("Latvia", "+371")
        countriesTable.Rows.Add("Lebanon", "+961")
        countriesTable.Rows.Add("Lesotho", "+266")
        countriesTable.Rows.Add("Liberia", "+231")
        countriesTable.Rows.Add("Libya", "+218")
        countriesTable.Rows.Add("Liechtenstein", "+423")
        countriesTable.Rows.Add("Lithuania", "+370")
        countriesTable.Rows.Add("Luxembourg", "+352")
        countriesTable.Rows.Add("Madagascar", "+261")
        countriesTable.Rows.Add("Malawi", "+265")
        countriesTable.Rows.Add("Malaysia", "+60")
        countriesTable.Rows.Add("Maldives", "+960")
        countriesTable.Rows.Add("Mali", "+223")
        countriesTable.Rows.Add("Malta", "+356")
        countriesTable.Rows.Add("Marshall Islands", "+692")
        countriesTable.Rows.Add("Mauritania", "+222")
        countriesTable.Rows.Add("Mauritius", "+230")
        countriesTable.Rows.Add("Mexico", "+52")
        countriesTable.Rows.Add("Micronesia", "+691")
        countriesTable.Rows.Add("Moldova", "+373")
        countriesTable.Rows.Add("Monaco", "+377")
        countriesTable.Rows.Add("Mongolia", "+976")
        countriesTable.Rows.Add("Montenegro", "+382")
        countriesTable.Rows.Add("Morocco", "+212")
        countriesTable.Rows.Add("Mozambique", "+258")
        countriesTable.Rows.Add("Myanmar (formerly Burma)", "+95")
        countriesTable.Rows.Add("Namibia", "+264")
        countriesTable.Rows.Add("Nauru", "+674")
        countriesTable.Rows.Add("Nepal", "+977")
        countriesTable.Rows.Add("Netherlands", "+31")
        countriesTable.Rows.Add("New Zealand", "+64")
        countriesTable.Rows.Add("Nicaragua", "+505")
        countriesTable.Rows.Add("Niger", "+227")
        countriesTable.Rows.Add("Nigeria", "+234")
        countriesTable.Rows.Add("North Korea", "+850")
        countriesTable.Rows.Add("North Macedonia", "+389")
        countriesTable.Rows.Add("Norway", "+47")
        countriesTable.Rows.Add("Oman", "+968")
        countriesTable.Rows.Add("Pakistan", "+92")
        countriesTable.Rows.Add("Palau", "+680")
        countriesTable.Rows.Add("Palestine State", "+970")
        countriesTable.Rows.Add("Panama", "+507")
        countriesTable.Rows.Add("Papua New Guinea", "+675")
        countriesTable.Rows.Add("Paraguay", "+595")
        countriesTable.Rows.Add("Peru", "+51")
        countriesTable.Rows.Add("Philippines", "+63")
        countriesTable.Rows.Add("Poland", "+48")
        countriesTable.Rows.Add("Portugal", "+351")
        countriesTable.Rows.Add("Qatar", "+974")
        countriesTable.Rows.Add("Romania", "+40")
        countriesTable.Rows.Add("Russia", "+7")
        countriesTable.Rows.Add("Rwanda", "+250")
        countriesTable.Rows.Add("Saint Kitts and Nevis", "+1-869")
        countriesTable.Rows.Add("Saint Lucia", "+1-758")
        countriesTable.Rows.Add("Saint Vincent and the Grenadines", "+1-784")
        countriesTable.Rows.Add("Samoa", "+685")
        countriesTable.Rows.Add("San Marino", "+378")
        countriesTable.Rows.Add("Sao Tome and Principe", "+239")
        countriesTable.Rows.Add("Saudi Arabia", "+966")
        countriesTable.Rows.Add("Senegal", "+221")
        countriesTable.Rows.Add("Serbia", "+381")
        countriesTable.Rows.Add("Seychelles", "+248")
        countriesTable.Rows.Add("Sierra Leone", "+232")
        countriesTable.Rows.Add("Singapore", "+65")
        countriesTable.Rows.Add("Slovakia", "+421")
        countriesTable.Rows.Add("Slovenia", "+386")
        countriesTable.Rows.Add("Solomon Islands", "+677")
        countriesTable.Rows.Add("Somalia", "+252")
        countriesTable.Rows.Add("South Africa", "+27")
        countriesTable.Rows.Add("South Korea", "+82")
        countriesTable.Rows.Add("South Sudan", "+211")
        countriesTable.Rows.Add("Spain", "+34")
        countriesTable.Rows.Add("Sri Lanka", "+94")
        countriesTable.Rows.Add("Sudan", "+249")
        countriesTable.Rows.Add("Suriname", "+597")
        countriesTable.Rows.Add("Sweden", "+46")
        countriesTable.Rows.Add("Switzerland", "+41")
        countriesTable.Rows.Add("Syria", "+963")
        countriesTable.Rows.Add("Tajikistan", "+992")
        countriesTable.Rows.Add("Tanzania", "+255")
        countriesTable.Rows.Add("Thailand", "+66")
        countriesTable.Rows.Add("Timor-Leste", "+670")
        countriesTable.Rows.Add("Togo", "+228")
        countriesTable.Rows.Add("Tonga", "+676")
        countriesTable.Rows.Add("Trinidad and Tobago", "+1-868")
        countriesTable.Rows.Add("Tunisia", "+216")
        countriesTable.Rows.Add("Turkey", "+90")
        countriesTable.Rows.Add("Turkmenistan", "+993")
        countriesTable.Rows.Add("Tuvalu", "+688")
        countriesTable.Rows.Add("Uganda", "+256")
        countriesTable.Rows.Add("Ukraine", "+380")
        countriesTable.Rows.Add("United Arab Emirates", "+971")
        countriesTable.Rows.Add("United Kingdom", "+44")
        countriesTable.Rows.Add("United States of America", "+1")
        countriesTable.Rows.Add("Uruguay", "+598")
        countriesTable.Rows.Add("Uzbekistan", "+998")
        countriesTable.Rows.Add("Vanuatu", "+678")
        countriesTable.Rows.Add("Venezuela", "+58")
        countriesTable.Rows.Add("Vietnam", "+84")
        countriesTable.Rows.Add("Yemen", "+967")
        countriesTable.Rows.Add("Zambia", "+260")
        countriesTable.Rows.Add("Zimbabwe", "+263")
        ' Both DisplayMember and ValueMember point at DialingCode, so the editor shows and stores
        ' the code text; the country name only appears in the drop-down list.
        ContCode.Properties.DataSource = countriesTable
        ContCode.Properties.DisplayMember = "DialingCode"
        ContCode.Properties.ValueMember = "DialingCode"


        ' The default is set as both EditValue and Text, so the editor shows it at once. The value
        ' matches a row in countriesTable, so the lookup can resolve it.
        ContCode.EditValue = "+218"
        ContCode.Text = "+218"


    End Sub

    ''' <summary>
    ''' Query is raw SQL that gets appended to the generated WHERE clause, so it must begin with a
    ''' connector such as " AND ...". An empty Query adds no filter.
    ''' </summary>
    Public Sub FillTree(Optional ByVal Query As String = "")
        ' When SupportsCurrencyRegister is set, no tree is loaded at all; the method only clears
        ' SkipEvent, just as the normal path does at its end.
        If SupportsCurrencyRegister Then
            SkipEvent = False
            Return
        End If

        ' TreeList builds its hierarchy from these two fields: each row whose TreeParentID equals
        ' another row's TreeID becomes that row's child.
        TreeList1.ClearNodes()
        TreeList1.KeyFieldName = "TreeID"
        TreeList1.ParentFieldName = "TreeParentID"

        Dim HideTreeCondition As String = ""
        ' UserDr may be Nothing, and in that case hidden accounts stay in the result. Only a
        ' loaded user row whose ShowHideTree is 0 filters them out.
        If Not IsNothing(UserDr) AndAlso UserDr("ShowHideTree") = 0 Then
            HideTreeCondition = " AND HideTree=0 "
        End If

        ' A non-zero TempParentTreeID switches to the child-listing path, which reads from
        ' ViewTree joined with TblTree instead of from TblTree alone.
        If TempParentTreeID <> 0 Then
            Dim ConAccountType = ""

            ' TreeType 0 or 1 lists the direct children of the parent. TreeType 2 matches the
            ' parent against the TreeID_3 column instead.
            If ProgDr("TreeType") = 1 Or ProgDr("TreeType") = 0 Then
                ConAccountType = " WHERE TreeParentID=" & TempParentTreeID
            ElseIf ProgDr("TreeType") = 2 Then
                ConAccountType = " WHERE TreeID_3=" & TempParentTreeID
            End If


            Dim ShowJustTwentyLine = ""
            ' The result is capped at 20 rows unless ShowAllTree is checked.
            If Not ShowAllTree.Checked Then
                ShowJustTwentyLine = " TOP(20) "
            End If
            Dim ConTreeCost As String = ""
            ' The cost filter applies only when the program row enables ShowTreeAsTreeCost and the
            ' TreeCostID box holds a non-zero number. Rows with ChShowInAllTreeCost=1 pass the
            ' filter for every cost ID.
            If ProgDr("ShowTreeAsTreeCost") = 1 AndAlso OBJ.ToDec(TreeCostID.Text, Nothing) <> 0 Then
                ConTreeCost = " AND (TreeCostID=" & OBJ.ToDec(TreeCostID.Text, Nothing) & " OR ChShowInAllTreeCost=1) "
            End If
            ' FirstTreeMelsavel is MelsavelFirstMa minus MelsavelFirstDa with three decimals. For example,
            ' 150 and 40 give "110.000", and a missing row gives "0.000".
            Dim SELECT_1 = "SELECT " & ShowJustTwentyLine & " FORMAT(ISNULL(a.TreeMelsavel, 0), 'n3') As TreeMelsavel, FORMAT(ISNULL(b.MelsavelFirstMa-b.MelsavelFirstDa, 0), 'n3') As FirstTreeMelsavel, *, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=b.TreeCostID) AS TreeCostName "
            Dim FROM_1 = "FROM ViewTree a JOIN TblTree b ON a.TreeID=b.TreeID "

            ' The WHERE clause starts in ConAccountType, so every fragment after it must begin
            ' with AND. The caller's Query comes last here, while the other path puts it before
            ' the hide and cost conditions.
            Dim SqlStr = SELECT_1 & FROM_1 & ConAccountType & HideTreeCondition & ConTreeCost & Query
            Dim dtTree = OBJ.GetDataTable(SqlStr)

            BindChartBalanceRows(dtTree)
        Else

            ' A non-zero number in the TreeParentID box narrows the full chart to the direct
            ' children of that parent.
            If OBJ.ToDec(TreeParentID.Text, Nothing) <> 0 Then
                Query &= " AND TreeParentID=" & OBJ.ToDec(TreeParentID.Text, Nothing)
            End If
            Dim ConTreeCost = ""
            If ProgDr("ShowTreeAsTreeCost") = 1 AndAlso OBJ.ToDec(TreeCostID.Text, Nothing) <> 0 Then
                ConTreeCost = " AND (TreeCostID=" & OBJ.ToDec(TreeCostID.Text, Nothing) & " OR ChShowInAllTreeCost=1) "
            End If
            Dim SELECT_1 = "SELECT FORMAT(TreeMelsavel, 'n3') AS TreeMelsavel, TreeID, TreeParentID, TreeNum, TreeNumDoted, TreeName, TreeType, TreeGroup, TreeLevel, MobileNo, TreeNote, TreeCostID, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName "
            ' TreeID=TreeID is true for every row, so the WHERE clause always exists and every
            ' fragment appended after it can start with AND.
            Dim FROM_1 = "FROM TblTree a WHERE TreeID=TreeID "

            Dim SqlStr = SELECT_1 & FROM_1 & Query & HideTreeCondition & ConTreeCost
            Dim dtTree = OBJ.GetDataTable(SqlStr)
            ' Badges are added and hidden rows removed before binding, so the tree never shows
            ' rows that ApplySubLedgerChartView drops.
            ApplySubLedgerChartView(dtTree)
            BindChartBalanceRows(dtTree)
        End If


        ' Both ways out of FillTree clear SkipEvent once filling is done.
        SkipEvent = False

    End Sub

    ''' <summary>
    ''' Resets the sub-ledger state each time it is called. Controls are loaded only for the full
    ''' chart (TempParentTreeID = 0) and only when sub-ledger display is enabled. Any load failure
    ''' leaves the feature disabled instead of raising an error.
    ''' </summary>
    Private Sub ConfigureSubLedgerChart()
        _subLedgerEnabled = False
        _subLedgerControls = New List(Of SilaSubLedgerControl)
        If TempParentTreeID = 0 AndAlso SilaSubLedgerDisplay.IsEnabledCached() Then
            Try
                _subLedgerControls = SilaSubLedgerControlService.LoadControls(OBJ.SQLconn.ConnectionString)
                ' The feature counts as enabled only if at least one control was loaded.
                _subLedgerEnabled = _subLedgerControls.Count > 0
            Catch
                _subLedgerEnabled = False
            End Try
        End If

        ShowSubLedgerParties.Visible = _subLedgerEnabled
        ' This form type returns here after setting the checkbox, so its badge column is never
        ' shown or moved.
        If TypeOf Me Is FrmChartOfAccounts Then Return
        colSubLedgerBadge.Visible = _subLedgerEnabled
        If _subLedgerEnabled Then
            ' This puts the badge column directly to the right of the account name.
            colSubLedgerBadge.VisibleIndex = colTreeName.VisibleIndex + 1
        End If
    End Sub

    ''' <summary>
    ''' Changes treeDt in place. It fills a SubLedgerBadge text column for each controlled account
    ''' and removes hidden party nodes when ShowSubLedgerParties is unchecked. Any exception is
    ''' caught and dropped, so the table may be left partly processed.
    ''' </summary>
    Private Sub ApplySubLedgerChartView(treeDt As DataTable)
        If Not _subLedgerEnabled OrElse treeDt Is Nothing Then Return
        Try
            ' The column is added only if missing, so running this again on the same table does
            ' not fail on a duplicate column.
            If Not treeDt.Columns.Contains("SubLedgerBadge") Then
                treeDt.Columns.Add("SubLedgerBadge", GetType(String))
            End If

            Dim partyCounts As Dictionary(Of Long, Integer) = SilaSubLedgerControlService.LoadPartyCounts(OBJ.SQLconn.ConnectionString, _subLedgerControls, SilaSubLedgerControlService.ChartMode())
            Dim hiddenNodes As HashSet(Of Long) = Nothing
            If Not ShowSubLedgerParties.Checked Then
                ' Hidden node IDs are fetched only when the parties are hidden. While hiddenNodes
                ' stays Nothing, no row is removed.
                hiddenNodes = SilaSubLedgerControlService.LoadHiddenNodeIds(OBJ.SQLconn.ConnectionString)
            End If

            ' The loop walks backwards because RemoveAt shifts later rows down. With 5 rows,
            ' removing index 3 leaves indices 0–2, which are still to be visited, unchanged.
            For i As Integer = treeDt.Rows.Count - 1 To 0 Step -1
                Dim treeDr As DataRow = treeDt.Rows(i)
                Dim treeId As Long = OBJ.ToDec(treeDr("TreeID"), Nothing)
                If hiddenNodes IsNot Nothing AndAlso hiddenNodes.Contains(treeId) Then
                    treeDt.Rows.RemoveAt(i)
                    Continue For
                End If
                Dim ctrl = _subLedgerControls.FirstOrDefault(Function(c) c.TreeId = treeId)
                If ctrl IsNot Nothing Then
                    Dim count = 0
                    ' If the account has no entry in partyCounts, count stays at 0, and the badge
                    ' shows a zero count.
                    partyCounts.TryGetValue(treeId, count)
                    ' The badge joins fixed text, the caption for the control's PartyType, and the
                    ' party count formatted with thousands separators and no decimals, so 1234
                    ' shows as 1,234.
                    treeDr("SubLedgerBadge") = "حساب إجمالي — " & SilaSubLedgerControlService.PartyTypeCaption(ctrl.PartyType) & " (حسابات تحليلية: " & count.ToString("n0") & ")"
                End If
            Next
            ' AcceptChanges commits the new badge values and the removed rows, so the table
            ' carries no pending edits or deleted-state rows into binding.
            treeDt.AcceptChanges()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Toggling the checkbox reruns the TreeName change handler with empty arguments to reload the
    ''' tree, so the hidden-node filter is applied again.
    ''' </summary>
    Private Sub ShowSubLedgerParties_CheckedChanged(sender As Object, e As EventArgs) Handles ShowSubLedgerParties.CheckedChanged
        TreeName_EditValueChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns True only for the full chart, with sub-ledger enabled and parties hidden, when the
    ''' given parent is a controlled account. For example, with parties hidden and a control on
    ''' TreeId 500, a parent of 500 gives True, and any other parent gives False.
    ''' </summary>
    Private Function BlocksSubLedgerChild(parentTreeID As Long) As Boolean
        If Not _subLedgerEnabled OrElse TempParentTreeID <> 0 Then
            Return False
        End If
        If ShowSubLedgerParties.Checked Then
            Return False
        End If
        Return _subLedgerControls.Any(Function(c) c.TreeId = parentTreeID)
    End Function

    ''' <summary>
    ''' The Finally block calls EndAmbientConnection even when FrmFile_Load throws, so every Begin
    ''' is paired with an End.
    ''' </summary>
    Private Sub FrmFile_LoadEvent(sender As Object, e As EventArgs) Handles MyBase.Load
        OBJ.BeginAmbientConnection()
        Try
            FrmFile_Load(sender, e)
        Finally
            OBJ.EndAmbientConnection()
        End Try
    End Sub
End Class
