''' <summary>
''' Writes the result of the permission evaluator back into a user's legacy permission columns in a
''' DataRow. Apply uses the current snapshot for the signed-in user and loads one for any other
''' user. It does nothing unless that snapshot is schema-ready, migrated, role-configured and
''' enforced. ApplyWithSnapshot then evaluates each catalog definition that lists legacy fields,
''' sets both each field name and its column alias, and returns how many cells it actually changed.
''' </summary>
Public NotInheritable Class SilaLegacyPermissionProjection

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns 0 and leaves the row untouched for a detached row, a non-positive user or a snapshot
    ''' that fails to load.
    ''' </summary>
    Public Shared Function Apply(row As DataRow, userNo As Long) As Integer
        If row Is Nothing OrElse row.Table Is Nothing OrElse userNo <= 0 Then
            Return 0
        End If

        Dim snapshot As SilaPermissionSnapshot
        Try
            snapshot = If(userNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber(), SilaPermissionEvaluator.CurrentSnapshot(), SilaPermissionEvaluator.LoadSnapshot(userNo))
        Catch
            Return 0
        End Try

        If snapshot Is Nothing OrElse snapshot.SchemaReady = False OrElse snapshot.Migrated = False OrElse
           snapshot.RoleConfigured = False OrElse snapshot.EnforcementEnabled = False Then
            Return 0
        End If

        Return ApplyWithSnapshot(row, userNo, snapshot)
    End Function

    Friend Shared Function ApplyWithSnapshot(row As DataRow, userNo As Long, snapshot As SilaPermissionSnapshot) As Integer
        Dim subject = SilaPermissionSubject.ForUser(userNo, row, snapshot)
        Dim projected = New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

        For Each definition In SilaPermissionCatalog.All.Where(Function(item As VelratoPermissionDefinition) item.LegacyFields.Length > 0)
            Dim reason = String.Empty
            Dim granted = SilaPermissionEvaluator.UserGrantFor(subject, definition, True, reason)
            For Each legacyField In definition.LegacyFields
                For Each [alias] In {legacyField, SilaPermissionCatalog.LegacyColumnAlias(legacyField)}
                    ' An empty alias from LegacyColumnAlias is skipped, so no blank key is
                    ' projected.
                    If String.IsNullOrWhiteSpace([alias]) Then Continue For
                    Dim current As Boolean
                    ' Grants are ORed per column. If one definition gives False and another gives
                    ' True for the same alias, the column gets True, and a later False cannot
                    ' clear it.
                    projected([alias]) = (projected.TryGetValue([alias], current) AndAlso current) OrElse granted
                Next
            Next
        Next

        Dim changed = 0
        For Each item In projected
            If Not row.Table.Columns.Contains(item.Key) Then Continue For
            Dim column = row.Table.Columns(item.Key)
            ' Read-only columns and, below, non-Boolean non-numeric columns are skipped and not
            ' counted.
            If column.ReadOnly Then Continue For
            Dim value As Object
            If column.DataType Is GetType(Boolean) Then
                value = item.Value
            ElseIf IsNumericType(column.DataType) Then
                ' Numeric columns receive 1 or 0 converted to their exact type, for example 1D for
                ' a Decimal column. This keeps the Object.Equals comparison below type-for-type.
                value = Convert.ChangeType(If(item.Value, 1, 0), column.DataType, Globalization.CultureInfo.InvariantCulture)
            Else
                Continue For
            End If

            ' Only null or differing cells are written and counted, so a second call on the same
            ' row returns 0.
            If IsDBNull(row(column)) OrElse Not Object.Equals(row(column), value) Then
                row(column) = value
                changed += 1
            End If
        Next

        Return changed
    End Function

    Private Shared Function IsNumericType(type As Type) As Boolean
        Return type Is GetType(Integer) OrElse type Is GetType(Short) OrElse type Is GetType(Long) OrElse
               type Is GetType(Byte) OrElse type Is GetType(Decimal) OrElse type Is GetType(Double) OrElse
               type Is GetType(Single)
    End Function

End Class
