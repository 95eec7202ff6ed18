' Handles two grid events on the movement tree form. Double-clicking a row opens the document it
' points to, and RowCellStyle colours the amount cells of each row by its form number. On
' double-click, the form number, sheet type, document ID and qaid ID are read from the focused
' row. A form-11 row may then be redirected to a linked marble invoice. Access is checked against
' the user's rights row and sheet group. SilaReferenceDocuments.Open is tried first, and only if
' it declines is a form-specific window opened. GridView1's columns, UserDr, User and OBJ are
' shared by both handlers.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList
Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' Set while the row may be a marble qaid entry so the Catch shows a simple retry message
        ' instead of the error details dialog. It is cleared once the row has been redirected to
        ' an invoice.
        Dim IsPossiblyMarbleQaid As Boolean = False
        Try

            Dim _FNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFormType_Number))
            IsPossiblyMarbleQaid = CBool(_FNo = 11)
            Dim _D = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType))
            Dim _ID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentID))
            Dim _QaidID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colQaidID))
            ' Form 11 rows can be opened by either their qaid ID or their document ID, so they
            ' leave only when both are zero. Every other form needs a non-zero document ID.
            If _FNo = 11 Then
                If _QaidID = 0 AndAlso _ID = 0 Then Return
            ElseIf _ID = 0 Then
                Return
            End If


            ' ResolveAccrualInvoice may return a linked invoice for the qaid. If the user may view
            ' that invoice's form type, its form, sheet and document replace the row's own values.
            ' A lookup failure is only traced, and the row then opens as a plain qaid.
            If _FNo = 11 AndAlso _QaidID > 0 Then
                Try
                    Dim znRef = SilaMarbleTools.ResolveAccrualInvoice(_QaidID)
                    If znRef IsNot Nothing Then
                        If SilaPermissionEvaluator.CanExecuteDocument(znRef.FormType, "View", False) Then
                            _FNo = znRef.FormType
                            _D = znRef.DocumentType
                            _ID = znRef.DocumentID
                            IsPossiblyMarbleQaid = False
                        End If
                    End If
                Catch ex As Exception
                    Trace.TraceWarning("Velrato statement marble invoice lookup: {0}", ex.Message)
                End Try
            End If

            ' ik = 1 means the document may be opened. When UserDr is Nothing all rights checks
            ' are skipped. A form number with no Case below, such as 22, keeps the default of 1.
            Dim ik As Integer = 1

            If Not IsNothing(UserDr) Then
                ' Each form number reads its own flag column from the user's rights row. For
                ' example, form 8 uses BarEsalQabd, and a value of 1 allows it. Form 25 takes its
                ' access from the current session's financial transaction rights instead.
                Select Case _FNo
                    Case 1
                        ik = CInt(UserDr("BarFatoraPay"))
                    Case 2
                        ik = CInt(UserDr("BarFatoraShra"))
                    Case 3
                        ik = CInt(UserDr("BarFatoraReturnPay"))
                    Case 4
                        ik = CInt(UserDr("BarFatoraReturnShra"))
                    Case 5
                        ik = CInt(UserDr("BarFatoraTempPay"))
                    Case 6
                        ik = CInt(UserDr("BarFatoraFirst"))
                    Case 7
                        ik = CInt(UserDr("BarItemJard"))
                    Case 24
                        ik = CInt(UserDr("BarItemJardMemo"))
                    Case 8
                        ik = CInt(UserDr("BarEsalQabd"))
                    Case 9
                        ik = CInt(UserDr("BarEsalSarf"))
                    Case 10
                        ik = CInt(UserDr("BarFatoraStore"))
                    Case 11
                        ik = CInt(UserDr("BarQaidMaly"))
                    Case 12
                        ik = CInt(UserDr("BarEsalTahweel"))
                    Case 13
                        ik = CInt(UserDr("BarFatoraTempShra"))
                    Case 14
                        ik = CInt(UserDr("BarFatoraEntaj"))
                    Case 15
                        ik = CInt(UserDr("BarFatoraSarf"))
                    Case 16
                        ik = CInt(UserDr("BarFatoraEstelam"))
                    Case 17
                        ik = CInt(UserDr("BarFatoraGarmetraPayNo"))
                    Case 18
                        ik = CInt(UserDr("BarFatoraGarmetraShraNo"))
                    Case 19
                        ik = CInt(UserDr("BarCurrencyEsalShra"))
                    Case 20
                        ik = CInt(UserDr("BarCurrencyEsalPay"))
                    Case 21
                        ik = CInt(UserDr("BarWelvezoEsalHajez"))
                    Case 25
                        ik = If(SilaFinancialTxnRights.FromCurrentSession().Access, 1, 0)
                End Select
                ' A form right alone is not enough. The sheet _D must also be undeleted, belong to
                ' document type _FNo, and be linked to the user's group in TblGroupAndSheet. If no
                ' such row exists, access is denied.
                If ik = 1 Then
                    Dim _Sql = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & _FNo & " AND SheetID=" & _D & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet " & _
                        "WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                    If Not OBJ.CheckRecordExsist(_Sql) Then ik = 0
                End If
            End If

            ' Any denial, whether by the rights flag or the sheet check, shows a warning and opens
            ' nothing.
            If ik = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Exit Sub
            End If

            ' The reference-document opener gets the first chance at every form number. When it
            ' returns True, none of the windows below are created.
            If SilaReferenceDocuments.Open(_FNo, _D, _ID, Me) Then Return
            ' All invoice-like form numbers share FrmFatora, which receives only the sheet type
            ' and ID, not the form number.
            Dim _IsFatora = _FNo = 1 Or _FNo = 2 Or _FNo = 3 Or _FNo = 4 Or _FNo = 5 Or _FNo = 6 Or
                 _FNo = 10 Or _FNo = 13 Or _FNo = 14 Or _FNo = 15 Or _FNo = 16 Or _FNo = 17 Or _FNo = 18


            If _FNo = 7 Then
                Dim Fr As New FrmItemJard With {.FormType_Number = 7, .DocumentType_Sheet = _D,
                       .TblFatoraNo = "TblFatoraJardNo", .SelectedFatoraID = _ID, .MinimizeBox = False}
                Fr.Show(Me)

            ElseIf _FNo = 24 Then
                Dim Fr As New FrmItemJardMemo With {.FormType_Number = 24, .DocumentType_Sheet = _D,
                       .TblFatoraNo = "TblFatoraJardMemoNo", .SelectedFatoraID = _ID, .MinimizeBox = False}
                Fr.Show(Me)


            ElseIf _IsFatora Then
                Dim Fr As New FrmFatora With {.DocumentType_Sheet = _D, .SelectedFatoraID = _ID, .MinimizeBox = False} : Fr.Show(Me)
            ElseIf _FNo = 8 Or _FNo = 9 Or _FNo = 12 Then
                ' Forms 8, 9 and 12 open in FrmEsal. Only form 8 on a form showing hospital
                ' columns also passes the row's enter number and is marked as a hospital receipt.
                Dim Fr As New FrmEsal
                Fr.DocumentType_Sheet = _D : Fr.SelectedEsalID = _ID
                If Me.HospitalColumns AndAlso _FNo = 8 Then
                    Fr.IsHospitalEsal = True
                    Fr.SelectedEnterNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colEnterNo))
                End If
                Fr.MinimizeBox = False : Fr.Show(Me)
            ElseIf _FNo = 19 Or _FNo = 20 Then
                Dim Fr As New FrmCurrencyEsal With {.DocumentType_Sheet = _D, .SelectedEsalID = _ID, .MinimizeBox = False} : Fr.Show(Me)
            ElseIf _FNo = 11 Then
                Dim Fr As New FrmQaidMaly
                ' The qaid window always gets the qaid ID. The document ID is passed only when the
                ' qaid ID is zero, matching the earlier check that accepts either one.
                Fr.DocumentType_Sheet = _D : Fr.SelectedQaidID = _QaidID
                If _QaidID = 0 Then Fr.SelectedQaidMalyID = _ID
                Fr.MinimizeBox = False : Fr.Show(Me)
            ElseIf _FNo = 21 Then
                Dim Fr As New FrmEsalHajez With {.DocumentType_Sheet = _D, .SelectedEsalID = _ID, .MinimizeBox = False} : Fr.Show(Me)
            ElseIf _FNo = 25 Then
                FrmFinancialVoucher.OpenFromAnywhere(Me, _D, _ID)
            End If


        Catch ex As Exception
            ' Never surface a raw exception dialog for the statement marble
            ' open flow; audit and let the user retry from the row.
            If IsPossiblyMarbleQaid Then
                ' Writes a diagnostic with a fixed event code and a zero ID, then shows an
                ' information message. The user can double-click the row again.
                VelratoQaidWorkflowDiagnostics.Write("STATEMENT_OPEN_FAILED", 0, "STATEMENT_OPEN_EXCEPTION")
                XtraMessageBox.Show("تعذر فتح القيد المحدد الآن. الرجاء إعادة المحاولة.",
                                    "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            ' Rows that are not marble qaids report the exception through the error details
            ' dialog, tagged with this handler's name.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex,
                                                        "FrmTreeHaraka.GridView1_DoubleClick", Me,
                                                        ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Colours apply only to the colda and colma cells. Receipts 8 and 9 reuse the base colours of
    ''' invoices 1 and 2 at alpha 200 instead of 150, so the two stay distinct.
    ''' </summary>
    Private Sub GridView1_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        ' When ChWaitHarakaOnly is on, cells keep their default style and the theme helper below
        ' is not called either.
        If ChWaitHarakaOnly.IsOn Then Exit Sub
        Dim Hrk2 As Decimal = OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, colFormType_Number.FieldName))
        If e.Column.Name = colda.Name OrElse e.Column.Name = colma.Name Then
            If Hrk2 = 1 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.MediumSeaGreen)
            ElseIf Hrk2 = 2 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightCoral)
            ElseIf Hrk2 = 3 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightGoldenrodYellow)
            ElseIf Hrk2 = 4 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSalmon)
            ElseIf Hrk2 = 5 Or Hrk2 = 17 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSteelBlue)
            ElseIf Hrk2 = 6 Then
                e.Appearance.BackColor = Color.LightGray
            ElseIf Hrk2 = 7 OrElse Hrk2 = 24 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSlateGray)

            ElseIf Hrk2 = 8 Then
                e.Appearance.BackColor = Color.FromArgb(200, Color.MediumSeaGreen)
            ElseIf Hrk2 = 9 Then
                e.Appearance.BackColor = Color.FromArgb(200, Color.LightCoral)

            ElseIf Hrk2 = 10 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Orange)
            ElseIf Hrk2 = 11 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSlateGray)
            ElseIf Hrk2 = 12 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightBlue)
            ElseIf Hrk2 = 13 Or Hrk2 = 18 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightBlue)

            ElseIf Hrk2 = 14 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Gainsboro)
            ElseIf Hrk2 = 15 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightGreen)
            ElseIf Hrk2 = 16 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.AliceBlue)
            ElseIf Hrk2 = 17 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSteelBlue)
            ElseIf Hrk2 = 18 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightBlue)
            ElseIf Hrk2 = 19 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Orange)
            ElseIf Hrk2 = 20 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSteelBlue)
            Else
                ' Form numbers with no colour of their own fall back to the form's back colour, so
                ' a cell never keeps a colour from an earlier row.
                e.Appearance.BackColor = MyBase.Appearance.BackColor
            End If
        End If
        ' Runs for every cell that reaches here, including columns other than colda and colma,
        ' after any row colour has been set.
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)

    End Sub

End Class
