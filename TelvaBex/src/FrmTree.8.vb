' Adds payroll-column handling, account-number validation, reference moving and account deletion
' to the account tree form. Saving payroll fields first makes sure each payroll column exists in
' dbo.TblTree, then writes the editor values for the current TreeID, then reads the row back on a
' separate connection and compares it with the editors. Errors pass between helpers as strings: an
' empty string means success, and callers stop at the first non-empty result. Deletion runs a
' chain of guards before handing the work to the deletion service.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.Data.SqlClient
Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Fields"
    ''' <summary>
    ''' Each statement checks OBJECT_ID and COL_LENGTH first, so a column is added only when it is
    ''' absent and calling this again changes nothing. Errors from all statements are concatenated
    ''' into Err, so the result is empty only when every statement succeeded. WITH VALUES writes the
    ''' default into existing rows of the new nullable column instead of leaving them NULL.
    ''' </summary>
    Private Function EnsureEmployeePayrollColumnsReady() As String
        Dim Err As String = ""

        ' Severity 16 turns a missing table into an error that ends up in Err. RETURN ends only
        ' this batch, so the later statements still run, but their own OBJECT_ID checks make them
        ' do nothing.
        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NULL " &
            "BEGIN " &
            "RAISERROR(N'لم يتم العثور على جدول شجرة الحسابات dbo.TblTree.',16,1) " &
            "RETURN " &
            "END", False)

        ' The ALTER sits inside EXEC so it is compiled only when the IF condition holds.
        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'Del') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD Del int NULL DEFAULT 0 WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpDepart') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpDepart nvarchar(max) NULL DEFAULT N'''' WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpNickName') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpNickName nvarchar(max) NULL DEFAULT N'''' WITH VALUES')", False)

        ' EmpDateStart has no WITH VALUES and a NULL default, so existing rows keep NULL here.
        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpDateStart') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpDateStart date NULL DEFAULT NULL')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpBioID') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpBioID nvarchar(max) NULL DEFAULT N'''' WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpBank') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpBank nvarchar(max) NULL DEFAULT N'''' WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpBankNo') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpBankNo nvarchar(max) NULL DEFAULT N'''' WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpIdNo') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpIdNo nvarchar(max) NULL DEFAULT N'''' WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpHoures') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpHoures decimal(18,3) NULL DEFAULT 0 WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpHouresMoratab') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpHouresMoratab decimal(18,3) NULL DEFAULT 0 WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpHouresPlusMoratab') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpHouresPlusMoratab decimal(18,3) NULL DEFAULT 0 WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpNote') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpNote nvarchar(max) NULL DEFAULT N'''' WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpMoratab') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpMoratab decimal(18,3) NULL DEFAULT 0 WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpPayrollGroup') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpPayrollGroup nvarchar(100) NULL DEFAULT N'''' WITH VALUES')", False)

        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpPayrollActive') IS NULL " &
            "EXEC(N'ALTER TABLE dbo.TblTree ADD EmpPayrollActive int NULL DEFAULT 1 WITH VALUES')", False)

        ' Runs on every call and sets NULL flags to 1, matching the column default, so those rows
        ' count as included in payroll.
        Err &= OBJ.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpPayrollActive') IS NOT NULL " &
            "EXEC(N'UPDATE dbo.TblTree SET EmpPayrollActive=1 WHERE EmpPayrollActive IS NULL')", False)

        Return Err
    End Function

    ''' <summary>
    ''' Returns "" without touching the database when TreeID.Text converts to 0. Otherwise it
    ''' returns the schema error, the update error or the verification result, in that order.
    ''' </summary>
    Private Function SaveEmployeePayrollFieldsExplicitly() As String
        If OBJ.ToDec(TreeID.Text, Nothing) = 0 Then Return ""

        Dim SchemaErr As String = EnsureEmployeePayrollColumnsReady()
        If SchemaErr.Trim <> "" Then Return SchemaErr

        ' The switch maps to 1/0; VerifyEmployeePayrollFieldsSaved compares against the same
        ' mapping.
        Dim payrollActive As Integer = If(EmpPayrollActive.IsOn = True, 1, 0)
        ' Doubling single quotes keeps the text inside its N'...' literal; the numeric columns
        ' receive ToDec results rather than raw editor text.
        Dim payrollGroup As String = EmpPayrollGroup.Text.Trim.Replace("'", "''")
        Dim bioID As String = EmpBioID.Text.Trim.Replace("'", "''")

        Dim ERR As String = OBJ.SqlCommand(
            "UPDATE dbo.TblTree SET " &
            "EmpMoratab=" & OBJ.ToDec(EmpMoratab.Text, Nothing) & ", " &
            "EmpHoures=" & OBJ.ToDec(EmpHoures.Text, Nothing) & ", " &
            "EmpHouresMoratab=" & OBJ.ToDec(EmpHouresMoratab.Text, Nothing) & ", " &
            "EmpHouresPlusMoratab=" & OBJ.ToDec(EmpHouresPlusMoratab.Text, Nothing) & ", " &
            "EmpBioID=N'" & bioID & "', " &
            "EmpPayrollGroup=N'" & payrollGroup & "', " &
            "EmpPayrollActive=" & payrollActive & " " &
            "WHERE TreeID=" & OBJ.ToDec(TreeID.Text, Nothing), False)

        If ERR.Trim <> "" Then Return ERR

        ' A successful UPDATE is not enough; the save counts only if the stored row matches the
        ' editors.
        Return VerifyEmployeePayrollFieldsSaved()
    End Function

    ''' <summary>
    ''' Decimals are compared with a 0.001 tolerance, text after trimming, and the flag as an
    ''' integer. Each mismatched field adds its label, and the labels are joined into one message;
    ''' an empty return means everything matched.
    ''' </summary>
    Private Function VerifyEmployeePayrollFieldsSaved() As String
        Dim readErr As String = ""
        Dim tb As DataTable = ReadEmployeePayrollRow(readErr)

        ' A failed read is reported separately, because the UPDATE itself already ran.
        If readErr.Trim <> "" Then
            Return "تم تنفيذ أمر حفظ بيانات المرتبات، لكن تعذر التحقق من القيم المحفوظة:" & vbCrLf & readErr
        End If

        ' No row means no TblTree record has this TreeID.
        If tb Is Nothing OrElse tb.Rows.Count = 0 Then
            Return "لم يتم العثور على الحساب بعد حفظ بيانات المرتبات."
        End If

        Dim p As DataRow = tb.Rows(0)
        Dim mismatch As New List(Of String)

        If PayrollDecimalMismatch(p("EmpMoratab"), EmpMoratab.Text) Then mismatch.Add("الراتب الأساسي")
        If PayrollDecimalMismatch(p("EmpHoures"), EmpHoures.Text) Then mismatch.Add("ساعات العمل الشهرية")
        If PayrollDecimalMismatch(p("EmpHouresMoratab"), EmpHouresMoratab.Text) Then mismatch.Add("قيمة المرتب بالساعة")
        If PayrollDecimalMismatch(p("EmpHouresPlusMoratab"), EmpHouresPlusMoratab.Text) Then mismatch.Add("قيمة الإضافي")
        If Convert.ToString(p("EmpBioID")).Trim <> EmpBioID.Text.Trim Then mismatch.Add("رقم جهاز البصمة")
        If Convert.ToString(p("EmpPayrollGroup")).Trim <> EmpPayrollGroup.Text.Trim Then mismatch.Add("مجموعة المرتب")
        If CLng(OBJ.ToDec(p("EmpPayrollActive"), Nothing)) <> If(EmpPayrollActive.IsOn = True, 1, 0) Then mismatch.Add("يدخل في المرتبات")

        If mismatch.Count > 0 Then
            Return "لم يتم تثبيت بيانات المرتبات في قاعدة البيانات: " & String.Join("، ", mismatch.ToArray())
        End If

        Return ""
    End Function

    ''' <summary>
    ''' The columns are decimal(18,3), so the tolerance absorbs rounding. Example: stored 1500.000
    ''' against editor "1500.0004" differs by 0.0004, which is no mismatch; against "1500.01" it
    ''' differs by 0.01 &gt; 0.001, which is a mismatch.
    ''' </summary>
    Private Function PayrollDecimalMismatch(dbValue As Object, editorValue As String) As Boolean
        Return Math.Abs(OBJ.ToDec(dbValue, Nothing) - OBJ.ToDec(editorValue, Nothing)) > 0.001D
    End Function

    ''' <summary>
    ''' Opens its own SqlConnection from OBJ.SQLconn's connection string and binds TreeID as a
    ''' parameter. On a missing configuration or any exception it returns Nothing and puts the
    ''' message in readErr.
    ''' </summary>
    Private Function ReadEmployeePayrollRow(ByRef readErr As String) As DataTable
        ' قراءة مباشرة من قاعدة البيانات لتفادي أي غموض في الاتصالات المفتوحة
        ' أو طريقة تنفيذ الاستعلام داخل الفئة الأساسية.
        readErr = ""
        Try
            ' If(..., "") turns a Nothing connection string into "" so Trim cannot fail.
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse If(OBJ.SQLconn.ConnectionString, "").Trim = "" Then
                readErr = "لم يتم تهيئة اتصال قاعدة البيانات."
                Return Nothing
            End If

            ' The Using blocks close the connection and dispose the adapter even when the Return
            ' inside them runs.
            Using Con As SqlConnection = New SqlConnection(OBJ.SQLconn.ConnectionString)
                Con.Open()
                Using Cmd As SqlCommand = New SqlCommand("SELECT TOP(1) EmpMoratab, EmpHoures, EmpHouresMoratab, EmpHouresPlusMoratab, EmpBioID, EmpPayrollGroup, EmpPayrollActive FROM dbo.TblTree WHERE TreeID=@TreeID", Con)
                    Cmd.Parameters.AddWithValue("@TreeID", CLng(OBJ.ToDec(TreeID.Text, Nothing)))
                    Using da As SqlDataAdapter = New SqlDataAdapter(Cmd)
                        Dim tb As New DataTable
                        da.Fill(tb)
                        Return tb
                    End Using
                End Using
            End Using
        Catch ex As Exception
            readErr = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Shows a warning and returns False when the number is zero or belongs to another live
    ''' account; returns True otherwise.
    ''' </summary>
    Private Function ValidateTreeNumberBeforeSave() As Boolean
        If OBJ.ToDec(TreeNum.Text, Nothing) = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("تم إلغاء حفظ السجل, رقم حـسـاب غير صالح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' For an existing record whose stored number equals the editor text, the duplicate check
        ' is skipped. The comparison is ordinal on trimmed strings, so "100" against "0100" counts
        ' as changed and falls through to the check.
        If OBJ.ToDec(TreeID.Text, Nothing) <> 0 Then
            Dim currentNumber As String = If(OBJ.GetValue("SELECT TOP(1) LTRIM(RTRIM(TreeNum)) AS TreeNum FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text, Nothing), "TreeNum"), "").Trim
            If String.Equals(currentNumber, TreeNum.Text.Trim, StringComparison.Ordinal) Then Return True
        End If

        ' TreeNum is compared as a number here, so "0100" and "100" collide. Rows with Del=1 are
        ' ignored, so their numbers can be used again.
        Dim duplicateSql = "SELECT TOP(1) TreeID FROM TblTree WHERE TreeNum=" & OBJ.ToDec(TreeNum.Text, Nothing) & " AND ISNULL(Del,0)<>1"
        ' Leaves the record being edited out of the duplicate search.
        If OBJ.ToDec(TreeID.Text, Nothing) <> 0 Then duplicateSql &= " AND TreeID<>" & OBJ.ToDec(TreeID.Text, Nothing)

        If OBJ.CheckRecordExsist(duplicateSql) Then
            ' An empty suggestion leaves the message without a next free number.
            Dim nextNumber As String = SilaTreeNumbering.NextFreeNumberFrom(OBJ.SQLconn.ConnectionString, TreeNum.Text.Trim)
            Dim messageText As String = "الرقم " & TreeNum.Text.Trim & " مستخدم لحساب آخر."
            If nextNumber <> "" Then messageText = "الرقم " & TreeNum.Text.Trim & " مستخدم لحساب آخر. الرقم المتاح التالي: " & nextNumber & "."
            DevExpress.XtraEditors.XtraMessageBox.Show(messageText, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Points every reference to FromTreeID in the listed tables and columns at ToTreeID. Each
    ''' statement runs regardless of earlier failures, and their error texts are concatenated into
    ''' the return value.
    ''' </summary>
    Function MoveTreeHaraka(ToTreeID As Long, FromTreeID As Long) As String
        ERR = OBJ.SqlCommand("UPDATE TblQaid SET TreeID=" & ToTreeID & " WHERE TreeID=" & FromTreeID, False)
        ERR += OBJ.SqlCommand("UPDATE TblCustomerGroupTree SET TreeID=" & ToTreeID & " WHERE TreeID=" & FromTreeID, False)
        ERR += OBJ.SqlCommand("UPDATE TblFatora SET TreeID=" & ToTreeID & " WHERE TreeID=" & FromTreeID, False)
        ERR += OBJ.SqlCommand("UPDATE TblFatora SET TreeID_Mandob=" & ToTreeID & " WHERE TreeID_Mandob=" & FromTreeID, False)
        ERR += OBJ.SqlCommand("UPDATE TblEsal SET TreeID_da=" & ToTreeID & " WHERE TreeID_da=" & FromTreeID, False)
        ERR += OBJ.SqlCommand("UPDATE TblEsal SET TreeID_ma=" & ToTreeID & " WHERE TreeID_ma=" & FromTreeID, False)
        ERR += OBJ.SqlCommand("UPDATE TblGarmetraAmal SET TreeID=" & ToTreeID & " WHERE TreeID=" & FromTreeID, False)
        ' When the party schema is ready, the service builds the SQL. Otherwise the fallback moves
        ' a TblParty customer or supplier link only if no live party already links to ToTreeID in
        ' that role. If one does, the source party keeps FromTreeID.
        If VelratoPartyLinkService.SchemaReady(OBJ.SQLconn.ConnectionString) Then
            ERR += OBJ.SqlCommand(VelratoPartyLinkService.MoveLeafSql(FromTreeID, ToTreeID), False)
        Else
            ERR += OBJ.SqlCommand("IF OBJECT_ID(N'dbo.TblParty',N'U') IS NOT NULL BEGIN UPDATE p SET CustomerTreeID=" & ToTreeID & " FROM dbo.TblParty p WHERE p.CustomerTreeID=" & FromTreeID & " AND p.Del=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblParty x WHERE x.CustomerTreeID=" & ToTreeID & " AND x.Del=0); UPDATE p SET SupplierTreeID=" & ToTreeID & " FROM dbo.TblParty p WHERE p.SupplierTreeID=" & FromTreeID & " AND p.Del=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblParty x WHERE x.SupplierTreeID=" & ToTreeID & " AND x.Del=0); END", False)
        End If
        Return ERR
    End Function
