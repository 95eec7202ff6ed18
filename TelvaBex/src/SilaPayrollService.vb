' Makes sure the payroll database objects exist before payroll work runs, and defines shared
' status, row-state and draft-failure code strings. EnsurePayrollSchemaReady runs the schema SQL
' from GetPayrollSchemaSql through ExecuteSchemaSql, then calls PayrollSchemaValidationError to
' check the system catalog for five dbo tables and six columns. Only when both steps return blank
' text is the module flag set, so later calls return True without touching the database. Any
' failure leaves the flag False, so the next call runs the whole sequence again.
Imports DevExpress.XtraSplashScreen
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraSpreadsheet.Commands
Partial Public Module SilaPayrollService
    Public Const StatusDraft As String = "Draft"
    Public Const StatusReviewed As String = "Reviewed"
    Public Const StatusPosted As String = "Posted"
    Public Const StatusCancelled As String = "Cancelled"

    ''' <summary>
    ''' Row-level state labels and draft failure codes are plain strings, so callers must match
    ''' these exact spellings.
    ''' </summary>
    Public Const RowReady As String = "Ready"
    Public Const RowWarning As String = "Warning"
    Public Const RowProblem As String = "Problem"
    Public Const DraftFailureBioTime As String = "BioTimeFailure"
    Public Const DraftFailureNoEmployees As String = "NoPayrollEmployees"
    Public Const DraftFailureConflict As String = "EmployeeConflict"

    ''' <summary>
    ''' Shared by every caller in the process and set only after both the schema SQL and the catalog
    ''' check succeed.
    ''' </summary>
    Private _schemaEnsured As Boolean = False

    ''' <summary>
    ''' Pass showMessage False to check silently. True means the SQL ran cleanly and every required
    ''' table and column was found.
    ''' </summary>
    Public Function EnsurePayrollSchemaReady(Optional ByVal showMessage As Boolean = True) As Boolean
        If _schemaEnsured Then Return True

        ' The service reports problems as returned error text rather than by throwing. Blank or
        ' whitespace-only text counts as success.
        Dim sqlError As String = SilaDatabaseSchemaUpdateService.ExecuteSchemaSql(GetPayrollSchemaSql(), "")
        If sqlError.Trim() <> "" Then
            ' The flag stays False so a later call re-runs the SQL instead of trusting a partial
            ' update.
            _schemaEnsured = False
            If showMessage Then
                ' The raw SQL error is appended after a newline in the details text of the failure
                ' dialog.
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                    "لم يتم تجهيز جداول المرتبات. تفاصيل الخطأ:" & Environment.NewLine & sqlError,
                    "SilaPayrollService.EnsurePayrollSchemaReady",
                    Nothing,
                    MessageBoxIcon.Warning)
            End If
            Return False
        End If

        ' A clean SQL run is not taken as proof. The catalog query confirms the objects actually
        ' exist.
        Dim validationError As String = PayrollSchemaValidationError()
        If validationError.Trim() <> "" Then
            _schemaEnsured = False
            If showMessage Then
                ' Validation failures use a plain message box, and the returned text already
                ' includes a hint about required permissions.
                XtraMessageBox.Show("لم يتم تجهيز جداول المرتبات. تفاصيل الخطأ:" & Environment.NewLine & validationError, "المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        End If

        ' From here on, every call returns at the first check without querying the database.
        _schemaEnsured = True
        Return True
    End Function

    Private Function PayrollSchemaFriendlyError(ByVal rawError As String) As String
        Return SilaDatabaseSchemaUpdateService.FormatSchemaErrorForUser(rawError)
    End Function

    ''' <summary>
    ''' Tables are checked first. If any are missing, the method returns before the column checks,
    ''' so column names only appear once all five tables exist.
    ''' </summary>
    Private Function PayrollSchemaValidationError() As String
        Try
            Dim missingObjects As New List(Of String)

            ' The match requires both schema dbo and the table name, so a same-named table under
            ' another schema does not count.
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.tables t INNER JOIN sys.schemas s ON s.schema_id=t.schema_id WHERE s.name=N'dbo' AND t.name=N'TblPayrollRun'") Then
                missingObjects.Add("dbo.TblPayrollRun")
            End If
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.tables t INNER JOIN sys.schemas s ON s.schema_id=t.schema_id WHERE s.name=N'dbo' AND t.name=N'TblPayrollLine'") Then
                missingObjects.Add("dbo.TblPayrollLine")
            End If
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.tables t INNER JOIN sys.schemas s ON s.schema_id=t.schema_id WHERE s.name=N'dbo' AND t.name=N'TblPayrollComponentType'") Then
                missingObjects.Add("dbo.TblPayrollComponentType")
            End If
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.tables t INNER JOIN sys.schemas s ON s.schema_id=t.schema_id WHERE s.name=N'dbo' AND t.name=N'TblPayrollComponent'") Then
                missingObjects.Add("dbo.TblPayrollComponent")
            End If
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.tables t INNER JOIN sys.schemas s ON s.schema_id=t.schema_id WHERE s.name=N'dbo' AND t.name=N'TblPayrollEmployeeComponent'") Then
                missingObjects.Add("dbo.TblPayrollEmployeeComponent")
            End If

            If missingObjects.Count > 0 Then
                Return "الجداول التالية غير موجودة تحت dbo: " & String.Join(", ", missingObjects) & Environment.NewLine &
                       "إذا كانت قاعدة البيانات مستضافة، شغل التحديث بمستخدم يملك db_owner أو db_ddladmin."
            End If

            Dim missingColumns As New List(Of String)

            ' OBJECT_ID with type U gives NULL when the table is absent, in which case no row
            ' matches and the column is reported missing.
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblPayrollRun', N'U') AND name=N'PayrollGroup'") Then
                missingColumns.Add("TblPayrollRun.PayrollGroup")
            End If
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblPayrollLine', N'U') AND name=N'PayrollGroup'") Then
                missingColumns.Add("TblPayrollLine.PayrollGroup")
            End If
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') AND name=N'IsManualAllowed'") Then
                missingColumns.Add("TblPayrollComponentType.IsManualAllowed")
            End If
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') AND name=N'AffectsNet'") Then
                missingColumns.Add("TblPayrollComponentType.AffectsNet")
            End If
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblPayrollComponentType', N'U') AND name=N'CalcBaseMode'") Then
                missingColumns.Add("TblPayrollComponentType.CalcBaseMode")
            End If
            If Not TelvaBexModule.OBJ.CheckRecordExsist("SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblPayrollComponent', N'U') AND name=N'AffectsNet'") Then
                missingColumns.Add("TblPayrollComponent.AffectsNet")
            End If

            ' For example, if only the two AffectsNet columns are absent, the list reads
            ' "TblPayrollComponentType.AffectsNet, TblPayrollComponent.AffectsNet".
            If missingColumns.Count > 0 Then
                Return "أعمدة المرتبات التالية لم تكتمل: " & String.Join(", ", missingColumns) & Environment.NewLine &
                       "إذا كانت قاعدة البيانات مستضافة، شغل التحديث بمستخدم يملك صلاحية ALTER TABLE."
            End If

            Return ""
        Catch ex As Exception
            ' An exception from any catalog query becomes non-blank, user-formatted text.
            ' EnsurePayrollSchemaReady then treats it as a validation failure instead of letting
            ' it propagate.
            Return PayrollSchemaFriendlyError(ex.Message)
        End Try
    End Function
End Module
