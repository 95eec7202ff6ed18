' A form that lets the user pick a medical department they may read, shows that department's
' service inbox, and opens a service from it in an execution dialog. When the form is shown it
' sets up permissions, fills in the connection string and sets ready. RefreshWorkspace then loads
' the authorized departments, keeps or picks a selection, and hands the cached table to
' LoadSelectedDepartment so the check does not need a second query. The ready and binding flags
' make the loading methods do nothing before the form is shown, while a refresh runs, or after
' close. Opening a service checks the inbox, the selection and the loaded service context against
' each other before the dialog opens.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text

Public Class FrmMedicalDepartmentWorkspace
    ''' <summary>
    ''' Caption reads localized texts by key from this manager; ResourceManager.GetString returns
    ''' Nothing for a key that is not there.
    ''' </summary>
    Private Shared ReadOnly SharedResources As New ComponentResourceManager(GetType(FrmMedicalDepartmentWorkspace))
    Public Property ConnectionString As String = String.Empty
    ''' <summary>
    ''' Zero means no department. A value set before the form is shown is kept by RefreshWorkspace
    ''' only if it is among the authorized departments.
    ''' </summary>
    Public Property SelectedEiadaNo As Long
    ''' <summary>
    ''' Authorized departments cached by the last refresh. The form owns this table: it is disposed
    ''' on each refresh and on close.
    ''' </summary>
    Private departments As DataTable
    ''' <summary>
    ''' The department whose inbox is loaded, or 0 when the inbox is cleared. OpenService refuses to
    ''' run unless this equals SelectedEiadaNo.
    ''' </summary>
    Private activeClinic As Long
    Private ready As Boolean
    ''' <summary>
    ''' True only while RefreshWorkspace runs, so LoadSelectedDepartment and ChooseDepartment return
    ''' early instead of re-entering.
    ''' </summary>
    Private binding As Boolean
    ''' <summary>
    ''' Result of the last failure, shown by the details button; Nothing after ClearDiagnostic.
    ''' </summary>
    Private lastDiagnostic As MedicalSchemaReadinessResult

    Sub New()
        InitializeComponent()
    End Sub

    Private Function Caption(ByVal key As String) As String
        Return SharedResources.GetString(key)
    End Function

    ''' <summary>
    ''' A negative user number is refused outright, and user 0 passes the SQL filter with no limit.
    ''' A user with no doctor link sees every department that is not deleted. A user linked to a
    ''' doctor sees only departments assigned through live TblDocEiada rows whose doctor is also
    ''' live. Each row must then pass MedicalServicePermissions.IsAllowed("Read"). The caller owns
    ''' and disposes the returned table.
    ''' </summary>
    Private Function ReadAuthorizedDepartments() As DataTable
        Dim user As Long = MedicalClinicalSql.UserNo()
        If user < 0 Then Throw New UnauthorizedAccessException(Caption("AccessDenied"))
        Using connection As New SqlConnection(ConnectionString)
            connection.Open()
            ' The type columns are optional in the schema. When they are missing, the type number
            ' becomes 0 and the name NULL, so the result columns stay the same either way.
            Dim typeNumber As String = If(
                HasColumn(connection, "TblEiada", "EiadaTypeNo"),
                "ISNULL(TRY_CONVERT(bigint,c.EiadaTypeNo),0)",
                "CAST(0 AS bigint)")
            Dim typeName As String = "CAST(NULL AS nvarchar(200))"
            Dim typeJoin As String = String.Empty
            If HasColumn(connection, "TblEiada", "EiadaTypeNo") AndAlso
               HasColumn(connection, "TblEiadaType", "EiadaTypeNo") AndAlso
               HasColumn(connection, "TblEiadaType", "EiadaTypeName") Then
                ' TRY_CONVERT gives NULL for a type value that is not numeric, so such a row
                ' matches no type instead of failing the query.
                typeJoin = " LEFT JOIN dbo.TblEiadaType t ON t.EiadaTypeNo=TRY_CONVERT(bigint,c.EiadaTypeNo) "
                typeName = "t.EiadaTypeName"
                ' Deleted types are left out of the join condition, not the result, so their
                ' departments stay with a NULL type name.
                If HasColumn(connection, "TblEiadaType", "Del") Then typeJoin &= " AND ISNULL(t.Del,0)=0 "
            End If
            ' The text joined into this statement comes only from the fixed literals chosen above;
            ' the user number goes in as a parameter.
            Using command As New SqlCommand("SELECT c.EiadaNo,c.EiadaName," & typeNumber & " AS EiadaTypeNo," &
                                            typeName & " AS EiadaTypeName FROM dbo.TblEiada c " & typeJoin &
                                            " WHERE ISNULL(c.Del,0)=0 AND " &
                                            "(@user=0 OR EXISTS(SELECT 1 FROM dbo.TblUser u WHERE u.UserNo=@user AND " &
                                            "(ISNULL(u.DocNo,0)=0 OR EXISTS(SELECT 1 FROM dbo.TblDocEiada m " &
                                            "JOIN dbo.TblDoctor d ON d.DocNo=m.DocNo " &
                                            "WHERE m.DocNo=u.DocNo AND m.EiadaNo=c.EiadaNo AND " &
                                            "ISNULL(m.Del,0)=0 AND ISNULL(d.Del,0)=0)))) " &
                                            "ORDER BY c.EiadaName,c.EiadaNo", connection)
                command.CommandTimeout = 15
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                Using table As New DataTable(),
                    adapter As New SqlDataAdapter(command)
                    adapter.Fill(table)
                    ' Clone copies only the schema. The allowed rows are imported into it so it
                    ' outlives the source table, which the Using disposes.
                    Dim rights As DataTable = table.Clone()
                    For Each row As DataRow In table.Rows
                        If MedicalServicePermissions.IsAllowed(
                            "Read", user, Convert.ToInt64(row("EiadaNo"), CultureInfo.InvariantCulture)) Then
                            rights.ImportRow(row)
                        End If
                    Next
                    Return rights
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' OBJECT_ID with N'U' looks only at user tables under dbo. A missing table gives NULL and a
    ''' count of 0, so the result is False. Column names are unique within a table, so the count is
    ''' 0 or 1. The query runs on the caller's open connection.
    ''' </summary>
    Private Shared Function HasColumn(connection As SqlConnection, tableName As String, columnName As String) As Boolean
        Using command As New SqlCommand(
            "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@table,N'U') AND name=@column",
            connection)
            command.CommandTimeout = 15
            command.Parameters.Add("@table", SqlDbType.NVarChar, 128).Value = "dbo." & tableName
            command.Parameters.Add("@column", SqlDbType.NVarChar, 128).Value = columnName
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' False for a null table or a department number of 0 or below; otherwise a linear scan of
    ''' EiadaNo.
    ''' </summary>
    Private Shared Function HasDepartment(data As DataTable, clinic As Long) As Boolean
        If data Is Nothing OrElse clinic <= 0 Then Return False
        For Each row As DataRow In data.Rows
            If Convert.ToInt64(row("EiadaNo"), CultureInfo.InvariantCulture) = clinic Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Resets activeClinic first, so OpenService refuses until a department is loaded again.
    ''' </summary>
    Private Sub ClearInbox()
        activeClinic = 0
        ServiceInbox.Visible = False
        ServiceInbox.Enabled = False
        ServiceInbox.LoadInbox(String.Empty, 0, 0)
    End Sub

    ''' <summary>
    ''' Does not touch the departments cache or whether the selector is enabled.
    ''' </summary>
    Private Sub ClearDepartment()
        ClearInbox()
        ClearDiagnostic()
        SelectedEiadaNo = 0
        DepartmentSelector.Text = String.Empty
        StatusLabel.Text = Caption("ChooseDepartment")
    End Sub

    ''' <summary>
    ''' Turns the exception into a readiness result, shows its user message and shows the details
    ''' button.
    ''' </summary>
    Private Sub ShowFailure(ex As Exception)
        lastDiagnostic = MedicalSchemaReadinessService.FromException(ex)
        StatusLabel.Text = lastDiagnostic.UserMessage
        BtnWorkspaceDetails.Visible = True
    End Sub

    Private Sub ClearDiagnostic()
        lastDiagnostic = Nothing
        BtnWorkspaceDetails.Visible = False
    End Sub

    Private Sub DiagnosticClicked(sender As Object, e As EventArgs) Handles BtnWorkspaceDetails.Click
        FrmMedicalDiagnostics.ShowDetails(Me, lastDiagnostic)
    End Sub

    ''' <summary>
    ''' Returns an empty string when the number is not found; callers check with HasDepartment
    ''' first.
    ''' </summary>
    Private Shared Function DepartmentName(data As DataTable, clinic As Long) As String
        For Each row As DataRow In data.Rows
            If Convert.ToInt64(row("EiadaNo"), CultureInfo.InvariantCulture) = clinic Then Return Convert.ToString(row("EiadaName"), CultureInfo.InvariantCulture)
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' The selection is saved before ClearDepartment sets it to 0. Example: a saved 12 that is
    ''' still authorized is kept; a saved 12 that is gone gives DepartmentUnavailable with no
    ''' selection; with none saved and exactly one department, that one is chosen; otherwise the
    ''' user is asked to choose, or told there are none.
    ''' </summary>
    Public Sub RefreshWorkspace()
        If Not ready OrElse binding OrElse DesignMode Then Return
        Dim clinic As Long = SelectedEiadaNo
        binding = True
        UseWaitCursor = True
        BtnRefreshDepartments.Enabled = False
        Try
            ClearDiagnostic()
            ClearDepartment()
            If departments IsNot Nothing Then departments.Dispose()
            ' Set to Nothing before reading, so a failed read leaves no disposed table behind.
            departments = Nothing
            departments = ReadAuthorizedDepartments()
            DepartmentSelector.Enabled = departments.Rows.Count > 0
            If HasDepartment(departments, clinic) Then
                SelectedEiadaNo = clinic
                DepartmentSelector.Text = DepartmentName(departments, clinic)
                StatusLabel.Text = String.Empty
            ElseIf clinic <> 0 Then
                StatusLabel.Text = Caption("DepartmentUnavailable")
            ElseIf departments.Rows.Count = 1 Then
                SelectedEiadaNo = Convert.ToInt64(departments.Rows(0)("EiadaNo"), CultureInfo.InvariantCulture)
                DepartmentSelector.Text = DepartmentName(departments, SelectedEiadaNo)
                StatusLabel.Text = String.Empty
            Else
                StatusLabel.Text = Caption(If(departments.Rows.Count = 0, "NoDepartments", "ChooseDepartment"))
            End If
        Catch ex As Exception
            DepartmentSelector.Enabled = False
            ShowFailure(ex)
        Finally
            UseWaitCursor = False
            BtnRefreshDepartments.Enabled = True
            binding = False
        End Try
        ' Runs after Finally clears binding, because LoadSelectedDepartment returns early while
        ' binding is True. After a failure SelectedEiadaNo is still 0, so nothing is loaded.
        If SelectedEiadaNo > 0 Then LoadSelectedDepartment(SelectedEiadaNo, departments)
    End Sub

    ''' <summary>
    ''' ClearDepartment runs first, so any failure leaves no selection. A reused table is used only
    ''' if it has the department, and it is never disposed here because the form owns it; a freshly
    ''' read table is disposed on both paths.
    ''' </summary>
    Private Sub LoadSelectedDepartment(clinic As Long, Optional authorizedReuse As DataTable = Nothing)
        If Not ready OrElse binding Then Return
        ClearDepartment()
        If clinic <= 0 Then Return
        Try
            ClearDiagnostic()
            Dim rights As DataTable = Nothing
            Dim ownedRights As Boolean = False
            If authorizedReuse IsNot Nothing AndAlso
               HasDepartment(authorizedReuse, clinic) Then
                rights = authorizedReuse
            Else
                rights = ReadAuthorizedDepartments()
                ownedRights = True
            End If
            If Not HasDepartment(rights, clinic) Then
                If ownedRights Then rights.Dispose()
                Throw New UnauthorizedAccessException(Caption("DepartmentUnavailable"))
            End If
            DepartmentSelector.Text = DepartmentName(rights, clinic)
            If ownedRights Then rights.Dispose()
            SelectedEiadaNo = clinic
            activeClinic = clinic
            ServiceInbox.LoadInbox(ConnectionString, clinic, 0)
            ServiceInbox.Enabled = True
            ServiceInbox.Visible = True
            StatusLabel.Text = String.Empty
        Catch ex As Exception
            ShowFailure(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The connection string must be set before ready, and ready before RefreshWorkspace, which
    ''' otherwise returns at once.
    ''' </summary>
    Private Sub WorkspaceShown(sender As Object, e As EventArgs) Handles Me.Shown
        MedicalServicePermissions.Configure()
        BtnLegacyLabResults.Visible = False
        If String.IsNullOrWhiteSpace(ConnectionString) Then ConnectionString = MedicalClinicalSql.ConnectionString()
        ready = True
        RefreshWorkspace()
    End Sub

    ''' <summary>
    ''' User 0 always passes. Anyone else needs a UserDr row with a non-null, non-zero
    ''' BarHospitalLabResult and the module permission. AndAlso stops before reading a missing or
    ''' null column.
    ''' </summary>
    Private Function CanReadLegacyLab() As Boolean
        Return MedicalClinicalSql.UserNo() = 0 OrElse
            (UserDr IsNot Nothing AndAlso
             UserDr.Table.Columns.Contains("BarHospitalLabResult") AndAlso
             Not UserDr.IsNull("BarHospitalLabResult") AndAlso
             Convert.ToDecimal(UserDr("BarHospitalLabResult"), CultureInfo.InvariantCulture) <> 0 AndAlso
             VelratoModuleAccessService.PermissionAvailable("BarHospitalLabResult"))
    End Function

    Private Sub OpenLegacyLab(sender As Object, e As EventArgs) Handles BtnLegacyLabResults.Click
    End Sub

    ''' <summary>
    ''' Reads the rights fresh for the search dialog. Cancelling returns through both Using blocks,
    ''' disposing them. The chosen number is passed with no reuse table, so LoadSelectedDepartment
    ''' checks it against a new query.
    ''' </summary>
    Private Sub ChooseDepartment()
        If Not ready OrElse binding Then Return
        Try
            Using rights As DataTable = ReadAuthorizedDepartments()
                Using search As New FrmMedicalDepartmentSearch()
                    search.Prepare(rights, SelectedEiadaNo)
                    If search.ShowDialog(Me) <> DialogResult.OK Then Return
                    LoadSelectedDepartment(search.EiadaNo, Nothing)
                End Using
            End Using
        Catch ex As Exception
            ClearDepartment()
            ShowFailure(ex)
        End Try
    End Sub

    Private Sub DepartmentButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DepartmentSelector.ButtonClick
        ' The Right predefined button clears the selection; any other button opens the chooser.
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Right Then ClearDepartment() Else ChooseDepartment()
    End Sub

    Private Sub DepartmentKeyDown(sender As Object, e As KeyEventArgs) Handles DepartmentSelector.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Down, Keys.F4
                ' Suppressing the key press keeps these keys from editing the selector text.
                e.Handled = True
                e.SuppressKeyPress = True
                ChooseDepartment()
            Case Keys.Back, Keys.Delete
                e.Handled = True
                e.SuppressKeyPress = True
                ClearDepartment()
        End Select
    End Sub

    Private Sub RefreshClicked(sender As Object, e As EventArgs) Handles BtnRefreshDepartments.Click
        RefreshWorkspace()
    End Sub

    ''' <summary>
    ''' Three checks must all agree. The selection, the loaded inbox and the inbox's selected row
    ''' must share one department with a positive patient. The department must still be authorized.
    ''' The loaded service context must name the same department and patient. Example: inbox loaded
    ''' for 7 but row reports 9 gives ContextMismatch. Any failure clears the inbox, so no further
    ''' service opens until a department is loaded again.
    ''' </summary>
    Private Sub OpenService(serviceOrderId As Guid) Handles ServiceInbox.OpenService
        If binding OrElse Not ready OrElse activeClinic <= 0 OrElse serviceOrderId = Guid.Empty Then Return
        Try
            Dim activeSick As Long = ServiceInbox.SelectedServiceSickNo
            If SelectedEiadaNo <> activeClinic OrElse
               ServiceInbox.SelectedServiceEiadaNo <> activeClinic OrElse
               activeSick <= 0 Then
                Throw New UnauthorizedAccessException(Caption("ContextMismatch"))
            End If
            Using rights As DataTable = ReadAuthorizedDepartments()
                If Not HasDepartment(rights, activeClinic) Then
                    Throw New UnauthorizedAccessException(Caption("DepartmentUnavailable"))
                End If
            End Using
            Dim context As MedicalServiceContext = MedicalServiceExecutionService.LoadContext(
                ConnectionString, serviceOrderId, MedicalClinicalSql.UserNo())
            If context.EiadaNo <> activeClinic OrElse context.SickNo <> activeSick Then
                Throw New UnauthorizedAccessException(Caption("ContextMismatch"))
            End If
            ' The dialog gets the values from the checked context, not from the inbox row. The
            ' inbox is refreshed after the dialog closes.
            Using execution As New FrmMedicalServiceExecution()
                execution.ConnectionString = ConnectionString
                execution.ServiceOrderId = context.MedicalServiceID
                execution.SelectedEiadaNo = context.EiadaNo
                execution.SelectedSickNo = context.SickNo
                execution.ShowDialog(Me)
            End Using
            ServiceInbox.RefreshInbox()
        Catch ex As Exception
            ClearInbox()
            ShowFailure(ex)
        End Try
    End Sub

    Private Sub WorkspaceClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clearing ready makes any later refresh, load or open call do nothing.
        ready = False
        If departments IsNot Nothing Then departments.Dispose()
        departments = Nothing
    End Sub

    Private Sub WorkspaceKeys(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form, and its key press is suppressed.
        If e.KeyCode = Keys.Escape Then
            e.Handled = True
            e.SuppressKeyPress = True
            Close()
        End If
    End Sub

    ''' <summary>
    ''' The resource string holds SVG markup, encoded as UTF-8 into a stream for SvgImage.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Gives the button a fixed 116×41 size, a 20×20 icon on the right and the light paint style,
    ''' and takes it out of the tab order.
    ''' </summary>
    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(116, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        button.TabStop = False
    End Sub

End Class
