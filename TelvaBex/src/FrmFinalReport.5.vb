' Runs the legacy year-end close of the current company database. After a password check and
' confirmations it may clone the database into a named archive that is registered in COMPANY. It
' then takes two backups, snapshots fixed-asset openings and truncates every table not on the keep
' list. Next it rebuilds the opening balances in TblTree and TblTreeMelsavel, zeroes item
' quantities and marks the period closed. It can then create one opening-stock invoice per store
' with positive stock and opens the invoice and opening-entry forms. Steps share the OBJ database
' helper and the ERR text, and any non-empty ERR stops the run before the next destructive step.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Management
Imports DevExpress.Utils.Extensions
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing.SvgPaletteHelper
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmFinalReport
    Inherits XtraForm

    ''' <summary>
    ''' Legacy year-end closing, marked Obsolete in favour of SilaFiscalYearClosingService. The
    ''' order is password, confirmation, package check, an optional archive clone, two backups,
    ''' snapshots, truncation, balance resets, marking the period closed, an opening stock invoice
    ''' per store, then the opening entry form. Each step that deletes data runs only after the
    ''' earlier steps reported success.
    ''' </summary>
    <Obsolete("المسار القديم محفوظ للرجوع البرمجي فقط. استخدم VelratoFiscalYearClosingService.")>
    Private Sub BtnTarhel_Legacy(sender As Object, e As EventArgs)

        ' Called before the password box is shown, so whatever it switches is already in effect
        ' while the user types.
        OBJ.ChangeLanguage("en")

        ' The stored password of the signed-in user, looked up by UserNo in TblUser. It is
        ' compared against the trimmed input below.
        Dim UserPass As String = OBJ.GetValue("SELECT UserPassword FROM TblUser WHERE UserNo=" & User, "UserPassword")
        ' Of the accepted values, only this one gets the shorter confirmation and the question
        ' about opening a new database.
        Dim MasterPass As String = "<MASTER_PASSWORD>"
        Dim args As New XtraInputBoxArgs
        Dim txt As New TextEdit
        ' Masks the typed characters in the input box editor.
        txt.Properties.UseSystemPasswordChar = True
        args.Editor = txt
        args.Caption = "إدخال كلمة مرور"
        args.Prompt = "الرجاء إدخال كلمة مرور الحساب للمتابعة..."
        args.DefaultResponse = ""
        ' A cancelled or blank entry fails the test below, and the method ends without showing any
        ' message.
        Dim pass As String = XtraInputBox.Show(args)
        If IsNothing(pass) = False AndAlso pass.Trim() <> "" Then
            ' Three values are accepted: the user's own password, MasterPass or the fixed support
            ' value. Each comparison uses the trimmed input, so surrounding spaces are ignored.
            If pass.Trim() <> UserPass And pass.Trim() <> MasterPass And pass.Trim() <> "<SUPPORT_PASSWORD>" Then
                XtraMessageBox.Show("عذراً... كلمة المرور غير صحيحة", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub

            Else
                ' The default button is No (Button2), so pressing Enter on either confirmation
                ' cancels. Other passwords get a question that names closing or resetting in this
                ' same database.
                If pass.Trim() = MasterPass Then
                    If XtraMessageBox.Show("هل تريد تأكيد ترحيل النظام ؟", "تأكيد الترحيل", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub
                Else
                    If XtraMessageBox.Show("هل تريد تأكيد ترحيل أو تصفير النظام في نفس قاعدة البيانات هذه؟", "تأكيد الترحيل", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub

                End If

                ' Starts at 0 and is handed to the package validation. The same variable is later
                ' passed to MarkTarheelCompleted when the period is marked closed.
                Dim acc_melsavel_od_id As Long = 0
                ' A False result ends the run before any backup is taken or any data is changed.
                If Not ValidateFinancialPackageForTarheel(acc_melsavel_od_id) Then
                    Exit Sub

                End If


                If True Then

                    ' Defaults to No, so only MasterPass users can reach the archive branch. For
                    ' every other user DRes stays No, and that later makes the opening-entry
                    ' question appear.
                    Dim DRes As DialogResult = Windows.Forms.DialogResult.No
                    If pass.Trim() = MasterPass Then
                        DRes = XtraMessageBox.Show("هل تريد فتح قاعدة بيانات جديدة ؟", "الترحيل", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                    End If


                    ' Yes leads to the archive path: name the old-year database, register it in
                    ' COMPANY, then clone the current database into it.
                    If DRes = DialogResult.Yes Then
                        Dim ask As String = "الـرجـاء إدخـال اسم قاعدة بيانات السنة الماضية للـمـتـابـعـة..."
                        ' The suggested archive name is DataBaseName followed by an underscore and
                        ' the current year.
                        Dim DefaultDBName As String = DataBaseName & "_" & Now.Year
                        Dim DBName_Old As String = XtraInputBox.Show(ask, "اسم قاعدة البيانات", DefaultDBName)
                        ' Leaving the name blank or cancelling ends the run before anything is
                        ' written.
                        If IsNothing(DBName_Old) OrElse DBName_Old.Trim = "" Then
                            Exit Sub

                        Else
                            ' Chooses the connection to the company registry. Online mode uses
                            ' CnServer. A non-empty SQL login uses SQL authentication with name_sa
                            ' and pas_sa against Company_db. Otherwise integrated Windows security
                            ' is used. str_connection_config is not declared in this method.
                            If SilaCloudRuntime.IsOnline Then
                                str_connection_config = VelratoConnectionSettings.CnServer
                            ElseIf Not Object.Equals(VelratoConnectionSettings.name_sa, "") Then
                                str_connection_config = "Data Source=" + VelratoConnectionSettings.server_name + ";Initial Catalog=" + VelratoConnectionSettings.Company_db + ";User ID=" + VelratoConnectionSettings.name_sa + ";password=" + VelratoConnectionSettings.pas_sa + ";Integrated Security=false"
                            Else
                                str_connection_config = " Data Source=" + VelratoConnectionSettings.server_name + ";Initial Catalog=" + VelratoConnectionSettings.Company_db + ";Integrated Security=True"
                            End If

                            Dim con As New SqlConnection(str_connection_config)

                            If con.State = ConnectionState.Open Then
                                con.Close()
                            End If
                            con.Open()
                            Dim table As DataTable = New DataTable
                            table.Clear()
                            ' Only the first row's COMPANY value is used, to suggest the archive's
                            ' activity name.
                            Dim sql_company As String = "select COMPANY,databasename  from COMPANY "

                            Dim adp_company As New SqlDataAdapter(sql_company, con)

                            adp_company.Fill(table)
                            Dim CompanyName As String = ""
                            If Not IsNothing(table) AndAlso table.Rows.Count > 0 Then
                                ' The suggestion is the first company name, then " - ", then the
                                ' current year.
                                CompanyName = table.Rows(0)("COMPANY") & " - " & Now.Year

                            End If
                            con.Close()


                            ' A blank or cancelled name ends the run, and at this point nothing
                            ' has been written yet.
                            Dim CompName As String = XtraInputBox.Show("الـرجـاء إدخـال اسم النشاط للسنة الماضية للـمـتـابـعـة...", "اسم قاعدة البيانات", CompanyName)
                            If IsNothing(CompName) OrElse CompName.Trim = "" Then
                                Exit Sub
                            End If

                            Dim CurrentServerName As String = ServerName
                            ' The current database is the clone source. The archive name typed
                            ' above becomes the restore target.
                            Dim DBName As String = DataBaseName
                            Dim conn As New SqlConnection(str_connection_config)
                            If conn.State = ConnectionState.Open Then
                                conn.Close()
                            End If

                            conn.Open()
                            ' The archive is registered in COMPANY before the clone runs. If the
                            ' clone fails, this row is removed again.
                            Dim c As New SqlCommand("insert into COMPANY(COMPANY,databasename)values( @COMPANY,@databasename )", conn)
                            c.Parameters.AddWithValue("@COMPANY", CompName)
                            c.Parameters.AddWithValue("@databasename", DBName_Old)
                            ' Parameters carry both names, so quotes typed in either name do not
                            ' break the insert.
                            c.ExecuteNonQuery()
                            conn.Close()


                            ' SQL Server writes this .bak file, so the path is resolved on the
                            ' database server. The DATA folder must already exist there for the
                            ' backup to succeed. The name is the archive name followed by a
                            ' timestamp.
                            Dim backupFile6 As String = Application.StartupPath & "\DATA\" & DBName_Old & Format(Now(), "yyyy-MM-dd_hh.mm.ss").ToString() & ".bak"


                            ' Ends with a backslash because the script appends the target name
                            ' directly. For example, target Shop_Old gives DATA\Shop_Old.mdf and
                            ' DATA\Shop_Old_log.ldf.
                            Dim DirPath As String = Application.StartupPath & "\DATA\"

                            ' The script first takes a COPY_ONLY compressed backup, which does not
                            ' disturb the regular backup chain. It then reads the logical names of
                            ' the data file (type 0) and log file (type 1) through dynamic SQL.
                            ' Finally it restores under the target name, with MOVE to new file
                            ' names and REPLACE, which overwrites any existing database of that
                            ' name.
                            Dim _sql As String = "
/* =====================================================
   Database Clone Script (SAFE VERSION)
===================================================== */
SET NOCOUNT ON;

DECLARE 
    @SourceDB   SYSNAME = @pSourceDB,
    @TargetDB   SYSNAME = @pTargetDB,
    @BackupPath NVARCHAR(400) = @pBackupPath,
    @DataPath   NVARCHAR(400) = @pDataPath,
    @LogicalData SYSNAME,
    @LogicalLog  SYSNAME,
    @DataFile NVARCHAR(400),
    @LogFile  NVARCHAR(400),
    @SQL NVARCHAR(MAX);

/* =====================================================
   1️⃣ Backup
===================================================== */
BACKUP DATABASE @SourceDB
TO DISK = @BackupPath
WITH INIT, COPY_ONLY, COMPRESSION, STATS = 10;

/* =====================================================
   2️⃣ جلب Logical Names من القاعدة الأصلية (الطريقة الصحيحة)
===================================================== */
SET @SQL = N'
SELECT 
    @LogicalData = name
FROM ' + QUOTENAME(@SourceDB) + '.sys.database_files
WHERE type = 0;

SELECT 
    @LogicalLog = name
FROM ' + QUOTENAME(@SourceDB) + '.sys.database_files
WHERE type = 1;
';

EXEC sp_executesql 
    @SQL,
    N'@LogicalData SYSNAME OUTPUT, @LogicalLog SYSNAME OUTPUT',
    @LogicalData OUTPUT,
    @LogicalLog OUTPUT;

/* =====================================================
   3️⃣ تحديد أسماء الملفات الجديدة
===================================================== */
SET @DataFile = @DataPath + @TargetDB + '.mdf';
SET @LogFile  = @DataPath + @TargetDB + '_log.ldf';

/* =====================================================
   4️⃣ Restore باسم وملفات جديدة
===================================================== */
SET @SQL = N'
RESTORE DATABASE ' + QUOTENAME(@TargetDB) + '
FROM DISK = N''' + REPLACE(@BackupPath, '''', '''''') + '''
WITH
    MOVE N''' + REPLACE(@LogicalData, '''', '''''') + ''' TO N''' + REPLACE(@DataFile, '''', '''''') + ''',
    MOVE N''' + REPLACE(@LogicalLog, '''', '''''')  + ''' TO N''' + REPLACE(@LogFile, '''', '''''')  + ''',
    REPLACE,
    RECOVERY,
    STATS = 10;
';

EXEC (@SQL);

/* =====================================================
   Done
===================================================== */
PRINT N'✔ تم نسخ قاعدة البيانات بنجاح';
PRINT N'Database : ' + @TargetDB;
PRINT N'MDF : ' + @DataFile;
PRINT N'LDF : ' + @LogFile;

"

                            ' Runs on OBJ.SQLconn against the current database, which must be open
                            ' here. A failure of this archive step is handled here and ends the run
                            ' before the Try below.
                            With New SqlCommand(_sql, OBJ.SQLconn)

                                .CommandType = CommandType.Text

                                ' A timeout of 0 lets the command wait without limit, since a
                                ' backup and restore of a large database can run long.
                                .CommandTimeout = 0

                                ' These map onto @pSourceDB, @pTargetDB, @pBackupPath and
                                ' @pDataPath, which the script copies into its own variables.
                                .Parameters.AddWithValue("@pSourceDB", DBName)
                                .Parameters.AddWithValue("@pTargetDB", DBName_Old)
                                .Parameters.AddWithValue("@pBackupPath", backupFile6)
                                .Parameters.AddWithValue("@pDataPath", DirPath)

                                Try
                                    .ExecuteNonQuery()
                                Catch cloneEx As Exception
                                    ' Removes the COMPANY row added before the clone. It matches
                                    ' both the name and the database name, and TOP (1) removes a
                                    ' single row, so an earlier identical registration survives.
                                    Try
                                        Using undoConn As New SqlConnection(str_connection_config)
                                            undoConn.Open()
                                            Dim undo As New SqlCommand("delete top (1) from COMPANY where COMPANY=@COMPANY and databasename=@databasename", undoConn)
                                            undo.Parameters.AddWithValue("@COMPANY", CompName)
                                            undo.Parameters.AddWithValue("@databasename", DBName_Old)
                                            undo.ExecuteNonQuery()
                                        End Using
                                    Catch
                                    End Try
                                    FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", cloneEx, "FrmFinalReport.BtnTarhel_Legacy", Me, cloneEx.Message, MessageBoxIcon.Exclamation, "")
                                    ' Ends before the backups and truncation, so the current
                                    ' database is left unchanged.
                                    Exit Sub
                                End Try

                            End With


                        End If

                    End If
                    ' Everything from the backups to the opening forms is inside this Try. An
                    ' exception goes to the Catch below, and Finally runs on every exit, including
                    ' each Exit Sub.
                    Try

                        Dim backup_path As String = ""
                        ' Builds the first backup path with the "BeforeTarheel_" prefix. A False
                        ' result ends the run before any backup is taken.
                        If Not VelratoBackupFolderService.BuildDatabaseBackupPath("BeforeTarheel_", backup_path, True, Nothing) Then
                            Exit Sub

                        End If

                        ' An empty AccessPort selects the overload that takes no port.
                        If AccessPort = "" Then

                            ERR = OBJ.BackupDataBase(ServerName, DataBaseName, UserID, UserPassword, backup_path)

                        Else

                            ERR = OBJ.BackupDataBase(ServerName, AccessPort, DataBaseName, UserID, UserPassword, backup_path)

                        End If

                        Dim TitleMsg As String = "يـوجد خـطـأ في النسخ الإحتياطي, الرجاء الاتصال بمشرف النظام"
                        ' Success is recognised only by exact equality with the success message
                        ' BackupDataBase returns. Any other text counts as failure and stops the
                        ' run.
                        If ERR <> "تمت عملية النسخ الإحتياطي بنجاح" Then

                            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", TitleMsg & ControlChars.NewLine & ERR, "FrmFinalReport.BtnTarhel_Legacy", Me, MessageBoxIcon.Exclamation)
                            Exit Sub

                        End If
                        ' The second backup always goes under the application's DATA folder:
                        ' database name, then "BeforeTarheel_", then a timestamp. It does not
                        ' depend on the path service used for the first backup.
                        Dim AddDoc As String = Application.StartupPath & "\DATA\" & DataBaseName & "BeforeTarheel_" & Format(Now(), "yyyy-MM-dd_hh.mm.ss").ToString() & ".bak"
                        ' The folder is created if it is missing, so this backup path always has a
                        ' directory.
                        If Not IO.Directory.Exists(Application.StartupPath & "\DATA") Then

                            Directory.CreateDirectory(Application.StartupPath & "\DATA")
                        End If
                        If AccessPort = "" Then

                            ERR = OBJ.BackupDataBase(ServerName, DataBaseName, UserID, UserPassword, AddDoc)
                        Else

                            ERR = OBJ.BackupDataBase(ServerName, AccessPort, DataBaseName, UserID, UserPassword, AddDoc)
                        End If

                        ' Same exact-text test as the first backup. Both backups must succeed
                        ' before anything is truncated.
                        If ERR <> "تمت عملية النسخ الإحتياطي بنجاح" Then

                            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", TitleMsg & ControlChars.NewLine & ERR, "FrmFinalReport.BtnTarhel_Legacy", Me, MessageBoxIcon.Exclamation)
                            Exit Sub

                        End If
                        ' Stock value is read here, before ItemMelsavel is zeroed further down. Its
                        ' sign later decides whether opening stock invoices are offered and
                        ' created.
                        Dim amount_fatorasay2 As Object = OBJ.ToDec(OBJ.GetValue("SELECT FORMAT(SUM(ItemMelsavel*ItemCost),'n3') AS Almakhzon FROM TblItem", "Almakhzon"), "n3")


                        Dim st_open_fixed As String = ""
                        ' Fixed-asset opening data is captured before truncation, because the
                        ' tables that hold it may be emptied below. It is written back by
                        ' RestoreFixedAssetOpeningBalances. Any error comes back as text in
                        ' st_open_fixed.
                        Dim open_fixed As DataTable = CaptureFixedAssetOpeningSnapshot(st_open_fixed)

                        ' A capture error stops the run before any table is touched.
                        If st_open_fixed.Trim() <> "" Then
                            XtraMessageBox.Show("يـوجد خـطـأ في تجهيز افتتاح الأصول الثابتة" & vbNewLine &
                                                st_open_fixed, "الترحيل",
                                                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            ' The wait form is shown and closed at once, and each call swallows
                            ' its own error. The same pair repeats before every later exit and
                            ' again in Finally.
                            Try
                                SplashScreenManager.ShowDefaultWaitForm()
                            Catch
                            End Try
                            Try
                                SplashScreenManager.CloseDefaultWaitForm()
                            Catch
                            End Try
                            Exit Sub

                        End If

                        ' Tables whose names are in this set are kept. Matching uses the table
                        ' name only, so the same name in any schema is kept.
                        Dim tarheel_keep_tables As HashSet(Of String) = BuildTarheelKeepTables()
                        ' Lists every base table in every schema. TarheelTableSqlName joins schema
                        ' and name into the name used by TRUNCATE.
                        Dim dt_schemas As DataTable = OBJ.GetDataTable("SELECT TABLE_SCHEMA, TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE='BASE TABLE' ORDER BY TABLE_SCHEMA, TABLE_NAME")

                        Dim DRes1 As DialogResult

                        If Not IsNothing(dt_schemas) Then

                            ' ERR still holds the backup success text, so it is cleared here. From
                            ' now on, any non-empty ERR means a failure.
                            ERR = ""
                            Dim table_name As String = ""
                            Dim schema_name As String = ""

                            ' First delete the relationed tables

                            For i As Integer = 0 To dt_schemas.Rows.Count - 1

                                schema_name = Convert.ToString(dt_schemas.Rows(i)("TABLE_SCHEMA")).Trim()

                                table_name = Convert.ToString(dt_schemas.Rows(i)("TABLE_NAME")).Trim()
                                ' TRUNCATE fails on a table that a foreign key references. Such
                                ' errors are appended to ERR and the loop continues, so several
                                ' failures can be reported together. TRUNCATE also resets identity
                                ' columns to their seed.
                                If Not tarheel_keep_tables.Contains(table_name) Then
                                    ERR += OBJ.SqlCommand("TRUNCATE TABLE " & TarheelTableSqlName(schema_name, table_name), False)
                                End If


                            Next
                            ' If any truncation failed, the run stops before the balances are
                            ' touched. Tables already truncated stay empty, and the two backups
                            ' are the way back.
                            If ERR.Trim <> "" Then
                                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "يـوجد خـطـأ في مسـح الحركة المالية" & vbNewLine & ERR, "FrmFinalReport.BtnTarhel_Legacy", Me, MessageBoxIcon.Warning)
                                Try
                                    SplashScreenManager.ShowDefaultWaitForm()
                                Catch
                                End Try
                                Try
                                    SplashScreenManager.CloseDefaultWaitForm()
                                Catch
                                End Try
                                Exit Sub

                            End If
                            ' Writes the snapshot taken before truncation back as fixed-asset
                            ' opening balances. Any error text is added to ERR.
                            ERR += RestoreFixedAssetOpeningBalances(open_fixed)
                            If ERR.Trim <> "" Then
                                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "يـوجد خـطـأ في ترحيل افتتاح الأصول الثابتة" & vbNewLine & ERR, "FrmFinalReport.BtnTarhel_Legacy", Me, MessageBoxIcon.Warning)
                                Try
                                    SplashScreenManager.ShowDefaultWaitForm()
                                Catch
                                End Try
                                Try
                                    SplashScreenManager.CloseDefaultWaitForm()
                                Catch
                                End Try
                                Exit Sub

                            End If

                            ' Second clear all taree_melsavel in all treeBalances
                            Dim tarheel_filter As String = BuildTarheelClearTreeMelsavelFilter()
                            ' An empty filter means no accounts could be chosen for zeroing. The
                            ' run stops here, after truncation but before any balance update.
                            If tarheel_filter.Trim() = "" Then
                                XtraMessageBox.Show("تعذر تحديد الحسابات المطلوب تصفير أرصدتها.", "الترحيل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Try
                                    SplashScreenManager.ShowDefaultWaitForm()
                                Catch
                                End Try
                                Try
                                    SplashScreenManager.CloseDefaultWaitForm()
                                Catch
                                End Try
                                Exit Sub
                            End If
                            ' The same account set is zeroed in TblTree.TreeMelsavel and in
                            ' TblTreeMelsavel.TreeCurrMelsavel, so both tables agree after closing.
                            Dim clear_tree_melsavel_sql As String =
                                "UPDATE TblTree SET TreeMelsavel=0 WHERE TreeID IN (SELECT TreeID FROM ViewTree WHERE " & tarheel_filter & ") "
                            ' Each SqlCommand call returns error text, which is appended to ERR.
                            ' The run continues, and all the updates are checked together further
                            ' down.
                            ERR += OBJ.SqlCommand(clear_tree_melsavel_sql, False)

                            Dim clear_tree_stok_sql As String =
                                "UPDATE TblTreeMelsavel SET TreeCurrMelsavel=0 WHERE TreeID IN (SELECT TreeID FROM ViewTree WHERE " & tarheel_filter & ") "
                            ERR += OBJ.SqlCommand(clear_tree_stok_sql, False)

                            ' With TreeJardType 0, the first-stock account takes the current stock
                            ' value, SUM(ItemMelsavel*ItemCost). For example, 10 units at 2.5 plus 4
                            ' units at 1.25 gives 30.000. This must run before ItemMelsavel is reset
                            ' to 0.
                            If ProgDr("TreeJardType") = 0 Then
                                ' This is the same query used for amount_fatorasay2. ItemMelsavel
                                ' has not been reset yet, so both reads see the same quantities.
                                Dim make_first_zero_sql As String = "SELECT FORMAT(SUM(ItemMelsavel*ItemCost),'n3') AS Almakhzon FROM TblItem"

                                Dim amount_fatorasay As String =
                                    OBJ.GetValue(make_first_zero_sql, "Almakhzon")

                                Dim amount_fatorasay22 As Object = OBJ.ToDec(amount_fatorasay, "n3")

                                ' The stock value goes into the account named by
                                ' TreeDr("TreeID_MakhzonFirst"). If that account is in the filter
                                ' above, it was zeroed first and is set here.
                                Dim make_first_zero As String =
                                    "UPDATE TblTree SET TreeMelsavel=" & OBJ.ToDec(amount_fatorasay22) &
                                    " WHERE TreeID=" & OBJ.ToDec(TreeDr("TreeID_MakhzonFirst"))

                                ERR += OBJ.SqlCommand(make_first_zero, False)

                            End If


                            ' Sets the profit account to |sum of negative balances| minus the sum
                            ' of positive balances. The subqueries see values from before this
                            ' UPDATE, including this account's own. For example, +500, +200 and
                            ' -650 give 650 - 700 = -50. If no row is negative, or none is
                            ' positive, SUM yields NULL and so does TreeMelsavel.
                            Dim make_Alrebah_zero As String = "UPDATE TblTree SET TreeMelsavel=((SELECT ABS(SUM(TreeMelsavel)) FROM TblTree WHERE TreeMelsavel<0) - (SELECT SUM(TreeMelsavel) FROM TblTree WHERE TreeMelsavel>0)) WHERE TreeID=" & OBJ.ToDec(TreeDr("TreeID_Alrebah"))

                            ' Runs after the tree balances are cleared and the first-stock account
                            ' is set, so the subqueries see only the balances that are left.
                            ERR += OBJ.SqlCommand(make_Alrebah_zero, False)

                            ' Invoices were truncated above, so links from TblGarmetraAmal to them are
                            ' cleared.
                            ERR += OBJ.SqlCommand("UPDATE TblGarmetraAmal SET FatoraID=NULL, FatoraType=NULL", False)

                            ' Positive balances become the debit opening (MelsavelFirstMa). Negative
                            ' balances become the credit opening (MelsavelFirstDa), keeping their
                            ' sign. A zero balance matches neither UPDATE, so its old opening
                            ' values remain. This runs after the profit account update so that
                            ' account is included.
                            Dim make_first_lastPeriod As String =
                            "
UPDATE TblTree SET MelsavelFirstMa=TreeMelsavel, MelsavelFirstDa=0 WHERE TreeMelsavel>0
UPDATE TblTree SET MelsavelFirstMa=0, MelsavelFirstDa=TreeMelsavel WHERE TreeMelsavel<0

UPDATE TblItem SET ItemMelsavel=0
"
                            ' ItemMelsavel is reset only here, after both stock-value reads that
                            ' depend on it.
                            ERR += OBJ.SqlCommand(make_first_lastPeriod, False)


                            ' Any error from the balance updates stops the run before the period
                            ' is marked closed.
                            If ERR.Trim <> "" Then
                                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "يـوجد خـطـأ في مسـح الحركة المالية" & vbNewLine & ERR, "FrmFinalReport.BtnTarhel_Legacy", Me, MessageBoxIcon.Warning)
                                Try
                                    SplashScreenManager.ShowDefaultWaitForm()
                                Catch
                                End Try
                                Try
                                    SplashScreenManager.CloseDefaultWaitForm()
                                Catch
                                End Try
                                Exit Sub

                            End If
                            ' The period is marked closed only when every earlier step returned an
                            ' empty error text. acc_melsavel_od_id is the value passed through
                            ' ValidateFinancialPackageForTarheel.
                            Dim mark_done_error As String = SilaFinancialStatementsService.MarkTarheelCompleted(acc_melsavel_od_id)
                            ' If marking fails, the user is told the movements were closed anyway.
                            ' The run stops, and the balance changes already made stay in place.
                            If mark_done_error.Trim <> "" Then
                                XtraMessageBox.Show("تم ترحيل الحركة، لكن تعذر تعليم الفترة المالية بأنها مرحلة:" & vbNewLine & mark_done_error, "الترحيل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit Sub
                            End If

                        Else
                            ' Reached when the table list could not be read. Nothing has been
                            ' truncated on this path.
                            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "يـوجد خـطـأ في مسـح الحركة المالية" & vbNewLine & ERR, "FrmFinalReport.BtnTarhel_Legacy", Me, MessageBoxIcon.Warning)
                            Try
                                SplashScreenManager.ShowDefaultWaitForm()
                            Catch
                            End Try
                            Try
                                SplashScreenManager.CloseDefaultWaitForm()
                            Catch
                            End Try
                            Exit Sub

                        End If

                        ' On the archive path (DRes Yes) there is no question, so the run goes
                        ' straight on to the opening invoices.
                        DRes1 = DialogResult.Yes
                        If DRes = DialogResult.No Then
                            Dim fatorhMsg As String = ""
                            ' The prompt mentions an opening-stock invoice only when the stock
                            ' value read before the reset was positive.
                            If amount_fatorasay2 > 0 Then

                                fatorhMsg = "وفاتورة مخزون أول المدة"

                            End If
                            DRes1 = XtraMessageBox.Show("هل تريد إنشاء قيد إفتتاحي " & fatorhMsg & " ؟", "تأكيد الترحيل", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                        End If
                        ' A No, or a result of -1, ends here with the closing already done. Only
                        ' the opening invoices and opening-entry form are skipped.
                        If DRes1 = DialogResult.No OrElse DRes1 = CType(-1, DialogResult) Then Exit Sub

                        '' create new fatora with addresh id=1 ;
                        If amount_fatorasay2 > 0 Then

                            Dim name_of_Sheet As String = ""
                            Dim DocumentTypeForSearch As Integer = 0
                            Dim EntryName As String = ""
                            Dim DocumentType As Integer = 6 ' invoice pro or open

                            '' clear HideRow of source
                            Dim dt_Sheet As DataTable = New DataTable
                            ' Sheets of this document type are the ones offered for the
                            ' opening-stock invoice.
                            Dim DocLike As Integer = 6 ' GL_Open
                            If DocLike <> 0 Then
                                Dim BranchCondition = VelratoBranchScope.ViewBookCondition("BranchID")
                                ' A non-zero user sees only the sheets linked to their group in
                                ' TblGroupAndSheet. User 0 sees every sheet of this type within
                                ' the branch scope.
                                If OBJ.ToDec(User) <> 0 Then
                                    BranchCondition = BranchCondition & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"

                                End If

                                dt_Sheet = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & DocLike & BranchCondition)

                                ' Without a sheet no invoice can be made, so the run ends after
                                ' the closing.
                                If IsNothing(dt_Sheet) OrElse dt_Sheet.Rows.Count = 0 Then
                                    XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Exit Sub
                                End If
                                Dim Count_Rows As Integer = dt_Sheet.Rows.Count
                                ' More than one sheet opens a picker. Its columns return SheetID
                                ' as the number, SheetName as the name and TblNoName as Col5,
                                ' which becomes EntryName.
                                If Count_Rows > 1 Then

                                    Dim Frm As New FrmSearch
                                    Dim Query2 As String = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & DocLike & BranchCondition
                                    Frm.Query = Query2
                                    Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                                    Frm.Height = 400
                                    Frm.Text = "الـرجـاء إخـتـيـار دفـتـر"
                                    Frm.ShowDialog()
                                    ' A returned number of 0 means nothing was chosen.
                                    If Frm.ReturnedNo = 0 Then Exit Sub
                                    DocumentTypeForSearch = OBJ.ToDec(Frm.ReturnedNo)
                                    name_of_Sheet = Frm.ReturnedName
                                    EntryName = Frm.ReturnedCol5
                                    ' Reloads the chosen sheet, so dt_Sheet holds that sheet's row
                                    ' rather than the whole list.
                                    dt_Sheet = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentTypeForSearch)
                                    If IsNothing(dt_Sheet) OrElse dt_Sheet.Rows.Count = 0 Then
                                        XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Exit Sub
                                    End If
                                ElseIf Count_Rows = 1 Then
                                    ' A single sheet is taken without asking.
                                    DocumentTypeForSearch = OBJ.ToDec(dt_Sheet.Rows(0)("SheetID"))
                                    name_of_Sheet = dt_Sheet.Rows(0)("SheetName")
                                    EntryName = dt_Sheet.Rows(0)("TblNoName")
                                End If

                            Else
                                XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit Sub
                            End If
                            ' Final guard: a sheet whose TblNoName is blank leaves EntryName empty
                            ' and stops here. EntryName is the table where each new header is
                            ' first added.
                            If (IsNothing(dt_Sheet) OrElse dt_Sheet.Rows.Count = 0) Or
                       DocLike = 0 Or
                       DocumentTypeForSearch = 0 Or
                       EntryName = "" Then
                                XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit Sub
                            End If
                            Dim dr = dt_Sheet.Rows(0)
                            Dim MSG As String = ""

                            ' حفظ راس الفاتورة ..........................
                            Dim TreeID As Integer = 0
                            Dim TreeCostID As Integer = 0
                            Dim FromTreeCostID As Integer = 0
                            Dim ToTreeCostID As Integer = 0
                            Dim FatoraID As Long = 0
                            Dim DocumentDate As Date = Now
                            Dim FromStoreID As Long = 0 ' \كود المخزن مصدر 
                            Dim ToStoreID As Long = 0 ' \كود المخزن الوجهة 
                            Dim CurrID As Long = OBJ.ToDec(SysCurrID)
                            ' The exchange rate is 1, so the unit price CurrSar equals ItemCost
                            ' rounded to three decimals, and Sar equals CurrSar.
                            Dim CurrSarf As Decimal = OBJ.ToDec(1)
                            Dim ItemID As Long = 0
                            Dim ItemNA As String = ""
                            ' Stays empty, so the IsDate test below fails and no SlahiaDate text
                            ' is passed on.
                            Dim GLEndPerioud As String = ""
                            Dim UnitID As Long = 0

                            Dim UnitKmia As Decimal = 0
                            Dim fatoraKmia As Decimal = 0
                            Dim Kmia As Decimal = 0
                            Dim KmiaShra As Decimal = 0
                            Dim KmiaPay As Decimal = 0
                            Dim CurrSar As Decimal = 0
                            Dim Sum As Decimal = 0
                            Dim ItemCost As Decimal = 0
                            Dim Note As String = ""
                            Dim RecNote As String = Format(Now, "yyMMddHHmmss")
                            Dim IsEntajRow As Integer = 0
                            Dim HideRow As Integer = 0
                            ' Every row of TblStore is visited. The positive-stock test below
                            ' decides which stores get an invoice.
                            Dim dt_store As DataTable = OBJ.GetDataTable("SELECT * FROM TblStore")

                            ' One invoice is made per store whose total StoreMelsavel is positive.
                            ' Stores with a total of zero or less are skipped. Within a store, any
                            ' non-zero item quantity is written, negative ones included.
                            For i_item As Integer = 0 To dt_store.Rows.Count - 1

                                Dim store_current As Long = OBJ.ToDec(dt_store.Rows(i_item)("StoreID"))
                                Dim checkSql As String = "SELECT SUM(b.StoreMelsavel) AS StoreMelsavel FROM TblItem a JOIN TblStoreItem b ON  a.ItemId=b.ItemID WHERE StoreID=" & store_current & " AND Del<>1"

                                Dim check As Object = OBJ.ToDec(OBJ.GetValue(checkSql, "StoreMelsavel"))

                                ' A total of zero or less skips the store before any header is
                                ' written.
                                If check <= 0 Then Continue For
                                ' Reset for every store, so each store gets its own new header
                                ' row.
                                FatoraID = 0

                                If OBJ.ToDec(FatoraID) = 0 Then
                                    ' new Fatora
                                    ERR = OBJ.AddFieldRow(EntryName, New Dictionary(Of String, Object) From {
                                       {"SaveUser", User}}
                                                  )
                                    ' A header failure stops the whole run. Invoices already made
                                    ' for earlier stores stay in place.
                                    If ERR.Trim() <> "" Then
                                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & ControlChars.NewLine & ERR.Trim(), "FrmFinalReport.BtnTarhel_Legacy", Me, MessageBoxIcon.Error)
                                        Exit Sub
                                    Else
                                        ' The new FatoraID is the highest FatoraID in EntryName
                                        ' saved by this user. This depends on the row just added
                                        ' being that user's newest.
                                        FatoraID = OBJ.ToDec(OBJ.GetMaxID(EntryName, "FatoraID", "WHERE SaveUser=" & User))
                                    End If

                                    ' The header is saved with DocumentWait 1, the current date
                                    ' and time, the store, and the system currency at rate 1.
                                    Dim Rows1 As New Dictionary(Of String, Object) From {
                                        {"FatoraID", FatoraID},
                                        {"DocumentType", DocumentTypeForSearch},
                                        {"TreeID", TreeID},
                                        {"TreeCostID", TreeCostID},
                                        {"FromTreeCostID", FromTreeCostID},
                                                                {"ToTreeCostID", ToTreeCostID},
                                                                {"DocumentDate", DocumentDate},
                                             {"DocumentWait", 1},
                                        {"StoreID", store_current},
                                        {"FromStoreID", FromStoreID},
                                        {"ToStoreID", ToStoreID},
                                        {"SaveUser", User},
                                        {"SaveDate", Format(Now(), "yyyy-MM-dd")},
                                        {"SaveTime", Format(Now(), "HH:mm:ss")},
                                        {"CurrID", OBJ.ToDec(CurrID)},
                                        {"CurrSarf", OBJ.ToDec(CurrSarf)},
                                        {"FatoraNote", Note},
                                        {"Del", 0}
                                    }
                                    ERR = OBJ.AddFieldRow("TblFatora", Rows1)
                                    ' A failed TblFatora insert stops the run. The row already
                                    ' added to EntryName stays.
                                    If ERR.Trim() <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & ControlChars.NewLine & ERR.Trim(), "FrmFinalReport.BtnTarhel_Legacy", Me, MessageBoxIcon.Error) : Exit Sub
                                Else
                                    OBJ.SqlCommand("DELETE FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID) & " AND DocumentType=" & DocumentTypeForSearch & "", False)
                                End If

                                ' Each store item is joined to its item for name and cost. The
                                ' unit is the item's first unit with UnitDefult=1, so quantities
                                ' are taken in the default unit.
                                Dim dt As DataTable = OBJ.GetDataTable("SELECT a.*, b.ItemID, b.ItemName, b.ItemCost, (SELECT TOP(1) UnitID FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1) AS UnitID FROM TblStoreItem a JOIN TblItem b ON a.ItemID=b.ItemID WHERE a.StoreID=" & store_current)
                                For i As Integer = 0 To dt.Rows.Count - 1
                                    ItemID = OBJ.ToDec(dt.Rows(i)("ItemID"))
                                    ItemNA = dt.Rows(i)("ItemName").ToString.Trim.Replace(",", " ")
                                    Dim StoreMelsavel = OBJ.ToDec(dt.Rows(i)("StoreMelsavel"))
                                    UnitID = OBJ.ToDec(dt.Rows(i)("UnitID"))
                                    UnitKmia = 1
                                    ' The store balance fills every quantity field. For example,
                                    ' StoreMelsavel 10 with ItemCost 2.5 gives CurrSar 2.500 and
                                    ' Sum 25.000.
                                    fatoraKmia = StoreMelsavel
                                    Kmia = StoreMelsavel
                                    KmiaShra = StoreMelsavel
                                    KmiaPay = 0
                                    CurrSar = OBJ.ToDec(OBJ.ToDec(dt.Rows(i)("ItemCost")) / OBJ.ToDec(CurrSarf), "n3")
                                    Sum = (CurrSar * Kmia)
                                    ItemCost = OBJ.ToDec(dt.Rows(i)("ItemCost"))
                                    RecNote = Format(Now, "yyMMddHHmmss")
                                    IsEntajRow = 0
                                    HideRow = 0
                                    ' An item with no ID or no default unit is noted in MSG and
                                    ' skipped. The other items of the store are still written.
                                    If OBJ.ToDec(ItemID) = 0 Or OBJ.ToDec(UnitID) = 0 Then
                                        MSG = MSG & "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(ItemID) & " - " & ItemNA & " ] " & vbNewLine
                                        Continue For
                                    End If

                                    Dim StrAdd As String = ""
                                    If IsDate(GLEndPerioud.Trim) Then
                                        StrAdd = ", SlahiaDate=" & Format(CDate(GLEndPerioud), "yyyy-MM-dd")
                                    End If
                                    ' Zero quantities are not written. Negative store balances are
                                    ' written with their sign.
                                    If fatoraKmia <> 0 Then
                                        ERR = OBJ.AddFieldRow("TblFatoraHaraka", SilaDataAccess.WithGeneratedExpiryField(
                                            New Dictionary(Of String, Object) From {{"FatoraID", OBJ.ToDec(FatoraID)},
                                                                                {"DocumentType", DocumentTypeForSearch},
                                                                                {"TreeCostID", OBJ.ToDec(TreeCostID)},
                                                                                {"ItemID", OBJ.ToDec(ItemID)},
                                                                                {"ItemName", ItemNA},
                                                                                {"UnitID", OBJ.ToDec(UnitID)},
                                                                                {"UnitKmia", OBJ.ToDec(UnitKmia)},
                                                                                {"FatoraKmia", OBJ.ToDec(fatoraKmia)},
                                                                                {"Kmia", OBJ.ToDec(Kmia)},
                                                                                {"KmiaShra", OBJ.ToDec(KmiaShra)},
                                                                                {"KmiaPay", OBJ.ToDec(KmiaPay)},
                                                                                {"CurrSar", OBJ.ToDec(CurrSar)},
                                                                                {"Sar", OBJ.ToDec(CurrSar * CurrSarf)},
                                                                                {"Sum", OBJ.ToDec(Sum)},
                                                                                {"ItemCost", OBJ.ToDec(ItemCost)},
                                                                                {"Note", Note},
                                                                                {"RecNote", RecNote},
                                                                                {"CurrID", OBJ.ToDec(CurrID)},
                                                                                {"CurrSarf", OBJ.ToDec(CurrSarf)},
                                                                                {"StoreID", OBJ.ToDec(store_current)},
                                                                                {"IsEntajRow", IsEntajRow},
                                                                                {"HideRow", HideRow}},
    StrAdd))
                                    End If
                                    ' Row failures are collected in MSG and shown once after all
                                    ' stores are done, without stopping the loop.
                                    If ERR.Trim() <> "" Then MSG = MSG & "خـطأ في حفظ بيانات الصـنف: [ " & OBJ.ToDec(ItemID) & " - " & ItemNA & " ] " & vbNewLine
                                Next
                                ' One history entry is recorded per store invoice, giving the
                                ' sheet name and FatoraID.
                                Dim addHistoryFatora As String = "حفظ فاتورة مخزون أول المدة كـ  [ " & name_of_Sheet & " ] " & "رقم: [ " & FatoraID & " ] " & "عند الساعة: " & Now & " "

                                SetUserHistory(DocumentTypeForSearch, FatoraID, "فاتورة مخزون أول", addHistoryFatora)

                            Next
                            If MSG.Trim <> "" Then : XtraMessageBox.Show("لم يتم حفظ بعض السجلات" & vbNewLine & MSG.Trim, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error) : End If

                            ' Tells the user to approve the stock count in opening stock next, and
                            ' then open the opening entry to pull in the account balances.
                            XtraMessageBox.Show("تم ترحيل النظام بنجاح, يجب الان الذهاب إلى مخزون أول المدة لأعتماد الجرد, ومن ثم للقيد الإفتتاحي لكي تجلب أرصدة الحسابات", "الترحيل", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Try
                                SplashScreenManager.ShowDefaultWaitForm()
                            Catch
                            End Try
                            Try
                                Try
                                    SplashScreenManager.CloseDefaultWaitForm()
                                Catch
                                End Try
                            Catch
                            End Try

                            Dim _FrmFatora As New FrmFatora
                            _FrmFatora.DocumentType_Sheet = DocumentTypeForSearch
                            _FrmFatora.SelectedFatoraID = 1
                            _FrmFatora.MinimizeBox = False
                            ' Shown modally, so the opening-entry form below appears only after
                            ' this form closes.
                            _FrmFatora.ShowDialog()

                        End If

                        ' run the calculation for qayma aboning account
                        Dim FrmQ As New FrmQaidMaly : FrmQ.FormType_Number = 11 : FrmQ.GetTreeMelsavel_Click = True : FrmQ.ShowDialog(Me)

                        ' The opening-entry form above is opened on both the invoice and
                        ' no-invoice paths, with FormType_Number 11 and GetTreeMelsavel_Click set.
                        Try
                            SplashScreenManager.ShowDefaultWaitForm()
                        Catch
                        End Try
                        Try
                            SplashScreenManager.CloseDefaultWaitForm()
                        Catch
                        End Try
                        ' Normal end of a completed close. Finally still runs before the method
                        ' returns.
                        Exit Sub
                    Catch ex As Exception

                        Try
                            SplashScreenManager.ShowDefaultWaitForm()
                        Catch
                        End Try
                        Try
                            SplashScreenManager.CloseDefaultWaitForm()
                        Catch
                        End Try

                        ' Reports any exception raised after the backups. Steps already finished,
                        ' such as truncation or balance updates, are not rolled back.
                        FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFinalReport.BtnTarhel_Legacy", Me, ex.Message, MessageBoxIcon.Exclamation, "")

                        Exit Sub
                    Finally
                        ' Runs on every exit from the Try above, so the show-then-close pair also
                        ' follows the pairs already run on each exit path.
                        Try
                            SplashScreenManager.ShowDefaultWaitForm()
                        Catch
                        End Try
                        Try
                            Try
                                SplashScreenManager.CloseDefaultWaitForm()
                            Catch
                            End Try
                        Catch
                        End Try

                    End Try
                End If

            End If
        End If

    End Sub

End Class
