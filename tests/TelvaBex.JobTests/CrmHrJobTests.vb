Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The CRM, shift and payroll jobs as a user runs them, signed in on a company made from the template (SignedInCompany).
Public Class CrmHrJobTests

    ''' <summary>Runs act; each window opened meanwhile is handed once to answer, which fills it in and closes it
    ''' (returning True), else its caption is noted and it is closed.</summary>
    Private Shared Function Answering(act As Action, answer As Func(Of Form, Boolean)) As List(Of String)
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Dim seen As New HashSet(Of Form), noted As New List(Of String)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) Not before.Contains(x) AndAlso x.Visible AndAlso seen.Add(x)).ToList()
                                           If Not answer(f) Then noted.Add(f.Text & ": " & String.Join(" ", Inside(f).OfType(Of Label)().Select(Function(l) l.Text))) : f.Close()
                                       Next
                                   End Sub
            timer.Start()
            act()
            Application.DoEvents()
        End Using
        Return noted
    End Function

    Private Shared Function Inside(root As Control) As IEnumerable(Of Control)
        Return root.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Inside(c)))
    End Function

    Private Shared Function Member(target As Object, name As String) As Object
        Dim t = target.GetType()
        Do
            Dim f = t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If f IsNot Nothing Then Return f.GetValue(target)
            Dim p = t.GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If p IsNot Nothing Then Return p.GetValue(target)
            t = t.BaseType
        Loop
    End Function

    ''' <summary>Fills a CRM record card: the values given, then its save button; then closes it.</summary>
    Private Shared ReadOnly Saved As New List(Of String)

    Private Shared Function Fill(f As Form, values As Dictionary(Of String, Object), Optional close As Boolean = True) As Boolean
        Dim editors = CType(Member(f, "editors"), IDictionary)
        For Each pair In values
            CType(editors(pair.Key), DevExpress.XtraEditors.BaseEdit).EditValue = pair.Value
        Next
        Saved.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
        If close Then f.Close()
        Return True
    End Function

    Private Shared Sub Handler(target As Object, name As String, ParamArray args() As Object)
        target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Sub

    <Fact>
    Public Sub CrmDealMovesThroughItsStagesAndACaseIsSolved()
        SignedInCompany.Ensure()
        ' The CRM buttons' own licence check refuses here (SilaCrmDesktop.Available): the try begins behind it, with the
        ' service SilaCrmDesktop.CreateService makes, short of its licence guard.
        Dim user = CLng(SignedInCompany.Session("User"))
        Dim service As New SilaCrmService(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString, user, Nothing, AddressOf VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts, Nothing, Nothing, AddressOf SilaCrmDesktop.CanManageSetup)
        service.EnsureReadyForUse()
        Dim deals As New FrmCrmDeals(service)
        deals.Show()
        Dim stages As DataTable = Nothing
        For i = 1 To 100
            Application.DoEvents() : Threading.Thread.Sleep(50)
            Dim snapshot = CType(Member(deals, "snapshot"), DataSet)
            If snapshot IsNot Nothing Then stages = snapshot.Tables("Stages") : Exit For
        Next
        Dim mistakes As New List(Of String)
        ' A new deal with no customer yet: the customer card first (saved once without its name), then the deal.
        Dim noted = Answering(Sub() CType(Member(deals, "BtnNewDeal"), Button).PerformClick(),
            Function(f)
                If TypeOf f IsNot FrmCrmEditor Then Return False
                Dim kind = CStr(Member(f, "kind"))
                If kind = "Party" Then
                    mistakes.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                    Return Fill(f, New Dictionary(Of String, Object) From {{"Name", "شركة الأفق للرخام"}, {"Phone", "+962791234567"}, {"City", "عمّان"}})
                End If
                Return Fill(f, New Dictionary(Of String, Object) From {{"Name", "توريد رخام للبرج"}, {"Description", "120 متر مربع"}})
            End Function)
        Dim deal = CType(Member(deals, "snapshot"), DataSet).Tables("Deals").Rows.Cast(Of DataRow)().Single()
        Assert.Equal({"توريد رخام للبرج", "Open", "شركة الأفق للرخام"}, {deal("Name"), deal("Status"), deal("CustomerName")})
        ' Dragged on the board from stage to stage, then opened and won (first without the agreement, which the card asks for).
        Dim order = stages.Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("ID"))).ToList()
        For Each stage In {order(1), order(3)}
            Handler(deals, "Board_CardDropped", CLng(deal("ID")), CType(deal("RowVersion"), Byte()), stage)
            deal = CType(Member(deals, "snapshot"), DataSet).Tables("Deals").Rows.Cast(Of DataRow)().Single()
            Assert.Equal(stage, CLng(deal("StageId")))
        Next
        Answering(Sub() Handler(deals, "Board_CardActivated", deal),
            Function(f)
                mistakes.AddRange(Answering(Sub() Fill(f, New Dictionary(Of String, Object) From {{"Status", "Won"}, {"IsQualified", True}}, False), Function(x) False))
                CType(CType(Member(f, "editors"), IDictionary)("Agreement"), DevExpress.XtraEditors.BaseEdit).EditValue = "عقد موقع 2026/12"
                Saved.AddRange(Answering(Sub() CType(Member(f, "BtnSave"), Button).PerformClick(), Function(x) False))
                f.Close() : Return True
            End Function)
        Dim won = service.Read("Deal", CLng(deal("ID")))
        Assert.Equal({"Won", "عقد موقع 2026/12"}, {won("Status"), won("Agreement")})
        Assert.Empty(CType(Member(deals, "snapshot"), DataSet).Tables("Deals").Rows)
        deals.Close()
        ' A service case for the same customer: new, taken up, then solved with its solution.
        Dim party = service.List("Party").Rows(0)
        Dim cases As New FrmCrmCases(service)
        Answering(AddressOf cases.Show, Function(f) False)
        Answering(Sub() CType(Member(cases, "BtnNewCase"), Button).PerformClick(),
            Function(f) Fill(f, New Dictionary(Of String, Object) From {{"PartyId", party("ID")}, {"Name", "كسر في لوح"}, {"Description", "لوح مكسور عند التسليم"}, {"DueDate", Date.Today.AddDays(2)}}))
        CType(Member(cases, "BtnWorking"), Button).PerformClick()
        Answering(Sub() CType(Member(cases, "BtnSolved"), Button).PerformClick(),
            Function(f)
                Inside(f).OfType(Of TextBox)().Single().Text = "استبدال اللوح"
                f.DialogResult = DialogResult.OK
                Return True
            End Function)
        Dim solved = service.List("Case").Rows.Cast(Of DataRow)().Single()
        Assert.Equal({"كسر في لوح", "Solved", "استبدال اللوح"}, {solved("Name"), solved("Status"), solved("Solution")})
        cases.Close()
        ' The customer card's and the won deal's own checks answered the mistakes.
        Assert.Equal(2, mistakes.Count)
        Assert.Contains(mistakes, Function(m) m.Contains("الاسم أو الموضوع مطلوب"))
        Assert.Contains(mistakes, Function(m) m.Contains("توثيق الاتفاق مطلوب"))
    End Sub
End Class