#End Region
#Region "Events"
#End Region
#Region "CRUDS"
    ''' <summary>
    ''' Guards run in order: a loaded record, branch refusal, permission, no child accounts, no
    ''' TblQaid rows, then confirmation. Any failed guard exits without changes.
    ''' </summary>
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If OBJ.ToDec(TreeID.Text, Nothing) = 0 Then Exit Sub

        ' In a branch database, RefuseSeededCard can block the delete for this account.
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededCard(Me, SilaBranchCard.Account, CLng(OBJ.ToDec(TreeID.Text, Nothing))) Then Exit Sub

        ' When UserDr is Nothing the permission check is skipped entirely.
        If Not IsNothing(UserDr) Then
            If UserDr.Item("ChDeleteHaraka") = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        ' Children are found without filtering Del, so child rows marked deleted also block the
        ' delete.
        If OBJ.CheckRecordExsist("SELECT TOP(1) TreeID FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(TreeID.Text, Nothing)) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لا يمـكن حـذف هذا الـحسـاب لـوجود حسابات فرعية مـنـه, يجب حذفـهـا أولاً",
                                                       "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        End If

        ' Any row in TblQaid blocks deletion; the message points to hiding the account instead.
        If OBJ.CheckRecordExsist("SELECT TOP(1) TreeID FROM TblQaid WHERE TreeID=" & OBJ.ToDec(TreeID.Text, Nothing)) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لا يمكن حذف حساب له حركة. يمكنك إخفاؤه مع الاحتفاظ برقمه وحركته.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        End If

        ' Anything other than No proceeds to the delete.
        If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة",
              MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.No Then
            ' The token from BeginOperation is handed back to ReportSaved once the deletion
            ' succeeds.
            Dim saveToken As SilaSaveStatusOperation = RecordStatus.BeginOperation()
            ERR = VelratoTreeDeletionService.DeleteUnusedAccount(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(TreeID.Text, Nothing)))
            If ERR <> "" Then
                ' On error the form keeps its data and the message asks the user to re-read the
                ' record before trying again.
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmTree.BtnDelete_Click", Me, MessageBoxIcon.Warning)
                Exit Sub
            End If
            RecordStatus.ReportSaved(saveToken, "تم حذف الحساب")
            ' The history entry is written before BtnNew_Click because it reads TreeNum and
            ' TreeName from the editors.
            SetUserHistory(0, 0, "حذف حساب", "تعديل بيانات الحساب [ " & TreeNum.Text & " - " & TreeName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            BtnNew_Click(Nothing, Nothing)
        End If
    End Sub
#End Region
End Class
