' Maintains doctor records in TblDoctor. Each new doctor also gets an account in the TblTree
' account tree, placed under the parent taken from TreeDr("TreeID_HospitalDoctor"), and can
' optionally get a login built through OBJ.SavePermissionUserNative. BtnNew_Click clears the form
' and reloads the grid. The search dialog or a grid double-click fills the controls from one
' record. BtnSave_Click then inserts when DocNo is 0 and updates otherwise, and BtnDelete_Click
' marks the doctor deleted and hides its account. The Ch_price and Ch_price_exam check boxes
' switch between a price category and a price list, and that choice decides which dialog
' btn_add_nisba opens.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSplashScreen
Imports System.Globalization
Imports DevExpress.Data.Helpers

''' <summary>
''' Doctor card form. The DocNo control holds the loaded record's number, and a value of 0 or blank
''' means a new record.
''' </summary>
Public Class FrmDoctor
    Public Property Frm_load As Long = 0
    Dim SkipEvent As Object = False
    ''' <summary>
    ''' Lookup source for the ContCode editor. It is rebuilt on each call to fillCounturyCodes.
    ''' </summary>
    Dim countriesTable As New DataTable()
    ''' <summary>
    ''' Builds the country/dialing-code table and binds it to ContCode. DisplayMember and
    ''' ValueMember are both DialingCode, so the editor stores only the code string and never the
    ''' country. Codes shared by several rows, such as "+1" for Canada and the United States or "+7"
    ''' for Kazakhstan and Russia, therefore give the same stored value. The Dominican Republic row
    ''' keeps three codes in one comma-separated string.
    ''' </summary>
    Sub fillCounturyCodes()
        countriesTable = New DataTable()
        countriesTable.Columns.Add("Country", GetType(String))
        countriesTable.Columns.Add("DialingCode", GetType(String))

        ' Add some sample countries with their dialing codes
        countriesTable.Rows.Add("Afghanistan", "+93")
        countriesTable.Rows.Add("Albania", "+355")
        countriesTable.Rows.Add("Algeria", "+213")
        countriesTable.Rows.Add("Andorra", "+376")
        countriesTable.Rows.Add("Angola", "+244")
        countriesTable.Rows.Add("Antigua and Barbuda", "+1-268")
        countriesTable.Rows.Add("Argentina", "+54")
        countriesTable.Rows.Add("Armenia", "+374")
        countriesTable.Rows.Add("Australia", "+61")
        countriesTable.Rows.Add("Austria", "+43")
        countriesTable.Rows.Add("Azerbaijan", "+994")
        countriesTable.Rows.Add("Bahamas", "+1-242")
        countriesTable.Rows.Add("Bahrain", "+973")
        countriesTable.Rows.Add("Bangladesh", "+880")
        countriesTable.Rows.Add("Barbados", "+1-246")
        countriesTable.Rows.Add("Belarus", "+375")
        countriesTable.Rows.Add("Belgium", "+32")
        countriesTable.Rows.Add("Belize", "+501")
        countriesTable.Rows.Add("Benin", "+229")
        countriesTable.Rows.Add("Bhutan", "+975")
        countriesTable.Rows.Add("Bolivia", "+591")
        countriesTable.Rows.Add("Bosnia and Herzegovina", "+387")
        countriesTable.Rows.Add("Botswana", "+267")
        countriesTable.Rows.Add("Brazil", "+55")
        countriesTable.Rows.Add("Brunei", "+673")
        countriesTable.Rows.Add("Bulgaria", "+359")
        countriesTable.Rows.Add("Burkina Faso", "+226")
        countriesTable.Rows.Add("Burundi", "+257")
        countriesTable.Rows.Add("Côte d'Ivoire", "+225")
        countriesTable.Rows.Add("Cabo Verde", "+238")
        countriesTable.Rows.Add("Cambodia", "+855")
        countriesTable.Rows.Add("Cameroon", "+237")
        countriesTable.Rows.Add("Canada", "+1")
        countriesTable.Rows.Add("Central African Republic", "+236")
        countriesTable.Rows.Add("Chad", "+235")
        countriesTable.Rows.Add("Chile", "+56")
        countriesTable.Rows.Add("China", "+86")
        countriesTable.Rows.Add("Colombia", "+57")
        countriesTable.Rows.Add("Comoros", "+269")
        countriesTable.Rows.Add("Congo (Congo-Brazzaville)", "+242")
        countriesTable.Rows.Add("Costa Rica", "+506")
        countriesTable.Rows.Add("Croatia", "+385")
        countriesTable.Rows.Add("Cuba", "+53")
        countriesTable.Rows.Add("Cyprus", "+357")
        countriesTable.Rows.Add("Czech Republic", "+420")
        countriesTable.Rows.Add("Democratic Republic of the Congo", "+243")
        countriesTable.Rows.Add("Denmark", "+45")
        countriesTable.Rows.Add("Djibouti", "+253")
        countriesTable.Rows.Add("Dominica", "+1-767")
        countriesTable.Rows.Add("Dominican Republic", "+1-809, +1-829, +1-849")
        countriesTable.Rows.Add("Ecuador", "+593")
        countriesTable.Rows.Add("Egypt", "+20")
        countriesTable.Rows.Add("El Salvador", "+503")
        countriesTable.Rows.Add("Equatorial Guinea", "+240")
        countriesTable.Rows.Add("Eritrea", "+291")
        countriesTable.Rows.Add("Estonia", "+372")
        countriesTable.Rows.Add("Eswatini (fmr. Swaziland)", "+268")
        countriesTable.Rows.Add("Ethiopia", "+251")
        countriesTable.Rows.Add("Fiji", "+679")
        countriesTable.Rows.Add("Finland", "+358")
        countriesTable.Rows.Add("France", "+33")
        countriesTable.Rows.Add("Gabon", "+241")
        countriesTable.Rows.Add("Gambia", "+220")
        countriesTable.Rows.Add("Georgia", "+995")
        countriesTable.Rows.Add("Germany", "+49")
        countriesTable.Rows.Add("Ghana", "+233")
        countriesTable.Rows.Add("Greece", "+30")
        countriesTable.Rows.Add("Grenada", "+1-473")
        countriesTable.Rows.Add("Guatemala", "+502")
        countriesTable.Rows.Add("Guinea", "+224")
        countriesTable.Rows.Add("Guinea-Bissau", "+245")
        countriesTable.Rows.Add("Guyana", "+592")
        countriesTable.Rows.Add("Haiti", "+509")
        countriesTable.Rows.Add("Holy See", "+379")
        countriesTable.Rows.Add("Honduras", "+504")
        countriesTable.Rows.Add("Hungary", "+36")
        countriesTable.Rows.Add("Iceland", "+354")
        countriesTable.Rows.Add("India", "+91")
        countriesTable.Rows.Add("Indonesia", "+62")
        countriesTable.Rows.Add("Iran", "+98")
        countriesTable.Rows.Add("Iraq", "+964")
        countriesTable.Rows.Add("Ireland", "+353")
        countriesTable.Rows.Add("Israel", "+972")
        countriesTable.Rows.Add("Italy", "+39")
        countriesTable.Rows.Add("Jamaica", "+1-876")
        countriesTable.Rows.Add("Japan", "+81")
        countriesTable.Rows.Add("Jordan", "+962")
        countriesTable.Rows.Add("Kazakhstan", "+7")
        countriesTable.Rows.Add("Kenya", "+254")
        countriesTable.Rows.Add("Kiribati", "+686")
        countriesTable.Rows.Add("Kuwait", "+965")
        countriesTable.Rows.Add("Kyrgyzstan", "+996")
        countriesTable.Rows.Add("Laos", "+856")
        countriesTable.Rows.Add("Latvia", "+371")
        countriesTable.Rows.Add("Lebanon", "+961")
        countriesTable.Rows.Add("Lesotho", "+266")
        countriesTable.Rows.Add("Liberia", "+231")
        countriesTable.Rows.Add("Libya", "+218")
        countriesTable.Rows.Add("Liechtenstein", "+423")
        countriesTable.Rows.Add("Lithuania", "+370")
        countriesTable.Rows.Add("Luxembourg", "+352")
        countriesTable.Rows.Add("Madagascar", "+261")
        countriesTable.Rows.Add("Malawi", "+265")
        countriesTable.Rows.Add("Malaysia", "+60")
        countriesTable.Rows.Add("Maldives", "+960")
        countriesTable.Rows.Add("Mali", "+223")
        countriesTable.Rows.Add("Malta", "+356")
        countriesTable.Rows.Add("Marshall Islands", "+692")
        countriesTable.Rows.Add("Mauritania", "+222")
        countriesTable.Rows.Add("Mauritius", "+230")
        countriesTable.Rows.Add("Mexico", "+52")
        countriesTable.Rows.Add("Micronesia", "+691")
        countriesTable.Rows.Add("Moldova", "+373")
        countriesTable.Rows.Add("Monaco", "+377")
        countriesTable.Rows.Add("Mongolia", "+976")
        countriesTable.Rows.Add("Montenegro", "+382")
        countriesTable.Rows.Add("Morocco", "+212")
        countriesTable.Rows.Add("Mozambique", "+258")
        countriesTable.Rows.Add("Myanmar (formerly Burma)", "+95")
        countriesTable.Rows.Add("Namibia", "+264")
        countriesTable.Rows.Add("Nauru", "+674")
        countriesTable.Rows.Add("Nepal", "+977")
        countriesTable.Rows.Add("Netherlands", "+31")
        countriesTable.Rows.Add("New Zealand", "+64")
        countriesTable.Rows.Add("Nicaragua", "+505")
        countriesTable.Rows.Add("Niger", "+227")
        countriesTable.Rows.Add("Nigeria", "+234")
        countriesTable.Rows.Add("North Korea", "+850")
        countriesTable.Rows.Add("North Macedonia", "+389")
        countriesTable.Rows.Add("Norway", "+47")
        countriesTable.Rows.Add("Oman", "+968")
        countriesTable.Rows.Add("Pakistan", "+92")
        countriesTable.Rows.Add("Palau", "+680")
        countriesTable.Rows.Add("Palestine State", "+970")
        countriesTable.Rows.Add("Panama", "+507")
        countriesTable.Rows.Add("Papua New Guinea", "+675")
        countriesTable.Rows.Add("Paraguay", "+595")
        countriesTable.Rows.Add("Peru", "+51")
        countriesTable.Rows.Add("Philippines", "+63")
        countriesTable.Rows.Add("Poland", "+48")
        countriesTable.Rows.Add("Portugal", "+351")
        countriesTable.Rows.Add("Qatar", "+974")
        countriesTable.Rows.Add("Romania", "+40")
        countriesTable.Rows.Add("Russia", "+7")
        countriesTable.Rows.Add("Rwanda", "+250")
        countriesTable.Rows.Add("Saint Kitts and Nevis", "+1-869")
        countriesTable.Rows.Add("Saint Lucia", "+1-758")
        countriesTable.Rows.Add("Saint Vincent and the Grenadines", "+1-784")
        countriesTable.Rows.Add("Samoa", "+685")
        countriesTable.Rows.Add("San Marino", "+378")
        countriesTable.Rows.Add("Sao Tome and Principe", "+239")
        countriesTable.Rows.Add("Saudi Arabia", "+966")
        countriesTable.Rows.Add("Senegal", "+221")
        countriesTable.Rows.Add("Serbia", "+381")
        countriesTable.Rows.Add("Seychelles", "+248")
        countriesTable.Rows.Add("Sierra Leone", "+232")
        countriesTable.Rows.Add("Singapore", "+65")
        countriesTable.Rows.Add("Slovakia", "+421")
        countriesTable.Rows.Add("Slovenia", "+386")
        countriesTable.Rows.Add("Solomon Islands", "+677")
        countriesTable.Rows.Add("Somalia", "+252")
        countriesTable.Rows.Add("South Africa", "+27")
        countriesTable.Rows.Add("South Korea", "+82")
        countriesTable.Rows.Add("South Sudan", "+211")
        countriesTable.Rows.Add("Spain", "+34")
        countriesTable.Rows.Add("Sri Lanka", "+94")
        countriesTable.Rows.Add("Sudan", "+249")
        countriesTable.Rows.Add("Suriname", "+597")
        countriesTable.Rows.Add("Sweden", "+46")
        countriesTable.Rows.Add("Switzerland", "+41")
        countriesTable.Rows.Add("Syria", "+963")
        countriesTable.Rows.Add("Tajikistan", "+992")
        countriesTable.Rows.Add("Tanzania", "+255")
        countriesTable.Rows.Add("Thailand", "+66")
        countriesTable.Rows.Add("Timor-Leste", "+670")
        countriesTable.Rows.Add("Togo", "+228")
        countriesTable.Rows.Add("Tonga", "+676")
        countriesTable.Rows.Add("Trinidad and Tobago", "+1-868")
        countriesTable.Rows.Add("Tunisia", "+216")
        countriesTable.Rows.Add("Turkey", "+90")
        countriesTable.Rows.Add("Turkmenistan", "+993")
        countriesTable.Rows.Add("Tuvalu", "+688")
        countriesTable.Rows.Add("Uganda", "+256")
        countriesTable.Rows.Add("Ukraine", "+380")
        countriesTable.Rows.Add("United Arab Emirates", "+971")
        countriesTable.Rows.Add("United Kingdom", "+44")
        countriesTable.Rows.Add("United States of America", "+1")
        countriesTable.Rows.Add("Uruguay", "+598")
        countriesTable.Rows.Add("Uzbekistan", "+998")
        countriesTable.Rows.Add("Vanuatu", "+678")
        countriesTable.Rows.Add("Venezuela", "+58")
        countriesTable.Rows.Add("Vietnam", "+84")
        countriesTable.Rows.Add("Yemen", "+967")
        countriesTable.Rows.Add("Zambia", "+260")
        countriesTable.Rows.Add("Zimbabwe", "+263")

        ' Binding happens after all rows are added, so the lookup sees the complete list at once.
        ContCode.Properties.DataSource = countriesTable
        ContCode.Properties.DisplayMember = "DialingCode"
        ContCode.Properties.ValueMember = "DialingCode"

        ' Set default selection (optional)
        ContCode.EditValue = "+218"
        ContCode.Text = "+218"
    End Sub
    ''' <summary>
    ''' Order matters: BtnNew_Click clears the controls and fills the grid first, and only then is
    ''' ContCode bound and given its default.
    ''' </summary>
    Private Sub FrmDoctor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BtnNew_Click(Nothing, Nothing)
        fillCounturyCodes()
    End Sub

    ''' <summary>
    ''' Validates the name and specialty, then either inserts a new doctor along with its account
    ''' and optional user, or updates an existing one. Both paths end by calling BtnNew_Click to
    ''' reset the form.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If DocName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء إدخـال اسـم الـطـبـيـب أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        ElseIf takhasos.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء التـأكـد مـن إدخـال كـافة الـبـيـانات", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            ' OrElse short-circuits, so the warning appears only when both PriceNo and PriceExamNo
            ' are 0. It says that a doctor with neither a price category nor a price list will not
            ' appear on service invoices. Saving continues on any answer other than No, and No is
            ' the default button.
            If Not OBJ.ToDec(PriceNo.Text) = 0 OrElse Not OBJ.ToDec(PriceExamNo.Text) = 0 OrElse _
                      XtraMessageBox.Show("الطبيب بلا فئة سعرية ولا قائمة أسعار، لذلك لن يظهر في فاتورة الخدمة حتى تحدد أحدهما من هذه البطاقة." & vbCrLf & _
                                          "هل تريد الحفظ الآن على أي حال؟", "تنبيــه", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.No Then


                ' Blank percentage fields are filled with "0 %" before saving, so the stored text
                ' always has the same form that doc_nisba_TextChanged produces.
                If doc_nisba.Text.Trim() = "" Then
                    doc_nisba.Text = "0 %"
                End If

                If doc_call_nisba.Text.Trim() = "" Then
                    doc_call_nisba.Text = "0 %"
                End If

                If call_nisba.Text.Trim() = "" Then
                    call_nisba.Text = "0 %"
                End If

                ' A DocNo of 0 selects the insert path. The parent account is checked before
                ' anything is written, so a missing parent stops the save with no doctor row
                ' created.
                If OBJ.ToDec(DocNo.Text) = 0 Then

                    Dim TreeDt As DataTable = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeDr("TreeID_HospitalDoctor")))
                    If IsNothing(TreeDt) OrElse TreeDt.Rows.Count = 0 Then
                        XtraMessageBox.Show("لا يـمـكن إنشاء حسـاب للطبيب لأن حسـاب الأطباء غير محدد في شجرة الحسابات", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    Dim ParentDr As DataRow = TreeDt.Rows(0)

                    ' The doctor row is built from the form's controls, and an empty ERR string
                    ' means success.
                    ERR = OBJ.AddNewRowByTableName("TblDoctor", Me)
                    If ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmDoctor.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
                    Else
                        ' The highest DocNo is taken as the new record's number and written back
                        ' to the form. The later TblDoctor update and the user link both use it.
                        Dim Dr_ID As Double = OBJ.GetMaxID("TblDoctor", "DocNo")
                        DocNo.Text = Dr_ID

                        If XtraMessageBox.Show("هل تريد إضـافة اسم مستخدم لهذا الطبيب ؟", "تأكيد الحـفـظ", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                            ' Runs only when the user answers Yes. CreateDoctorUser returns text
                            ' on every path, including success, where the text carries the initial
                            ' password, so the message box is always shown.
                            Dim userWarning As String = CreateDoctorUser(DocName.Text.Trim(), CLng(OBJ.ToDec(DocNo.Text)))
                            If userWarning <> "" Then
                                XtraMessageBox.Show(Me, userWarning, "مستخدم الطبيب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            End If
                        End If

                        'part2 create a new account for the doctor

                        Dim ParentTreeId = ParentDr("TreeID")
                        ' The parent's TreeNum and TreeLevel are the base for the new account's
                        ' number and depth.
                        Dim TreeNum = ParentDr("TreeNum")
                        Dim TreeLevel = ParentDr("TreeLevel")

                        Dim Tnum = 0
                        Dim TreeType = ParentDr("TreeType")
                        Dim newTreeNum = ""
                        Dim TreeName = DocName.Text.Trim()
                        Dim MelsavelFirstMa As Double = 0
                        Dim MelsavelFirstDa As Double = 0
                        Dim TreeNote = ""
                        ' This local ContCode is an empty string and hides the form's ContCode
                        ' editor inside this block, so the new account row is saved with an empty
                        ' ContCode and MobileNo.
                        Dim ContCode = ""
                        Dim MobileNo = ""
                        Dim TreeAddress = ""
                        Dim TreeDetails = ""
                        Dim TreeGroup = ""
                        Dim TreeCostID = 0

                        ' LastChild is the parent's current child count plus one. FindLastTnum is
                        ' the highest existing child number, compared numerically through a CAST
                        ' to bigint.
                        Dim LastChild = OBJ.ToDec(OBJ.GetValue("SELECT COUNT(TreeNum) AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(ParentTreeId), "TreeNum")) + 1
                        Dim FindLastTnum = OBJ.GetValue("SELECT TOP(1) TreeNum AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(ParentTreeId) & " ORDER BY CAST(TreeNum AS bigint) DESC ", "TreeNum")
                        ' A parent id of 0 means a top-level account: the number is simply the
                        ' next count (for example 4 when three exist) and the level is 0.
                        If OBJ.ToDec(ParentTreeId) = 0 Then
                            ParentTreeId = 0
                            TreeNum = ""
                            newTreeNum = ""
                            TreeLevel = 0
                            Tnum = 0
                            newTreeNum = LastChild
                            FindLastTnum = LastChild
                        ElseIf OBJ.ToDec(ParentTreeId) <> 0 Then
                            ' For a real parent the new level is the parent's level plus one.
                            Tnum = OBJ.ToDec(TreeLevel) + 1
                            ' First child case. With parent TreeNum "12" and no children,
                            ' LastChild is 1, so newTreeNum becomes "12" & "00" & 1 = "12001".
                            If FindLastTnum.Trim() = "" Then
                                newTreeNum = TreeNum & "00" & LastChild
                                FindLastTnum = TreeNum & "-" & LastChild
                            Else
                                ' Strips the parent's number from the highest child number so that
                                ' only the suffix goes to GetNextSerial; only the leading
                                ' TreeNum is removed.
                                Dim TreeLastNum = If(FindLastTnum.ToString().StartsWith(TreeNum.ToString()), FindLastTnum.ToString().Substring(TreeNum.ToString().Length), FindLastTnum.ToString())
                                ' When the highest child number equals the parent's number, the
                                ' suffix is empty, so the parent's number is passed on instead.
                                If TreeLastNum = "" Then
                                    TreeLastNum = TreeNum
                                End If
                                ' The next number is the parent's number followed by whatever
                                ' GetNextSerial returns for the old suffix. FindLastTnum ends up
                                ' as a display form with "-" inserted after the parent's number;
                                ' it is not used again below.
                                newTreeNum = TreeNum & GetNextSerial(TreeLastNum)
                                FindLastTnum = newTreeNum
                                FindLastTnum = newTreeNum.Replace(TreeNum, TreeNum & "-")
                            End If
                        End If

                        ' A number that does not convert to a non-zero decimal cancels the account
                        ' insert and adds a message to ERR.
                        If OBJ.ToDec(newTreeNum) <> 0 Then
                            ERR = ""
                            Dim TreeValues As IEnumerable(Of KeyValuePair(Of String, Object)) = New Dictionary(Of String, Object) From {
                                {"TreeParentID", ParentTreeId},
                                {"TreeLevel", Tnum},
                                {"TreeNum", newTreeNum},
                                {"TreeName", TreeName},
                                {"TreeType", TreeType},
                                {"MelsavelFirstMa", MelsavelFirstMa},
                                {"MelsavelFirstDa", MelsavelFirstDa},
                                {"TreeNote", TreeNote},
                                {"ContCode", ContCode},
                                {"MobileNo", MobileNo},
                                {"TreeAddress", TreeAddress},
                                {"TreeDetails", TreeDetails},
                                {"HideTree", 0},
                                {"TreeCurrID", SysCurrID},
                                {"TreeCostID", TreeCostID},
                                {"TreeGroup", TreeGroup},
                                {"SaveUser", User},
                                {"SaveDate", Format(Now, "yyyy-MM-dd")},
                                {"SaveTime", Format(Now, "HH:mm:ss")}
                                }
                            ' ERR begins as "" and gets vbCrLf plus the result of AddFieldRow, so
                            ' after Trim it is non-blank only when AddFieldRow returned error
                            ' text.
                            ERR += vbCrLf & OBJ.AddFieldRow("TblTree", TreeValues)
                            If ERR.Trim() <> "" Then
                                ERR += "لم يتم حفظ السجل"
                            End If
                        Else
                            ERR += "تم إلغاء حفظ السجل, رقم حـسـاب غير صالح"
                        End If
                        If ERR.Trim() <> "" Then
                            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ بعض السجلات" & vbCrLf & ERR.Trim(), "FrmDoctor.BtnSave_Click", Me, MessageBoxIcon.Hand)
                        Else
                            ' The new account's id is taken as the highest TreeID under the same
                            ' parent, then linked to the doctor row. Del=0 is set in the same
                            ' statement.
                            Dim Doc_TreeID = OBJ.GetMaxID("TblTree", "TreeID", " WHERE TreeParentID=" & OBJ.ToDec(ParentTreeId))
                            Dim cDr As String = "UPDATE TblDoctor SET TreeID=" & Doc_TreeID & ", SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE DocNo=" & Dr_ID
                            OBJ.SqlCommand(cDr)

                            SetUserHistory(0, CLng(OBJ.ToDec(DocNo.Text)), "إضافة طبيب", "إضافة طبيب [ " & OBJ.ToDec(DocNo.Text) & " - " & DocName.Text.Trim & " ]  عند الساعة: " & Now & " ")
                            XtraMessageBox.Show("تم حفظ الحسابات  بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If

                Else

                    ' Update path: nothing is written unless the user confirms, and No is the
                    ' default button.
                    If XtraMessageBox.Show("هل تريد تأكـيـد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Exit Sub
                    End If

                    ' The user row linked by DocNo is renamed to match the doctor. Its result in
                    ' ERR is replaced by the next call, so only the TblDoctor update decides
                    ' whether the error dialog appears.
                    ERR = OBJ.UpdateFieldRow("TblUser", "DocNo", OBJ.ToDec(DocNo.Text), New Dictionary(Of String, Object) From {
                            {"UserName", DocName.Text.Trim},
                            {"KhazenaID", 0},
                            {"IsDoctor", 1}
                            })
                    ERR = OBJ.UpdateRowByTableName("TblDoctor", "DocNo", OBJ.ToDec(DocNo.Text), Me)
                    If ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmDoctor.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
                    Else

                        ' The edit stamp is written in a separate statement after the
                        ' control-driven update.
                        Dim cDr As String = "UPDATE TblDoctor SET EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE DocNo=" & OBJ.ToDec(DocNo.Text)
                        OBJ.SqlCommand(cDr)

                        SetUserHistory(0, CLng(OBJ.ToDec(DocNo.Text)), "تعديل طبيب", "تعديل طبيب [ " & OBJ.ToDec(DocNo.Text) & " - " & DocName.Text.Trim & " ]  عند الساعة: " & Now & " ")

                    End If

                    ' The account's name, mobile number and country code are updated from the
                    ' form, with single quotes doubled for the SQL literal. This statement runs
                    ' whether or not the doctor update reported an error. TreeID.Text is filled
                    ' only by GridView_DoubleClick or the search load.
                    Dim TreeUpdate As String = "UPDATE TblTree SET TreeName=N'" & DocName.Text.Trim.Replace("'", "''") & "', MobileNo=N'" & mobile1.Text.Trim.Replace("'", "''") & "', ContCode=N'" & ContCode.Text.Trim.Replace("'", "''") & "' WHERE TreeID=" & OBJ.ToDec(TreeID.Text)
                    ERR = OBJ.SqlCommand(TreeUpdate)

                    If ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmDoctor.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
                    End If

                End If

                BtnNew_Click(Nothing, Nothing)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Soft-deletes the loaded doctor. A DocNo of 0 exits silently. The name check here requires a
    ''' loaded name as well.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If OBJ.ToDec(DocNo.Text) = 0 Then Exit Sub
        If DocName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء إدخـال اسـم الـطـبـيـب أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Any non-deleted TblQaid row on the doctor's account blocks the deletion.
        If OBJ.CheckRecordExsist("SELECT * FROM TblQaid WHERE TreeID=" & OBJ.ToDec(TreeID.Text) & " AND ISNULL(Del,0)<>1") = True Then
            XtraMessageBox.Show("لا يـمـكن حـذف هـذ الـطـبـيـب لأن لـديـه حـركـة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub

        ' The doctor is flagged Del=1 with a delete stamp rather than removed. Every list query in
        ' this form filters on ISNULL(Del,0)<>1.
        Dim cDr As String = "UPDATE TblDoctor SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE DocNo=" & OBJ.ToDec(DocNo.Text)
        ERR = OBJ.SqlCommand(cDr)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmDoctor.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
        End If
        ' The account is hidden even if the doctor update above reported an error. The history
        ' entry is written only when this second statement succeeds.
        ERR = OBJ.SqlCommand("UPDATE TblTree SET HideTree=1 WHERE TreeID=" & OBJ.ToDec(TreeID.Text))
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmDoctor.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
        Else
            SetUserHistory(0, CLng(OBJ.ToDec(DocNo.Text)), "حذف طبيب", "حذف طبيب [ " & OBJ.ToDec(DocNo.Text) & " - " & DocName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        End If

        BtnNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Resets every control and reloads the grid with non-deleted doctors. Each doctor row gets its
    ''' price-category name and price-list name from correlated subqueries, each limited to one
    ''' non-deleted match.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        OBJ.ClearControls(Me, "CLEAR")
        DocName.Select()
        Dim Query As String = "SELECT *, (SELECT TOP(1) PriceName FROM TblPrice WHERE PriceNo=a.PriceNo AND ISNULL(Del,0)<>1) AS PriceName, (SELECT TOP(1) PriceExamName FROM TblPriceExamNo WHERE PriceExamNo=a.PriceExamNo AND ISNULL(Del,0)<>1) AS PriceExamName FROM TblDoctor a WHERE ISNULL(a.Del,0)<>1 ORDER BY DocNo"
        OBJ.FillDataGrid(GridControl1, Query)
        ' The default is reapplied because OBJ.ClearControls empties ContCode along with the other
        ' controls.
        ContCode.Text = "+218"
        SkipEvent = False
    End Sub

    ''' <summary>
    ''' Previews the grid as a report whose title comes from the form caption, stamped with the
    ''' current user and time, and then records the print in the history.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim Rframe As New VelratoReportFrameInfo With {
            .Title = SilaGridPrint.TitleFromCaption(Me.Text),
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        SilaGridPrint.ShowPreview(GridView1.GridControl, Rframe)

        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub


    ''' <summary>
    ''' Opens FrmSearch on non-deleted doctors, using the i/no/name column aliases that the dialog
    ''' expects. A returned number of 0 means nothing was picked, and the form is left as it was.
    ''' </summary>
    Private Sub DocName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DocName.ButtonClick
        Dim Frm As New FrmSearch
        Frm.Query = "SELECT DocNo AS i, DocNo AS no, DocName AS name FROM TblDoctor WHERE ISNULL(Del,0)<>1"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـطبـيـب"
        Frm.ShowDialog()

        If Frm.ReturnedNo <> 0 Then
            DocNo.Text = Frm.ReturnedNo
            DocName.Text = Frm.ReturnedName

            ' Unlike GridView_DoubleClick, this query reads only TblDoctor, so it does not select
            ' the account's MobileNo or ContCode.
            Dim Query As String = "SELECT *, (SELECT TOP(1) PriceName FROM TblPrice WHERE PriceNo=a.PriceNo AND ISNULL(Del,0)<>1) AS PriceName, (SELECT TOP(1) PriceExamName FROM TblPriceExamNo WHERE PriceExamNo=a.PriceExamNo AND ISNULL(Del,0)<>1) AS PriceExamName FROM TblDoctor a WHERE DocNo=" & DocNo.Text & " AND ISNULL(a.Del,0)<>1"
            OBJ.GetDataRowByQuery(Query, Me)
            ' A stored price category selects Ch_price. Otherwise the price-list mode is selected.
            If PriceNo.Text <> "" Then
                Ch_price.Checked = True
            Else
                Ch_price_exam.Checked = True
            End If
        End If
    End Sub
    Private Sub DocName_KeyDown(sender As Object, e As KeyEventArgs) Handles DocName.KeyDown
        ' VB And binds tighter than Or, so this reads (Enter with an empty name) Or Up Or Down.
        ' Enter on a typed name does nothing, while Up and Down always open the search.
        If e.KeyCode = Keys.Enter And DocName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso
           DirectCast(DocName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            DocName.Text = ""
            DocNo.Text = ""
        End If
    End Sub
    Private Sub DocName_Click(sender As Object, e As EventArgs) Handles DocName.Click
        If DirectCast(DocName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            DocName_ButtonClick(Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Specialties come from the distinct values already used by doctors. The i and no columns are
    ''' fixed at 0, so a pick is detected by a non-empty ReturnedName rather than by a number.
    ''' </summary>
    Private Sub takhasos_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles takhasos.ButtonClick
        Dim Frm As New FrmSearch
        Frm.Query = "SELECT DISTINCT i=0, no=0, Takhasos AS name FROM TblDoctor WHERE ISNULL(Del,0)<>1"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "الـتـخـصـص"
        Frm.ShowDialog()

        If Frm.ReturnedName <> "" Then
            takhasos.Text = Frm.ReturnedName
        End If
    End Sub
    Private Sub takhasos_KeyDown(sender As Object, e As KeyEventArgs) Handles takhasos.KeyDown
        If e.KeyCode = Keys.Enter And takhasos.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            takhasos_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso
           DirectCast(takhasos.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            takhasos.Text = ""
        End If
    End Sub
    Private Sub takhasos_Click(sender As Object, e As EventArgs) Handles takhasos.Click
        If DirectCast(takhasos.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            takhasos_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The editor's delete button is routed to the Delete-key path that clears the category. It is
    ''' also marked so that the Click that follows is ignored and does not reopen the search.
    ''' </summary>
    Private Sub PriceName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PriceName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            PriceName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim Frm As New FrmSearch
        Frm.Query = "SELECT PriceNo AS i, PriceNo AS no, PriceName AS name FROM TblPrice WHERE ISNULL(Del,0)<>1"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "الـفئـة السعـريـة"
        Frm.ShowDialog()

        If Frm.ReturnedNo <> 0 Then
            PriceNo.Text = Frm.ReturnedNo
            PriceName.Text = Frm.ReturnedName
        End If
    End Sub
    Private Sub PriceName_KeyDown(sender As Object, e As KeyEventArgs) Handles PriceName.KeyDown
        If e.KeyCode = Keys.Enter And PriceName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            PriceName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso
           DirectCast(PriceName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            PriceName.Text = ""
            PriceNo.Text = ""
        End If
    End Sub
    Private Sub PriceName_Click(sender As Object, e As EventArgs) Handles PriceName.Click
        ' Consumes the mark set by a delete-button press so that press does not reopen the search.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If DirectCast(PriceName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            PriceName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub price_exam_name_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PriceExamName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            price_exam_name_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim Frm As New FrmSearch
        ' Only price lists with a null ComNo are offered.
        Frm.Query = "SELECT PriceExamNo AS i, PriceExamNo AS no, PriceExamName AS name FROM TblPriceExamNo WHERE ISNULL(Del,0)<>1 AND ComNo IS NULL"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "الـقـائـمـة السعـريـة"
        Frm.ShowDialog()

        If Frm.ReturnedNo <> 0 Then
            PriceExamNo.Text = Frm.ReturnedNo
            PriceExamName.Text = Frm.ReturnedName
        End If
    End Sub
    Private Sub price_exam_name_KeyDown(sender As Object, e As KeyEventArgs) Handles PriceExamName.KeyDown
        If e.KeyCode = Keys.Enter And PriceExamName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            price_exam_name_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso
           DirectCast(PriceExamName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            PriceExamName.Text = ""
            PriceExamNo.Text = ""
        End If
    End Sub
    Private Sub price_exam_name_Click(sender As Object, e As EventArgs) Handles PriceExamName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If DirectCast(PriceExamName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            price_exam_name_ButtonClick(Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Loads the focused grid row into the form. The controls are cleared before the null check, so
    ''' double-clicking with no focused row still empties the form.
    ''' </summary>
    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            Dim focusedDocNo = GridView1.GetFocusedRowCellValue(colDocNo)
            OBJ.ClearControls(Me, "CLEAR")
            If IsNothing(focusedDocNo) Then
                Exit Sub
            End If
            ' The inner join to TblTree adds the account's mobile number and country code. A
            ' doctor with no matching TreeID row returns no data here.
            Dim Query As String = "SELECT a.DocNo, a.DocName, a.Takhasos, a.PriceNo, a.PriceExamNo, a.DocNisba, a.CallNisba, a.DocCallNisba, a.TreeID, b.MobileNo AS mobile1, b.ContCode, (SELECT TOP(1) PriceName FROM TblPrice WHERE PriceNo=a.PriceNo AND ISNULL(Del,0)<>1) AS PriceName, (SELECT TOP(1) PriceExamName FROM TblPriceExamNo WHERE PriceExamNo=a.PriceExamNo AND ISNULL(Del,0)<>1) AS PriceExamName FROM TblDoctor a JOIN TblTree b ON a.TreeID=b.TreeID WHERE DocNo=" & focusedDocNo & " AND ISNULL(a.Del,0)<>1"
            OBJ.GetDataRowByQuery(Query, Me)
            If PriceNo.Text <> "" Then
                Ch_price.Checked = True
            Else
                Ch_price_exam.Checked = True
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctor.GridView_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Shared handler that makes price category and price list exclusive. Setting the other box's
    ''' Checked raises this handler again for that box. For example, checking Ch_price sets
    ''' Ch_price_exam to False, and that nested call sets the nisba button caption. Assigning a box
    ''' the value it already has raises no event, so the nesting stops after one level.
    ''' </summary>
    Private Sub Ch_price_CheckedChanged(sender As Object, e As EventArgs) Handles Ch_price.CheckedChanged, Ch_price_exam.CheckedChanged
        Dim Check = TryCast(sender, DevExpress.XtraEditors.CheckEdit)
        If Check.Name = "Ch_price" Then
            If Not Ch_price.Checked Then
                ' Price-list mode: the category is cleared and disabled so that only a price list
                ' can be stored.
                btn_add_nisba.Text = "تـحـديـد قـوائـم أسـعـار الأطـبـاء"
                Ch_price_exam.Checked = True
                PriceName.Text = ""
                PriceNo.Text = ""
                PriceName.Enabled = False
                lbl_price.Enabled = False
                Ch_price.Checked = False
                PriceExamName.Enabled = True
                lbl_price_exam.Enabled = True
            Else
                ' Category mode: the price list is cleared and disabled.
                Ch_price.Checked = True
                PriceExamName.Text = ""
                PriceExamNo.Text = ""
                PriceExamName.Enabled = False
                lbl_price_exam.Enabled = False
                Ch_price_exam.Checked = False
                PriceName.Enabled = True
                lbl_price.Enabled = True
            End If
        ElseIf Check.Name = "Ch_price_exam" Then
            If Not Ch_price_exam.Checked Then
                btn_add_nisba.Text = "تـحـديـد نـسـبـة الـطـبـيـب / الـفـنـي حـسـب الـخـدمـة"
                Ch_price.Checked = True
                PriceExamName.Text = ""
                PriceExamNo.Text = ""
                PriceExamName.Enabled = False
                lbl_price.Enabled = False
                Ch_price_exam.Checked = False
                PriceName.Enabled = True
                lbl_price.Enabled = True
            Else
                Ch_price_exam.Checked = True
                PriceName.Text = ""
                PriceNo.Text = ""
                PriceName.Enabled = False
                lbl_price.Enabled = False
                Ch_price.Checked = False
                PriceExamName.Enabled = True
                lbl_price_exam.Enabled = True

            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds " %" to the three percentage fields. The Text assignment raises this event again, but
    ''' the new text contains " %", so that call returns at once. Typing "15" gives "15 %" with the
    ''' caret at position 2, just after the digits.
    ''' </summary>
    Private Sub doc_nisba_TextChanged(sender As Object, e As EventArgs) Handles doc_nisba.TextChanged, call_nisba.TextChanged, doc_call_nisba.TextChanged
        Dim Eb = TryCast(sender, TextEdit)
        If Eb.Text = "" Or Eb.Text.Contains(" %") Then Exit Sub
        ' Only the text before any "%" is converted, so "15%" without a space also becomes "15 %".
        Dim dec = OBJ.ToDec(Eb.Text.Split("%"c)(0))
        Eb.Text = dec & " %"
        Eb.SelectionStart = Eb.Text.Length - 2
    End Sub
    ''' <summary>
    ''' Keystrokes in the percentage and moraja_day fields go through OBJ.AllowDicemal with 3 as its
    ''' third argument. mobile1 uses 0.
    ''' </summary>
    Private Sub doc_nisba_KeyPress(sender As Object, e As KeyPressEventArgs) Handles doc_nisba.KeyPress, call_nisba.KeyPress, doc_call_nisba.KeyPress, moraja_day.KeyPress
        Dim Eb = TryCast(sender, TextEdit)
        OBJ.AllowDicemal(Eb, e, 3)
    End Sub
    ''' <summary>
    ''' Selecting all text on entry makes the next typed value replace the old one.
    ''' </summary>
    Private Sub doc_nisba_Enter(sender As Object, e As EventArgs) Handles doc_nisba.Enter, moraja_day.Enter, call_nisba.Enter, doc_call_nisba.Enter
        Dim B = TryCast(sender, TextEdit)
        B.SelectAll()
    End Sub

    ''' <summary>
    ''' Works only for a saved doctor. Category mode opens FrmNisba and price-list mode opens
    ''' FrmPriceExam, matching the caption set in Ch_price_CheckedChanged. A wait form is shown
    ''' before the dialog opens.
    ''' </summary>
    Private Sub btn_add_nisba_Click(sender As Object, e As EventArgs) Handles btn_add_nisba.Click

        If OBJ.ToDec(DocNo.Text) = 0 Then
            Exit Sub
        End If

        SplashScreenManager.ShowDefaultWaitForm()
        If Ch_price.Checked Then
            With New FrmNisba
                .ShowDialog()
            End With
        ElseIf Ch_price_exam.Checked Then
            With New FrmPriceExam
                .Text = "قـوائـم أسـعـار الأطـبـاء"
                .ShowDialog()
            End With

        End If


    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles btn_nisba.Click


        ' Derives the doctor's percentage from a service price and the doctor's share. An entry of
        ' 0 or a cancelled entry for either value stops here, which also prevents division by
        ' zero. For a price of 200 and a share of 50, dec is 0.25 and the field gets "25.000".
        ' doc_nisba_TextChanged then adds " %".
        Dim u = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال سـعر الـخـدمـة...", "الأطباء والفنيون", ""))
        If u = 0 Then Exit Sub
        Dim s = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال نـصـيـب الـطبـيـب...", "الأطباء والفنيون", ""))
        If s = 0 Then Exit Sub
        Dim dec As Decimal = s / u

        doc_nisba.Text = Format(dec * 100, "n3")


    End Sub

    ''' <summary>
    ''' Keyboard shortcuts: F10 and F11 save, F12 deletes, F1 starts a new record and F2 prints.
    ''' </summary>
    Private Sub FrmCompany_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F10 Then BtnSave_Click(Nothing, Nothing) : Exit Sub
        If e.KeyCode = Keys.F11 Then BtnSave_Click(Nothing, Nothing) : Exit Sub
        If e.KeyCode = Keys.F12 Then BtnDelete_Click(Nothing, Nothing) : Exit Sub
        If e.KeyCode = Keys.F1 Then BtnNew_Click(Nothing, Nothing) : Exit Sub
        If e.KeyCode = Keys.F2 Then BtnPrint_Click(Nothing, Nothing) : Exit Sub
        ' Escape closes the form only with no modifier keys held and only when
        ' VelratoEscClose.ShouldClose agrees.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = 0 AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
            Exit Sub
        End If
    End Sub

    Private Sub mobile_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mobile1.KeyPress
        Dim Eb = TryCast(sender, TextEdit)
        OBJ.AllowDicemal(Eb, e, 0)
    End Sub

    ''' <summary>
    ''' Creates a login for a doctor and returns the text to show the user; no path returns an empty
    ''' string. The company edit stamp is loaded first, and when it is Nothing, expectedCompanyNo is
    ''' returned if it is non-blank and a fixed message otherwise.
    ''' </summary>
    Private Function CreateDoctorUser(userName As String, doctorNo As Long) As String
        Dim expectedCompanyNo As String = String.Empty
        Dim stamp = SilaPermissionV2Repository.TryLoadCompanyEditStampNative(expectedCompanyNo)
        If stamp Is Nothing Then
            Return If(String.IsNullOrWhiteSpace(expectedCompanyNo), "تعذر التأكد من الشركة؛ لم يُنشأ مستخدم للطبيب.", expectedCompanyNo)
        End If

        ' The field values are handed over as named TextEdit controls on a throwaway panel, the
        ' shape SavePermissionUserNative takes as its first argument. The Using block disposes the
        ' panel and its editors after the call.
        Using userPanel = New Panel()
            Dim initialPassword As String = NewInitialPassword()
            Dim DATA As New Dictionary(Of String, String) From {
            {"UserName", userName},
            {"UserPassword", initialPassword},
            {"KhazenaID", "0"},
            {"IsDoctor", "1"},
            {"DocNo", doctorNo.ToString(CultureInfo.InvariantCulture)}
            }

            For Each kvp In DATA
                userPanel.Controls.Add(New DevExpress.XtraEditors.TextEdit() With {.Name = kvp.Key, .Text = kvp.Value})
            Next

            Dim userResult = OBJ.SavePermissionUserNative(userPanel, stamp, Nothing, Nothing, CLng(OBJ.ToDec(User)))
            ' The three outcomes are checked in order: committed, outcome unknown (the user is
            ' told to check the user list before trying again), and duplicate user name, detected
            ' by the diagnostic code or by "USERNAME_EXISTS" in the message.
            If userResult.Committed Then Return "تم إنشاء مستخدم الطبيب. كلمة المرور الأولية: " & initialPassword
            If userResult.CommitOutcomeUnknown Then Return "تعذر تأكيد حفظ مستخدم الطبيب؛ راجع قائمة المستخدمين قبل الإعادة."
            If String.Equals(userResult.DiagnosticCode, "PERMISSION_PRIOR_USERNAME_EXISTS", StringComparison.Ordinal) OrElse
               (userResult.ErrorMessage IsNot Nothing AndAlso userResult.ErrorMessage.Contains("USERNAME_EXISTS")) Then
                Return "يوجد مستخدم بالاسم نفسه؛ لم يُنشأ مستخدم جديد للطبيب."
            End If

            Return If(String.IsNullOrWhiteSpace(userResult.ErrorMessage), "تعذر حفظ مستخدم الطبيب.", userResult.ErrorMessage)
        End Using
    End Function

    ''' <summary>
    ''' Builds an 8-digit numeric password from a cryptographic RNG, one byte per attempt. Bytes 250
    ''' to 255 are discarded, so the 250 accepted values map evenly onto the digits 0 to 9, 25
    ''' values each. For example, byte 137 gives 7, and byte 252 is skipped and another byte is
    ''' drawn.
    ''' </summary>
    Private Shared Function NewInitialPassword() As String
        Dim sb As New System.Text.StringBuilder()
        Dim buffer(0) As Byte
        Using rng = System.Security.Cryptography.RandomNumberGenerator.Create()
            While sb.Length < 8
                rng.GetBytes(buffer)
                If buffer(0) < 250 Then
                    sb.Append((buffer(0) Mod 10).ToString(CultureInfo.InvariantCulture))
                End If
            End While
        End Using
        Return sb.ToString()
    End Function

End Class
