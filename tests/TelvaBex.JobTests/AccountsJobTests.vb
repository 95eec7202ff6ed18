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
End Class
