' Extends FrmItemJard with grid summary setup, journal-entry saving and grid loading for this
' document type. SaveTblQaid writes the entry in two layers: a header row in TblQaidNo, whose
' QaidID is then linked back to the TblFatora row, and two balanced line rows in TblQaid that are
' deleted and rebuilt on every save. Account recalculation runs around the rebuild, and its order
' matters. The old TreeIDs are read first, SetTreeMelsavelByQaid runs while the old lines still
' exist, and after the new lines are inserted both the old accounts and the entry's accounts are
' recalculated. FillGrid turns the form's filter controls into extra WHERE conditions on the
' TblFatora/TblFatoraHaraka join.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Partial Public Class FrmItemJard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Clears each column's summaries before adding new ones, so calling this more than once does
    ''' not stack duplicate footers.
    ''' </summary>
    Private Sub SetupGridSummaries()
        GridView1.Columns("KmiaPay").Summary.Clear()
        GridView1.Columns("KmiaShra").Summary.Clear()
        GridView1.Columns("Sum").Summary.Clear()

        ' The "{0:n3}" format shows three decimals with group separators, so a total of 1234.5
        ' appears as 1,234.500 under the current culture.
        GridView1.Columns("KmiaPay").Summary.Add(DevExpress.Data.SummaryItemType.Sum, "KmiaPay", "{0:n3}")
        GridView1.Columns("KmiaShra").Summary.Add(DevExpress.Data.SummaryItemType.Sum, "KmiaShra", "{0:n3}")

        ' A Custom summary is not computed by the grid itself; its value comes from the view's
        ' CustomSummaryCalculate event, where the Tag tells the Ajez item apart from the Zyada
        ' item, since both sit on the same "Sum" field.
        SumAjezValueItem = New DevExpress.XtraGrid.GridColumnSummaryItem With {
            .SummaryType = DevExpress.Data.SummaryItemType.Custom,
            .FieldName = "Sum",
            .DisplayFormat = "{0:n3}",
            .Tag = "AJEZ_VALUE"
        }
        ' Both custom items go on the "Sum" column, so that column's footer shows two values, in
        ' the order they are added.
        GridView1.Columns("Sum").Summary.Add(SumAjezValueItem)

        SumZyadaValueItem = New DevExpress.XtraGrid.GridColumnSummaryItem With {
                .SummaryType = DevExpress.Data.SummaryItemType.Custom,
                .FieldName = "Sum",
                .DisplayFormat = "{0:n3}",
                .Tag = "ZYADA_VALUE"
            }
        GridView1.Columns("Sum").Summary.Add(SumZyadaValueItem)

    End Sub


    ''' <summary>
    ''' JardType picks which way the two lines are posted: "Ajez" or "Zyada". Any other value writes
    ''' the header but no lines.
    ''' </summary>
    Sub SaveTblQaid(ByVal JardType As String)
        'don't types = [5-Store Changes موقوفة لان المستخدم سيقوم بقيدها من نوع ادخال]
        If Not Me.Sheet_StopFatoraQaid = 1 Then
            ' For form types 5, 6, 10 and 13, nothing below runs, so no header or lines are
            ' written or removed.
            If FormType_Number <> 5 And
               FormType_Number <> 6 And
               FormType_Number <> 10 And
               FormType_Number <> 13 Then

                ' These header fields are filled before the header row is added or updated from
                ' Me. The note becomes the form title plus " رقم: " plus the invoice number, for
                ' example the title followed by " رقم: 15".
                DocumentID.Text = OBJ.ToDec(FatoraID.Text, Nothing)
                QaidNote.Text = Me.LblTitel.Text & " رقم: " & Me.FatoraID.Text
                SaveUser.Text = OBJ.ToDec(TelvaBexModule.User, Nothing)
                Del.Text = 0
                ' The TreeIDs of the entry's current lines are captured before they are deleted,
                ' so the accounts that lose lines can still be recalculated after the rebuild.
                Dim dt As DataTable = OBJ.GetDataTable("SELECT TreeID FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing))

                ' A QaidID of 0 means the document has no entry yet. Headers and lines left under
                ' this document and type are removed first, so only one header is created.
                If OBJ.ToDec(QaidID.Text, Nothing) = 0 Then
                    OBJ.SqlCommand("DELETE FROM TblQaid WHERE DocumentID=" & OBJ.ToDec(Me.FatoraID.Text, Nothing) & "  AND DocumentType=" & DocumentType_Sheet & "", False)
                    OBJ.SqlCommand("DELETE FROM TblQaidNo WHERE DocumentID=" & OBJ.ToDec(Me.FatoraID.Text, Nothing) & "  AND DocumentType=" & DocumentType_Sheet & "", False)
                    ERR = OBJ.AddNewRowByTableName("TblQaidNo", Me, False, Nothing)
                    ' The new header's ID is taken as the highest QaidID saved by this user. This
                    ' assumes the insert just made is that user's latest row.
                    QaidID.Text = OBJ.GetMaxID("TblQaidNo", "QaidID", "WHERE SaveUser=" & OBJ.ToDec(TelvaBexModule.User, Nothing))
                    'Check Add Record Success : 
                    If ERR <> "" OrElse OBJ.ToDec(QaidID.Text, Nothing) = 0 Then
                        ' The save stops here, so TblFatora is never linked to a header that
                        ' failed to save.
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", $"لم يتم حفظ السجل{vbCrLf}{ERR.Trim}", "FrmItemJard.SaveTblQaid", Me, MessageBoxIcon.Hand)
                        Exit Sub
                    End If
                    ' Storing QaidID on the invoice lets later saves of the same document take the
                    ' update branch instead of creating another header.
                    ERR = OBJ.SqlCommand("UPDATE TblFatora SET QaidID=" & OBJ.ToDec(QaidID.Text, Nothing) & " WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) & "  AND DocumentType=" & DocumentType_Sheet & "", False)
                    'Check Add Record Success : 
                    If ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", $"لم يتم حفظ السجل{vbCrLf}{ERR.Trim}", "FrmItemJard.SaveTblQaid", Me, MessageBoxIcon.Hand)
                        Exit Sub
                    End If
                Else
                    ' For an existing entry the header row is refreshed in place. A failure here
                    ' shows a message but does not stop the save.
                    ERR = OBJ.UpdateRowByQuery("SELECT * FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing), Me)
                    If ERR.Trim <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", $"لم يتم تعديل السجل{vbCrLf}{ERR.Trim}", "FrmItemJard.SaveTblQaid", Me, MessageBoxIcon.Hand)
                    End If
                End If
                ' ShiftID is written only when both the shift and the header ID are nonzero, so a
                ' zero shift never overwrites a stored one.
                If OBJ.ToDec(ShiftID.Text, Nothing) <> 0 AndAlso OBJ.ToDec(QaidID.Text, Nothing) <> 0 Then
                    ERR = OBJ.SqlCommand("UPDATE TblQaidNo SET ShiftID=" & OBJ.ToDec(ShiftID.Text, Nothing) & " WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing), False)
                    If ERR.Trim <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", $"لم يتم حفظ رقم الوردية للقيد{vbCrLf}{ERR.Trim}", "FrmItemJard.SaveTblQaid", Me, MessageBoxIcon.Hand)
                        Exit Sub
                    End If
                End If
                ' This runs while the old lines still exist. The same call runs again after the
                ' new lines are written.
                If ProgDr("SkipSetItemOrHesabMelsavel") = 0 Then
                    SetTreeMelsavelByQaid(OBJ.ToDec(QaidID.Text, Nothing))
                End If

                ' All lines of the entry are cleared so the inserts below replace them instead of
                ' adding to them. If the delete fails, no lines are written.
                ERR = OBJ.SqlCommand("DELETE FROM TblQaid WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing), False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", $"لم يتم تعديل القيد بشكل صحيح{vbCrLf}{ERR.Trim}", "FrmItemJard.SaveTblQaid", Me, MessageBoxIcon.Hand)
                    Exit Sub
                Else
                    'Save TblQaid in First : 
                    If Not ProgDr("TreeJardType") = 0 Then
                        ' Only TreeJardType 1 produces lines. Any other nonzero value leaves the
                        ' entry with a header and no lines.
                        If ProgDr("TreeJardType") = 1 Then
                            ' For Ajez with AljardQema 250, the first line puts ma=250, da=0 on
                            ' Sheet_TreeID_AjezFaiedStore. The second puts ma=0, da=250 on the
                            ' store's StoreTreeID. The two sides match, and with CurrSarf 1 the
                            ' Curr fields equal the base amounts.
                            If JardType = "Ajez" Then
                                'Value Of Ajez Type 
                                'من حـ / المتجر 
                                Dim QaidFields_Dr As New Dictionary(Of String, Object) From {
                                        {"QaidID", QaidID.Text},
                                        {"DocumentType", DocumentType_Sheet},
                                        {"DocumentID", OBJ.ToDec(FatoraID.Text, Nothing)},
                                        {"TreeID", Sheet_TreeID_AjezFaiedStore},
                                        {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                                        {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                                        {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                                        {"Currma", OBJ.ToDec(AljardQema.Text, Nothing)},
                                        {"Currda", 0},
                                        {"ma", OBJ.ToDec(AljardQema.Text, Nothing)},
                                        {"da", 0},
                                        {"DocumentWait", OBJ.ToDec(DocumentWait.Text, Nothing)},
                                        {"Note", KmiaType.Text.Trim},
                                        {"CurrID", OBJ.ToDec(SysCurrID, Nothing)},
                                        {"CurrSarf", 1},
                                        {"Del", OBJ.ToDec(Del.Text, Nothing)}
                                    }
                                ' If this insert fails the method returns before the second line,
                                ' leaving the first line saved without its counterpart.
                                ERR = OBJ.AddFieldRow("TblQaid", QaidFields_Dr)
                                If ERR <> "" Then
                                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", $"لم يتم حفظ السجل{vbCrLf}{ERR.Trim}", "FrmItemJard.SaveTblQaid", Me, MessageBoxIcon.Hand)
                                    Exit Sub
                                End If
                                ' إل 
                                Dim Log_TreeStoreID As Object = OBJ.ToDec(OBJ.GetValue("SELECT StoreTreeID FROM TblStore WHERE StoreID=" & OBJ.ToDec(StoreID.Text, Nothing), "StoreTreeID"), Nothing)
                                ' The credit side uses the store's own account, looked up through
                                ' StoreID in TblStore.
                                Dim QaidFields_Cr As New Dictionary(Of String, Object) From {
                                        {"QaidID", QaidID.Text},
                                        {"DocumentType", DocumentType_Sheet},
                                        {"DocumentID", OBJ.ToDec(FatoraID.Text, Nothing)},
                                        {"TreeID", Log_TreeStoreID},
                                        {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                                        {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                                        {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                                        {"Currma", 0},
                                        {"Currda", OBJ.ToDec(AljardQema.Text, Nothing)},
                                        {"ma", 0},
                                        {"da", OBJ.ToDec(AljardQema.Text, Nothing)},
                                        {"DocumentWait", OBJ.ToDec(DocumentWait.Text, Nothing)},
                                        {"Note", KmiaType.Text.Trim},
                                        {"CurrID", OBJ.ToDec(SysCurrID, Nothing)},
                                        {"CurrSarf", 1},
                                        {"Del", OBJ.ToDec(Del.Text, Nothing)}
                                    }
                                ' A failure here also returns before the recalculation steps
                                ' below.
                                ERR = OBJ.AddFieldRow("TblQaid", QaidFields_Cr)
                                If ERR <> "" Then
                                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", $"لم يتم حفظ السجل{vbCrLf}{ERR.Trim}", "FrmItemJard.SaveTblQaid", Me, MessageBoxIcon.Hand)
                                    Exit Sub
                                End If

                            ElseIf JardType = "Zyada" Then
                                ' إل 
                                Dim Log_TreeStoreID As Object = OBJ.ToDec(OBJ.GetValue("SELECT StoreTreeID FROM TblStore WHERE StoreID=" & OBJ.ToDec(StoreID.Text, Nothing), "StoreTreeID"), Nothing)
                                ' Zyada mirrors Ajez: the store's account gets the ma side and
                                ' Sheet_TreeID_AjezFaiedStore gets the da side, with the same
                                ' AljardQema amount on each.
                                Dim QaidFields_Dr As New Dictionary(Of String, Object) From {
                                        {"QaidID", QaidID.Text},
                                        {"DocumentType", DocumentType_Sheet},
                                        {"DocumentID", OBJ.ToDec(FatoraID.Text, Nothing)},
                                        {"TreeID", Log_TreeStoreID},
                                        {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                                        {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                                        {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                                        {"Currma", OBJ.ToDec(AljardQema.Text, Nothing)},
                                        {"Currda", 0},
                                        {"ma", OBJ.ToDec(AljardQema.Text, Nothing)},
                                        {"da", 0},
                                        {"DocumentWait", OBJ.ToDec(DocumentWait.Text, Nothing)},
                                        {"Note", KmiaType.Text.Trim},
                                        {"CurrID", OBJ.ToDec(SysCurrID, Nothing)},
                                        {"CurrSarf", 1},
                                        {"Del", OBJ.ToDec(Del.Text, Nothing)}
                                    }
                                ERR = OBJ.AddFieldRow("TblQaid", QaidFields_Dr)
                                If ERR <> "" Then
                                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", $"لم يتم حفظ السجل{vbCrLf}{ERR.Trim}", "FrmItemJard.SaveTblQaid", Me, MessageBoxIcon.Hand)
                                    Exit Sub
                                End If

                                ' The counter line sends the same amount to
                                ' Sheet_TreeID_AjezFaiedStore on the da side, so the entry stays
                                ' balanced.
                                Dim QaidFields_Cr As New Dictionary(Of String, Object) From {
                                        {"QaidID", QaidID.Text},
                                        {"DocumentType", DocumentType_Sheet},
                                        {"DocumentID", OBJ.ToDec(FatoraID.Text, Nothing)},
                                        {"TreeID", Sheet_TreeID_AjezFaiedStore},
                                        {"TreeCostID", OBJ.ToDec(TreeCostID.Text, Nothing)},
                                        {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text, Nothing)},
                                        {"GarmetraAmalHarakaType", OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex, Nothing)},
                                        {"Currma", 0},
                                        {"Currda", OBJ.ToDec(AljardQema.Text, Nothing)},
                                        {"ma", 0},
                                        {"da", OBJ.ToDec(AljardQema.Text, Nothing)},
                                        {"DocumentWait", OBJ.ToDec(DocumentWait.Text, Nothing)},
                                        {"Note", KmiaType.Text.Trim},
                                        {"CurrID", OBJ.ToDec(SysCurrID, Nothing)},
                                        {"CurrSarf", 1},
                                        {"Del", OBJ.ToDec(Del.Text, Nothing)}
                                    }
                                ERR = OBJ.AddFieldRow("TblQaid", QaidFields_Cr)
                                If ERR <> "" Then
                                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", $"لم يتم حفظ السجل{vbCrLf}{ERR.Trim}", "FrmItemJard.SaveTblQaid", Me, MessageBoxIcon.Hand)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                    ' Recalculation runs only when the SkipSetItemOrHesabMelsavel setting is 0,
                    ' matching the earlier call made before the lines were rebuilt.
                    If ProgDr("SkipSetItemOrHesabMelsavel") = 0 Then
                        'Get Sheet Hesaab Melsavel : 
                        Dim intERR As Integer = 0
                        ' If the earlier lookup returned nothing, the old accounts cannot be
                        ' recalculated. The method stops with a balance-error message, but the new
                        ' lines stay saved.
                        If IsNothing(dt) Then
                            XtraMessageBox.Show("خـطـأ فـي تـعـديـل رصـيد الـحسـاب", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                        ' Each account that held a line before the rebuild is recalculated. A
                        ' TreeID of 0 sets the error flag but is still passed to SetTreeMelsavel.
                        For i As Integer = 0 To dt.Rows.Count - 1
                            If dt.Rows(i)("TreeID") = 0 Then intERR = 1
                            SetTreeMelsavel(dt.Rows(i)("TreeID"))
                        Next
                        ' The accounts-file warning is shown only when the current user ID
                        ' converts to a nonzero number.
                        If OBJ.ToDec(TelvaBexModule.User, Nothing) <> 0 Then
                            If IsNothing(dt) OrElse intERR = 1 Then
                                XtraMessageBox.Show("يوجد خطأ في ملف الحسابات, يجب الإتصال بمسـؤول النظـام", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                        ' The final pass recalculates the accounts used by the newly inserted
                        ' lines.
                        SetTreeMelsavelByQaid(OBJ.ToDec(QaidID.Text, Nothing))
                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' An ItemID of 0, the default, loads every item. Any other value restricts the rows to that
    ''' item.
    ''' </summary>
    Public Sub FillGrid(Optional ByVal ItemID As Long = 0)
        Dim QetaString As String = ""
        If Not ItemID = 0 Then
            QetaString = " AND b.ItemID=" & ItemID
        End If
        ' SelectedFatoraID, when nonzero, narrows the grid to a single document's movement rows.
        If SelectedFatoraID <> 0 Then QetaString &= " AND a.FatoraID=" & OBJ.ToDec(SelectedFatoraID, Nothing)

        ' The date filter is applied only when both dates are set. BETWEEN includes both end
        ' dates, and the yyyy-MM-dd format keeps the literal independent of the UI culture.
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            QetaString &= " AND a.DocumentDate BETWEEN '" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' "
        End If

        ' A StoreID of 0 or blank leaves all stores in the result.
        If OBJ.ToDec(StoreID.Text, Nothing) <> 0 Then QetaString &= " AND b.StoreID=" & OBJ.ToDec(StoreID.Text, Nothing)
        ' IDNumber is selected twice, once as GridIndex, ahead of *. The DocumentType test sits in
        ' the join condition, and a.Del<>1 hides documents marked deleted. The conditions built
        ' above are appended after these base conditions.
        Dim Query As String = "SELECT b.IDNumber AS GridIndex, b.IDNumber, b.Note, * FROM TblFatora a" _
                        & " JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND b.DocumentType=" & DocumentType_Sheet & " )" _
                        & " JOIN TblItem c ON b.ItemID=c.ItemID" _
                        & " JOIN TblUnity d ON b.UnitID=d.UnitID" _
                        & " WHERE a.Del<>1 AND a.DocumentType=" & DocumentType_Sheet & " " _
                        & QetaString
        ' Loads the query result into GridControl1 through OBJ.FillDataGrid.
        OBJ.FillDataGrid(GridControl1, Query, False)

    End Sub

End Class
