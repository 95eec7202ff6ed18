' Builds the SQL Server setup script for payroll and returns it as one string for a caller to run.
' The script moves any of the five payroll tables it finds under a schema other than dbo into dbo.
' It stops if the account tree table is missing, then adds employee columns to that table. Next it
' creates the payroll run, line, component type, component and employee component tables, adds
' newer columns, indexes and security flags, and seeds the standard component types. A final check
' raises an error if any required table or column is still missing.
Partial Public Module SilaPayrollService
    ''' <summary>
    ''' Takes no inputs and returns the same fixed script on every call. The script can be run more
    ''' than once: each table, column and index is created only when OBJECT_ID, COL_LENGTH or
    ''' sys.indexes shows it is missing. The schema-move cursor picks only tables that have no dbo
    ''' table of the same name, so a transfer never collides with an existing one. If a transfer
    ''' fails, the cursor is closed and deallocated before RAISERROR runs. It must run as one batch,
    ''' because its variables and RETURN statements cover the whole text.
    ''' </summary>
    Public Function GetPayrollSchemaSql() As String
        ' Column additions and the seed block run through EXEC, so each is compiled only when it
        ' is reached, after earlier steps have added the columns it uses. WITH VALUES writes the
        ' default into existing rows; for example, existing employee rows get EmpPayrollActive 1,
        ' and the UPDATE that follows sets any remaining NULLs to 1. Seed rows are inserted only
        ' when their ComponentCode is absent. The UPDATEs after that reset names, flags and SortNo
        ' on every run, which overwrites any edits to those codes. The last UPDATE fills blank
        ' modes and forces AffectsNet to 0 for rows whose direction is Info.
        Return "--[Payroll Run]
-- Payroll hosted SQL Server repair: move accidentally-created payroll tables from a non-dbo schema to dbo before continuing.
DECLARE @SilaPayrollTable sysname
DECLARE @SilaPayrollSchema sysname
DECLARE @SilaPayrollSql nvarchar(max)
DECLARE @SilaPayrollErr nvarchar(2048)

DECLARE SilaPayrollSchemaCursor CURSOR LOCAL FAST_FORWARD FOR
SELECT v.TableName, s.name
FROM (VALUES
    (N'TblPayrollRun'),
    (N'TblPayrollLine'),
    (N'TblPayrollComponentType'),
    (N'TblPayrollComponent'),
    (N'TblPayrollEmployeeComponent')
) AS v(TableName)
INNER JOIN sys.tables t ON t.name = v.TableName
INNER JOIN sys.schemas s ON s.schema_id = t.schema_id
WHERE s.name <> N'dbo'
  AND OBJECT_ID(N'dbo.' + v.TableName, N'U') IS NULL

OPEN SilaPayrollSchemaCursor
FETCH NEXT FROM SilaPayrollSchemaCursor INTO @SilaPayrollTable, @SilaPayrollSchema
WHILE @@FETCH_STATUS = 0
BEGIN
    BEGIN TRY
        SET @SilaPayrollSql = N'ALTER SCHEMA dbo TRANSFER ' + QUOTENAME(@SilaPayrollSchema) + N'.' + QUOTENAME(@SilaPayrollTable)
        EXEC sys.sp_executesql @SilaPayrollSql
    END TRY
    BEGIN CATCH
        CLOSE SilaPayrollSchemaCursor
        DEALLOCATE SilaPayrollSchemaCursor
        SET @SilaPayrollErr = N'تعذر نقل جدول المرتبات ' + ISNULL(@SilaPayrollTable,N'') + N' إلى dbo. شغل التحديث بمستخدم يملك db_owner أو db_ddladmin. التفاصيل: ' + ERROR_MESSAGE()
        RAISERROR(@SilaPayrollErr, 16, 1)
        RETURN
    END CATCH

    FETCH NEXT FROM SilaPayrollSchemaCursor INTO @SilaPayrollTable, @SilaPayrollSchema
END
CLOSE SilaPayrollSchemaCursor
DEALLOCATE SilaPayrollSchemaCursor

IF OBJECT_ID(N'dbo.TblTree', N'U') IS NULL
BEGIN
    RAISERROR(N'لم يتم العثور على جدول شجرة الحسابات dbo.TblTree. لا يمكن تجهيز بيانات موظفي المرتبات.', 16, 1)
    RETURN
