' Keeps the currency, account and work-order fields of a journal-entry form in step with each
' other and with the entry grid. The currency editor always shows "name - rate" text. A
' right-click re-resolves the rate, and Back or Delete restores the sheet's currency or the system
' currency. Any change of CurrID shows or hides the grid's foreign-currency and local-amount
' columns and resizes the currency editor. Clicking the review label toggles the saved entry's
' reviewed state and reloads the document. The work-order picker fills the work-order fields and,
' when no account is chosen yet, the account and cost center.
Imports System.IO.Compression
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraBars
Imports DevExpress.XtraCharts.Native
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.Native
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraScheduler.Native
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraWizard.Views
Imports CalbeRo
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports ZaldaTor.Core
Imports Telegram.Bot
Imports TwainDotNet
Imports TwainDotNet.TwainNative
Imports TwainDotNet.Win32
Imports TwainDotNet.WinFroms
Imports System.Net.Mail
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core
Imports DevExpress.Compression
Imports DevExpress.Utils.Win
Imports DevExpress.XtraBars.Localization
Imports DevExpress.XtraWizard
Imports DevExpress.XtraReports.Serialization
Imports System.Data.SqlClient
Imports DevExpress.DirectX.NativeInterop.DXGI
Imports DevExpress.XtraReports.Web.TelerikWebUi
Imports DevExpress.Utils.Design
Imports DevExpress.Export.Xl
Imports System.Security.Cryptography
Imports DevExpress.XtraRichEdit.Fields.Expression
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraReports.Expressions

Partial Public Class FrmQaidMaly
    Inherits XtraForm

