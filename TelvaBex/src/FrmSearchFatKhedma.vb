''' <summary>
''' Lets the user search service invoices from TblKhedma and pick one, or start a receipt for an
''' unpaid one. The caller sets SearchType ("All_Fat" or "Tmp_Fat") and may set SickNo and EnterNo.
''' On load the form defaults the dates and user filter, and Fill_GridView queries through
''' ReadInvoiceSearchRows, adds readable payment columns and binds the grid. Enter or double-click
''' stores the row's FatoraID in FatNo and then either closes the form or opens a receipt dialog and
''' reloads. For doctor users, prices are hidden again each time the form is shown, the data changes
''' or a column moves.
''' </summary>
Public Class FrmSearchFatKhedma
    ''' <summary>
    ''' Re-entry guard, so that if hiding prices raises one of the handled grid events again, the
    ''' handler returns at once.
    ''' </summary>
    Private ApplyingMedicalPricePrivacy As Boolean
    Dim _fat_info As String
    Dim _FatNo As String
    Dim _EnterNo As String
    Dim _SearchType As String
    Dim _SickNo As String


    ''' <summary>
    ''' Starts True so that Fill_GridView does nothing until Load has finished setting the default
    ''' filters.
    ''' </summary>
    Private InitializingSearch As Boolean = True

    Private Sub MedicalSearchPricePrivacy(sender As Object, e As EventArgs) Handles Me.Shown,
            GridControl1.DataSourceChanged,
            GridView1.ColumnPositionChanged

        If ApplyingMedicalPricePrivacy Then Exit Sub
        If Not MedicalFinancialVisibility.IsDoctorUser() Then Exit Sub

        ' The Finally block clears the flag even if HidePrices throws, so later events can still
        ' hide prices.
        ApplyingMedicalPricePrivacy = True
        Try
            MedicalFinancialVisibility.HidePrices(GridView1, False)
        Finally
            ApplyingMedicalPricePrivacy = False
        End Try
    End Sub

    Public Property fat_info() As String
        Get
            Return _fat_info
        End Get
        Set(ByVal value As String)
            _fat_info = value
        End Set
    End Property
    Public Property FatNo() As String
        Get
            Return _FatNo
        End Get
        Set(ByVal value As String)
            _FatNo = value
        End Set
    End Property
    Public Property EnterNo() As String
        Get
            Return _EnterNo
        End Get
        Set(ByVal value As String)
            _EnterNo = value
        End Set
    End Property
    Public Property SearchType() As String
        Get
            Return _SearchType
        End Get
        Set(ByVal value As String)
            _SearchType = value
        End Set
    End Property

    Public Property SickNo() As String
        Get
            Return _SickNo
        End Get
        Set(ByVal value As String)
            _SickNo = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the invoice query from SearchType, SickNo, EnterNo, the date editors and the user
    ''' combo. It returns the rows newest FatoraID first.
    ''' </summary>
    Private Function ReadInvoiceSearchRows() As DataTable
        Dim CashCardCols As String = ""
        ' The cash and card amount columns are selected only when they exist in the database, so
        ' Fill_GridView checks the result for them rather than assuming them.
        If VelratoHospitalSettlement.SplitColumnsExist(OBJ.SQLconn) Then CashCardCols = " a.HospitalCashAmount, a.HospitalCardAmount,"
        Dim sqlStat As String = "SELECT a.FatoraID, a.SickNo, a.PayMethod, a.Alsafy, a.SaveDate, a.VisitType, a.EnterNo," &
                                CashCardCols &
                                " b.SickName, b.TreeID, c.EiadaName, d.DocName, u.UserName" &
                                " FROM TblKhedma a" &
                                " JOIN TblSick b ON a.SickNo=b.SickNo" &
                                " JOIN TblEiada c ON a.EiadaNo=c.EiadaNo" &
                                " LEFT JOIN TblDoctor d ON a.DocNo=d.DocNo" &
                                " LEFT JOIN TblUser u ON a.SaveUser=u.UserNo" &
                                " WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(c.Del,0)<>1 AND ISNULL(d.Del,0)<>1 "
        ' A patient or admission number of zero or less adds no filter for that field.
        Dim patientNo As Long = CLng(OBJ.ToDec(SickNo, Nothing))
        Dim admissionNo As Long = CLng(OBJ.ToDec(EnterNo, Nothing))

        ' Any other SearchType throws here. Fill_GridView catches it and shows it as a load
        ' failure.
        If SearchType <> "All_Fat" AndAlso SearchType <> "Tmp_Fat" Then _
            Throw New InvalidOperationException("نوع بحث الفواتير غير محدد.")
        If patientNo > 0 Then sqlStat &= "AND a.SickNo=@Patient "
        If admissionNo > 0 Then sqlStat &= "AND a.EnterNo=@Admission "

        ' Tmp_Fat always uses the date range. All_Fat uses it only when no patient is given. For
        ' example, All_Fat with SickNo "15" lists all of that patient's invoices whatever the
        ' dates.
        Dim UseDateRange = (SearchType = "Tmp_Fat" OrElse patientNo = 0)
        If UseDateRange Then sqlStat &= "AND a.SaveDate>=@FromDate AND a.SaveDate<@ToDate "
        ' The first combo entry limits an All_Fat search without a patient to invoices whose
        ' SaveUser equals User.
        If SearchType = "All_Fat" AndAlso patientNo = 0 AndAlso cmb_fat_user.SelectedIndex = 0 Then sqlStat &= "AND a.SaveUser=@User "
        ' Tmp_Fat shows only PayMethod 1 invoices whose EsalDon is null or 0.
        If SearchType = "Tmp_Fat" Then sqlStat &= "AND a.PayMethod=1 AND ISNULL(a.EsalDon,0)=0 "
        sqlStat &= "ORDER BY a.FatoraID DESC"
        Dim result As New DataTable()
        Using sqlconn As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString),
              sqlcmd As New SqlClient.SqlCommand(sqlStat, sqlconn)
            ' All parameters are always added, even those the built SQL does not reference.
            sqlcmd.Parameters.Add("@Patient", SqlDbType.BigInt).Value = patientNo
            sqlcmd.Parameters.Add("@Admission", SqlDbType.BigInt).Value = admissionNo
            sqlcmd.Parameters.Add("@User", SqlDbType.BigInt).Value = CLng(OBJ.ToDec(User, Nothing))
            If UseDateRange Then
                sqlcmd.Parameters.Add("@FromDate", SqlDbType.DateTime).Value = CDate(FromDate.EditValue).Date
                ' The upper bound is the next midnight and is exclusive, so the whole end day is
                ' included. For example, 1st to 10th becomes SaveDate >= 1st 00:00 and < 11th
                ' 00:00.
                sqlcmd.Parameters.Add("@ToDate", SqlDbType.DateTime).Value = CDate(To_Date.EditValue).Date.AddDays(1)
            End If
            Using sqlsda As New SqlClient.SqlDataAdapter(sqlcmd)
                sqlsda.Fill(result)
            End Using
        End Using
        Return result
    End Function

    Sub Fill_GridView()
        ' الحماية من تنفيذ استعلام بحث كامل أثناء إعداد عناصر التصفية الأولية.
        If InitializingSearch Then Exit Sub

        ' Clears the previous selection so a stale invoice number is not returned after a reload.
        Me.FatNo = "0"
        GridControl1.DataSource = Nothing
        If FromDate.EditValue IsNot Nothing AndAlso To_Date.EditValue IsNot Nothing Then

            Try
                ' يمنع تحميل الفواتير عند إدخال فترة زمنية عكسية، لأن النتيجة ستكون مضللة.
                If CDate(FromDate.EditValue).Date > CDate(To_Date.EditValue).Date Then _
                    Throw New InvalidOperationException("تاريخ البداية يجب ألا يتجاوز تاريخ النهاية.")
                ' الاستعلام يُحمّل البيانات من TblKhedma مباشرةً.
                ' التمييز يتم عبر SearchType الذي يحدد نوع الفواتير المعروضة
                Dim fats As DataTable = ReadInvoiceSearchRows()

                ' These display columns are added after the fill and computed per row. Rows with a
                ' null PayMethod leave them empty.
                fats.Columns.Add("PayMethod2", GetType(String))
                fats.Columns.Add("PayChannelName", GetType(String))
                Dim SplitCashCardExists = fats.Columns.Contains("HospitalCashAmount") AndAlso
                                          fats.Columns.Contains("HospitalCardAmount")

                For Each fat As DataRow In fats.Rows
                    If Not fat.IsNull("PayMethod") Then
                        fat("PayMethod2") = VelratoHospitalSettlement.TransactionTypeName(fat("PayMethod"))
                        fat("PayChannelName") = VelratoHospitalSettlement.ChannelNameFromRow(fat("PayMethod"), If(SplitCashCardExists, fat("HospitalCashAmount"), Nothing), If(SplitCashCardExists, fat("HospitalCardAmount"), Nothing))
                    End If
                Next

                ' The pay method column is pointed at the text column instead of the raw code.
                G_pay_method.FieldName = "PayMethod2"
                EnsurePayChannelColumn()
                ' The button is enabled only when no admission number is set.
                btn_view_item.Enabled = (OBJ.ToDec(EnterNo, Nothing) = 0)
                GridControl1.DataSource = fats
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحميل فواتير الخدمات.", ex, "FrmSearchFatKhedma.Fill_GridView", Me, "تعذر تحميل فواتير الخدمات." & vbCrLf & ex.Message, MessageBoxIcon.Warning, "")
            End Try
        End If
    End Sub
    Private Sub FrmSearchFatKhedma_Load(sender As Object, e As EventArgs) Handles Me.Load
        InitializingSearch = True
        Try
            ' Both ends default to today, so the first load shows today's invoices.
            If FromDate.EditValue Is Nothing Then FromDate.EditValue = Now.Date
            If To_Date.EditValue Is Nothing Then To_Date.EditValue = Now.Date
            ' Setting the index raises SelectedIndexChanged. That reaches Fill_GridView while the
            ' flag is still True, so no query runs.
            If cmb_fat_user.SelectedIndex < 0 Then cmb_fat_user.SelectedIndex = 0
        Finally
            InitializingSearch = False
        End Try
        EnsurePayChannelColumn()
        ' The single initial load happens after the flag is cleared.
        Fill_GridView()
    End Sub

    ''' <summary>
    ''' Adds the collection channel column once; repeated calls return early. When the pay method
    ''' column is visible, the new column is placed right after it.
    ''' </summary>
    Private Sub EnsurePayChannelColumn()
        If GridView1.Columns.ColumnByName("G_pay_channel") IsNot Nothing Then Exit Sub
        Dim channelColumn As New DevExpress.XtraGrid.Columns.GridColumn()
        channelColumn.Name = "G_pay_channel"
        channelColumn.FieldName = "PayChannelName"
        channelColumn.Caption = "قناة التحصيل"
        channelColumn.Visible = True
        channelColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        channelColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Columns.Add(channelColumn)
        SilaGridAlignment.CenterColumn(channelColumn)
        If G_pay_method.VisibleIndex >= 0 Then channelColumn.VisibleIndex = G_pay_method.VisibleIndex + 1
    End Sub

    Private Sub Cmb_fat_user_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_fat_user.SelectedIndexChanged
        Fill_GridView()
    End Sub

    Private Sub from_date_EditValueChanged(sender As Object, e As EventArgs) Handles FromDate.EditValueChanged, To_Date.EditValueChanged
        ' Skips the reload while either date is empty.
        If FromDate.EditValue = Nothing Or To_Date.EditValue = Nothing Then Exit Sub
        Fill_GridView()
    End Sub

    Private Sub GridView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.DoubleClick
        Try
            If GridView1.GetFocusedRowCellValue(colFatoraID) = Nothing Then Exit Sub
            ' Reuses the Enter path. Passing Nothing as the event args makes GridView1_KeyDown act
            ' as if Enter was pressed.
            GridView1_KeyDown(Nothing, Nothing)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSearchFatKhedma.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub GridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridView1.KeyDown
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If GridView1.RowCount = 0 Then Exit Sub
            If GridView1.GetFocusedRowCellValue(colFatoraID) = Nothing Then Exit Sub

            ' FatNo holds the selected invoice when the form closes through this path.
            Me.FatNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraID), Nothing)

            ' All_Fat searches, and any doctor user, just close with FatNo set. Tmp_Fat opens a
            ' receipt instead.
            If Me.SearchType = "All_Fat" OrElse MedicalFinancialVisibility.IsDoctorUser() Then
                Me.Close()
            ElseIf Me.SearchType = "Tmp_Fat" Then
                ' When UserDr is set and BarEsalQabd is 0, the user is warned and no receipt
                ' opens. With no UserDr the check is skipped.
                If IsNothing(UserDr) = False AndAlso (UserDr("BarEsalQabd") = 0) Then DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
                Dim esalForm As New FrmEsal
                esalForm.Name = "إيـصـال قـبـض"
                esalForm.Text = "إيـصـال قـبـض"
                esalForm.FormType_Number = 8 ' New Esal
                esalForm.MinimizeBox = False
                esalForm.IsHospitalEsal = True
                ' The receipt dialog gets the focused row's EnterNo and TreeID. Empty values
                ' become 0.
                esalForm.SelectedEnterNo = CLng(OBJ.ToDec(GridView1.GetFocusedRowCellValue("EnterNo"), Nothing))
                esalForm.TempTreeID = CLng(OBJ.ToDec(GridView1.GetFocusedRowCellValue("TreeID"), Nothing))
                esalForm.ShowDialog(Me)
                ' Re-queries after the dialog closes, so the list reflects the current Tmp_Fat
                ' filter.
                Fill_GridView()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Up and Down move focus into the grid. Escape closes with FatNo set to 0, meaning nothing was
    ''' chosen.
    ''' </summary>
    Private Sub FrmSearchFatKhedma_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then GridControl1.Select()
        If e.KeyCode = Keys.Escape Then
            Me.FatNo = 0
            Me.Close()
        End If
    End Sub

    Private Sub btn_view_item_Click(sender As Object, e As EventArgs) Handles btn_view_item.Click
        ' Clearing the patient and admission turns on the date range, and index 1 removes the user
        ' filter. The search then covers every user's invoices in the chosen dates.
        SickNo = 0 : EnterNo = 0 : cmb_fat_user.SelectedIndex = 1
        Fill_GridView()
    End Sub
End Class