END
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'Del') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD Del int NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpDepart') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpDepart nvarchar(max) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpNickName') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpNickName nvarchar(max) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpDateStart') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpDateStart date NULL DEFAULT NULL')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpBioID') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpBioID nvarchar(max) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpBank') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpBank nvarchar(max) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpBankNo') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpBankNo nvarchar(max) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpIdNo') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpIdNo nvarchar(max) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpHoures') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpHoures decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpHouresMoratab') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpHouresMoratab decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpHouresPlusMoratab') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpHouresPlusMoratab decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpNote') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpNote nvarchar(max) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpMoratab') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpMoratab decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpPayrollGroup') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpPayrollGroup nvarchar(100) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpPayrollActive') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpPayrollActive int NULL DEFAULT 1 WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpPayrollActive') IS NOT NULL EXEC(N'UPDATE dbo.TblTree SET EmpPayrollActive=1 WHERE EmpPayrollActive IS NULL')
IF OBJECT_ID(N'dbo.TblPayrollRun', N'U') IS NULL
CREATE TABLE dbo.TblPayrollRun(
    PayrollRunID bigint IDENTITY(1,1) NOT NULL,
    RunNo nvarchar(50) NULL DEFAULT '',
    PayrollYear int NULL DEFAULT 0,
    PayrollMonth int NULL DEFAULT 0,
    PeriodStart date NULL,
    PeriodEnd date NULL,
    RunStatus nvarchar(50) NULL DEFAULT 'Draft',
    SourceMode nvarchar(50) NULL DEFAULT 'Sila',
    PayrollGroup nvarchar(100) NULL DEFAULT '',
    QaidID bigint NULL DEFAULT 0,
    QaidDocumentType bigint NULL DEFAULT 0,
    QaidDocumentID bigint NULL DEFAULT 0,
    TotalBaseSalary decimal(18,3) NULL DEFAULT 0,
    TotalBioTimeNet decimal(18,3) NULL DEFAULT 0,
    TotalManualIncrease decimal(18,3) NULL DEFAULT 0,
    TotalManualDeduction decimal(18,3) NULL DEFAULT 0,
    TotalFinalNet decimal(18,3) NULL DEFAULT 0,
    EmployeeCount int NULL DEFAULT 0,
    ProblemCount int NULL DEFAULT 0,
    RunNote nvarchar(max) NULL,
    ApprovedUser bigint NULL DEFAULT 0,
    ApprovedDate date NULL,
    ApprovedTime nvarchar(20) NULL DEFAULT '',
    PostedUser bigint NULL DEFAULT 0,
    PostedDate date NULL,
    PostedTime nvarchar(20) NULL DEFAULT '',
    DocumentWait int NULL DEFAULT 1,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime nvarchar(20) NULL DEFAULT '',
    EditUser bigint NULL DEFAULT 0,
    EditDate date NULL,
    EditTime nvarchar(20) NULL DEFAULT '',
    DeleteUser bigint NULL DEFAULT 0,
    DeleteDate date NULL,
    DeleteTime nvarchar(20) NULL DEFAULT '',
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblPayrollRun PRIMARY KEY CLUSTERED (PayrollRunID ASC)
)

IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NULL
CREATE TABLE dbo.TblPayrollLine(
    PayrollLineID bigint IDENTITY(1,1) NOT NULL,
    PayrollRunID bigint NULL DEFAULT 0,
    TreeID bigint NULL DEFAULT 0,
    TreeCostID bigint NULL DEFAULT 0,
    EmployeeName nvarchar(250) NULL DEFAULT '',
    EmpBioID nvarchar(100) NULL DEFAULT '',
    PayrollGroup nvarchar(100) NULL DEFAULT '',
    BaseSalary decimal(18,3) NULL DEFAULT 0,
    BioTimeBasicSalary decimal(18,3) NULL DEFAULT 0,
    BioTimeTotalIncrease decimal(18,3) NULL DEFAULT 0,
    BioTimeTotalDeduction decimal(18,3) NULL DEFAULT 0,
    BioTimeNetSalary decimal(18,3) NULL DEFAULT 0,
    BioTimeLoanDeduction decimal(18,3) NULL DEFAULT 0,
    BioTimeAdvanceDeduction decimal(18,3) NULL DEFAULT 0,
    BioTimeReimbursement decimal(18,3) NULL DEFAULT 0,
    BioTimeTaxDeduction decimal(18,3) NULL DEFAULT 0,
    BioTimeSocialSecurityDeduction decimal(18,3) NULL DEFAULT 0,
    ActualWorkedMinutes decimal(18,3) NULL DEFAULT 0,
    StandardWorkedHours decimal(18,3) NULL DEFAULT 0,
    HourlySalaryRate decimal(18,6) NULL DEFAULT 0,
    AttendanceNetSalary decimal(18,3) NULL DEFAULT 0,
    SalaryCalcMode nvarchar(50) NULL DEFAULT '',
    TotalWorkedMinutes decimal(18,3) NULL DEFAULT 0,
    DutyWorkedMinutes decimal(18,3) NULL DEFAULT 0,
    LateMinutes decimal(18,3) NULL DEFAULT 0,
    EarlyLeaveMinutes decimal(18,3) NULL DEFAULT 0,
    ShortMinutes decimal(18,3) NULL DEFAULT 0,
    AbsentMinutes decimal(18,3) NULL DEFAULT 0,
    LeaveMinutes decimal(18,3) NULL DEFAULT 0,
    WorkDay decimal(18,3) NULL DEFAULT 0,
    ManualIncrease decimal(18,3) NULL DEFAULT 0,
    ManualDeduction decimal(18,3) NULL DEFAULT 0,
    FinalNetSalary decimal(18,3) NULL DEFAULT 0,
    VarianceSalary decimal(18,3) NULL DEFAULT 0,
    ReviewStatus nvarchar(50) NULL DEFAULT 'Ready',
    ReviewMessage nvarchar(max) NULL,
    QaidID bigint NULL DEFAULT 0,
    QaidDocumentType bigint NULL DEFAULT 0,
    QaidDocumentID bigint NULL DEFAULT 0,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime nvarchar(20) NULL DEFAULT '',
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblPayrollLine PRIMARY KEY CLUSTERED (PayrollLineID ASC)
)

IF OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NULL
CREATE TABLE dbo.TblPayrollComponentType(
    PayrollComponentTypeID bigint IDENTITY(1,1) NOT NULL,
    ComponentCode nvarchar(100) NULL DEFAULT '',
    ComponentName nvarchar(250) NULL DEFAULT '',
    ComponentSource nvarchar(50) NULL DEFAULT '',
    ComponentType nvarchar(50) NULL DEFAULT '',
    ComponentDirection nvarchar(50) NULL DEFAULT '',
    DebitTreeID bigint NULL DEFAULT 0,
    CreditTreeID bigint NULL DEFAULT 0,
    RequiresAccount int NULL DEFAULT 0,
    CalcMethod nvarchar(50) NULL DEFAULT 'Fixed',
    CalcBaseMode nvarchar(50) NULL DEFAULT 'BaseSalary',
    DefaultAmount decimal(18,3) NULL DEFAULT 0,
    DefaultRate decimal(18,6) NULL DEFAULT 0,
    IsManualAllowed int NULL DEFAULT 1,
    IsRecurring int NULL DEFAULT 0,
    AffectsNet int NULL DEFAULT 1,
    PostMode nvarchar(50) NULL DEFAULT 'EmployeeNet',
    IsActive int NULL DEFAULT 1,
    SortNo int NULL DEFAULT 0,
    TypeNote nvarchar(max) NULL,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime nvarchar(20) NULL DEFAULT '',
    EditUser bigint NULL DEFAULT 0,
    EditDate date NULL,
    EditTime nvarchar(20) NULL DEFAULT '',
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblPayrollComponentType PRIMARY KEY CLUSTERED (PayrollComponentTypeID ASC)
)

