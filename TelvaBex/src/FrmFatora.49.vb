' Finds invoices on the form and moves between them: by a typed ID (optionally prefixed with a
' sheet ID), by document number, through a search dialog, and by stepping to the previous or next
' record. Each route ends by writing an ID into FatoraID.Text and calling FatoraID_KeyDown, which
' loads the record. The typed-ID, search and stepping routes first offer to save a modified
' document through FatoraDon. Stepping builds its SQL filter in BuildFatoraNavigationFilterQuery
' and finds the neighbour in GetAdjacentFatoraID, so the user, branch and cost-centre limits are
' the same in both directions.
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Frames
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Data
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Nodes.Operations
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Forms

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' When Sheet_Fatora_Resturant is 1, a single click opens the same ID prompt as a double-click;
    ''' for any other value a click does nothing.
    ''' </summary>
    Private Sub FatoraID_Click(sender As Object, e As EventArgs) Handles FatoraID.Click
        If Sheet_Fatora_Resturant = 1 Then
            FatoraID_DoubleClick(Nothing, Nothing, "")
        End If
    End Sub
    ''' <summary>
    ''' Finds and loads an invoice by number. A non-blank TempFatoraID skips the input box. A value
    ''' of the form sheet-ID, such as 3-120, first switches the form to sheet 3 and then looks for
    ''' invoice 120 in that sheet.
    ''' </summary>
    Private Sub FatoraID_DoubleClick(sender As Object, e As EventArgs, Optional ByVal TempFatoraID As String = "") Handles FatoraID.DoubleClick
        If TempFatoraID.Trim = "" Then
            TempFatoraID = DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال رقـم الـفـاتـورة...", "الـبـحـث عـن الـفـاتـورة", "")
        End If
        ' A Nothing or blank result from the input box ends the method without doing anything.
        If Not IsNothing(TempFatoraID) Then
            If TempFatoraID.ToString.Trim <> "" Then
                Dim TempSheetID As Integer = 0
                ' Only the parts before and after the first hyphen are used, so 3-120-7 gives
                ' sheet 3 and invoice 120. Without a hyphen TempSheetID stays 0 and the current
                ' sheet is kept.
                If TempFatoraID.Contains("-") Then
                    TempSheetID = OBJ.ToDec(TempFatoraID.Split("-")(0))
                    TempFatoraID = OBJ.ToDec(TempFatoraID.Split("-")(1))
                End If
                If TempSheetID <> 0 Then
                    ' The sheet must be linked to the signed-in user's group in TblGroupAndSheet.
                    ' No row means the user lacks permission, and the method stops.
                    Dim CHK_Sheet As String = "SELECT SheetID FROM TblGroupAndSheet WHERE SheetID=" & TempSheetID
                    CHK_Sheet &= " AND GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & ")"
                    Dim DT_Sheet As DataTable = OBJ.GetDataTable(CHK_Sheet)
                    If IsNothing(DT_Sheet) OrElse DT_Sheet.Rows.Count = 0 Then
                        XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    Else
                        ' The form is reset to a new document before the sheet is checked. If the
                        ' sheet's DocumentType differs from FormType_Number, the method stops at
                        ' that point and leaves the blank document open.
                        BtnNewFatore_Click(Nothing, Nothing)
                        Dim DOCTYPE_Sheet As String = OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & TempSheetID, "DocumentType")
                        If FormType_Number <> DOCTYPE_Sheet Then
                            Exit Sub
                        Else
                            ' DocumentType_Sheet is set before FrmFatora_Load runs again, so the
                            ' lookup below filters on the new sheet.
                            DocumentType_Sheet = TempSheetID
                            FrmFatora_Load(Nothing, Nothing)
                        End If
                    End If
                End If
                ' The save prompt appears only when the document is dirty, has an ID and has grid
                ' rows, and the form type is not 5, 13, 17 or 18. Yes saves through FatoraDon and
                ' stops if the save fails. No goes on without saving. Cancel stays on the current
                ' document.
                If is_Dirty AndAlso OBJ.ToDec(FatoraID.Text) <> 0 And Not (GridView1.RowCount = 0) And (FormType_Number <> 5) And (FormType_Number <> 17) And (FormType_Number <> 13) And (FormType_Number <> 18) Then
                    Dim result As DialogResult = XtraMessageBox.Show("هل تريد حفظ تعديلات المستند المعلق قبل الانتقال؟", "رسـالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                    If result = DialogResult.Yes Then
                        If FatoraDon(False, True) = False Then
                            Exit Sub
                        Else
                            SetFatoraBusy(OBJ.ToDec(FatoraID.Text), 0, False)
                            BtnNewFatore_Click(Nothing, Nothing)
                        End If
                    ElseIf result = DialogResult.Cancel Then
                        Exit Sub
                    End If
                End If
                Dim userCondition = ""
                ' Unless the form type is 5 or 13, or the permission evaluator lets this form show
                ' other users' documents, only this user's invoices are found. Tree-linked
                ' invoices are also found on restaurant sheets, and FatoraType 2 invoices on other
                ' sheets. Unlike BuildFatoraNavigationFilterQuery, no branch or date condition is
                ' added here.
                If (FormType_Number <> 5 And FormType_Number <> 13) AndAlso Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.ShowsOtherUsersDocumentsForDocument(FormType_Number) Then
                    If Sheet_Fatora_Resturant = 1 Then
                        userCondition &= " AND ( SaveUser=" & User & " OR TreeID IS NOT NULL )"
                    Else
                        userCondition &= " AND ( SaveUser=" & User & " OR FatoraType=2 )"
                    End If
                End If

                ' A nonzero cost centre on the form limits the lookup to invoices of that cost
                ' centre.
                If OBJ.ToDec(OBJ.ToDec(TreeCostID.Text)) <> 0 Then
                    userCondition &= " AND TreeCostID=" & OBJ.ToDec(OBJ.ToDec(TreeCostID.Text))
                End If
                Dim TempQuery As String = "SELECT FatoraID FROM TblFatora WHERE FatoraID=" & OBJ.ToDec(TempFatoraID)
                TempQuery &= "  AND DocumentType=" & DocumentType_Sheet & userCondition
                ' FatoraID.Text is written only when the filtered query finds the ID. Otherwise
                ' the field is not changed here and an error message is shown.
                If OBJ.CheckRecordExsist(TempQuery) Then
                    FatoraID.Text = TempFatoraID
                    FatoraID_KeyDown(Nothing, Nothing)
                Else
                    XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـفـاتـورة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the QaidID record in FrmQaidMaly as a modal dialog. Users whose BarQaidMaly value is 0
    ''' are refused; when UserDr is Nothing, the check is skipped.
    ''' </summary>
    Private Sub QaidID_DoubleClick(sender As Object, e As EventArgs) Handles QaidID.DoubleClick
        If Not IsNothing(UserDr) AndAlso UserDr("BarQaidMaly") = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            If OBJ.ToDec(QaidID.Text) <> 0 Then
                Dim TempFrmQaidMaly As New FrmQaidMaly
                TempFrmQaidMaly.SelectedQaidID = OBJ.ToDec(QaidID.Text)
                TempFrmQaidMaly.MinimizeBox = False
                TempFrmQaidMaly.DocumentType_Sheet = WM_SETREDRAW
                TempFrmQaidMaly.FormType_Number = WM_SETREDRAW
                TempFrmQaidMaly.ShowDialog()
                TempFrmQaidMaly.Dispose()
                ' When User converts to 0 after the dialog closes, a QaidID can be typed by hand.
                ' It is stored as a number.
                If OBJ.ToDec(User) = 0 Then
                    Dim TempQaidID As String = DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال رقـم القيد...", "رقم القيد", "")
                    If Not IsNothing(TempQaidID) Then
                        If TempQaidID <> "" Then
                            QaidID.Text = OBJ.ToDec(TempQaidID)
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Looks up an invoice by its DocumentNo within the current sheet. Quotes are doubled, and the
    ''' N prefix keeps Unicode text. ORDER BY FatoraID DESC puts the highest matching ID first when
    ''' a number repeats. No user or cost-centre filter and no save prompt apply on this route.
    ''' </summary>
    Private Sub DocumentNo_DoubleClick(sender As Object, e As EventArgs) Handles DocumentNo.DoubleClick
        Dim TempDocumentNo As String = DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال رقـم المستند...", "الـبـحـث عـن مستند", "")
        If Not IsNothing(TempDocumentNo) Then
            If TempDocumentNo <> "" Then
                Dim TempQuery As String = "SELECT FatoraID FROM TblFatora WHERE DocumentNo=N'" & TempDocumentNo.Replace("'", "''") & "'"
                TempQuery &= " AND DocumentType=" & DocumentType_Sheet & " ORDER BY FatoraID DESC"
                Dim TempFatoraID As Object = OBJ.ToDec(OBJ.GetValue(TempQuery, "FatoraID"))
                If TempFatoraID <> 0 Then
                    FatoraID.Text = TempFatoraID
                    FatoraID_KeyDown(Nothing, Nothing)
                Else
                    XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم المستند", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' If either guard returns False, the dialog never opens. The dialog uses the current
    ''' DocumentType_Sheet and may list deleted documents. A FatoraID of 0 afterwards means nothing
    ''' was picked.
    ''' </summary>
    Private Sub BtnSearchFatora_Click(sender As Object, e As EventArgs) Handles BtnSearchFatora.Click
        If Not ConfirmedProductionQuantityReady() Then Exit Sub
        If Not PersistPendingInvoiceExpensesBeforeNavigation() Then Exit Sub
        TempFrmSearchFatora.DocumentType_Sheet = DocumentType_Sheet
        TempFrmSearchFatora.IncludeDeletedDocuments = True
        TempFrmSearchFatora.ShowDialog()
        If TempFrmSearchFatora.FatoraID <> 0 Then
            If is_Dirty AndAlso OBJ.ToDec(FatoraID.Text) <> 0 And Not (GridView1.RowCount = 0) And (FormType_Number <> 5) And (FormType_Number <> 17) And (FormType_Number <> 13) And (FormType_Number <> 18) Then
                Dim result As DialogResult = XtraMessageBox.Show("هل تريد حفظ تعديلات المستند المعلق قبل الانتقال؟", "رسـالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                If result = DialogResult.Yes Then
                    If FatoraDon(False, True) = False Then
                        Exit Sub
                    Else
                        SetFatoraBusy(OBJ.ToDec(FatoraID.Text), 0, False)
                        BtnNewFatore_Click(Nothing, Nothing)
                    End If
                ElseIf result = DialogResult.No Then
                ElseIf result = DialogResult.Cancel Then
                    Exit Sub
                End If
            End If
            ' The chosen ID is loaded even when the answer No leaves edits unsaved.
            FatoraID.Text = TempFrmSearchFatora.FatoraID
            FatoraID_KeyDown(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Builds the WHERE tail used by both stepping directions, starting from the branch condition.
    ''' The user limit matches FatoraID_DoubleClick. On non-restaurant sheets, when
    ''' Sheet_ShowUserShortCutButtonLegacy is not 0, stepping also stays on the date shown in
    ''' DocumentDate, formatted yyyy-MM-dd. The user's cost-centre filter is added last, when it
    ''' returns a value.
    ''' </summary>
    Private Function BuildFatoraNavigationFilterQuery() As String
        Dim TempQuery As String = VelratoBranchScope.DocumentCondition("BranchID")

        If (FormType_Number <> 5 And FormType_Number <> 13) AndAlso Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.ShowsOtherUsersDocumentsForDocument(FormType_Number) Then
            If Sheet_Fatora_Resturant = 1 Then
                TempQuery &= " AND ( SaveUser=" & User & " OR TreeID IS NOT NULL )"
            ElseIf Sheet_ShowUserShortCutButtonLegacy = 0 Then
                TempQuery &= " AND ( SaveUser=" & User & " OR FatoraType=2 )"
            Else
                TempQuery &= " AND ( SaveUser=" & User & " OR FatoraType=2 )"
                TempQuery &= " AND DocumentDate='" & Format(DocumentDate.EditValue, "yyyy-MM-dd") & "'"
            End If
        End If

        If Not IsNothing(UserDr) AndAlso SilaBranchSession.UserCostCentreFilter() <> Nothing Then
            TempQuery &= " AND TreeCostID=" & SilaBranchSession.UserCostCentreFilter()
        End If

        Return TempQuery
    End Function

    ''' <summary>
    ''' Steps to the neighbouring invoice for callers outside the form. It returns -1 when a guard
    ''' fails, the user cancels, or the save fails. It returns 0 when there is no neighbour, and the
    ''' current document stays loaded. Otherwise it returns the loaded ID: for example, 125 when
    ''' moving next from 120 while 121 to 124 are filtered out.
    ''' </summary>
    Friend Function MoveForPercentageReview(moveNext As Boolean) As Long
        If HasPendingItemEntry() Then
            Return -1L
        End If
        If Not ConfirmedProductionQuantityReady() Then
            Return -1L
        End If
        If Not PersistPendingInvoiceExpensesBeforeNavigation() Then
            Return -1L
        End If

        Dim nextFatoraID = GetAdjacentFatoraID(moveNext)
        If nextFatoraID <= 0L Then
            Return 0L
        End If

        ' After a successful save, the current document stays open until the neighbour loads. The
        ' buttons differ: they reset to a new document first.
        If is_Dirty AndAlso OBJ.ToDec(FatoraID.Text) <> 0 AndAlso Not (GridView1.RowCount = 0) AndAlso (FormType_Number <> 5) AndAlso (FormType_Number <> 17) AndAlso (FormType_Number <> 13) AndAlso (FormType_Number <> 18) Then
            Dim result As DialogResult = XtraMessageBox.Show("هل تريد حفظ تعديلات المستند المعلق قبل الانتقال؟", "رسـالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
            If result = DialogResult.Cancel Then
                Return -1L
            End If
            If result = DialogResult.Yes Then
                If FatoraDon(False, True) = False Then
                    Return -1L
                End If
            End If
        End If

        ' The document being left is passed to SetFatoraBusy with 0 and False before the neighbour
        ' loads.
        Dim TempFatoraID = OBJ.ToDec(FatoraID.Text)
        If TempFatoraID <> 0 Then
            SetFatoraBusy(TempFatoraID, 0, False)
        End If

        ' InvariantCulture keeps the ID free of culture formatting. _navigateWithoutWaitSplash is
        ' reset in Finally, so an exception in FatoraID_KeyDown cannot leave it set.
        FatoraID.Text = nextFatoraID.ToString(CultureInfo.InvariantCulture)
        _navigateWithoutWaitSplash = True
        Try
            FatoraID_KeyDown(Nothing, Nothing)
        Finally
            _navigateWithoutWaitSplash = False
        End Try
        Return nextFatoraID
    End Function

    ''' <summary>
    ''' Finds the nearest visible invoice ID in one direction under the navigation filter. Callers
    ''' treat 0 as no neighbour. The filter is appended straight after the document-type clause, so
    ''' it must be empty or start with AND.
    ''' </summary>
    Private Function GetAdjacentFatoraID(MoveNext As Boolean) As Long
        Dim filterCondition = BuildFatoraNavigationFilterQuery()
        Dim currentFatoraID = OBJ.ToDec(FatoraID.Text)
        Dim TempQuery As String = ""

        If currentFatoraID = 0 Then
            ' Case 1: We are in "New document" mode
            If MoveNext Then
                ' Moving Next from a new blank page should go to the VERY FIRST document
                TempQuery = "SELECT TOP(1) FatoraID FROM TblFatora WHERE 1=1 AND DocumentType=" & DocumentType_Sheet & filterCondition & " ORDER BY FatoraID ASC"
            Else
                ' Moving Previous from a new blank page should go to the VERY LAST document
                TempQuery = "SELECT TOP(1) FatoraID FROM TblFatora WHERE 1=1 AND DocumentType=" & DocumentType_Sheet & filterCondition & " ORDER BY FatoraID DESC"
            End If
        Else
            ' Case 2: We are on an existing document, find the immediate neighbor
            If MoveNext Then
                ' From 120, next picks the smallest filtered ID above 120 and previous the largest
                ' below it, so gaps and hidden IDs are skipped.
                TempQuery = "SELECT TOP(1) FatoraID FROM TblFatora WHERE FatoraID>" & currentFatoraID
                TempQuery &= " AND DocumentType=" & DocumentType_Sheet & filterCondition & " ORDER BY FatoraID ASC"
            Else
                TempQuery = "SELECT TOP(1) FatoraID FROM TblFatora WHERE FatoraID<" & currentFatoraID
                TempQuery &= " AND DocumentType=" & DocumentType_Sheet & filterCondition & " ORDER BY FatoraID DESC"
            End If
        End If

        Return OBJ.ToDec(OBJ.GetValue(TempQuery, "FatoraID"))
    End Function

    ''' <summary>
    ''' Steps back one invoice. When no earlier invoice exists, the form opens a new blank document
    ''' instead of staying on the current one.
    ''' </summary>
    Private Sub BtnPrev_Click(sender As Object, e As EventArgs) Handles BtnPrev.Click
        If Not ConfirmedProductionQuantityReady() Then Exit Sub
        If Not PersistPendingInvoiceExpensesBeforeNavigation() Then Exit Sub
        Try
            If is_Dirty AndAlso OBJ.ToDec(FatoraID.Text) <> 0 And Not (GridView1.RowCount = 0) And (FormType_Number <> 5) And (FormType_Number <> 17) And (FormType_Number <> 13) And (FormType_Number <> 18) Then
                Dim result As DialogResult = XtraMessageBox.Show("هل تريد حفظ تعديلات المستند المعلق قبل الانتقال؟", "رسـالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                If result = DialogResult.Yes Then
                    If FatoraDon(False, True) = False Then
                        Exit Sub
                    Else
                        SetFatoraBusy(OBJ.ToDec(FatoraID.Text), 0, False)
                        BtnNewFatore_Click(Nothing, Nothing)
                    End If
                ElseIf result = DialogResult.No Then
                ElseIf result = DialogResult.Cancel Then
                    Exit Sub
                End If
            End If
            Dim TempFatoraID As Object = OBJ.ToDec(FatoraID.Text)
            If TempFatoraID <> 0 Then
                SetFatoraBusy(TempFatoraID, 0, False)
            End If
            ' If the ID read above is 0, this goes to the last invoice.
            Dim TempFatoraID0 As Long = GetAdjacentFatoraID(False)
            If TempFatoraID0 = 0 Then
                BtnNewFatore_Click(Nothing, Nothing)
                Exit Sub
            End If
            ' Disabling the button blocks repeat clicks during the load. Finally re-enables it,
            ' and any exception ends the move with an error message.
            BtnPrev.Enabled = False
            FatoraID.Text = TempFatoraID0
            _navigateWithoutWaitSplash = True
            Try
                FatoraID_KeyDown(Nothing, Nothing)
            Finally
                _navigateWithoutWaitSplash = False
            End Try
            BtnPrev.Enabled = True
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnPrev.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of BtnPrev_Click in the other direction. From a blank document it goes to the first
    ''' invoice. With no later invoice it opens a new document.
    ''' </summary>
    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        If Not ConfirmedProductionQuantityReady() Then Exit Sub
        If Not PersistPendingInvoiceExpensesBeforeNavigation() Then Exit Sub
        Try
            If is_Dirty AndAlso OBJ.ToDec(FatoraID.Text) <> 0 And Not (GridView1.RowCount = 0) And (FormType_Number <> 5) And (FormType_Number <> 17) And (FormType_Number <> 13) And (FormType_Number <> 18) Then
                Dim result As DialogResult = XtraMessageBox.Show("هل تريد حفظ تعديلات المستند المعلق قبل الانتقال؟", "رسـالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                If result = DialogResult.Yes Then
                    If FatoraDon(False, True) = False Then
                        Exit Sub
                    Else
                        SetFatoraBusy(OBJ.ToDec(FatoraID.Text), 0, False)
                        BtnNewFatore_Click(Nothing, Nothing)
                    End If
                ElseIf result = DialogResult.No Then
                ElseIf result = DialogResult.Cancel Then
                    Exit Sub
                End If
            End If
            Dim TempFatoraID As Object = OBJ.ToDec(FatoraID.Text)
            If TempFatoraID <> 0 Then
                SetFatoraBusy(TempFatoraID, 0, False)
            End If
            Dim TempFatoraID0 As Long = GetAdjacentFatoraID(True)
            If TempFatoraID0 = 0 Then
                BtnNewFatore_Click(Nothing, Nothing)
                Exit Sub
            End If
            ' The button is disabled during the load and re-enabled in Finally, as in
            ' BtnPrev_Click.
            BtnNext.Enabled = False
            FatoraID.Text = TempFatoraID0
            _navigateWithoutWaitSplash = True
            Try
                FatoraID_KeyDown(Nothing, Nothing)
            Finally
                _navigateWithoutWaitSplash = False
            End Try
            BtnNext.Enabled = True
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnNext.Enabled = True
        End Try
    End Sub

End Class
