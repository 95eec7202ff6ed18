Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' Sales jobs on a company made from the template, its admin signed in (SignedInCompany), on the SQL Server stand-in.
' The licence check refuses here (no activation), so the tests begin behind it: the licence's answer for the screens
' they open is what an activated licence gives.
Public Class SalesJobTests

    <Fact>
    Public Sub SalesInvoiceOpensFromTheRibbonOnTheBooksStoreAndToday()
        SignedInCompany.Ensure()
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) True))
        Try
            Using main As New FrmMain()
                Dim item = CType(GetType(FrmMain).GetProperty("BarFatoraPay", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
                ' The boxes it shows (modal) are closed; the invoice screen stays open.
                Using closer As New Timer With {.Interval = 100}
                    AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
                    closer.Start()
                    item.PerformClick()
                    Dim until = Now.AddSeconds(3)
                    While Now < until : Application.DoEvents() : End While
                End Using
                Dim invoice = Application.OpenForms.OfType(Of FrmFatora)().Single()
                Try
                    Dim field = Function(name As String) invoice.Controls.Find(name, True).Single().Text
                    Assert.Equal("فاتورة مبيعات", field("LblTitel"))
                    Assert.Equal("1", field("StoreID"))
                    Assert.Equal(Date.Today, CType(invoice.Controls.Find("DocumentDate", True).Single(), DevExpress.XtraEditors.DateEdit).DateTime.Date)
                Finally
                    invoice.Close()
                End Try
            End Using
        Finally
            answer.SetValue(Nothing, Nothing)
        End Try
    End Sub
End Class
