' Sets values on three screens' controls and checks that their event handlers update dependent
' controls: the receipt grid totals, the currency name box colour and the studio prompt. Each form
' lives in a Using block, so it is disposed even when an assertion fails.
Imports System.Windows.Forms
Imports DevExpress.XtraGrid
Imports TelvaBex

Public Class FormEventTests
    ''' <summary>
    ''' Single throws unless exactly one control of that name exists anywhere below the form, so a
    ''' renamed or duplicated control fails the test instead of matching silently.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub ReceiptMovementTotalsFollowTheRowsBound()
        Dim rows As New DataTable()
        rows.Columns.Add("__Number_EsalAlQema", GetType(Decimal))
        rows.Columns.Add("__Number_EsalAlkhasm", GetType(Decimal))
        rows.Rows.Add(100D, 10D)
        rows.Rows.Add(50.5D, 0D)
        ' Not shown: showing attaches the number hooks, which need the company's connection.
        Using form As New FrmEsalHaraka()
            Find(Of GridControl)(form, "GridControl1").DataSource = rows
            ' Both expected texts use this machine's "n3" formatting. The first total is 100 +
            ' 50.5 = 150.5, and the second is that less the 10 in the second column, 140.5.
            Assert.Equal(150.5D.ToString("n3"), Find(Of Control)(form, "TotalTotal").Text)
            Assert.Equal(140.5D.ToString("n3"), Find(Of Control)(form, "TotalAlsafy").Text)
        End Using
    End Sub

    <Fact>
    Public Sub JournalMovementCurrencyChoiceGreysTheCurrencyBox()
        ' Not shown: opening asks the licence, which grants no report here.
        Using form As New FrmQaidHaraka()
            Dim currName = Find(Of DevExpress.XtraEditors.BaseEdit)(form, "CurrName")
            Find(Of Control)(form, "CurrID").Text = "3"
            ' A currency id gives the name box a back colour, and clearing the id must return it
            ' to Empty, so the handler is checked both ways.
            Assert.False(currName.Properties.Appearance.BackColor.IsEmpty)
            Find(Of Control)(form, "CurrID").Text = ""
            Assert.True(currName.Properties.Appearance.BackColor.IsEmpty)
        End Using
    End Sub

    <Fact>
    Public Sub StudioNewReportClearsThePrompt()
        Using form As New FrmSilaStudio()
            form.Show()
            Application.DoEvents()
            Dim prompt = Find(Of Control)(form, "PromptBox")
            prompt.Text = "sales by month"
            Find(Of Button)(form, "NewReportButton").PerformClick()
            Assert.Equal("", prompt.Text)
        End Using
    End Sub
End Class