IF OBJECT_ID(N'dbo.TblPayrollComponent', N'U') IS NULL
CREATE TABLE dbo.TblPayrollComponent(
    PayrollComponentID bigint IDENTITY(1,1) NOT NULL,
    PayrollRunID bigint NULL DEFAULT 0,
    PayrollLineID bigint NULL DEFAULT 0,
    TreeID bigint NULL DEFAULT 0,
    PayrollComponentTypeID bigint NULL DEFAULT 0,
    ComponentCode nvarchar(100) NULL DEFAULT '',
    ComponentName nvarchar(250) NULL DEFAULT '',
    ComponentSource nvarchar(50) NULL DEFAULT '',
    ComponentType nvarchar(50) NULL DEFAULT '',
    ComponentDirection nvarchar(50) NULL DEFAULT '',
    Quantity decimal(18,3) NULL DEFAULT 0,
    Amount decimal(18,3) NULL DEFAULT 0,
    DebitTreeID bigint NULL DEFAULT 0,
    CreditTreeID bigint NULL DEFAULT 0,
    RequiresAccount int NULL DEFAULT 0,
    AffectsNet int NULL DEFAULT 1,
    PostMode nvarchar(50) NULL DEFAULT 'EmployeeNet',
    SourceRef nvarchar(250) NULL DEFAULT '',
    ComponentNote nvarchar(max) NULL,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime nvarchar(20) NULL DEFAULT '',
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblPayrollComponent PRIMARY KEY CLUSTERED (PayrollComponentID ASC)
)

IF OBJECT_ID(N'dbo.TblPayrollEmployeeComponent', N'U') IS NULL
CREATE TABLE dbo.TblPayrollEmployeeComponent(
    EmployeeComponentID bigint IDENTITY(1,1) NOT NULL,
    TreeID bigint NULL DEFAULT 0,
    PayrollComponentTypeID bigint NULL DEFAULT 0,
    Amount decimal(18,3) NULL DEFAULT 0,
    Rate decimal(18,6) NULL DEFAULT 0,
    Quantity decimal(18,3) NULL DEFAULT 0,
    DateFrom date NULL,
    DateTo date NULL,
    IsActive int NULL DEFAULT 1,
    ComponentNote nvarchar(max) NULL,
    SaveUser bigint NULL DEFAULT 0,
    SaveDate date NULL,
    SaveTime nvarchar(20) NULL DEFAULT '',
    EditUser bigint NULL DEFAULT 0,
    EditDate date NULL,
    EditTime nvarchar(20) NULL DEFAULT '',
    DeleteUser bigint NULL DEFAULT 0,
    DeleteDate date NULL,
    DeleteTime nvarchar(20) NULL DEFAULT '',
    Del int NULL DEFAULT 0,
    CONSTRAINT PK_TblPayrollEmployeeComponent PRIMARY KEY CLUSTERED (EmployeeComponentID ASC)
)

IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpPayrollGroup') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpPayrollGroup nvarchar(100) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpPayrollActive') IS NULL EXEC(N'ALTER TABLE dbo.TblTree ADD EmpPayrollActive int NULL DEFAULT 1 WITH VALUES')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTree', N'EmpPayrollActive') IS NOT NULL EXEC(N'UPDATE dbo.TblTree SET EmpPayrollActive=1 WHERE EmpPayrollActive IS NULL')
IF OBJECT_ID(N'dbo.TblPayrollRun', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollRun', N'PayrollGroup') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollRun ADD PayrollGroup nvarchar(100) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'PayrollGroup') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD PayrollGroup nvarchar(100) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollRun', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollRun', N'SourceMode') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollRun ADD SourceMode nvarchar(50) NULL DEFAULT N''Sila'' WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollRun', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollRun', N'ProblemCount') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollRun ADD ProblemCount int NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollRun', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollRun', N'QaidDocumentType') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollRun ADD QaidDocumentType bigint NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollRun', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollRun', N'QaidDocumentID') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollRun ADD QaidDocumentID bigint NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollRun', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollRun', N'DocumentClassification') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollRun ADD DocumentClassification tinyint NULL CONSTRAINT DF_TblPayrollRun_DocumentClassification DEFAULT(0) WITH VALUES, CONSTRAINT CK_TblPayrollRun_DocumentClassification CHECK(DocumentClassification BETWEEN 0 AND 2)')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'QaidDocumentType') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD QaidDocumentType bigint NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'QaidDocumentID') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD QaidDocumentID bigint NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'BioTimeLoanDeduction') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD BioTimeLoanDeduction decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'BioTimeAdvanceDeduction') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD BioTimeAdvanceDeduction decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'BioTimeReimbursement') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD BioTimeReimbursement decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'BioTimeTaxDeduction') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD BioTimeTaxDeduction decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'BioTimeSocialSecurityDeduction') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD BioTimeSocialSecurityDeduction decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'ActualWorkedMinutes') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD ActualWorkedMinutes decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'StandardWorkedHours') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD StandardWorkedHours decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'HourlySalaryRate') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD HourlySalaryRate decimal(18,6) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'AttendanceNetSalary') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD AttendanceNetSalary decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'SalaryCalcMode') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD SalaryCalcMode nvarchar(50) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollLine', N'WorkDay') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollLine ADD WorkDay decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponent', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponent', N'ComponentCode') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponent ADD ComponentCode nvarchar(100) NULL DEFAULT N'''' WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponent', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponent', N'RequiresAccount') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponent ADD RequiresAccount int NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponent', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponent', N'Quantity') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponent ADD Quantity decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponent', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponent', N'AffectsNet') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponent ADD AffectsNet int NULL DEFAULT 1 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponent', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponent', N'PostMode') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponent ADD PostMode nvarchar(50) NULL DEFAULT N''EmployeeNet'' WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponentType', N'CalcMethod') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponentType ADD CalcMethod nvarchar(50) NULL DEFAULT N''Fixed'' WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponentType', N'CalcBaseMode') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponentType ADD CalcBaseMode nvarchar(50) NULL DEFAULT N''BaseSalary'' WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponentType', N'DefaultAmount') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponentType ADD DefaultAmount decimal(18,3) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponentType', N'DefaultRate') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponentType ADD DefaultRate decimal(18,6) NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponentType', N'IsManualAllowed') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponentType ADD IsManualAllowed int NULL DEFAULT 1 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponentType', N'IsRecurring') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponentType ADD IsRecurring int NULL DEFAULT 0 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponentType', N'AffectsNet') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponentType ADD AffectsNet int NULL DEFAULT 1 WITH VALUES')
IF OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblPayrollComponentType', N'PostMode') IS NULL EXEC(N'ALTER TABLE dbo.TblPayrollComponentType ADD PostMode nvarchar(50) NULL DEFAULT N''EmployeeNet'' WITH VALUES')
IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'RibbonPagePayroll') IS NULL EXEC(N'ALTER TABLE dbo.TblSecurity ADD RibbonPagePayroll bigint DEFAULT 1 WITH VALUES')
IF OBJECT_ID(N'dbo.TblSecurity', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity', N'BarPayrollRun') IS NULL EXEC(N'ALTER TABLE dbo.TblSecurity ADD BarPayrollRun bigint DEFAULT 1 WITH VALUES')

IF OBJECT_ID(N'dbo.TblPayrollRun', N'U') IS NOT NULL
AND NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblPayrollRun_Period' AND object_id = OBJECT_ID(N'dbo.TblPayrollRun', N'U'))
EXEC(N'CREATE INDEX IX_TblPayrollRun_Period ON dbo.TblPayrollRun(PeriodStart, PeriodEnd, RunStatus, Del)')

IF OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NOT NULL
AND NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblPayrollLine_Run' AND object_id = OBJECT_ID(N'dbo.TblPayrollLine', N'U'))
EXEC(N'CREATE INDEX IX_TblPayrollLine_Run ON dbo.TblPayrollLine(PayrollRunID, TreeID, Del)')

IF OBJECT_ID(N'dbo.TblPayrollComponent', N'U') IS NOT NULL
AND NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblPayrollComponent_Line' AND object_id = OBJECT_ID(N'dbo.TblPayrollComponent', N'U'))
EXEC(N'CREATE INDEX IX_TblPayrollComponent_Line ON dbo.TblPayrollComponent(PayrollRunID, PayrollLineID, TreeID, Del)')

IF OBJECT_ID(N'dbo.TblPayrollEmployeeComponent', N'U') IS NOT NULL
AND NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_TblPayrollEmployeeComponent_Tree' AND object_id = OBJECT_ID(N'dbo.TblPayrollEmployeeComponent', N'U'))
EXEC(N'CREATE INDEX IX_TblPayrollEmployeeComponent_Tree ON dbo.TblPayrollEmployeeComponent(TreeID, PayrollComponentTypeID, DateFrom, DateTo, Del)')

IF OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NOT NULL
EXEC(N'
IF NOT EXISTS (SELECT * FROM dbo.TblPayrollComponentType WHERE ComponentCode=N''SILA_BASE'')
INSERT INTO dbo.TblPayrollComponentType(
    ComponentCode, ComponentName, ComponentSource, ComponentType, ComponentDirection,
    RequiresAccount, AffectsNet, SortNo, SaveUser, SaveDate, SaveTime, Del)
VALUES(
    N''SILA_BASE'', N''الراتب الدفتري من سيلا'', N''Sila'', N''Basic'', N''Earning'',
    0, 0, 10, 0, GETDATE(), CONVERT(nvarchar(20), GETDATE(), 108), 0)
IF NOT EXISTS (SELECT * FROM dbo.TblPayrollComponentType WHERE ComponentCode=N''BT_NET'')
INSERT INTO dbo.TblPayrollComponentType(
    ComponentCode, ComponentName, ComponentSource, ComponentType, ComponentDirection,
    RequiresAccount, IsManualAllowed, AffectsNet, SortNo, SaveUser, SaveDate, SaveTime, Del)
VALUES(
    N''BT_NET'', N''مرتب البصمة'', N''BioTime'', N''Net'', N''Earning'',
    0, 0, 0, 30, 0, GETDATE(), CONVERT(nvarchar(20), GETDATE(), 108), 0)
IF NOT EXISTS (SELECT * FROM dbo.TblPayrollComponentType WHERE ComponentCode=N''BT_ATTENDANCE'')
INSERT INTO dbo.TblPayrollComponentType(
    ComponentCode, ComponentName, ComponentSource, ComponentType, ComponentDirection,
    RequiresAccount, IsManualAllowed, AffectsNet, SortNo, SaveUser, SaveDate, SaveTime, Del)
VALUES(
    N''BT_ATTENDANCE'', N''صافي ساعات البصمة'', N''BioTime'', N''Attendance'', N''Info'',
    0, 0, 0, 20, 0, GETDATE(), CONVERT(nvarchar(20), GETDATE(), 108), 0)
IF NOT EXISTS (SELECT * FROM dbo.TblPayrollComponentType WHERE ComponentCode=N''SILA_QUICK_EARNING'')
INSERT INTO dbo.TblPayrollComponentType(
    ComponentCode, ComponentName, ComponentSource, ComponentType, ComponentDirection,
    RequiresAccount, IsManualAllowed, SortNo, SaveUser, SaveDate, SaveTime, Del)
VALUES(
    N''SILA_QUICK_EARNING'', N''إضافة'', N''Manual'', N''Earning'', N''Earning'',
    0, 1, 70, 0, GETDATE(), CONVERT(nvarchar(20), GETDATE(), 108), 0)
IF NOT EXISTS (SELECT * FROM dbo.TblPayrollComponentType WHERE ComponentCode=N''SILA_QUICK_DEDUCTION'')
INSERT INTO dbo.TblPayrollComponentType(
    ComponentCode, ComponentName, ComponentSource, ComponentType, ComponentDirection,
    RequiresAccount, IsManualAllowed, SortNo, SaveUser, SaveDate, SaveTime, Del)
VALUES(
    N''SILA_QUICK_DEDUCTION'', N''استقطاع'', N''Manual'', N''Deduction'', N''Deduction'',
    0, 1, 80, 0, GETDATE(), CONVERT(nvarchar(20), GETDATE(), 108), 0)
IF NOT EXISTS (SELECT * FROM dbo.TblPayrollComponentType WHERE ComponentCode=N''SILA_NET_ADJUSTMENT'')
INSERT INTO dbo.TblPayrollComponentType(
    ComponentCode, ComponentName, ComponentSource, ComponentType, ComponentDirection,
    RequiresAccount, IsManualAllowed, SortNo, SaveUser, SaveDate, SaveTime, Del)
VALUES(
    N''SILA_NET_ADJUSTMENT'', N''تسوية صافي'', N''Manual'', N''Adjustment'', N''Earning'',
    0, 0, 90, 0, GETDATE(), CONVERT(nvarchar(20), GETDATE(), 108), 0)
IF NOT EXISTS (SELECT * FROM dbo.TblPayrollComponentType WHERE ComponentCode=N''SILA_BIOTIME_DIFF_REVENUE'')
INSERT INTO dbo.TblPayrollComponentType(
    ComponentCode, ComponentName, ComponentSource, ComponentType, ComponentDirection,
    RequiresAccount, IsManualAllowed, IsRecurring, AffectsNet, PostMode,
    SortNo, SaveUser, SaveDate, SaveTime, Del)
VALUES(
    N''SILA_BIOTIME_DIFF_REVENUE'', N''إيراد خصم مرتب'', N''Sila'', N''Deduction'',
    N''Deduction'', 1, 0, 0, 1, N''SeparateAccount'', 40, 0,
    GETDATE(), CONVERT(nvarchar(20), GETDATE(), 108), 0)
IF NOT EXISTS (SELECT * FROM dbo.TblPayrollComponentType WHERE ComponentCode=N''SILA_BIOTIME_DIFF_EXPENSE'')
INSERT INTO dbo.TblPayrollComponentType(
    ComponentCode, ComponentName, ComponentSource, ComponentType, ComponentDirection,
    RequiresAccount, IsManualAllowed, IsRecurring, AffectsNet, PostMode,
    SortNo, SaveUser, SaveDate, SaveTime, Del)
VALUES(
    N''SILA_BIOTIME_DIFF_EXPENSE'', N''زيادة فرق البصمة'', N''Sila'', N''Earning'',
    N''Earning'', 1, 0, 0, 1, N''SeparateAccount'', 41, 0,
    GETDATE(), CONVERT(nvarchar(20), GETDATE(), 108), 0)
UPDATE dbo.TblPayrollComponentType
SET ComponentName=N''الراتب الدفتري'', ComponentSource=N''Sila'',
    ComponentType=N''Basic'', ComponentDirection=N''Earning'',
    AffectsNet=0, IsManualAllowed=0, IsActive=1, SortNo=10
WHERE ComponentCode=N''SILA_BASE''
UPDATE dbo.TblPayrollComponentType
SET ComponentName=N''صافي ساعات البصمة'', ComponentSource=N''BioTime'',
    ComponentType=N''Attendance'', ComponentDirection=N''Info'',
    AffectsNet=0, IsManualAllowed=0, IsActive=0, SortNo=20
WHERE ComponentCode=N''BT_ATTENDANCE''
UPDATE dbo.TblPayrollComponentType
SET ComponentName=N''مرتب البصمة'', ComponentSource=N''BioTime'',
    ComponentType=N''Net'', ComponentDirection=N''Earning'',
    AffectsNet=0, IsManualAllowed=0, IsActive=1, SortNo=30
WHERE ComponentCode=N''BT_NET''
UPDATE dbo.TblPayrollComponentType
SET ComponentName=N''إضافة'', ComponentSource=N''Manual'',
    ComponentType=N''Earning'', ComponentDirection=N''Earning'',
    IsManualAllowed=1, IsRecurring=1, AffectsNet=1, IsActive=1, SortNo=70
WHERE ComponentCode=N''SILA_QUICK_EARNING''
UPDATE dbo.TblPayrollComponentType
SET ComponentName=N''استقطاع'', ComponentSource=N''Manual'',
    ComponentType=N''Deduction'', ComponentDirection=N''Deduction'',
    IsManualAllowed=1, IsRecurring=1, AffectsNet=1, IsActive=1, SortNo=80
WHERE ComponentCode=N''SILA_QUICK_DEDUCTION''
UPDATE dbo.TblPayrollComponentType
SET ComponentName=N''تسوية صافي'', ComponentSource=N''Manual'',
    ComponentType=N''Adjustment'', ComponentDirection=N''Earning'',
    AffectsNet=1, IsManualAllowed=0, IsActive=1, SortNo=90
WHERE ComponentCode=N''SILA_NET_ADJUSTMENT''
UPDATE dbo.TblPayrollComponentType
SET ComponentName=N''إيراد خصم مرتب'', ComponentSource=N''Sila'',
    ComponentType=N''Deduction'', ComponentDirection=N''Deduction'',
    RequiresAccount=1, IsManualAllowed=0, IsRecurring=0,
    AffectsNet=1, PostMode=N''SeparateAccount'', IsActive=1, SortNo=40
WHERE ComponentCode=N''SILA_BIOTIME_DIFF_REVENUE''
UPDATE dbo.TblPayrollComponentType
SET ComponentName=N''زيادة فرق البصمة'', ComponentSource=N''Sila'',
    ComponentType=N''Earning'', ComponentDirection=N''Earning'',
    RequiresAccount=1, IsManualAllowed=0, IsRecurring=0,
    AffectsNet=1, PostMode=N''SeparateAccount'', IsActive=1, SortNo=41
WHERE ComponentCode=N''SILA_BIOTIME_DIFF_EXPENSE''
UPDATE dbo.TblPayrollComponentType SET IsManualAllowed=0, IsActive=0
WHERE ComponentCode IN (
    N''BT_BASIC'', N''BT_EARNING'', N''BT_DEDUCTION'', N''BT_LOAN'',
    N''BT_ADVANCE'', N''BT_TAX'', N''BT_SOCIAL'', N''BT_REIMBURSEMENT'',
    N''BT_RAW_PUNCH'', N''BT_ATTENDANCE_NET'',
    N''SILA_MANUAL_EARNING'', N''SILA_MANUAL_DEDUCTION'')
  AND ISNULL(Del,0)<>1
UPDATE dbo.TblPayrollComponentType
SET CalcMethod=ISNULL(NULLIF(CalcMethod,N''''),N''Fixed''),
    CalcBaseMode=ISNULL(NULLIF(CalcBaseMode,N''''),N''BaseSalary''),
    PostMode=ISNULL(NULLIF(PostMode,N''''),N''EmployeeNet''),
    IsManualAllowed=ISNULL(IsManualAllowed,1),
    IsRecurring=ISNULL(IsRecurring,0),
    AffectsNet=CASE WHEN ISNULL(ComponentDirection,N'''')=N''Info'' THEN 0 ELSE ISNULL(AffectsNet,1) END
WHERE ISNULL(Del,0)<>1')
IF OBJECT_ID(N'dbo.TblTree', N'U') IS NULL
   OR COL_LENGTH(N'dbo.TblTree', N'Del') IS NULL
   OR COL_LENGTH(N'dbo.TblTree', N'EmpMoratab') IS NULL
   OR COL_LENGTH(N'dbo.TblTree', N'EmpHoures') IS NULL
   OR COL_LENGTH(N'dbo.TblTree', N'EmpHouresMoratab') IS NULL
   OR COL_LENGTH(N'dbo.TblTree', N'EmpHouresPlusMoratab') IS NULL
   OR COL_LENGTH(N'dbo.TblTree', N'EmpBioID') IS NULL
   OR COL_LENGTH(N'dbo.TblTree', N'EmpPayrollGroup') IS NULL
   OR COL_LENGTH(N'dbo.TblTree', N'EmpPayrollActive') IS NULL
   OR OBJECT_ID(N'dbo.TblPayrollRun', N'U') IS NULL
   OR OBJECT_ID(N'dbo.TblPayrollLine', N'U') IS NULL
   OR OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') IS NULL
   OR OBJECT_ID(N'dbo.TblPayrollComponent', N'U') IS NULL
   OR OBJECT_ID(N'dbo.TblPayrollEmployeeComponent', N'U') IS NULL
   OR COL_LENGTH(N'dbo.TblPayrollRun', N'PayrollGroup') IS NULL
   OR COL_LENGTH(N'dbo.TblPayrollLine', N'PayrollGroup') IS NULL
   OR COL_LENGTH(N'dbo.TblPayrollComponentType', N'IsManualAllowed') IS NULL
   OR COL_LENGTH(N'dbo.TblPayrollComponentType', N'AffectsNet') IS NULL
   OR COL_LENGTH(N'dbo.TblPayrollComponentType', N'CalcBaseMode') IS NULL
   OR COL_LENGTH(N'dbo.TblPayrollComponent', N'AffectsNet') IS NULL
BEGIN
    RAISERROR(N'لم يتم تجهيز جداول المرتبات تحت dbo. قاعدة البيانات المستضافة تحتاج تشغيل التحديث بمستخدم يملك صلاحية إنشاء وتعديل الجداول مثل db_owner أو db_ddladmin.', 16, 1)
    RETURN
END"
    End Function

End Module
