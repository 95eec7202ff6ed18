' Code-behind for the new-company form: on load it fills default values and builds two shared
' connection strings from the application settings, one to the company config database and one to
' the new database named in TXT_DATABASE. insert_config uses the config connection to register the
' business under the entered database and name. EnsureNewCompanyShiftCloseIndexes runs a schema
' batch against the new database. The shared fields only follow the editor's text when
' connectiondatatbase runs, so it must be called again once TXT_DATABASE holds the final name and
' before either database is used.
Imports System.Data.SqlClient

Partial Public Class FrmNewCompany
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FrmNewCompany_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' تعيين اسم البرنامج أولاً لتفادي عدم ظهوره في الشاشة الأولى
            Dim _sysName As String = Convert.ToString(TelvaBexModule.SystemTypeText)
            ' A blank or missing system name leaves the header text unchanged.
            If Not String.IsNullOrWhiteSpace(_sysName) Then
                HeaderLabel.Text = _sysName & " | إنشاء شركة جديدة"
            End If

            ' This runs before TXT_DATABASE is set below, so the new-database string holds the
            ' editor's earlier text, not "dbTelvaBex".
            connectiondatatbase()
            Dim con_config As New SqlConnection(str_connection_config)
            If con_config.State = ConnectionState.Open Then con_config.Close()

            TXT_DATABASE.Text = "dbTelvaBex"
            TXT_NAME.Text = ""
            Dim suggestedBusinessName As String = VelratoPendingActivationCode.PeekSuggestedBusinessName()
            ' Because the name was cleared just above, the suggested business name fills it
            ' whenever the suggestion is not blank; otherwise the name stays empty.
            If String.IsNullOrWhiteSpace(TXT_NAME.Text) AndAlso Not String.IsNullOrWhiteSpace(suggestedBusinessName) Then
                TXT_NAME.Text = suggestedBusinessName
            End If


            Txt_UserName.Text = "المدير"
            TXT_PASS.Text = "00"
            ' The confirmation box is copied from the password so the default pair matches.
            TxtPassConfirm.Text = TXT_PASS.Text
            CmbTreeType.SelectedIndex = 2

            ' The date is built from its parts in the Gregorian calendar, so the culture does
            ' not affect it. The result is January 1 of the current year.
            YearStartDate.EditValue = New Date(Now.Year, 1, 1)

        Catch ex As Exception
            ' A failure is reported and the rest of the load steps are skipped, but the step
            ' display and focus below still run because they sit outside the Try.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex, "FrmNewCompany.FrmNewCompany_Load", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try

        ' ضبط حالة الخطوة الحالية
        ShowStep(0)
        ' Selecting all the text lets typing replace any suggested name at once.
        TXT_NAME.Select()
        TXT_NAME.SelectAll()
    End Sub

    Public Sub connectiondatatbase()
        ' A non-empty name_sa selects SQL Server authentication with the stored user and password,
        ' and an empty one selects Windows integrated security. Both strings use the same server,
        ' but the config string opens Company_db and the new-database string opens whatever
        ' TXT_DATABASE holds at the moment of the call.
        If Not Equals(My.Settings.name_sa, "") Then
            str_connection_config = "Data Source=" & My.Settings.server_name & ";Initial Catalog=" & My.Settings.Company_db & ";User ID=" & My.Settings.name_sa & ";password=" & My.Settings.pas_sa & ";Integrated Security=false"
            str_connection_newdatabase = "Data Source=" & My.Settings.server_name & ";Initial Catalog=" & TXT_DATABASE.Text & ";User ID=" & My.Settings.name_sa & ";password=" & My.Settings.pas_sa & ";Integrated Security=false"
        Else

            str_connection_config = " Data Source=" & My.Settings.server_name & ";Initial Catalog=" & My.Settings.Company_db & ";Integrated Security=True"
            str_connection_newdatabase = " Data Source=" & My.Settings.server_name & ";Initial Catalog=" & TXT_DATABASE.Text & ";Integrated Security=True"
        End If

    End Sub

    ' Builds a connection string to the server's master database.
    Private Function BuildServerMasterConnectionString() As String
        Dim str_connection_sa_localDB As String

        ' The user/password choice follows the same rule as connectiondatatbase. The catalog is
        ' fixed to master, which every SQL Server instance has, so the string still works when the
        ' new database does not exist yet.
        If Not Equals(My.Settings.name_sa, "") Then
            str_connection_sa_localDB = "Data Source=" & My.Settings.server_name & ";Initial Catalog=master;User ID=" & My.Settings.name_sa & ";password=" & My.Settings.pas_sa & ";Integrated Security=false"
        Else
            str_connection_sa_localDB = " Data Source=" & My.Settings.server_name & ";Initial Catalog=master;Integrated Security=True"

        End If

        Return str_connection_sa_localDB
    End Function


    Public Sub insert_config()

        ' This relies on str_connection_config having already been built by connectiondatatbase.
        VelratoCompanyBusinessRegistry.RegisterNewBusiness(
            str_connection_config,
            TXT_DATABASE.Text,
            TXT_NAME.Text)

    End Sub
    Private Sub EnsureNewCompanyShiftCloseIndexes()
        ' The first five blocks add ShiftID only where the table exists and lacks the column. WITH
        ' VALUES gives existing rows 0 instead of NULL. Each index block runs only if its table
        ' and column exist and no index with that name is on the table. This lets the batch run
        ' again without errors, and any missing table is skipped.
        Const sql As String = "
