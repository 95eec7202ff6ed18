' Gives a booking-receipt form its lookups for the transport city and transport list, its return
' and driver-payment actions, and a password-gated report designer. Clicks and key presses on the
' lookup editors open a search dialog. Each choice writes an ID field and the visible name. The
' return and payment buttons collect values from the form's fields into a child form and show it.
' They then reload the receipt through EsalID_KeyDown so that the new entries show. A Delete click
' is marked in ButtonClick and consumed in Click, so the search dialog does not open again after a
' clear.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub WelvezoNaqlCity_Click(sender As Object, e As EventArgs) Handles WelvezoNaqlCityName.Click
        ' The lookup button's Delete press also raises Click. The mark set by ButtonClick is
        ' consumed here, so clearing the field does not open the search.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        ' In free-typing mode a click only places the caret. In other modes a click anywhere on
        ' the editor acts as the lookup button.
        If WelvezoNaqlCityName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
        WelvezoNaqlCity_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub WelvezoNaqlCityName_TextChanged(sender As Object, e As EventArgs) Handles WelvezoNaqlCityName.TextChanged
        ' While SkipSetNisba is set, the driver-cost switch keeps its current state.
        If SkipSetNisba = True Then Return
        ' A name containing this one city turns driver cost off. Any other non-empty name turns it
        ' on. An empty name leaves the switch unchanged.
        If DirectCast(WelvezoNaqlCityName, DevExpress.XtraEditors.TextEdit).Text.Trim.Contains("زليتن") Then
            ChDriverCost.IsOn = False
        ElseIf DirectCast(WelvezoNaqlCityName, DevExpress.XtraEditors.TextEdit).Text.Trim <> "" Then
            ChDriverCost.IsOn = True
        End If
    End Sub

    Private Sub WelvezoNaqlListName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles WelvezoNaqlListName.ButtonClick
        ' The Delete button is routed through the KeyDown handler with Keys.Delete, so it clears
        ' both the ID and the name.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            WelvezoNaqlListName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        Dim frm As New FrmSearch
        ' The selected index of the booking-type combo is used as the stored type code, so the
        ' item order must match the values in TblWelvezoNaqlList. With nothing selected the filter
        ' becomes -1.
        Dim Query As String = "SELECT  WelvezoNaqlListID AS i, WelvezoNaqlListID AS no, WelvezoNaqlListName AS name FROM TblWelvezoNaqlList WHERE Del<>1 AND WelvezoHajezType=" & OBJ.ToDec(WelvezoHajezType.SelectedIndex) & "  "
        frm.Query = Query
        frm.GridView1.Columns.ColumnByName("colName").Caption = "قوائم النقل"
        Try
            frm.ShowDialog()
            ' ReturnedNo stays 0 when the user closes the search without picking a row, and the
            ' current values are then kept.
            If frm.ReturnedNo = 0 Then Return
            WelvezoNaqlListID.Text = frm.ReturnedNo
            DirectCast(WelvezoNaqlListName, DevExpress.XtraEditors.TextEdit).Text = frm.ReturnedName
        Finally
            frm.Dispose()
        End Try
    End Sub

    Private Sub WelvezoNaqlListName_KeyDown(sender As Object, e As KeyEventArgs) Handles WelvezoNaqlListName.KeyDown
        ' VB gives And higher precedence than Or. Enter opens the search only on an empty field,
        ' while Up or Down always open it.
        If e.KeyCode = Keys.Enter And DirectCast(WelvezoNaqlListName, DevExpress.XtraEditors.TextEdit).Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            WelvezoNaqlListName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' In free-typing mode, Back and Delete edit the text normally and do not wipe the
            ' stored ID.
            If WelvezoNaqlListName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
            WelvezoNaqlListID.Text = "" : DirectCast(WelvezoNaqlListName, DevExpress.XtraEditors.TextEdit).Text = ""
        End If
    End Sub

    Private Sub WelvezoNaqlListName_Click(sender As Object, e As EventArgs) Handles WelvezoNaqlListName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If WelvezoNaqlListName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
        WelvezoNaqlListName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub BtnMardodPayShra_Click(sender As Object, e As EventArgs) Handles BtnMardodPayShra.Click
        If OBJ.ToDec(EsalID.Text) = 0 Then Exit Sub
        ' When no user row is loaded, the permission check is skipped.
        If Not IsNothing(UserDr) AndAlso UserDr(“BarQaidMaly”) = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim frm As New FrmMessageList
        frm.Text = "ترجيع إيصال حجز"
        frm.lbl_text.Text = "الـرجـاء إختيار نوع الترجيع"
        frm.Btn1.Text = "ترجيع كامل الإيصال"
        frm.Btn2.Text = "ترجيع عوائد النقابة والبلدية"
        frm.Btn3.Text = "ترجيع مستحقات السائق فقط"
        ' With driver cost off, only the union and municipality return (Btn2) stays available.
        If ChDriverCost.IsOn = False Then
            frm.Btn1.Enabled = False
            frm.Btn3.Enabled = False
        End If
        ' Example: for a document dated the 1st, on the 9th (later than the 8th) Btn1 and Btn2 are
        ' disabled. If driver cost is also off, no option remains enabled.
        If Now.Date > CDate(DocumentDate.EditValue).AddDays(7) Then
            frm.Btn1.Enabled = False
            frm.Btn2.Enabled = False
        End If

        Dim QaidID = OBJ.ToDec(WelvezoReturnQaidID.Text)
        Dim frmSub As FrmQaidMaly
        Try
            ' The choice dialog is shown only when the stored return entry no longer exists, and
            ' QaidID is then reset to 0 to create a new one. If the entry exists, the dialog is
            ' skipped, no return type is set, and the existing entry opens by its ID.
            If OBJ.CheckRecordExsist("SELECT QaidID FROM TblQaidNo WHERE QaidID=" & QaidID & " AND Del<>1") = False Then
                QaidID = 0
                frm.ShowDialog(Me)
                If IsNothing(frm.ResponseButton) Then
                    Exit Sub
                End If
            End If

            frmSub = New FrmQaidMaly
            frmSub.MinimizeBox = False
            frmSub.FormType_Number = 11
            frmSub.SelectedQaidID = QaidID
            ' The pressed button's name selects the return type that the entry form receives.
            If frm.ResponseButton = "Btn1" Then
                frmSub.TempEsalHajezQaidType = "ReturnEsalHajezAll"
            ElseIf frm.ResponseButton = "Btn2" Then
                frmSub.TempEsalHajezQaidType = "ReturnEsalHajezNisba"
            ElseIf frm.ResponseButton = "Btn3" Then
                frmSub.TempEsalHajezQaidType = "ReturnEsalHajezDriver"
            End If
        Finally
            frm.Dispose()
        End Try

        frmSub.EsalHajezID = OBJ.ToDec(EsalID.Text)
        frmSub.EsalHajezDocumentType = DocumentType_Sheet

        frmSub.TempEsalHajezDocumentNo = DocumentNo.Text.Trim
        frmSub.TempEsalHajezDocumentDate = DocumentDate.EditValue

        frmSub.TempEsalHajezTreeID_NaqabaNisba = Sheet_TreeID_NaqabaNisba
        frmSub.TempEsalHajezTreeID_BaladyNisba = Sheet_TreeID_BaladyNisba
        frmSub.TempEsalHajezTreeID_DriverNisba = OBJ.ToDec(TreeID_DriverNisba.Text)
        frmSub.TempEsalHajezTreeID_ma = OBJ.ToDec(TreeID_ma.Text)

        frmSub.TempEsalHajez_NaqabaNisba = OBJ.ToDec(NaqabaQema.Text)
        frmSub.TempEsalHajez_BaladyNisba = OBJ.ToDec(BaladyQema.Text)
        frmSub.TempEsalHajez_DriverNisba = OBJ.ToDec(DriverQema.Text)
        frmSub.TempEsalHajez_Ma = OBJ.ToDec(EsalAlQema.Text)
        frmSub.TempTreeCostID = OBJ.ToDec(TreeCostID_ma.Text)

        frmSub.TempProjectID = SilaDimensionTags.ToId(ProjectID.Text)

        frmSub.MardodPayShra = True
        frmSub.ShowDialog(Me)
        frmSub.Dispose()
        ' Reloading first brings the newly written return entry into the form's fields. The save
        ' that follows then writes them back.
        EsalID_KeyDown(Nothing, Nothing, Nothing)

        BtnSave_Click(Nothing, Nothing)
    End Sub

    Private Sub WelvezoAlsefa_KeyPress(sender As Object, e As KeyPressEventArgs) Handles WelvezoAlsefa.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.KeyChar = ChrW(0)
            If WelvezoAlsefa.SelectedIndex = -1 Then
                WelvezoAlsefa.Select()
                WelvezoAlsefa.ShowPopup()
            Else
                TreeMobile1.Select()
            End If
        End If
    End Sub

    Private Sub TreeMobile2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TreeMobile2.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.KeyChar = ChrW(0)
            If TreeMobile1.Text.Trim = "" And TreeMobile2.Text.Trim = "" Then Exit Sub
            SendKeys.Send("{TAB}") 'to go to next control
        End If
    End Sub

    Private Sub EsalAlQema_EditValueChanged(sender As Object, e As EventArgs) Handles EsalAlQema.EditValueChanged
        Dim NaqabaQemaOrjaHjoz As Object = OBJ.ToDec(EsalAlQema.Text)
        Dim NewTotalVal As Decimal = Convert.ToDecimal(Math.Ceiling(Convert.ToDouble(NaqabaQemaOrjaHjoz)))
    End Sub


    Private Sub BtnEsalSarfWelvezoDriver_Click(sender As Object, e As EventArgs) Handles BtnEsalSarfWelvezoDriver.Click
        If ChDriverCost.IsOn = False Then Exit Sub
        If Not IsNothing(UserDr) AndAlso UserDr(“BarEsalSarf”) = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim DocumentType As Integer = 0
        ' The stored payment-receipt ID and type are checked against TblEsal. A deleted or missing
        ' receipt resets the ID to 0, so a new one is offered.
        Dim SarfEsalID As Object = OBJ.ToDec(EsalSarfWelvezoDriver.Text)
        Dim SarfDocumentType As Object = OBJ.ToDec(EsalSarfTypeWelvezoDriver.Text)
        Dim SQL_CheckRecordExsist As String = "SELECT EsalID, DocumentType FROM TblEsal WHERE EsalID=" & SarfEsalID & " AND DocumentType=" & SarfDocumentType & " AND Del<>1"
        Dim DT As DataTable = OBJ.GetDataTable(SQL_CheckRecordExsist)
        If Not IsNothing(DT) AndAlso DT.Rows.Count > 0 Then
            DocumentType = OBJ.ToDec(DT.Rows(0)("DocumentType"))
            SarfEsalID = OBJ.ToDec(DT.Rows(0)("EsalID"))
        Else
            SarfEsalID = 0
        End If
        ' An existing receipt reopens non-modally only for booking type index 0. Every other type
        ' always starts a new payment receipt, even when one exists.
        If WelvezoHajezType.SelectedIndex = 0 AndAlso SarfEsalID <> 0 Then
            Dim frm As New FrmEsal
            frm.DocumentType_Sheet = DocumentType
            frm.SelectedEsalID = SarfEsalID
            frm.MinimizeBox = False
            frm.Show(Me)
        Else
            Dim frm As New FrmEsal()
            frm.Name = "إيـصـال دفـع"
            frm.Text = "إيـصـال دفـع"
            frm.FormType_Number = 9
            frm.MinimizeBox = False
            frm.TempTreeID = OBJ.ToDec(TreeID_DriverNisba.Text)
            frm.TempNote = LblTitel.Text & " رقم: " & DocumentNo.Text.Trim
            frm.SelectedWelvezoEsalID = OBJ.ToDec(EsalID.Text)
            frm.SelectedWelvezoDocumentType = OBJ.ToDec(DocumentType_Sheet)
            frm.SelectedWelvezoHajezType = OBJ.ToDec(WelvezoHajezType.SelectedIndex)
            frm.SelectedDriverQema = OBJ.ToDec(DriverQema.Text)
            ' The quantity is doubled and formatted to two decimals. For example, 3.5 becomes
            ' 7.00.
            frm.SelectedWelvezoHajezKmia = OBJ.ToDec(OBJ.ToDec(WelvezoHajezKmia.Text) * 2, "0.00")
            frm.SelectedWelvezoNaqlCityID = OBJ.ToDec(WelvezoNaqlCityID.Text)
            frm.SelectedWelvezoNaqlListPrice = OBJ.ToDec(WelvezoNaqlListPrice.Text)

            frm.ShowDialog(Me)
            frm.Dispose()
        End If
        ' Reloading the receipt shows any payment receipt that was just linked.
        EsalID_KeyDown(Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Loads the saved layout for RptEsalHajez and this document type onto a fresh report instance.
    ''' It then opens the designer non-modally under the user name Admin. CInt throws an
    ''' OverflowException for values outside the Integer range.
    ''' </summary>
    Private Sub OpenReportDesigner_Grid(documentType_Sheet As Long)
        Dim documentType As Integer = CInt(documentType_Sheet)
        Dim reportName As String = "RptEsalHajez"
        Dim rpt As DevExpress.XtraReports.UI.XtraReport = New RptEsalHajez()

        Dim layoutBytes As Byte() = FrmReportsDesigner.LoadLayoutXmlBytesReadOnly(reportName, documentType)

        ' Apply the stored layout to the report instance
        FrmReportsDesigner.ApplyLayoutFromXmlBytes(rpt, layoutBytes)

        Dim frm As New FrmReportsDesigner
        frm.Rpt = rpt
        frm.RptName = reportName
        frm.DocumentType = documentType
        frm.UserName = "Admin"
        frm.Show(Me)
    End Sub

    Private Sub BtnReportDesigner_Click(sender As Object, e As EventArgs) Handles BtnReportDesigner.Click
        Dim Pass1 = VelratoName
        Dim Pass2 = PelvatixName
        Dim args As New XtraInputBoxArgs
        Dim editor = New TextEdit()
        ' The password is masked as it is typed.
        editor.Properties.UseSystemPasswordChar = True
        args.Editor = editor
        args.Caption = "إدخال كلمة مرور"
        args.Prompt = "الرجاء إدخال كلمة مرور الحساب للمتابعة..."
        args.DefaultResponse = ""
        Dim Response As String = XtraInputBox.Show(args)
        ' Cancelling the prompt or entering only spaces ends the action without an error message.
        If IsNothing(Response) OrElse Response.Trim = "" Then Exit Sub
        ' The trimmed entry is accepted if it matches the fixed literal or either of the two name
        ' values read above.
        If Response.Trim <> "YOUR_DESIGNER_PASSWORD" And Response.Trim <> Pass2 And Response.Trim <> Pass1 Then
            XtraMessageBox.Show("عذراً... كلمة المرور غير صحيحة", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        OpenReportDesigner_Grid(DocumentType_Sheet)
    End Sub

    ''' <summary>
    ''' Holds one party's ID, its control tree ID and its name. Name starts as an empty string
    ''' rather than Nothing.
    ''' </summary>
    Private NotInheritable Class PendingPartySide
        Public PartyID As Long
        Public ControlTreeID As Long
        Public Name As String = ""
    End Class
End Class
