' Posts return journal entries for a reservation receipt, and handles the row editor used to type
' entry lines. ReturnEsalHajezQaid takes one of three type strings and reads the receipt amounts,
' account IDs, cost center and receipt key from shared fields. In order, it calls SaveQaidID,
' inserts the TblQaid rows, reloads the saved entry, writes a history note and calls
' BtnQaidDon_Click. It then shows a confirmation and finally stamps the entry number onto the
' matching TblEsal row. BtnClearQaidRow_Click resets the row editor with cost-center defaults and
' permissions, and the two Leave handlers rewrite typed amounts in a three-decimal form.
Imports System.Drawing.Printing
Imports System.Management
Imports DevExpress.XtraBars
Imports DevExpress.XtraReports.UI
Imports ZaldaTor
Imports DevExpress.DataAccess.Sql
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Utils.Extensions
Imports System.Net.Mail
Imports DevExpress.Charts.Model
Imports DevExpress.PivotGrid.ExcelAdapter
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Bunifu.UI.WinForms.BunifuCustomDateTime
Imports System.Windows
Imports MessagingToolkit.QRCode.Codec
Imports MessagingToolkit.QRCode.Codec.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports DevExpress.CodeParser
Imports CalbeRo
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet.Drawings
Imports DevExpress.XtraExport.Helpers
Imports DevExpress.Data.Helpers
Imports TelvaBex.SilaDimensionTags
Imports TelvaBex.VelratoQaidCalculationEngine
Imports TelvaBex.VelratoQaidAutoSaveGuard
Imports TelvaBex.VelratoQaidReportHelper
Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    'إنشاء قيد وصل ترجيع للحجز 
    Public Sub ReturnEsalHajezQaid(ByVal TempEsalHajezQaidType As String)
        ' The fragment is built once from the project and the BranchID box. It is then passed with
        ' every row's field dictionary through WithNumericDimensionFields, so all rows of this
        ' entry carry the same fragment whichever branch runs.
        Dim Qaid_Search_String As String = QaidFragment(TempProjectID, BranchID.Text, Nothing)
        ' Holds the SQL text for the TblEsal update at the end of the method, after the branch has
        ' finished.
        Dim IDRes As String
        ' The full return posts four rows. Three debit rows go to the Naqaba, Balady and Driver
        ' share accounts, and one credit row goes to the TempEsalHajezTreeID_ma account.
        If TempEsalHajezQaidType = "ReturnEsalHajezAll" Then
            ' When SaveQaidID returns False, the method leaves before any TblQaid row is written.
            ' Each branch has the same gate and passes its own type string with an empty second
            ' argument.
            If SaveQaidID(TempEsalHajezQaidType, "") = False Then Exit Sub
            ' Debit row for the Naqaba share. Currma holds the amount in the document currency and
            ' ma holds the local amount, which is the same figure times CurrSarf. For example, 20
            ' at CurrSarf 0.5 gives ma = 10. Every row written here sets DocumentWait to 1 and
            ' shares the same QaidID, note, currency, rate and Del value.
            ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {{"QaidID", QaidID.Text},
                                                                                                                {"DocumentType", DocumentType_Sheet},
                                                                                                                {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                                                                                                {"TreeID", TempEsalHajezTreeID_NaqabaNisba},
                                                                                                                {"TreeCostID", TempTreeCostID},
                                                                                                                {"Currma", TempEsalHajez_NaqabaNisba},
                                                                                                                {"Currda", 0},
                                                                                                                {"ma", TempEsalHajez_NaqabaNisba * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"da", 0},
                                                                                                                {"DocumentWait", 1},
                                                                                                                {"Note", QaidNote.Text},
                                                                                                                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                                                                                                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"Del", OBJ.ToDec(Del.Text, Nothing)}}, Qaid_Search_String))
            ' A non-empty ERR counts as failure. The method shows the error and exits, and any
            ' rows already inserted for this entry stay in TblQaid. The reload, history note,
            ' BtnQaidDon_Click, confirmation and TblEsal link are all skipped.
            If ERR <> "" Then
                Call FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.ReturnEsalHajezQaid", Me, ERR, "")
                Exit Sub
            End If
            ' Debit row for the Balady share, built the same way: Currma holds the share and ma =
            ' share × CurrSarf.
            ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {{"QaidID", QaidID.Text},
                                                                                                                {"DocumentType", DocumentType_Sheet},
                                                                                                                {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                                                                                                {"TreeID", TempEsalHajezTreeID_BaladyNisba},
                                                                                                                {"TreeCostID", TempTreeCostID},
                                                                                                                {"Currma", TempEsalHajez_BaladyNisba},
                                                                                                                {"Currda", 0},
                                                                                                                {"ma", TempEsalHajez_BaladyNisba * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"da", 0},
                                                                                                                {"DocumentWait", 1},
                                                                                                                {"Note", QaidNote.Text},
                                                                                                                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                                                                                                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"Del", OBJ.ToDec(Del.Text, Nothing)}}, Qaid_Search_String))
            ' Failure on the second row leaves the Naqaba row already written; later steps are
            ' skipped.
            If ERR <> "" Then
                Call FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.ReturnEsalHajezQaid", Me, ERR, "")
                Exit Sub
            End If

            ' Debit row for the Driver share. It is the third of the four rows in the full return.
            ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {{"QaidID", QaidID.Text},
                                                                                                                {"DocumentType", DocumentType_Sheet},
                                                                                                                {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                                                                                                {"TreeID", TempEsalHajezTreeID_DriverNisba},
                                                                                                                {"TreeCostID", TempTreeCostID},
                                                                                                                {"Currma", TempEsalHajez_DriverNisba},
                                                                                                                {"Currda", 0},
                                                                                                                {"ma", TempEsalHajez_DriverNisba * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"da", 0},
                                                                                                                {"DocumentWait", 1},
                                                                                                                {"Note", QaidNote.Text},
                                                                                                                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                                                                                                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"Del", OBJ.ToDec(Del.Text, Nothing)}}, Qaid_Search_String))
            If ERR <> "" Then
                Call FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.ReturnEsalHajezQaid", Me, ERR, "")
                Exit Sub
            End If

            ' Credit row. Currda takes TempEsalHajez_Ma as it stands, not the sum of the three
            ' debits, so the entry balances only when that value equals their total. For example,
            ' shares of 10, 5 and 15 at rate 1 give 30 in debits, and the credit is 30 only if
            ' TempEsalHajez_Ma is 30.
            ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {{"QaidID", QaidID.Text},
                                                                                                                {"DocumentType", DocumentType_Sheet},
                                                                                                                {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                                                                                                {"TreeID", TempEsalHajezTreeID_ma},
                                                                                                                {"TreeCostID", TempTreeCostID},
                                                                                                                {"Currma", 0},
                                                                                                                {"Currda", TempEsalHajez_Ma},
                                                                                                                {"ma", 0},
                                                                                                                {"da", TempEsalHajez_Ma * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"DocumentWait", 1},
                                                                                                                {"Note", QaidNote.Text},
                                                                                                                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                                                                                                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"Del", OBJ.ToDec(Del.Text, Nothing)}}, Qaid_Search_String))
            ' This check covers the last insert; reaching the next line means all four rows were
            ' written.
            If ERR <> "" Then
                Call FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.ReturnEsalHajezQaid", Me, ERR, "")
                Exit Sub
            End If
            ' Reloads the saved entry by the IDNumber box value, converted to Integer with CInt.
            ' This happens only after every insert in the branch has succeeded.
            QaidQuickReloadPersistedNow(CInt(OBJ.ToDec(IDNumber.Text, Nothing)))


            ' The history text gives the receipt number and the current time from Now(). When the
            ' Date is joined with &, it is turned into text in the current culture's format.
            Dim Note = "إنشاء قيد ترجيع كامل قيمة إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ]  عند الساعة:  " & Now() & "  "
            ' The history entry is keyed by DocumentType_Sheet and QaidMalyID, both converted to
            ' Long, and its action label is the entry-creation text.
            Call SetUserHistory(CLng(DocumentType_Sheet), CLng(OBJ.ToDec(QaidMalyID.Text, Nothing)), "إنشاء قيد", Note)

            ' The handler is called directly with Nothing for both sender and event args. It runs
            ' before the confirmation and before the final TblEsal update reads QaidID.Text.
            BtnQaidDon_Click(Nothing, Nothing)
            ' The confirmation shows only on the success path of this branch, after the reload,
            ' history and BtnQaidDon_Click steps.
            Call DevExpress.XtraEditors.XtraMessageBox.Show("تم إنشاء قيد ترجيع كامل قيمة إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ] بنجاح ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ElseIf TempEsalHajezQaidType = "ReturnEsalHajezNisba" Then
            ' The same SaveQaidID gate as the full return, run with the "ReturnEsalHajezNisba"
            ' type string.
            If SaveQaidID(TempEsalHajezQaidType, "") = False Then Exit Sub
            ' Naqaba debit row, with the same fields as in the full return.
            ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {{"QaidID", QaidID.Text},
                                                                                                                {"DocumentType", DocumentType_Sheet},
                                                                                                                {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                                                                                                {"TreeID", TempEsalHajezTreeID_NaqabaNisba},
                                                                                                                {"TreeCostID", TempTreeCostID},
                                                                                                                {"Currma", TempEsalHajez_NaqabaNisba},
                                                                                                                {"Currda", 0},
                                                                                                                {"ma", TempEsalHajez_NaqabaNisba * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"da", 0},
                                                                                                                {"DocumentWait", 1},
                                                                                                                {"Note", QaidNote.Text},
                                                                                                                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                                                                                                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"Del", OBJ.ToDec(Del.Text, Nothing)}}, Qaid_Search_String))
            ' Failure here exits before the Balady and credit rows are written.
            If ERR <> "" Then
                Call FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.ReturnEsalHajezQaid", Me, ERR, "")
                Exit Sub
            End If
            ' Balady debit row. It is the second and last debit in this branch.
            ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {{"QaidID", QaidID.Text},
                                                                                                                {"DocumentType", DocumentType_Sheet},
                                                                                                                {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                                                                                                {"TreeID", TempEsalHajezTreeID_BaladyNisba},
                                                                                                                {"TreeCostID", TempTreeCostID},
                                                                                                                {"Currma", TempEsalHajez_BaladyNisba},
                                                                                                                {"Currda", 0},
                                                                                                                {"ma", TempEsalHajez_BaladyNisba * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"da", 0},
                                                                                                                {"DocumentWait", 1},
                                                                                                                {"Note", QaidNote.Text},
                                                                                                                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                                                                                                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"Del", OBJ.ToDec(Del.Text, Nothing)}}, Qaid_Search_String))
            ' Failure here leaves only the Naqaba row written for this entry.
            If ERR <> "" Then
                Call FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.ReturnEsalHajezQaid", Me, ERR, "")
                Exit Sub
            End If
            ' Credit row. The two shares are added in document currency first, and that sum is
            ' multiplied by CurrSarf once for da. The credit therefore equals the total of the two
            ' debit ma values, apart from rounding in the rate multiplication.
            ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {{"QaidID", QaidID.Text},
                                                                                                                {"DocumentType", DocumentType_Sheet},
                                                                                                                {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                                                                                                {"TreeID", TempEsalHajezTreeID_ma},
                                                                                                                {"TreeCostID", TempTreeCostID},
                                                                                                                {"Currma", 0},
                                                                                                                {"Currda", TempEsalHajez_NaqabaNisba + TempEsalHajez_BaladyNisba},
                                                                                                                {"ma", 0},
                                                                                                                {"da", (TempEsalHajez_NaqabaNisba + TempEsalHajez_BaladyNisba) * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"DocumentWait", 1},
                                                                                                                {"Note", QaidNote.Text},
                                                                                                                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                                                                                                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"Del", OBJ.ToDec(Del.Text, Nothing)}}, Qaid_Search_String))
            ' Reaching past this check means all three rows of the partial return were written.
            If ERR <> "" Then
                Call FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.ReturnEsalHajezQaid", Me, ERR, "")
                Exit Sub
            End If
            ' Reloads the saved entry after the three inserts, in the same way as in the full
            ' return.
            QaidQuickReloadPersistedNow(CInt(OBJ.ToDec(IDNumber.Text, Nothing)))


            ' The history text names the Naqaba and Balady return and embeds the receipt number
            ' and current time.
            Dim Note = "إنشاء قيد ترجيع قيمة عائد النقابة وخدمات البلدية من إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ]  عند الساعة:  " & Now() & "  "
            Call SetUserHistory(CLng(DocumentType_Sheet), CLng(OBJ.ToDec(QaidMalyID.Text, Nothing)), "إنشاء قيد", Note)

            ' BtnQaidDon_Click is called with Nothing arguments here too, before the confirmation
            ' and the TblEsal link.
            BtnQaidDon_Click(Nothing, Nothing)
            Call DevExpress.XtraEditors.XtraMessageBox.Show("تم إنشاء قيد ترجيع قيمة عائد النقابة وخدمات البلدية من إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ] بنجاح ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ElseIf TempEsalHajezQaidType = "ReturnEsalHajezDriver" Then
            ' The same SaveQaidID gate, run with the "ReturnEsalHajezDriver" type string.
            If SaveQaidID(TempEsalHajezQaidType, "") = False Then Exit Sub
            ' Driver debit row; Currma holds the driver share and ma = share × CurrSarf.
            ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {{"QaidID", QaidID.Text},
                                                                                                                {"DocumentType", DocumentType_Sheet},
                                                                                                                {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                                                                                                {"TreeID", TempEsalHajezTreeID_DriverNisba},
                                                                                                                {"TreeCostID", TempTreeCostID},
                                                                                                                {"Currma", TempEsalHajez_DriverNisba},
                                                                                                                {"Currda", 0},
                                                                                                                {"ma", TempEsalHajez_DriverNisba * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"da", 0},
                                                                                                                {"DocumentWait", 1},
                                                                                                                {"Note", QaidNote.Text},
                                                                                                                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                                                                                                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"Del", OBJ.ToDec(Del.Text, Nothing)}}, Qaid_Search_String))
            ' Failure here exits with nothing further posted for this branch.
            If ERR <> "" Then
                Call FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.ReturnEsalHajezQaid", Me, ERR, "")
                Exit Sub
            End If

            ' The credit row mirrors the driver debit exactly, so the two rows balance in both
            ' currencies.
            ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {{"QaidID", QaidID.Text},
                                                                                                                {"DocumentType", DocumentType_Sheet},
                                                                                                                {"DocumentID", OBJ.ToDec(QaidMalyID.Text, Nothing)},
                                                                                                                {"TreeID", TempEsalHajezTreeID_ma},
                                                                                                                {"TreeCostID", TempTreeCostID},
                                                                                                                {"Currma", 0},
                                                                                                                {"Currda", TempEsalHajez_DriverNisba},
                                                                                                                {"ma", 0},
                                                                                                                {"da", TempEsalHajez_DriverNisba * OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"DocumentWait", 1},
                                                                                                                {"Note", QaidNote.Text},
                                                                                                                {"CurrID", OBJ.ToDec(CurrID.Text, Nothing)},
                                                                                                                {"CurrSarf", OBJ.ToDec(CurrSarf.Text, Nothing)},
                                                                                                                {"Del", OBJ.ToDec(Del.Text, Nothing)}}, Qaid_Search_String))
            ' Failure here leaves the driver debit row written without its credit row.
            If ERR <> "" Then
                Call FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.ReturnEsalHajezQaid", Me, ERR, "")
                Exit Sub
            End If
            ' Reloads the saved entry after both rows of the driver return are written.
            QaidQuickReloadPersistedNow(CInt(OBJ.ToDec(IDNumber.Text, Nothing)))


            ' The history text names the driver return and embeds the receipt number and current
            ' time.
            Dim Note = "إنشاء قيد ترجيع قيمة مستحقات السائق من إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ]  عند الساعة:  " & Now() & "  "
            Call SetUserHistory(CLng(DocumentType_Sheet), CLng(OBJ.ToDec(QaidMalyID.Text, Nothing)), "إنشاء قيد", Note)

            ' Runs the completion handler before the confirmation and the TblEsal link, as in the
            ' other branches.
            BtnQaidDon_Click(Nothing, Nothing)
            Call DevExpress.XtraEditors.XtraMessageBox.Show("تم إنشاء قيد ترجيع قيمة مستحقات السائق من إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ] بنجاح ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Links the posted entry to the receipt by setting WelvezoReturnQaidID on the TblEsal row
        ' that matches both EsalID and DocumentType. QaidID.Text is read after BtnQaidDon_Click
        ' has run, so the link uses whatever that handler left in the box.
        IDRes = "UPDATE TblEsal SET WelvezoReturnQaidID=" & OBJ.ToDec(QaidID.Text, Nothing) & " WHERE EsalID=" & OBJ.ToDec(EsalHajezID, Nothing) & " AND DocumentType=" & OBJ.ToDec(EsalHajezDocumentType, Nothing)
        ' Each branch that finishes, or a type string matching none of the three, falls through to
        ' this update. A failure is reported in the error dialog, and the method does not remove
        ' the TblQaid rows posted above.
        ERR = OBJ.SqlCommand(IDRes, False)
        If ERR <> "" Then
            Call FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.ReturnEsalHajezQaid", Me, ERR, "")
        End If
    End Sub

    ''' <summary>
    ''' Resets the entry-row editor for a new line. It clears the row controls, fills in the default
    ''' cost center, sets whether the cost center can be edited, and zeroes the two amount boxes
    ''' with focus on the debit amount.
    ''' </summary>
    Private Sub BtnClearQaidRow_Click(sender As Object, e As EventArgs) Handles BtnClearQaidRow.Click
        ' Clearing runs first, so the defaults set below are not wiped by ClearControls.
        Call OBJ.ClearControls(GroupQaidRow, "CLEAR")

        ' Applies the user's own cost center when a user row exists and its TreeCostID is
        ' non-zero.
        If Not IsNothing(UserDr) Then
            If UserDr("TreeCostID") <> 0 Then
                TreeCostID.Text = UserDr("TreeCostID")
                TreeCostName.Text = TreeCostNameCached(CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing)))
            End If
        End If
        ' A non-zero sheet-level cost center takes precedence. Otherwise the user's default is
        ' applied again. The result is the sheet value if non-zero, else the user's non-zero
        ' value, else what ClearControls left.
        If Sheet_QaidTreeCostID <> 0 Then
            TreeCostID.Text = Sheet_QaidTreeCostID
            TreeCostName.Text = TreeCostNameCached(Sheet_QaidTreeCostID)
        ElseIf Not IsNothing(UserDr) Then
            If UserDr("TreeCostID") <> 0 Then
                TreeCostID.Text = UserDr("TreeCostID")
                TreeCostName.Text = TreeCostNameCached(CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing)))
            End If
        End If
        ' OrElse binds more loosely than AndAlso. The field is locked when the user lacks access
        ' to the cost-centers form, or when a user row exists with ChangeTreeCost = 0. TabStop
        ' follows ReadOnly, so keyboard navigation skips the box when it is locked.
        If FormAccess("مراكز التكلفة", False) = False OrElse (Not IsNothing(UserDr)) AndAlso UserDr("ChangeTreeCost") = 0 Then
            TreeCostName.ReadOnly = True
            TreeCostName.TabStop = False
        Else
            TreeCostName.ReadOnly = False
            TreeCostName.TabStop = True
        End If
        ' The zero strings use three decimals, the same shape that the Leave handlers write back.
        KhazenaMelsavelAlbaky.Text = "0.000"
        Currma.Text = "0.000"
        Currda.Text = "0.000"
        ' Both amount boxes are made editable again, so either side of the line can be typed.
        Currma.ReadOnly = False
        Currda.ReadOnly = False
        ' Focuses the debit box and selects its "0.000", so the first keystroke replaces the zero.
        Currma.Select()
        Currma.SelectAll()

    End Sub

    ''' <summary>
    ''' When focus leaves Currma, the trimmed text is passed through CalcQema and the result is
    ''' written back through ToDec with "n3". That is the .NET pattern for three decimals and
    ''' matches the "0.000" reset.
    ''' </summary>
    Private Sub ma_Leave(sender As Object, e As EventArgs) Handles Currma.Leave
        Currma.Text = OBJ.ToDec(CalcQema(Currma.Text.Trim), "n3")
    End Sub

    ''' <summary>
    ''' Same treatment for the credit box: the trimmed Currda text goes through CalcQema and is
    ''' rewritten with "n3" when focus leaves the box.
    ''' </summary>
    Private Sub da_Leave(sender As Object, e As EventArgs) Handles Currda.Leave
        Currda.Text = OBJ.ToDec(CalcQema(Currda.Text.Trim), "n3")
    End Sub

End Class