IF OBJECT_ID('dbo.TblKhedma','U') IS NOT NULL AND COL_LENGTH('dbo.TblKhedma','ShiftID') IS NULL
EXEC(N'ALTER TABLE dbo.TblKhedma ADD ShiftID bigint DEFAULT 0 WITH VALUES')

IF OBJECT_ID('dbo.TblAlamalyat','U') IS NOT NULL AND COL_LENGTH('dbo.TblAlamalyat','ShiftID') IS NULL
EXEC(N'ALTER TABLE dbo.TblAlamalyat ADD ShiftID bigint DEFAULT 0 WITH VALUES')

IF OBJECT_ID('dbo.TblFatora','U') IS NOT NULL AND COL_LENGTH('dbo.TblFatora','ShiftID') IS NULL
EXEC(N'ALTER TABLE dbo.TblFatora ADD ShiftID bigint DEFAULT 0 WITH VALUES')

IF OBJECT_ID('dbo.TblEsal','U') IS NOT NULL AND COL_LENGTH('dbo.TblEsal','ShiftID') IS NULL
EXEC(N'ALTER TABLE dbo.TblEsal ADD ShiftID bigint DEFAULT 0 WITH VALUES')

IF OBJECT_ID('dbo.TblQaidNo','U') IS NOT NULL AND COL_LENGTH('dbo.TblQaidNo','ShiftID') IS NULL
EXEC(N'ALTER TABLE dbo.TblQaidNo ADD ShiftID bigint DEFAULT 0 WITH VALUES')

IF OBJECT_ID(N'dbo.TblFatora', N'U') IS NOT NULL AND COL_LENGTH('dbo.TblFatora','ShiftID') IS NOT NULL
AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblFatora_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblFatora'))
CREATE INDEX IX_TblFatora_ShiftClose ON dbo.TblFatora(ShiftID, QaidID)
INCLUDE (FatoraID, DocumentType, Del, DocumentWait)

IF OBJECT_ID(N'dbo.TblEsal', N'U') IS NOT NULL AND COL_LENGTH('dbo.TblEsal','ShiftID') IS NOT NULL
AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblEsal_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblEsal'))
CREATE INDEX IX_TblEsal_ShiftClose ON dbo.TblEsal(ShiftID, QaidID)
INCLUDE (EsalID, DocumentType, Del, DocumentWait)

IF OBJECT_ID(N'dbo.TblQaidNo', N'U') IS NOT NULL AND COL_LENGTH('dbo.TblQaidNo','ShiftID') IS NOT NULL
AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblQaidNo_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblQaidNo'))
CREATE INDEX IX_TblQaidNo_ShiftClose ON dbo.TblQaidNo(ShiftID, QaidID)
INCLUDE (DocumentID, DocumentType, Del, DocumentWait, QaidDon)

IF OBJECT_ID(N'dbo.TblKhedma', N'U') IS NOT NULL AND COL_LENGTH('dbo.TblKhedma','ShiftID') IS NOT NULL
AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblKhedma_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblKhedma'))
CREATE INDEX IX_TblKhedma_ShiftClose ON dbo.TblKhedma(ShiftID, QaidID)
INCLUDE (FatoraID, Del, PayMethod)

IF OBJECT_ID(N'dbo.TblAlamalyat', N'U') IS NOT NULL AND COL_LENGTH('dbo.TblAlamalyat','ShiftID') IS NOT NULL
AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblAlamalyat_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblAlamalyat'))
CREATE INDEX IX_TblAlamalyat_ShiftClose ON dbo.TblAlamalyat(ShiftID, QaidID)
INCLUDE (AmalyaNo, Del)
"

        ' The connection and command are disposed even when the batch fails, and errors pass up to
        ' the caller.
        Using cnIndexes As New SqlConnection(str_connection_newdatabase)
            cnIndexes.Open()
            Using implicitCmd As New SqlCommand(sql, cnIndexes)
                ' 120 seconds allows for column and index changes on populated tables, which can
                ' take longer than the default 30-second command timeout.
                implicitCmd.CommandTimeout = 120
                implicitCmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Class
