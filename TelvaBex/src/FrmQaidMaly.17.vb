' Turns a work order's costs into a journal entry in TblQaid for the form's current document. The
' accounts and amount depend on the entry kind passed in. Each kind first checks that the accounts
' read from TreeDr and its amount are nonzero, then asks SaveQaidID to go ahead, and only on True
' writes its lines through OBJ.AddFieldRow with the same dimension fragment merged into each. The
' lines share QaidID, QaidMalyID, currency, rate and Del from the form's controls, and each
' carries DocumentWait 1. After its lines a kind may link the entry back to TblGarmetraAmal, then
' the form reloads the entry, logs it to user history and calls BtnQaidDon_Click; any write error
' shows the failure dialog and stops the remaining steps.
Imports DevExpress.XtraEditors

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

#Region "EVENTE"
    ''' <summary>
    ''' Books one work-order entry of the kind named by TempGarmetraAmalQaidType: "TahmelCost",
    ''' "CloseGarmetraAmal" or "AmalTahmelCost". Any other value writes nothing and shows no message.
    ''' </summary>
    Public Sub GarmetraAmalQaid(TempGarmetraAmalQaidType As String)
        '========================================= قيد تحميل تكلفة الصنع الإضافية
        Dim QaidFragment As String = SilaDimensionTags.QaidFragment(SilaDimensionTags.WorkOrderProjectId(GarmetraAmalID.Text), BranchID.Text, SilaDimensionTags.WorkOrderProjectItemId(GarmetraAmalID.Text))
        ' QaidFragment above is built once from the work order's project, project item and the
        ' branch, and the same fragment is merged into every line of whichever kind runs; it is
        ' built even when the kind matches none of the three.
        If TempGarmetraAmalQaidType = "TahmelCost" Then
            '============================================== تكلفة المصنعية الاضافية
            Dim TempTreeID_Currda As Object
            Dim TempTreeID_Currma As Object
            ' TempTreeID_Currda holds the TreeID_TahtAltashgelCost account and TempTreeID_Currma
            ' the TreeID_AlmohamalaCost account, both read from the current TreeDr row through
            ' OBJ.ToDec; the names are crossed, as the Currma line below books to
            ' TempTreeID_Currda and the Currda line to TempTreeID_Currma.
            TempTreeID_Currda = OBJ.ToDec(TreeDr("TreeID_TahtAltashgelCost"))
            TempTreeID_Currma = OBJ.ToDec(TreeDr("TreeID_AlmohamalaCost"))
            ' A zero for either account ends the method with an error before SaveQaidID is called,
            ' so nothing is written; Or evaluates both comparisons, which does no harm here.
            If (TempTreeID_Currda = 0) Or (TempTreeID_Currma = 0) Then
                XtraMessageBox.Show("لم يتم حفظ القيد خطـأ في جلـب بيانات حسابات مراقبة التكلفة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' TempAltahmelQema is not a local of this method; it is the single amount used for
            ' both lines, and a zero value stops with a warning before any write.
            If TempAltahmelQema = 0 Then
                XtraMessageBox.Show("لم يتم حفظ القيد, الرجاء التأكد من قيمة تكلفة الصنع الإضافية المحملة لأمر العمل", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' SaveQaidID decides whether this kind may go ahead; on False the branch ends here
            ' with no line written and no message from this method.
            If SaveQaidID(TempGarmetraAmalQaidType) = True Then
                ' Only the line on TreeID_TahtAltashgelCost carries GarmetraAmalID. GarmetraAmalHarakaType 2
                ' marks this kind, against 1 for work cost. ma and da are the amount times
                ' CurrSarf, e.g. 500 at 3.75 gives 1875.
                Dim Currma As New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                    {"TreeID", TempTreeID_Currda},
                    {"TreeCostID", TempTreeCostID},
                    {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text)},
                    {"GarmetraAmalHarakaType", 2},
                    {"Currma", TempAltahmelQema},
                    {"Currda", 0},
                    {"ma", TempAltahmelQema * OBJ.ToDec(CurrSarf.Text)},
                    {"da", 0},
                    {"DocumentWait", 1},
                    {"Note", "تحميل أمر العمل رقم: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ]  بنصيبه من تكلفة الصنع الإضافية"},
                    {"CurrID", OBJ.ToDec(CurrID.Text)},
                    {"CurrSarf", OBJ.ToDec(CurrSarf.Text)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }
                ' WithNumericDimensionFields merges the dimension values from QaidFragment into
                ' the line before OBJ.AddFieldRow inserts it; an empty string back means success
                ' and any other text is the error.
                ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(Currma, QaidFragment))
                If ERR <> "" Then
                    ' Stopping here means the second line, the order link, the reload and the
                    ' history entry are not done for this call.
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.GarmetraAmalQaid", Me, ERR)
                    Exit Sub
                End If

                ' The opposite line repeats the same amount on the Currda and da side, so both
                ' sides of the entry are equal, e.g. 500 Currma against 500 Currda and 1875 ma
                ' against 1875 da at rate 3.75.
                Dim Currda As New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                    {"TreeID", TempTreeID_Currma},
                    {"TreeCostID", TempTreeCostID},
                    {"Currma", 0},
                    {"Currda", TempAltahmelQema},
                    {"ma", 0},
                    {"da", TempAltahmelQema * OBJ.ToDec(CurrSarf.Text)},
                    {"DocumentWait", 1},
                    {"Note", "تحميل أمر العمل رقم: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ]  بنصيبه من تكلفة الصنع الإضافية"},
                    {"CurrID", OBJ.ToDec(CurrID.Text)},
                    {"CurrSarf", OBJ.ToDec(CurrSarf.Text)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }
                ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(Currda, QaidFragment))
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.GarmetraAmalQaid", Me, ERR)
                    Exit Sub
                End If

                ' Stores this entry's QaidID on the order in QaidID_GarmetraAmalCost, only after both
                ' lines were written.
                Dim Tempsql As String
                ' ======================================================= UPDATE GarmetraAmal TAHMELCOST
                Tempsql = "UPDATE TblGarmetraAmal SET QaidID_GarmetraAmalCost=" & OBJ.ToDec(QaidID.Text)
                Tempsql = Tempsql & " WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)
                ' OBJ.SqlCommand reports failure the same way as AddFieldRow, by returning
                ' non-empty text.
                ERR = OBJ.SqlCommand(Tempsql)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.GarmetraAmalQaid", Me, ERR)
                    Exit Sub
                End If
                ' The reload by IDNumber comes after every write of this kind, so the form shows
                ' the new lines; history, BtnQaidDon_Click and the success message follow only
                ' when no step failed.
                QaidQuickReloadPersistedNow(OBJ.ToDec(IDNumber.Text))

                ' Now() is turned into text by the current culture's date format when joined into
                ' the history note.
                Dim Temp As String = "إنشاء قيد تحميل أمر العمل رقم: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ]  بنصيبه من تكلفة الصنع الإضافية  عند الساعة:  " & Now() & "  "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), "إنشاء قيد", Temp)

                ' BtnQaidDon_Click is invoked directly with Nothing for both sender and event
                ' args, so that handler must not depend on either.
                BtnQaidDon_Click(Nothing, Nothing)
                XtraMessageBox.Show("تم إنشاء قيد تحميل تكلفة الصنع الإضافية بنجاح ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        ElseIf TempGarmetraAmalQaidType = "CloseGarmetraAmal" Then
            Dim TempTreeID_Currda As Object
            TempTreeID_Currda = OBJ.ToDec(TreeDr("TreeID_TahtAltashgelCost"))
            ' Here the Currma side uses TempTreeID, a value not set in this method, and the Currda
            ' side uses TreeID_TahtAltashgelCost; either being zero stops before SaveQaidID.
            If (TempTreeID_Currda = 0) Or (TempTreeID = 0) Then
                XtraMessageBox.Show("لم يتم حفظ القيد خطـأ في جلـب بيانات حسابات مراقبة التكلفة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' TempGarmetraAmalCost is the amount for both lines of the close entry; zero stops
            ' with a warning.
            If TempGarmetraAmalCost = 0 Then
                XtraMessageBox.Show("لم يتم حفظ القيد, الرجاء التأكد من قيمة تكلفة أمر العمل", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If SaveQaidID(TempGarmetraAmalQaidType) = True Then
                ' TreeID_TahtAltashgelCost now sits on the Currda side, the reverse of the
                ' TahmelCost entry where it takes the Currma side, e.g. a cost of 2000 at rate 1
                ' gives ma 2000 here and da 2000 on the next line.
                Dim Currma As New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                    {"TreeID", TempTreeID},
                    {"TreeCostID", TempTreeCostID},
                    {"Currma", TempGarmetraAmalCost},
                    {"Currda", 0},
                    {"ma", TempGarmetraAmalCost * OBJ.ToDec(CurrSarf.Text)},
                    {"da", 0},
                    {"DocumentWait", 1},
                    {"Note", "إنجـاز وتسليم أمر العمل رقم: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ]"},
                    {"CurrID", OBJ.ToDec(CurrID.Text)},
                    {"CurrSarf", OBJ.ToDec(CurrSarf.Text)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }
                ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(Currma, QaidFragment))
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.GarmetraAmalQaid", Me, ERR)
                    Exit Sub
                End If

                ' Here the TahtAltashgelCost line is the one that carries GarmetraAmalID, with no
                ' GarmetraAmalHarakaType.
                Dim Currda As New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                    {"TreeID", TempTreeID_Currda},
                    {"TreeCostID", TempTreeCostID},
                    {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text)},
                    {"Currma", 0},
                    {"Currda", TempGarmetraAmalCost},
                    {"ma", 0},
                    {"da", TempGarmetraAmalCost * OBJ.ToDec(CurrSarf.Text)},
                    {"DocumentWait", 1},
                    {"Note", "إنجـاز وتسليم أمر العمل رقم: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ]"},
                    {"CurrID", OBJ.ToDec(CurrID.Text)},
                    {"CurrSarf", OBJ.ToDec(CurrSarf.Text)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }
                ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(Currda, QaidFragment))
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.GarmetraAmalQaid", Me, ERR)
                    Exit Sub
                End If
                ' ======================================================= UPDATE GarmetraAmal CloseGarmetraAmal
                Dim Tempsql As String
                ' The close entry is linked through QaidID_GarmetraAmalClose, kept apart from the
                ' cost-loading link.
                Tempsql = "UPDATE TblGarmetraAmal SET QaidID_GarmetraAmalClose=" & OBJ.ToDec(QaidID.Text)
                Tempsql = Tempsql & " WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)
                ' The link is written only after both lines succeeded, so an order gets
                ' QaidID_GarmetraAmalClose only when the close entry's lines were all accepted.
                ERR = OBJ.SqlCommand(Tempsql)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.GarmetraAmalQaid", Me, ERR)
                    Exit Sub
                End If
                ' As with TahmelCost, the reload follows the last write so the form reflects both
                ' lines and the link.
                QaidQuickReloadPersistedNow(OBJ.ToDec(IDNumber.Text))

                Dim Temp As String = "إنشاء قيد إنجـاز وتسليم أمر العمل: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ]  عند الساعة:  " & Now() & "  "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), "إنشاء قيد", Temp)

                BtnQaidDon_Click(Nothing, Nothing)
                XtraMessageBox.Show("تم إنشاء قيد إنجـاز وتسليم أمر العمل بنجاح ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        ElseIf TempGarmetraAmalQaidType = "AmalTahmelCost" Then
            '============================================== تكلفة تحميل الاعمال 
            Dim TempTreeID_Currda As Object
            TempTreeID_Currda = OBJ.ToDec(TreeDr("TreeID_TahtAltashgelCost"))
            ' Only the TahtAltashgelCost account is checked here; the credit accounts come from
            ' TblGarmetraAmalAndTree.
            If TempTreeID_Currda = 0 Then
                XtraMessageBox.Show("لم يتم حفظ القيد خطـأ في جلـب بيانات حسابات مراقبة التكلفة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' TempAmalTahmelQema is the amount of the single Currma line; a zero value stops with
            ' a warning before the credit rows are read.
            If TempAmalTahmelQema = 0 Then
                XtraMessageBox.Show("لم يتم حفظ القيد, الرجاء التأكد من قيمة تكلفة العمل", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim sql As String
            Dim Dt As DataTable
            ' The rows are read before SaveQaidID, so an order with no rows, or a read that gives
            ' Nothing, stops with the error message and SaveQaidID is never reached.
            sql = "SELECT * FROM TblGarmetraAmalAndTree" &
                       " WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)
            Dt = OBJ.GetDataTable(sql)
            If IsNothing(Dt) OrElse Dt.Rows.Count = 0 Then
                XtraMessageBox.Show("لم يتم إنشاء قيد تحميل تكلفة العمل, لعدم وجود الحسابات الدائنة ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            '============================================== مدين التكلفة المقدره للعمليات المكتملة
            If SaveQaidID(TempGarmetraAmalQaidType) = True Then
                ' The one Currma line takes the whole TempAmalTahmelQema while the Currda side is
                ' split across the rows read above; the entry balances only when their AmalQema
                ' values add up to it, e.g. rows of 300 and 200 against 500.
                Dim Currma As New Dictionary(Of String, Object) From {
                    {"QaidID", QaidID.Text},
                    {"DocumentType", DocumentType_Sheet},
                    {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                    {"TreeID", TempTreeID_Currda},
                    {"TreeCostID", TempTreeCostID},
                    {"GarmetraAmalID", OBJ.ToDec(GarmetraAmalID.Text)},
                    {"GarmetraAmalHarakaType", 1},
                    {"Currma", TempAmalTahmelQema},
                    {"Currda", 0},
                    {"ma", TempAmalTahmelQema * OBJ.ToDec(CurrSarf.Text)},
                    {"da", 0},
                    {"DocumentWait", 1},
                    {"Note", "تحميل أمر العمل رقم: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ]  بنصيبه من تكلفة العمل"},
                    {"CurrID", OBJ.ToDec(CurrID.Text)},
                    {"CurrSarf", OBJ.ToDec(CurrSarf.Text)},
                    {"Del", OBJ.ToDec(Del.Text)}
                }
                ERR = OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(Currma, QaidFragment))
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.GarmetraAmalQaid", Me, ERR)
                    Exit Sub
                End If
                '============================================== مدين الحسابات الدائنه
                For I As Integer = 0 To Dt.Rows.Count - 1
                    ' Each row of TblGarmetraAmalAndTree gives one Currda line, with AmalTreeID as
                    ' its account, AmalQema as its amount and AmalNote as its note; every line
                    ' still shares QaidID, rate and TreeCostID with the Currma line.
                    Dim TempAmalTreeID = OBJ.ToDec(Dt.Rows(I).Item("AmalTreeID"))
                    Dim TempCurrda = OBJ.ToDec(Dt.Rows(I).Item("AmalQema"))
                    ' TempNote is typed Object because Item returns Object, so it may hold DBNull
                    ' until the check below replaces it.
                    Dim TempNote = Dt.Rows(I).Item("AmalNote")
                    ' DBNull.ToString gives an empty string, so a null note also falls back to the
                    ' default. That default uses GarmetraAmalName.Text, not the id.
                    If TempNote.ToString.Trim = "" Then
                        TempNote = "تحميل تكلفة العمل لـ أمر العمل رقم: [ " & GarmetraAmalName.Text & " ]  "
                    End If
                    Dim Currda As New Dictionary(Of String, Object) From {
                        {"QaidID", QaidID.Text},
                        {"DocumentType", DocumentType_Sheet},
                        {"DocumentID", OBJ.ToDec(QaidMalyID.Text)},
                        {"TreeID", TempAmalTreeID},
                        {"TreeCostID", TempTreeCostID},
                        {"Currma", 0},
                        {"Currda", TempCurrda},
                        {"ma", 0},
                        {"da", TempCurrda * OBJ.ToDec(CurrSarf.Text)},
                        {"DocumentWait", 1},
                        {"Note", TempNote},
                        {"CurrID", OBJ.ToDec(CurrID.Text)},
                        {"CurrSarf", OBJ.ToDec(CurrSarf.Text)},
                        {"Del", OBJ.ToDec(Del.Text)}
                    }
                    ' Errors are appended with &= instead of being checked per row, so every row
                    ' is attempted and the texts of all failed rows reach the single check after
                    ' the loop; ERR is empty here because the Currma line's check above passed.
                    ERR &= OBJ.AddFieldRow("TblQaid", SilaDataAccess.WithNumericDimensionFields(Currda, QaidFragment))
                Next
                If ERR.Trim <> "" Then
                    ' A failure in any row stops before the reload and history, though every row
                    ' had already been passed to AddFieldRow by then.
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmQaidMaly.GarmetraAmalQaid", Me, ERR)
                    Exit Sub
                End If
                ' This kind sets no link column on TblGarmetraAmal.
                QaidQuickReloadPersistedNow(OBJ.ToDec(IDNumber.Text))

                ' Unlike the default line note, which names the order by GarmetraAmalName.Text,
                ' the history text names it by GarmetraAmalID.
                Dim Temp As String = "إنشاء قيد تحميل تكلفة العمل لـ أمر العمل رقم : [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ]  عند الساعة:  " & Now() & "  "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), "إنشاء قيد", Temp)

                BtnQaidDon_Click(Nothing, Nothing)
                XtraMessageBox.Show("تم إنشاء قيد تحميل تكلفة العمل بنجاح ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
    End Sub
#End Region

End Class
