' Holds several button and key handlers of the invoice form. They open the report designer with
' the invoice layout of the current book after a password check, open a work-order form for the
' saved invoice, and pick the cash box with a history entry. Another handler opens the percentage
' dialog and writes its result back only if the invoice on screen has not changed meanwhile. A
' chain of Backspace handlers moves focus back through the line-entry fields. Most paths read the
' current invoice from form fields such as FatoraID, DocumentType_Sheet and DocumentWait.
Imports System.IO
Imports System.Data.SqlClient
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

#Region "متغيرات"

    ''' <summary>
    ''' True only for form types 2, 6 or 16, and only when the invoice has been saved (ID above 0),
    ''' DocumentWait is 0 and the invoice is not marked deleted (Del other than 1).
    ''' </summary>
    Private Function IsApprovedStockInDocument() As Boolean
        Return (FormType_Number = 2 OrElse FormType_Number = 6 OrElse FormType_Number = 16) _
            AndAlso OBJ.ToDec(FatoraID.Text) > 0 _
            AndAlso OBJ.ToDec(DocumentWait.Text) = 0 _
            AndAlso OBJ.ToDec(Del.Text) <> 1
    End Function

#End Region

#Region "اللود"

    ''' <summary>
    ''' Whatever reportName is given, the result is always a new RptFatora. Its layout is replaced
    ''' only when TblReports holds a non-null layout under that name. If there is no row or the
    ''' column is NULL, the report keeps its built-in layout.
    ''' </summary>
    Public Function LoadReportFromDatabase(reportName As String) As DevExpress.XtraReports.UI.XtraReport
        Dim Rpt As New RptFatora
        Dim layoutBytes As Byte() = Nothing

        Using Con As New SqlConnection(OBJ.SQLconn.ConnectionString)
            Con.Open()

            Using cmd As New SqlCommand("SELECT ReportLayout FROM TblReports WHERE ReportName = @ReportName", Con)
                cmd.Parameters.AddWithValue("@ReportName", reportName)

                Dim result = cmd.ExecuteScalar()
                If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                    layoutBytes = CType(result, Byte())
                End If
            End Using
        End Using

        If layoutBytes IsNot Nothing Then
            Using ms As New MemoryStream(layoutBytes)
                Rpt.LoadLayout(ms)
            End Using
        End If

        Return Rpt
    End Function

    ''' <summary>
    ''' The report class and its name are picked from the report-type index. Indexes 0 and 1 use
    ''' RptFatora when Sheet_ShowCysarex is 0 and RptFatora_Cysarex when it is 1. Any other value of
    ''' that setting keeps the initial RptFatora. Index 2 uses RptFatoraReceipt, and every other
    ''' index uses RptFatora.
    ''' </summary>
    Private Sub OpenReportDesigner_Grid(ByVal documentType_Sheet As Long)
        Dim DocumentType_Sheet12 As Integer = CInt(documentType_Sheet)
        Dim ReportFatoraType12 As Integer = OBJ.ToDec(ReportFatoraType.SelectedIndex)
        Dim MyReportName As String = "RptFatora"
        Dim MyRpt As DevExpress.XtraReports.UI.XtraReport = New RptFatora
        If ReportFatoraType12 = 0 Or ReportFatoraType12 = 1 Then
            If Sheet_ShowCysarex = 0 Then
                MyReportName = "RptFatora"
                MyRpt = New RptFatora
            Else
                If Sheet_ShowCysarex = 1 Then
                    MyReportName = "RptFatora_Cysarex"
                    MyRpt = New RptFatora_Cysarex
                End If
            End If
        ElseIf ReportFatoraType12 = 2 Then
            MyReportName = "RptFatoraReceipt"
            MyRpt = New RptFatoraReceipt
        Else
            MyReportName = "RptFatora"
            MyRpt = New RptFatora
        End If

        '===== صلاحية
        Dim xml As Byte() = FrmReportsDesigner.LoadLayoutXmlBytesReadOnly(MyReportName, DocumentType_Sheet12)

        ' The stored layout is read for the report name together with the current book and applied
        ' before the designer opens, so the designer starts from that book's layout.
        FrmReportsDesigner.ApplyLayoutFromXmlBytes(MyRpt, xml)

        '--=> استدعاء الفورم وشرط التعديل بناءا على الصلاحية
        Dim FrmReportsDesigner1 As New FrmReportsDesigner With {
            .Rpt = MyRpt,
            .RptName = MyReportName,
            .DocumentType = DocumentType_Sheet12,
            .UserName = "Admin"
        }
        ' The designer opens modeless, owned by this form, so this method returns at once.
        FrmReportsDesigner1.Show(Me)
    End Sub

    ''' <summary>
    ''' تنفيذ عرض تصميم التقرير
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtnReportDesigner_Click(sender As Object, e As EventArgs) Handles BtnReportDesigner.Click
        ' Reads the current user's stored password. The entered text, trimmed, must equal it
        ' exactly before the designer opens.
        Dim UserName = OBJ.GetValue("SELECT UserPassword FROM TblUser WHERE UserNo=" & User, "UserPassword")
        Dim Pazz As String = "CHANGE_ME_DESIGNER_PASSWORD"
        Dim args As New XtraInputBoxArgs()

        Dim textEdit As New TextEdit()
        textEdit.Properties.UseSystemPasswordChar = True
        args.Editor = textEdit

        args.Caption = "إدخال كلمة مرور"
        args.Prompt = "الرجاء إدخال كلمة مرور الحساب للمتابعة..."
        args.DefaultResponse = ""
        Dim result As String = XtraInputBox.Show(args)

        ' A cancelled box or a blank entry leaves the handler without any message. Only a wrong
        ' non-empty entry shows the warning.
        If IsNothing(result) Then Exit Sub
        If (result).Trim() = "" Then Exit Sub

        If (result).Trim() <> UserName Then
            XtraMessageBox.Show("عذراً... كلمة المرور غير صحيحة", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        Else
            OpenReportDesigner_Grid(DocumentType_Sheet)
        End If
    End Sub

    Private Sub BtnGarmetraAmal_Click(sender As Object, e As EventArgs) Handles BtnGarmetraAmal.Click

        '--=> التأكد من الصلاحية
        If Not IsNothing(UserDr) Then
            ' The permission check runs only when UserDr is set. With no user row, the check is
            ' skipped.
            If UserDr("BarAllowConfirmGarmetraAmal") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If
        '-------------------------------------

        If OBJ.ToDec(FatoraID.Text) = 0 Then Exit Sub

        ' Finds the newest non-deleted work order for this invoice and book. GetValue's result
        ' goes through ToDec, so it gives 0 when none exists.
        Dim FindGarmetraAmalID As String = "Select TOP(1) a.GarmetraAmalID  FROM TblGarmetraAmal a  WHERE a.FatoraID=" & OBJ.ToDec(FatoraID.Text) & " And a.FatoraType=" & OBJ.ToDec(DocumentType_Sheet) & " And a.Del<>1 ORDER BY a.GarmetraAmalID DESC"
        Dim TempGarmetraAmalID As Long = OBJ.ToDec(OBJ.GetValue(FindGarmetraAmalID, "GarmetraAmalID"))

        Dim TempGarmetraAmalWasf As String = ""

        ' A description is built from the grid lines only when no existing work order was found.
        ' Each line gets its item name, quantity and unit on a new line.
        If TempGarmetraAmalID = 0 Then
            For i = 0 To GridView1.RowCount - 1
                Dim NewLine = vbNewLine & "الصنف: " & GridView1.GetRowCellDisplayText(i, colItemName) & "  الكمية: " & VelratoNumberDisplayHooks.LegacyCellText(GridView1, i, colFatoraKmia) & " " & GridView1.GetRowCellDisplayText(i, colUnitName)
                TempGarmetraAmalWasf = TempGarmetraAmalWasf + NewLine
            Next
        End If

        Dim treeNameValue As String = TreeName.Text.Trim()
        If treeNameValue.Contains("-") Then
            ' Keeps the part after the first dash. For example, "101-Main Cash" gives "Main Cash",
            ' and "101-Cash-B" gives "Cash".
            treeNameValue = If(TreeName.Text.Contains("-"), TreeName.Text.Split("-"c)(1).Trim(), TreeName.Text.Trim())
        End If
        Dim TempGarmetraAmal As New FrmGarmetraAmal With {
                .SelectedGarmetraAmal = TempGarmetraAmalID,
                .TempFatoraID = OBJ.ToDec(FatoraID.Text),
                .TempFatoraType = OBJ.ToDec(DocumentType_Sheet),
                .TempGarmetraAmalWasf = TempGarmetraAmalWasf,
                .TempGarmetraAmalName = "أمر عمل " & treeNameValue,
                .TempTreeID = OBJ.ToDec(TreeID.Text),
                .TempTreeName = TreeName.Text
            }

        TempGarmetraAmal.ShowDialog(Me)

        ' The form is disposed explicitly after the modal dialog returns.
        TempGarmetraAmal.Dispose()
    End Sub

    Private Sub TreeName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TreeName.KeyPress
        ' When the book's live-enter setting is 0, "+" is swallowed by setting the key to Chr(0)
        ' and opens the item search instead.
        If Sheet_ChFatoraLiveEnter = 0 Then
            If e.KeyChar = "+" Then
                e.KeyChar = Chr(0)
                BtnSearchItem_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Backspace in an empty field moves focus back one field. With Sheet_ShowCysarex set, the
    ''' order is CurrSar, Aladad, Alertefa, Alard, Altol, FatoraKmia. Without it, CurrSar goes
    ''' straight to FatoraKmia.
    ''' </summary>
    Private Sub CurrSar_KeyDown(sender As Object, e As KeyEventArgs) Handles CurrSar.KeyDown
        If e.KeyCode = Keys.Back AndAlso CurrSar.Text.Trim = "" Then
            If Sheet_ShowCysarex = 0 Then
                FatoraKmia.Select()
                FatoraKmia.SelectAll()
            Else
                Aladad.Select()
                Aladad.SelectAll()
            End If
        End If
    End Sub
    Private Sub Aladad_KeyDown(sender As Object, e As KeyEventArgs) Handles Aladad.KeyDown
        If e.KeyCode = Keys.Back AndAlso Aladad.Text.Trim = "" Then
            Alertefa.Select()
            Alertefa.SelectAll()
        End If
    End Sub
    Private Sub Alertefa_KeyDown(sender As Object, e As KeyEventArgs) Handles Alertefa.KeyDown
        If e.KeyCode = Keys.Back AndAlso Alertefa.Text.Trim = "" Then
            Alard.Select()
            Alard.SelectAll()
        End If
    End Sub
    Private Sub Alard_KeyDown(sender As Object, e As KeyEventArgs) Handles Alard.KeyDown
        If e.KeyCode = Keys.Back AndAlso Alard.Text.Trim = "" Then
            Altol.Select()
            Altol.SelectAll()
        End If
    End Sub

    Private Sub Altol_KeyDown(sender As Object, e As KeyEventArgs) Handles Altol.KeyDown
        If e.KeyCode = Keys.Back AndAlso Altol.Text.Trim = "" Then
            FatoraKmia.Select()
            FatoraKmia.SelectAll()
        End If
    End Sub

    Private Sub Sum_KeyDown(sender As Object, e As KeyEventArgs) Handles Sum.KeyDown
        ' Unlike the other fields, Backspace here always jumps to CurrSar, even when Sum has text.
        If e.KeyCode = Keys.Back Then
            CurrSar.Select()
            CurrSar.SelectAll()
        ElseIf e.KeyCode = Keys.Enter Then
            Exit Sub
        Else
            ' The key code is turned into its character, for example Keys.D5 (53) gives "5". That
            ' character passes through ToDec and is handed to Sum_DoubleClick. Enter is excluded
            ' above.
            Dim TempLastOpert = OBJ.ToDec(Convert.ToChar(CInt(e.KeyCode)))
            Sum_DoubleClick(Nothing, Nothing, TempLastOpert)
        End If
    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles BtnKhazena.Click
        Dim OldTreeName As String = TreeName.Text.Trim
        Dim SearchTreeForm As New FrmSearchTree
        ' By default the picker lists children of the branch's cash-box account. A user
        ' restriction replaces both the query and the condition.
        SearchTreeForm.SQLConditional = "WHERE TreeParentID=" & OBJ.ToDec(TreeDr("TreeID_Khazena"))
        If IsUserKhazenaSearchRestricted("AllowChangeEsalKhazena") Then
            SearchTreeForm.SQLQuery = ""
            SearchTreeForm.SQLConditional = UserKhazenaSearchCondition("AllowChangeEsalKhazena", "a")
        End If
        SearchTreeForm.ChildOnly = False
        TempFrmSearchTree.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
        If ProgDr("TreeType") = 1 Then
            SearchTreeForm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        Try
            SearchTreeForm.ShowDialog()

            ' A TreeID of 0 means nothing was picked. Exit Sub inside Try still runs Finally, so
            ' the picker is disposed and no history is written.
            If SearchTreeForm.TreeID = 0 Then
                Exit Sub
            Else
                TreeID.Text = SearchTreeForm.TreeID
                TreeName.Text = SearchTreeForm.TreeName
            End If
        Finally
            SearchTreeForm.Dispose()
        End Try

        Dim NewTreeName As String = TreeName.Text.Trim
        ' A history entry with the old and new names is logged only for an invoice that already
        ' has an ID.
        If OBJ.ToDec(FatoraID.Text) <> 0 Then
            Dim SSS As String = "تعديل اسم الخزينة في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] من: [ " & OldTreeName & " ] إلى: [ " & NewTreeName & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل اسم الخزينة", SSS)
        End If
    End Sub

    Private Sub BtnFatoraNisba_Click(sender As Object, e As EventArgs) Handles BtnFatoraNisba.Click
        If OBJ.ToDec(FatoraID.Text) <= 0 Then
            Exit Sub
        End If
        ' The dialog opens read-only unless the document is waiting (DocumentWait 1) and neither
        ' the done nor the deleted label is visible.
        Dim ItIsReadOnly = OBJ.ToDec(DocumentWait.Text) <> 1 OrElse DonDocumentLable.Visible OrElse DeletedDocumentLable.Visible

        Dim CurrentFatoraID As Long = OBJ.ToDec(FatoraID.Text)
        Dim CurrentDocumentType As Long = OBJ.ToDec(DocumentType.Text)
        Dim CurrentConnectionString As String = OBJ.SQLconn.ConnectionString
        Using FrmFatoraNisba As New FrmFatoraNisba With {
           .TempFormType_Number = OBJ.ToDec(FormType_Number),
           .TempDocumentType = CurrentDocumentType,
           .TempFatoraID = CurrentFatoraID,
           .TempLblTitel = LblTitel.Text,
           .TempCurrFatoraAlsafy = CDec(OBJ.ToDec(CurrFatoraAlsafy.Text)),
           .ExpectedPercentageSnapshot = GetInvoiceDocumentSnapshot(CurrentConnectionString, CurrentFatoraID, CurrentDocumentType),
           .OpenedForReview = ItIsReadOnly
        }
            FrmFatoraNisba.ShowDialog(Me)
            ' The saved snapshot is applied only if the dialog reported changes and the form still
            ' shows the same invoice, type and connection string as when it opened. This keeps a
            ' result from being written onto a different document.
            If FrmFatoraNisba.HasPercentageChanges AndAlso
               FrmFatoraNisba.SavedPercentageSnapshot IsNot Nothing AndAlso
               CLng(OBJ.ToDec(FatoraID.Text)) = CurrentFatoraID AndAlso
               CLng(OBJ.ToDec(DocumentType.Text)) = CurrentDocumentType AndAlso
               String.Equals(OBJ.SQLconn.ConnectionString, CurrentConnectionString, StringComparison.Ordinal) Then
                UpdateInvoiceDocumentSnapshot(FrmFatoraNisba.SavedPercentageSnapshot, CurrentConnectionString, CurrentFatoraID, CurrentDocumentType)
            End If
        End Using
        ' Runs whether or not the dialog changed anything.
        ClearItemDetails(False)
    End Sub

#End Region

End Class