#Region " Events ..."

    ''' <summary>
    ''' Acts only on a right-click over an enabled editor that holds a nonzero, non-system currency.
    ''' A read-only editor opens the currency picker instead of changing the rate.
    ''' </summary>
    Private Sub CurrName_MouseUp(sender As Object, e As MouseEventArgs) Handles CurrName.MouseUp
        If e.Button <> MouseButtons.Right OrElse Not CurrName.Enabled OrElse OBJ.ToDec(CurrID.Text) = 0 OrElse IsSystemCurrency(CurrID.Text) Then Return
        If CurrName.ReadOnly Then
            CurrName_ButtonClick(Nothing, Nothing)
            Return
        End If

        ' The current rate goes in as the starting value. The text and totals are updated only
        ' when a non-null rate comes back that differs from it, so cancelling or keeping the same
        ' rate changes nothing.
        Dim rate = ResolveDocumentCurrencyRate(Me, CurrID.Text, CurrName.Text, OBJ.ToDec(CurrSarf.Text), True)
        If rate IsNot Nothing AndAlso OBJ.ToDec(rate) <> OBJ.ToDec(CurrSarf.Text) Then
            CurrSarf.Text = OBJ.ToDec(rate, "n4")
            ' Keeps the text before the last " - " and appends the new rate with four decimals, for
            ' example "USD - 3.7600".
            CurrName.Text = If(CurrName.Text.Contains(" - "), CurrName.Text.Substring(0, CurrName.Text.LastIndexOf(" - ")), CurrName.Text) & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
            ' Runs after CurrSarf and the display text are updated, so it works with the new rate.
            CompleteQaidCurrencyChange()
        End If
    End Sub

    ''' <summary>
    ''' Runs on form load and sets a tooltip telling the user that a right-click changes the
    ''' exchange rate.
    ''' </summary>
    Private Sub AttachCurrencyRateTooltip(sender As Object, e As EventArgs) Handles MyBase.Load
        CurrName.ToolTip = "الزر الأيمن لتغيير سعر الصرف"
    End Sub

    Private Sub CurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles CurrName.KeyDown
        ' And binds tighter than Or, so the test reads (Enter with empty text) Or Up Or Down, and
        ' any one of these opens the picker. None of the operands short-circuit.
        If e.KeyCode = Keys.Enter And CurrName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CurrName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If CurrName.ReadOnly = False Then
                If CurrName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                    ' A nonzero sheet currency is restored with its stored rate and the editor is
                    ' locked read-only. Otherwise the system currency is set with rate 1.0000 and
                    ' the editor stays editable.
                    If Sheet_QaidCurrID <> 0 Then
                        Dim TmpCurrName = OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & Sheet_QaidCurrID, "CurrName")
                        CurrSarf.Text = OBJ.ToDec(StoredCurrencyRateOrOne(Sheet_QaidCurrID), "n4")
                        CurrName.Text = TmpCurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                        CurrID.Text = Sheet_QaidCurrID
                        CurrName.ReadOnly = True
                    Else
                        CurrSarf.Text = OBJ.ToDec(1, "n4")
                        CurrName.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                        CurrID.Text = SysCurrID
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click that directly follows a delete-button press is swallowed, so clearing the field does
    ''' not reopen the picker. In Standard (typing) style, a click never opens it either.
    ''' </summary>
    Private Sub CurrName_Click(sender As Object, e As EventArgs) Handles CurrName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If CurrName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
        CurrName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Replaces whatever follows the last " - " with the current CurrSarf at four decimals. For
    ''' example, with CurrSarf 4.2, "Euro - 4.1000" and "Euro" both become "Euro - 4.2000". Running
    ''' it again on a normalized text gives the same string.
    ''' </summary>
    Private Sub CurrName_EditValueChanged(sender As Object, e As EventArgs) Handles CurrName.EditValueChanged
        If CurrName.Text.Contains(" - ") Then
            CurrName.Text = CurrName.Text.Substring(0, CurrName.Text.LastIndexOf(" - ")).Trim & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        Else
            CurrName.Text = CurrName.Text & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        End If
    End Sub


    ''' <summary>
    ''' Shades the currency editor dark gray whenever CurrID differs from the program's default
    ''' currency in ProgDr, and clears the shade otherwise.
    ''' </summary>
    Private Sub CurrID_TextChanged(sender As Object, e As EventArgs) Handles CurrID.TextChanged
        Dim BackColor = Color.Empty
        If OBJ.ToDec(CurrID.Text) <> ProgDr.Item("CurrID") Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(CurrName, Color.DarkGray)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(CurrName, BackColor)
        End If
        If OBJ.ToDec(CurrID.Text) = 0 Then BackColor = CurrName.BackColor
    End Sub

    ''' <summary>
    ''' For a saved entry, HasCurr is re-read from TblQaid: it is true when any row of this QaidID
    ''' uses a currency other than SysCurrID. For an unsaved entry, HasCurr keeps its previous
    ''' value.
    ''' </summary>
    Private Sub CurrID_EditValueChanged(sender As Object, e As EventArgs) Handles CurrID.EditValueChanged
        If OBJ.ToDec(QaidID.Text) <> 0 Then
            If OBJ.CheckRecordExsist("SELECT CurrID FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text) & " AND CurrID<>" & SysCurrID) = True Then
                HasCurr = True
            Else
                HasCurr = False
            End If
        End If

        ' Each column's VisibleIndex is set one past the previous column, so the order after
        ' colCurrda is currency name, rate, debit, then credit. The debit and credit captions
        ' carry the system currency name.
        If HasCurr = True OrElse (OBJ.ToDec(CurrID.Text) <> 0 And OBJ.ToDec(CurrID.Text) <> ProgDr.Item("CurrID")) Then
            GridView1.Columns.ColumnByName(colCurrName.Name).Visible = True
            GridView1.Columns.ColumnByName(colCurrName.Name).VisibleIndex = GridView1.Columns.ColumnByName(colCurrda.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(colCurrSarf.Name).Visible = True
            GridView1.Columns.ColumnByName(colCurrSarf.Name).VisibleIndex = GridView1.Columns.ColumnByName(colCurrName.Name).VisibleIndex + 1

            GridView1.Columns.ColumnByName(colma.Name).Visible = True
            GridView1.Columns.ColumnByName(colma.Name).Caption = "مدين - " & SysCurrName
            GridView1.Columns.ColumnByName(colma.Name).VisibleIndex = GridView1.Columns.ColumnByName(colCurrSarf.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(colda.Name).Visible = True
            GridView1.Columns.ColumnByName(colda.Name).Caption = "دائن - " & SysCurrName
            GridView1.Columns.ColumnByName(colda.Name).VisibleIndex = GridView1.Columns.ColumnByName(colma.Name).VisibleIndex + 1

            GroupDefultCurrQema.Visible = True
            If BarQaidTaswya = False Then
                CurrName.Width = 151
                ' Right-aligns the narrowed editor with TreeName. For example, TreeName at X 100
                ' with width 300 places the 151-wide editor at X 249.
                CurrName.Location = New Point(TreeName.Location.X + TreeName.Width - CurrName.Width, CurrName.Location.Y)
            End If
        ElseIf HasCurr = False And OBJ.ToDec(CurrID.Text) = SysCurrID Then
            GridView1.Columns.ColumnByName(colCurrName.Name).Visible = False
            GridView1.Columns.ColumnByName(colCurrSarf.Name).Visible = False
            GridView1.Columns.ColumnByName(colma.Name).Visible = False
            GridView1.Columns.ColumnByName(colda.Name).Visible = False
            GroupDefultCurrQema.Visible = False
            If BarQaidTaswya = False Then
                CurrName.Width = 451
                CurrName.Location = New Point(BtnKashfHesab.Location.X, CurrName.Location.Y)
            End If
        End If

        ' These sync calls run on every currency change, whichever branch above was taken.
        If QaidQuickGridEnabled Then QaidQuickApplyCurrencyColumns()
        QaidSettlementSyncCurrency()
    End Sub

    ''' <summary>
    ''' The BarTree permission is checked only when a user row is loaded. After the modal chart
    ''' dialog closes, the account picker reopens so a newly added account can be chosen.
    ''' </summary>
    Private Sub BtnAddTreeHesab_Click(sender As Object, e As EventArgs) Handles BtnAddTreeHesab.Click
        If IsNothing(UserDr) = False Then
            If UserDr.Item("BarTree") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        Dim Frm = SilaAccountScreens.CreateChart()
        Frm.ShowDialog()
        Frm.Dispose()
        TreeName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub BtnKashfHesab_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab.Click
        If IsNothing(UserDr) = False Then
            If UserDr.Item("BarTreeHaraka") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        Dim Frm As New FrmTreeHaraka()
        Frm.SelectedTreeID = OBJ.ToDec(TreeID.Text)
        Frm.SelectedCurrID = OBJ.ToDec(CurrID.Text)
        ' Passes only the text before the first hyphen, so "USD - 3.7600" gives "USD".
        Frm.SelectedCurrName = CurrName.Text.Split("-")(0).Trim
        Frm.MinimizeBox = False
        Frm.ShowDialog(Me)
        Frm.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the account context from the given ID and name editors plus the form's current
    ''' currency and work order. It uses the same document type 7777 that the work-order search is
    ''' given.
    ''' </summary>
    Private Function QaidQuickActionContext(idEditor As TextEdit,
                                            nameEditor As ComboBoxEdit) As SilaAccountQuickActionContext
        Dim Ctx As New SilaAccountQuickActionContext()
        Ctx.TreeID = OBJ.ToDec(idEditor.Text)
        Ctx.TreeName = nameEditor.Text.Trim
        Ctx.CurrID = OBJ.ToDec(CurrID.Text)
        Ctx.CurrName = CurrName.Text.Split("-"c)(0).Trim
        Ctx.WorkOrderID = OBJ.ToDec(GarmetraAmalID.Text)
        Ctx.WorkOrderDocumentType = 7777
        Ctx.Owner = Me
        Return Ctx
    End Function

    Private Sub DonDocumentLable_Click(sender As Object, e As EventArgs) Handles DonDocumentLable.Click
        ' Runs unless the form holds a QaidID but no QaidMalyID. The current QaidDon value decides
        ' both the permission key, "accounting.journal." plus the lower-cased action, and the
        ' confirmation text: 0 means review and lock, 1 means cancel review.
        If Not (OBJ.ToDec(QaidMalyID.Text) = 0 And OBJ.ToDec(QaidID.Text) <> 0) Then
            Dim v As Object = OBJ.ToDec(OBJ.GetValue("SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text), "QaidDon"))
            Dim action = VelratoDocumentStateAction.LockActionFor(v)
            If Not IsNothing(UserDr) AndAlso
               Not SilaPermissionEvaluator.CanLockDocument("accounting.journal." & action.ToLowerInvariant()) Then
                Dim ActionName = If(action = "Unlock", "فتح القفل", "قفل وفتح")
                XtraMessageBox.Show("عذرًا... لا تملك صلاحية «" & ActionName & "» هذا النوع من المستندات.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Dim action1 As String = ""
            If v = 0 Then
                action1 = "مـراجـعـة وقفل الحركة"
            ElseIf v = 1 Then
                action1 = "إلغـاء مـراجـعـة الحركة"
            End If

            Dim dg = XtraMessageBox.Show("هـل تريد تأكيد " & action1 & " للمستند المعروض ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dg = DialogResult.No Then Exit Sub
            ' Failures to show or close the wait form are swallowed, so they never block the
            ' toggle.
            Try
                SplashScreenManager.ShowDefaultWaitForm()
            Catch
            End Try


            Dim CurrentQaidID As Object = OBJ.ToDec(QaidID.Text)
            Dim toggleError As String = ""
            ' A negative result means the toggle failed. The wait form is closed, and either the
            ' returned error or a default message is shown, leaving the document untouched.
            Dim toggleResult = VelratoHospitalFinancialScope.TryToggleJournalReviewed(OBJ.SQLconn, CurrentQaidID, 5000, toggleError)
            If toggleResult < 0 Then
                Try
                    SplashScreenManager.CloseDefaultWaitForm()
                Catch
                End Try
                XtraMessageBox.Show(If(toggleError.Trim = "",
                                       "تعذر تبديل مراجعة القيد الآن",
                                       toggleError),
                                    "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The logged action is taken from the toggle's result (1 means now reviewed and
            ' locked) rather than from v, so the history records what actually happened.
            action1 = If(toggleResult = 1, "مـراجـعـة وقفل الحركة", "إلغـاء مـراجـعـة الحركة")
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), action1, action1 & " [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(QaidMalyID.Text) & " ]   عند الساعة: " & Now & " ")
            ' Reloads the document so the label and lock state show the new value.
            QaidMalyID_KeyDown(Nothing, Nothing, False)
            Try
                Try
                    SplashScreenManager.CloseDefaultWaitForm()
                Catch
                End Try
            Catch
            End Try
        End If
    End Sub

#Region ""

    Private Sub GarmetraAmalName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles GarmetraAmalName.ButtonClick
        ' A delete-button press is marked first, so the Click that follows (see
        ' GarmetraAmalName_Click) skips the picker. The fields are then cleared through the Delete
        ' key path.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            GarmetraAmalName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        If GarmetraAmalName.ReadOnly = False Then
            Dim Frm As New FrmSearchGarmetraAmal
            Frm.DocumentTypeNumber = 7777
            Dim dt As DataTable
            Try
                Frm.ShowDialog()

                ' A stopped work order (state 3) is rejected. Exit Sub inside the Try still runs
                ' Finally, so the search form is disposed.
                If Frm.TempGarmetraAmalID <> Nothing Then
                    If OBJ.ToDec(Frm.TempGarmetraAmalState) = 3 Then
                        XtraMessageBox.Show("أمر العمل هذا موقوف, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If

                    GarmetraAmalID.Text = Frm.TempGarmetraAmalID
                    GarmetraAmalState.Text = Frm.TempGarmetraAmalState
                    GarmetraAmalName.Text = Frm.TempGarmetraAmalID & " - " & Frm.TempGarmetraAmalName
                    GarmetraAmalHarakaType.SelectedIndex = 1
                End If

                ' The lookup uses whatever the search form returned, including its document type.
                ' An empty selection simply yields no rows.
                dt = OBJ.GetDataTable("SELECT * FROM TblGarmetraAmal WHERE GarmetraAmalID=" & OBJ.ToDec(Frm.TempGarmetraAmalID) & _
                                      " AND DocumentType=" & OBJ.ToDec(Frm.TempDocumentType) & "")
            Finally
                Frm.Dispose()
            End Try

            ' The project is always filled from the work order. The account and cost center are
            ' filled only when no account is set yet, so an account the user already chose is
            ' never overwritten.
            If IsNothing(dt) = False AndAlso dt.Rows.Count > 0 Then
                SilaDimensionUi.FillProjectFromWorkOrder(dt.Rows(0), QaidProjectID, QaidProjectName, QaidProjectItemID)
                If OBJ.ToDec(TreeID.Text) = 0 Then
                    TreeID.Text = OBJ.ToDec(dt.Rows(0)("TreeID"))
                    TreeName.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeName")

                    TreeCostID.Text = OBJ.ToDec(dt.Rows(0)("TreeCostID"))
                    TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & _
                                                     OBJ.ToDec(TreeCostID.Text), "TreeCostName")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Up or Down opens the picker and then moves focus to the movement-type selector. Back or
    ''' Delete clears the ID, state, name and type selection only when the editor is editable and
    ''' not in Standard style.
    ''' </summary>
    Private Sub GarmetraAmalName_KeyDown(sender As Object, e As KeyEventArgs) Handles GarmetraAmalName.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
            GarmetraAmalHarakaType.Select()
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If GarmetraAmalName.ReadOnly = False Then
                If GarmetraAmalName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                    GarmetraAmalID.Text = ""
                    GarmetraAmalState.Text = ""
                    GarmetraAmalName.Text = ""
                    GarmetraAmalHarakaType.SelectedIndex = -1
                End If
            End If
        End If
        ' This is a separate check, so Enter moves focus even though it matched none of the keys
        ' above.
        If e.KeyCode = Keys.Enter Then
            GarmetraAmalHarakaType.Select()
        End If
    End Sub
    Private Sub GarmetraAmalName_Click(sender As Object, e As EventArgs) Handles GarmetraAmalName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If GarmetraAmalName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
        GarmetraAmalName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Colors the work-order editor by state: 0 default, 1 orange, 2 green, 3 light coral. Any
    ''' other value leaves the current color.
    ''' </summary>
    Private Sub GarmetraAmalState_TextChanged(sender As Object, e As EventArgs) Handles GarmetraAmalState.TextChanged
        Dim BackColor = Color.Empty
        If OBJ.ToDec(GarmetraAmalState.Text) = 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, BackColor)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 1 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.Orange)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 2 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.MediumSeaGreen)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 3 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.LightCoral)
        End If
        If OBJ.ToDec(GarmetraAmalState.Text) = 0 Then BackColor = GarmetraAmalName.BackColor
    End Sub

#End Region
#End Region

End Class
