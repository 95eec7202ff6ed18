' Drives the medical-setup flow from the UI thread. After a yes/no/cancel choice about including
' the full catalog, it runs HospitalBootstrapService.Preview, shows the summary or its conflicts,
' asks for confirmation, runs Apply, and reloads tree settings when the target is the session's
' current database. Each service call runs off the UI thread inside FrmHospitalBootstrapProgress
' through RunWithProgress, and a failure there becomes an exception that Run catches. Service
' messages pass through SafeMessage before display. A shared flag allows one Run at a time, and a
' shared set records which databases have already had an automatic offer.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports DevExpress.XtraEditors

Public NotInheritable Class HospitalBootstrapUi

    ''' <summary>
    ''' Holds 1 while a Run is in progress and 0 otherwise; it is changed only through Interlocked,
    ''' so the check-and-set is atomic.
    ''' </summary>
    Private Shared _running As Integer
    Private Const Caption As String = "إعداد النظام الطبي"
    ''' <summary>
    ''' Holds the DatabaseKey values already offered in this process; it compares case-insensitively
    ''' and is guarded by SyncLock because it is shared.
    ''' </summary>
    Private Shared ReadOnly AutomaticOffers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True only when the setup was applied or was already applied; every cancel, rejection
    ''' or failure returns False. Once past the guard, the owner's Enabled state and the running
    ''' flag are restored on every path.
    ''' </summary>
    Public Shared Function Run(owner As IWin32Window,
                               connectionString As String,
                               userId As Long,
                               Optional offerImportChoice As Boolean = True) As Boolean
        Dim ownerControl = TryCast(owner, Control)
        ' Needs a live Control on its own UI thread because it disables the owner and shows modal
        ' dialogs; otherwise it returns False without any message.
        If ownerControl Is Nothing OrElse ownerControl.IsDisposed OrElse ownerControl.InvokeRequired Then Return False
        If String.IsNullOrWhiteSpace(connectionString) OrElse userId < 0 Then
            XtraMessageBox.Show(owner, "تعذر تحديد قاعدة البيانات أو المستخدم. أعد فتح الشركة ثم حاول من الإعدادات.", Caption,
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' Rejects re-entry, because the progress dialogs pump messages and another call could
        ' arrive while this one waits.
        If Interlocked.CompareExchange(_running, 1, 0) <> 0 Then Return False

        ' Remembered so the Finally block restores the owner's earlier state instead of forcing it
        ' enabled.
        Dim wasEnabled = ownerControl.Enabled
        Try
            ownerControl.Enabled = False

            Dim includeCatalog = True
            If offerImportChoice Then
                Dim choice = XtraMessageBox.Show(owner, "هل تريد استيراد الدليل الطبي الكامل؟" & vbCrLf & vbCrLf &
                    "نعم: 10 أنواع و36 قسماً و1640 بنداً (582 خدمة، 707 عمليات، 351 تحليلاً)." & vbCrLf &
                    "لا: إعدادات الحسابات والأنواع و9 أقسام أساسية فقط، دون أصناف." & vbCrLf &
                    "يمكن استكمال الاستيراد لاحقاً من الإعدادات.", Caption,
                    MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                ' Cancel, or closing the box, returns False before any database work.
                If choice <> DialogResult.Yes AndAlso choice <> DialogResult.No Then Return False
                includeCatalog = choice = DialogResult.Yes
            End If

            Dim preview = RunWithProgress(owner, "جار فحص الإعدادات والتعارضات...",
                                          Function() HospitalBootstrapService.Preview(connectionString, includeCatalog))
            ' RunWithProgress throws when the service fails, so Nothing here means the service
            ' returned no preview.
            If preview Is Nothing Then Return False

            Dim previewText = BuildPreviewSummary(preview, includeCatalog, connectionString)
            ' Any conflict blocks applying even when CanApply is True; the summary shown then
            ' lists the conflicts.
            If Not preview.CanApply OrElse (preview.Conflicts IsNot Nothing AndAlso preview.Conflicts.Count > 0) Then
                XtraMessageBox.Show(owner, previewText, Caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            ' Nothing is written in this case, but the tree settings are still reloaded so the
            ' session matches the database.
            If preview.AlreadyApplied Then
                RefreshCurrentDatabase(owner, connectionString)
                XtraMessageBox.Show(owner, "الإعداد المطلوب مطبق بالفعل." & vbCrLf & previewText,
                                    Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If

            If XtraMessageBox.Show(owner, previewText & vbCrLf & vbCrLf &
                                   "هل تريد تطبيق هذا الإعداد؟", Caption, MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Question) <> DialogResult.Yes Then
                Return False
            End If

            Dim result = RunWithProgress(owner, "جار تطبيق إعداد النظام الطبي...",
                                         Function() HospitalBootstrapService.Apply(connectionString, includeCatalog, userId))
            If result Is Nothing Then Return False
            ' A failed result is reported with its sanitized message; thrown errors take the Catch
            ' path below instead.
            If Not result.Success Then
                XtraMessageBox.Show(owner, SafeMessage(result.Message, connectionString) & vbCrLf &
                                    "لم يكتمل الإعداد الطبي. الشركة متاحة ويمكن إعادة المحاولة من الإعدادات.",
                                    Caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            RefreshCurrentDatabase(owner, connectionString)
            Dim statusText = If(result.AlreadyApplied, "الإعداد المطلوب مطبق بالفعل.", "اكتمل الإعداد المطلوب.")
            XtraMessageBox.Show(owner,
                statusText & vbCrLf &
                SafeMessage(result.Message, connectionString) & vbCrLf &
                String.Format(Globalization.CultureInfo.CurrentCulture,
                              "المضاف فعلياً: {0} حساب، {1} عيادة، {2} صنف.",
                              result.CreatedAccounts, result.CreatedClinics, result.CreatedItems), Caption,
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        Catch
            XtraMessageBox.Show(owner, "تعذر إكمال الإعداد الطبي. الشركة متاحة؛ أعد المحاولة من الإعدادات بعد التحقق من الاتصال وتحديث قاعدة البيانات.",
                                Caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Finally
            ' The nested Try clears the running flag even if re-enabling the owner throws.
            Try
                If Not ownerControl.IsDisposed Then ownerControl.Enabled = wasEnabled
            Finally
                Interlocked.Exchange(_running, 0)
            End Try
        End Try
    End Function

    Private Shared Function BuildPreviewSummary(preview As HospitalBootstrapPreview,
                                                includeCatalog As Boolean,
                                                connectionString As String) As String
        Dim text As New StringBuilder()
        text.AppendLine(SafeMessage(preview.Message, connectionString))
        text.AppendLine("نطاق الإعداد: الحسابات الطبية و10 أنواع أقسام و9 أقسام أساسية.")
        If includeCatalog Then
            text.AppendLine("إجمالي الدليل الكامل: 36 قسماً و1640 بنداً.")
            text.AppendLine("582 خدمة، 707 عمليات، 351 تحليلاً؛ 38 بنداً بقيمة صفر للمراجعة.")
            text.AppendLine("الحزمة الإضافية تشمل الرنين المغناطيسي وتصوير الثدي والأشعة التداخلية وعلم الأمراض والأنسجة.")
            text.AppendLine("الأسعار قابلة للتعديل بعد الاستيراد.")
        Else
            text.AppendLine("لن يتم استيراد أصناف الدليل الطبي في هذه الخطوة.")
        End If
        text.AppendLine("لن يتم إنشاء مرضى أو أطباء، ولن يعاد بناء دليل الحسابات الحالي.")
        If preview.Conflicts IsNot Nothing AndAlso preview.Conflicts.Count > 0 Then
            text.AppendLine("التعارضات:")
            ' Shows at most 8 conflicts: with 11, the first 8 are listed and a final line gives
            ' the remaining count of 3.
            For i = 0 To Math.Min(preview.Conflicts.Count, 8) - 1
                text.AppendLine(SafeMessage(preview.Conflicts(i), connectionString))
            Next
            If preview.Conflicts.Count > 8 Then
                text.AppendLine("تعارضات إضافية: " & (preview.Conflicts.Count - 8).ToString(Globalization.CultureInfo.CurrentCulture))
            End If
        End If
        Return text.ToString()
    End Function

    ''' <summary>
    ''' Masks connection details before display: first the whole connection string, then its
    ''' password value, then any password= or pwd= setting found by pattern. The output is capped at
    ''' 1600 characters.
    ''' </summary>
    Private Shared Function SafeMessage(message As String, connectionString As String) As String
        Dim result = If(message, String.Empty)
        If Not String.IsNullOrEmpty(connectionString) Then
            result = result.Replace(connectionString, "[اتصال محمي]")
            Try
                Dim builder As New Data.SqlClient.SqlConnectionStringBuilder(connectionString)
                ' The length check avoids calling String.Replace with an empty old value, which
                ' would throw.
                If builder.Password.Length > 0 Then result = result.Replace(builder.Password, "[محمي]")
            Catch
                ' If the connection string cannot be parsed, the whole message is replaced with a
                ' fixed text.
                Return "تعذر التحقق من بيانات الاتصال."
            End Try
        End If
        ' The keyword keeps its matched casing while the spacing is dropped, so "PWD = x;y"
        ' becomes "PWD=" plus the mask, followed by ";y".
        result = Regex.Replace(result, "(?i)(password|pwd)\s*=\s*[^;\r\n]*", "$1=[محمي]")
        Return If(result.Length > 1600, result.Substring(0, 1600), result)
    End Function

    ''' <summary>
    ''' Shows the progress dialog modally while work runs on a pool thread. A failure is rethrown as
    ''' a new InvalidOperationException that does not carry the original exception. The lambda boxes
    ''' T as Object, and CType unboxes it.
    ''' </summary>
    Friend Shared Function RunWithProgress(Of T)(owner As IWin32Window, description As String,
                                                work As Func(Of T)) As T
        Using progress As New FrmHospitalBootstrapProgress With {
            .Work = Function() work()
        }
            progress.StatusLabel.Text = description
            progress.ShowDialog(owner)
            If progress.Failed Then Throw New InvalidOperationException("Hospital bootstrap operation failed.")
            Return CType(progress.Result, T)
        End Using
    End Function

    ''' <summary>
    ''' Outputs are reset first, so a False result leaves an empty string and -1. True requires a
    ''' non-blank connection string and User parsing as a non-negative integer under the invariant
    ''' culture, matching the checks in Run.
    ''' </summary>
    Friend Shared Function TryGetCurrentContext(ByRef connectionString As String, ByRef userId As Long) As Boolean
        connectionString = String.Empty
        userId = -1
        Try
            connectionString = MedicalClinicalSql.ConnectionString()
            Return Not String.IsNullOrWhiteSpace(connectionString) AndAlso
                   Long.TryParse(User, Globalization.NumberStyles.Integer,
                                 Globalization.CultureInfo.InvariantCulture, userId) AndAlso userId >= 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads SystemType from the first settings row by IDNumber whose ProgGroupNo is 0 or NULL. It
    ''' returns -1 when no such row exists, while a NULL SystemType yields 0 through ISNULL.
    ''' </summary>
    Friend Shared Function ReadGlobalSystemType(connectionString As String) As Integer
        Using connection As New Data.SqlClient.SqlConnection(connectionString),
              command As New Data.SqlClient.SqlCommand("SELECT TOP(1) ISNULL(SystemType,0) FROM TblProgSetting " &
                                                       "WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", connection)
            connection.Open()
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return -1
            Return Convert.ToInt32(value, Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Returns True only the first time a database key is seen in this process, so the automatic
    ''' offer happens once per database. Connection strings that are incomplete or cannot be parsed
    ''' never qualify.
    ''' </summary>
    Friend Shared Function TryBeginAutomaticOffer(connectionString As String) As Boolean
        Dim key = DatabaseKey(connectionString)
        If key.Length = 0 Then Return False
        SyncLock AutomaticOffers
            Return AutomaticOffers.Add(key)
        End SyncLock
    End Function

    ''' <summary>
    ''' Identifies a database by server and catalog only, so credentials and other settings don't
    ''' matter. The line-feed separator keeps pairs such as "a"+"bc" and "ab"+"c" distinct. Returns
    ''' empty when either part is missing or parsing fails.
    ''' </summary>
    Private Shared Function DatabaseKey(connectionString As String) As String
        Try
            Dim builder As New Data.SqlClient.SqlConnectionStringBuilder(connectionString)
            If builder.DataSource.Length = 0 OrElse builder.InitialCatalog.Length = 0 Then Return String.Empty
            Return builder.DataSource.Trim() & ControlChars.Lf & builder.InitialCatalog.Trim()
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' An empty key never matches, so a connection string that cannot be parsed is never treated as
    ''' current.
    ''' </summary>
    Friend Shared Function IsCurrentDatabase(connectionString As String) As Boolean
        Dim key = DatabaseKey(connectionString)
        Return key.Length > 0 AndAlso
               String.Equals(key, DatabaseKey(MedicalClinicalSql.ConnectionString()),
                             StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Touches session state only when the target is the session's current database.
    ''' </summary>
    Private Shared Sub RefreshCurrentDatabase(owner As IWin32Window, connectionString As String)
        If Not IsCurrentDatabase(connectionString) Then Exit Sub
        VelratoReadOnlyDataLoader.ClearSessionCache()
        Try
            Dim table = RunWithProgress(owner, "جار تحديث إعدادات الحسابات...",
                                        Function() ReadTreeSettings(connectionString))
            ' Checked again because the modal progress dialog pumps messages, and the current
            ' database may change in that time; the loaded table is then discarded.
            If Not IsCurrentDatabase(connectionString) Then Exit Sub
            TreeDt = table
            TreeDr = If(table.Rows.Count > 0, table.Rows(0), Nothing)
        Catch
            ' Clears TreeDt and TreeDr instead of keeping settings from before the setup, but only
            ' while they still belong to this database.
            If IsCurrentDatabase(connectionString) Then
                TreeDt = Nothing
                TreeDr = Nothing
            End If
            XtraMessageBox.Show(owner, "تم الإعداد، لكن تعذر تحديث الحسابات في الجلسة الحالية. أعد فتح الشركة قبل متابعة العمل.",
                                Caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Fill opens and closes the connection itself. Every NULL cell is set to 0, so readers of
    ''' TreeDt and TreeDr get 0 instead of DBNull.
    ''' </summary>
    Private Shared Function ReadTreeSettings(connectionString As String) As DataTable
        Using connection As New Data.SqlClient.SqlConnection(connectionString),
              adapter As New Data.SqlClient.SqlDataAdapter("SELECT * FROM TblTreeStatic", connection)
            Dim table As New DataTable()
            adapter.Fill(table)
            For Each row As DataRow In table.Rows
                For Each column As DataColumn In table.Columns
                    If row.IsNull(column) Then row(column) = 0
                Next
            Next
            Return table
        End Using
    End Function

End Class
