' Presses buttons on the login and company screens and checks what follows: the text typed by the
' number pad, password masking, the dialog result, and the window titles that Noting returns.
' ShownLogin, Press and Field wrap the lookup by name, so each test reads as a series of presses.
' The update test changes a shared module field and swaps a private licence loader by reflection,
' and it restores the field in Finally.
Imports System.Windows.Forms
Imports TelvaBex

' The login opens without a database server here: its load warns of the closed connection.
Public Class StartScreenEventTests

    Private Shared Function ShownLogin() As FrmLogin
        Dim login As New FrmLogin()
        Noting(login, AddressOf login.Show)
        ' Under Mono the load's connection warning leaves the form disabled; on Windows it returns enabled.
        login.Enabled = True
        Return login
    End Function

    ''' <summary>
    ''' The cast is to a plain Windows Forms Button, so a control of any other type under this name
    ''' throws InvalidCastException.
    ''' </summary>
    Private Shared Sub Press(form As Form, name As String)
        CType(form.Controls.Find(name, True).Single(), Button).PerformClick()
    End Sub

    Private Shared Function Field(form As Form, name As String) As DevExpress.XtraEditors.TextEdit
        Return CType(form.Controls.Find(name, True).Single(), DevExpress.XtraEditors.TextEdit)
    End Function

    <Fact>
    Public Sub NumberPadTypesIntoThePasswordAndDelTakesTheLastDigitBack()
        Using login = ShownLogin()
            ' Trace: 4 gives "4", 2 gives "42", Del takes the 2 back, and 7 gives "47".
            Press(login, "Btn4")
            Press(login, "Btn2")
            Press(login, "BtnDel")
            Press(login, "Btn7")
            Assert.Equal("47", Field(login, "UserPass").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ShowPassRevealsThePasswordAndHidesItAgain()
        Using login = ShownLogin()
            Dim pass = Field(login, "UserPass")
            ' Each press flips UseSystemPasswordChar, so the second press masks the password
            ' again.
            Press(login, "BtnShowPass")
            Assert.False(pass.Properties.UseSystemPasswordChar)
            Press(login, "BtnShowPass")
            Assert.True(pass.Properties.UseSystemPasswordChar)
        End Using
    End Sub

    <Fact>
    Public Sub CloseCancelsTheLogin()
        Using login = ShownLogin()
            Press(login, "BtnClose")
            ' Close sets Cancel and hides the form, and Using still disposes it.
            Assert.Equal(DialogResult.Cancel, login.DialogResult)
            Assert.False(login.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub EnterWithoutAConnectionWarnsAndKeepsTheLoginOpen()
        Using login = ShownLogin()
            ' With a user number typed, Enter must open exactly one window, titled Error in
            ' Connection, and the login must stay visible.
            Field(login, "UserNo").Text = "1"
            Dim opened = Noting(login, Sub() Press(login, "BtnEnter"))
            Assert.Equal({"Error in Connection"}, opened)
            Assert.True(login.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub PriceCheckerOpensTheBarcodeReader()
        Dim reader As String
        ' The expected title is read from a fresh instance, so the test follows whatever title the
        ' form sets; Using disposes that instance.
        Using f As New FrmBarcodeReader() : reader = f.Text : End Using
        Using login = ShownLogin()
            Assert.Equal({reader}, Noting(login, Sub() Press(login, "BtnPriceCheacker")))
        End Using
    End Sub

    <Fact>
    Public Sub BackUpOpensTheBackupScreen()
        Dim backup As String
        Using f As New FrmBackup() : backup = f.Text : End Using
        Using login = ShownLogin()
            Assert.Equal({backup}, Noting(login, Sub() Press(login, "BtnBackUp")))
        End Using
    End Sub

    <Fact>
    Public Sub CompanyEditOpensTheRenameScreenOnTheFocusedCompany()
        Using selector As New FrmChoseCombany()
            Noting(selector, AddressOf selector.Show)
            selector.Enabled = True
            ' The tools panel is forced visible so that BtnEditDB can be clicked.
            selector.Controls.Find("SidebarTools", True).Single().Visible = True
            Dim companies As New DataTable()
            companies.Columns.Add("COMPANY") : companies.Columns.Add("databasename")
            companies.Rows.Add("Shop", "Shop_db")
            ' One company row gives the grid a focused row for the edit to act on, and DoEvents
            ' lets the binding settle before the press.
            CType(selector.Controls.Find("GridControl1", True).Single(), DevExpress.XtraGrid.GridControl).DataSource = companies
            Application.DoEvents()
            Dim opened = Noting(selector, Sub() Press(selector, "BtnEditDB"))
            ' Only the title of the first window opened is checked.
            Assert.Equal("تغيير بيانات النشــــــــــاط", opened.First())
        End Using
    End Sub

    ' The update check that cannot complete (the licence refused) tells so and gives the company screen back.
    <Fact>
    Public Sub UpdateCheckThatCannotCompleteGivesTheCompanyScreenBack()
        Dim programModule = GetType(FrmChoseCombany).Assembly.GetType("TelvaBex.TelvaBexModule", True)
        ' SystemTypeName is a shared field, so its value is kept here and put back in Finally.
        Dim product = programModule.GetField("SystemTypeName"), before = product.GetValue(Nothing)
        Using selector As New FrmChoseCombany(), closer As New Timer With {.Interval = 100}
            Noting(selector, AddressOf selector.Show)
            selector.Enabled = True
            selector.Controls.Find("SidebarTools", True).Single().Visible = True
            product.SetValue(Nothing, programModule.GetField("VelratoName").GetValue(Nothing))
            ' The private licence loader is replaced by a function that returns False, so the
            ' update check cannot complete.
            GetType(FrmChoseCombany).GetField("_companySelectionLicenseLoader", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(selector, New Func(Of Boolean)(Function() False))
            Dim told As New List(Of String)
            AddHandler closer.Tick, Sub()
                                        ' The update screen itself is left open. Every other modal
                                        ' window has its title recorded and is closed, which lets
                                        ' the click return.
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso TypeOf f IsNot FrmCheckUpdate).ToList()
                                            told.Add(box.Text)
                                            box.Close()
                                        Next
                                    End Sub
            ' The timer starts only after all setup, just before the press.
            closer.Start()
            Try
                Press(selector, "BtnUpdate")
            Finally
                product.SetValue(Nothing, before)
            End Try
            ' Exactly one message must appear, and the company screen must be enabled again
            ' afterwards.
            Assert.Equal({"تحديث النظام"}, told)
            Assert.True(selector.Enabled)
        End Using
    End Sub
End Class
