' Provides three helpers for a DevExpress report studio. A pivot grid localizer returns fixed
' Arabic captions for the ids it lists and defers every other id to the library. A scoped reader
' runs a registered SELECT against the context's source inside a serializable transaction, capped
' at 100000 rows, after checking the web session, permission generation and source binding. A
' column probe checks whether a column exists and caches each successful answer for the life of
' the process.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports DevExpress.XtraPivotGrid
Imports DevExpress.Utils
Imports DevExpress.XtraPivotGrid.Localization

''' <summary>Velrato Studio pivot grid Arabic localization delegating every unlisted
''' string to the library default.</summary>
Friend NotInheritable Class VelratoStudioPivotLocalizer
    Inherits DevExpress.XtraPivotGrid.Localization.PivotGridLocalizer

    ''' <summary>
    ''' The type test makes repeated calls harmless: an installed instance is kept, and a new one is
    ''' created only when another localizer is active.
    ''' </summary>
    Friend Shared Sub Install()
        If TypeOf DevExpress.XtraPivotGrid.Localization.PivotGridLocalizer.Active IsNot VelratoStudioPivotLocalizer Then _
            DevExpress.XtraPivotGrid.Localization.PivotGridLocalizer.Active = New VelratoStudioPivotLocalizer()
    End Sub

    Public Overrides Function GetLocalizedString(id As DevExpress.XtraPivotGrid.Localization.PivotGridStringId) As String
        ' Matches on the enum member's name, not its numeric value, so any id not listed here
        ' falls through to the base lookup at the end.
        Select Case id.ToString()
            Case "GrandTotal" : Return "الإجمالي"
            Case "TotalFormat" : Return "إجمالي {0}"
            Case "RowHeadersCustomization" : Return "اسحب حقول الصفوف إلى هنا"
            Case "ColumnHeadersCustomization" : Return "اسحب حقول الأعمدة إلى هنا"
            Case "FilterHeadersCustomization" : Return "اسحب الحقول غير المستعملة إلى هنا"
            Case "DataHeadersCustomization" : Return "اسحب حقول القيم إلى هنا"
            Case "RowArea" : Return "الصفوف"
            Case "ColumnArea" : Return "الأعمدة"
            Case "FilterArea" : Return "الحقول"
            Case "DataArea" : Return "القيم"
            Case "DataFieldCaption" : Return "القيم"
            Case "FilterShowAll" : Return "(الكل)"
            Case "FilterShowBlanks" : Return "(فارغ)"
            Case "FilterOk" : Return "موافق"
            Case "FilterCancel" : Return "إلغاء"
            Case "PopupMenuRefreshData" : Return "تحديث البيانات"
            Case "PopupMenuHideField" : Return "إخفاء الحقل"
            Case "PopupMenuShowFieldList" : Return "إظهار قائمة الحقول"
            Case "PopupMenuHideFieldList" : Return "إخفاء قائمة الحقول"
            Case "PopupMenuFieldOrder" : Return "ترتيب الحقل"
            Case "PopupMenuMovetoBeginning" : Return "إلى البداية"
            Case "PopupMenuMovetoEnd" : Return "إلى النهاية"
            Case "PopupMenuMovetoLeft" : Return "إلى اليسار"
            Case "PopupMenuMovetoRight" : Return "إلى اليمين"
            Case "PopupMenuCollapse" : Return "طيّ"
            Case "PopupMenuExpand" : Return "فتح"
            Case "PopupMenuCollapseAll" : Return "طيّ الكل"
            Case "PopupMenuExpandAll" : Return "فتح الكل"
            Case "PopupMenuSortAscending" : Return "ترتيب تصاعدي"
            Case "PopupMenuSortDescending" : Return "ترتيب تنازلي"
            Case "PopupMenuClearSorting" : Return "إلغاء الترتيب"
            Case "PopupMenuShowPrefilter" : Return "إظهار التصفية"
            Case "PopupMenuHidePrefilter" : Return "إخفاء التصفية"
            Case "CustomizationFormCaption" : Return "قائمة الحقول"
            Case "CustomizationFormText" : Return "اسحب الحقول إلى الجدول"
        End Select
        Return MyBase.GetLocalizedString(id)
    End Function
End Class

''' <summary>Reads provider rows under one complete native scope.
''' The command serves both local and web providers.</summary>
Friend NotInheritable Class VelratoReportScopedReader
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Failures come back as a result rather than an exception. Authorization failures map to
    ''' Denied. Everything else, including cancellation and a null sql, is logged and mapped to
    ''' Unavailable.
    ''' </summary>
    Friend Shared Function Read(ctx As VelratoReportStudioContext, sql As String,
                                parameters As List(Of SqlParameter),
                                token As CancellationToken) As SilaReportProviderResult
        Try
            token.ThrowIfCancellationRequested()
            ' The check must be on exactly "SELECT " because the command text below drops the
            ' first seven characters, which is that prefix, before inserting the row cap.
            If Not sql.StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) _
                Then Throw New InvalidOperationException("Registered SELECT provider required.")

            Dim result As New DataTable
            Dim csb As New SqlConnectionStringBuilder(ctx.Source)
            ' With pooling off, the physical connection closes on dispose, so the session context
            ' set below ends with it instead of remaining on a pooled connection.
            If ctx.IsWeb Then csb.Pooling = False
            Using Conn As New SqlConnection(csb.ConnectionString)
                Conn.Open()
                If ctx.IsWeb Then
                    ' Clears the privacy key first and then binds the web session id, so this
                    ' connection carries only the web session context.
                    VelratoStoreRepository.Exec(Conn, Nothing,
                        "EXEC sys.sp_set_session_context @key=N'sila_privacy_session',@value=NULL; " &
                        "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@session",
                        "@session", ctx.WebSessionID)
                    ' Exactly one matching context row is required. Zero or several rows are
                    ' treated as unauthorized.
                    Dim current = Convert.ToInt64(VelratoStoreRepository.Scalar(Conn, Nothing,
                        "SELECT COUNT(*) FROM sila_web.v1_ctx() WHERE UserNo=@actor AND SessionID=@session",
                        "@actor", ctx.Actor, "@session", ctx.WebSessionID), CultureInfo.InvariantCulture)
                    If current <> 1L Then Throw New UnauthorizedAccessException()
                End If
                ' The company lock and both checks run inside the same serializable transaction as
                ' the query. A generation or source binding that differs from the values captured
                ' in the context ends the read as Denied before any rows are fetched.
                Using tx As SqlTransaction = Conn.BeginTransaction(IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.LockCompanyForRead(Conn, tx)
                    If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(Conn, tx, ctx.Actor) <> ctx.Generation OrElse
                       SilaPermissionPriorPolicyStore.ReadSourceBinding(Conn, tx) <> ctx.SourceBinding Then _
                        Throw New UnauthorizedAccessException()
                    ' One row more than the cap is fetched to detect truncation; for example,
                    ' "SELECT a FROM t" becomes "SELECT TOP(100001) a FROM t".
                    Using command As SqlCommand = New SqlCommand("SELECT TOP(100001) " + sql.Substring(7), Conn, tx)
                        command.CommandTimeout = 60
                        For Each parameter As SqlParameter In parameters
                            ' Each parameter is cloned because a SqlParameter cannot belong to two
                            ' parameter collections, which leaves the caller's list reusable.
                            command.Parameters.Add(CType(CType(parameter, ICloneable).Clone(), SqlParameter))
                        Next
                        ' Cancelling the token cancels the running command. The registration is
                        ' disposed before the command is.
                        Using registration = token.Register(Sub() command.Cancel())
                            Using adapter As SqlDataAdapter = New SqlDataAdapter(command)
                                adapter.Fill(result)
                            End Using
                        End Using
                    End Using
                    ' A cancellation that lands during or after the fill stops the commit, and the
                    ' general catch turns it into Unavailable.
                    token.ThrowIfCancellationRequested()
                    tx.Commit()
                End Using
            End Using
            ' Example: 100001 rows fetched gives complete = False and drops the extra row,
            ' returning 100000; exactly 100000 rows gives complete = True with nothing removed.
            Dim complete = result.Rows.Count <= 100000
            If Not complete Then result.Rows.RemoveAt(result.Rows.Count - 1)
            Return New SilaReportProviderResult With {.State = SilaReportProviderState.Ok,
                                                      .Table = result, .Complete = complete}
        Catch ex As UnauthorizedAccessException
            Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied,
                "النطاق لا يسمح بقراءة هذه البيانات.")
        Catch ex As Exception
            ' Only non-authorization failures reach diagnostics.
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.Provider", "", Nothing)
            Return SilaReportProviderResult.Failed(SilaReportProviderState.Unavailable,
                "تعذر تنفيذ الاستعلام الأصيل.")
        End Try
    End Function
End Class


''' <summary>
''' Answers whether a named column exists in a dbo table of the context's source, querying the
''' database once per source, table and column and reusing a cached answer after that.
''' </summary>
Friend NotInheritable Class VelratoReportStudioColumnProbe
    ''' <summary>
    ''' This is a process-wide cache keyed by source, table and column, with no eviction. A probe
    ''' that fails with an exception returns false and is not cached.
    ''' </summary>
    Private Shared ReadOnly Found As New Dictionary(Of String, Boolean)(StringComparer.Ordinal)

    Private Sub New()
    End Sub

    Friend Shared Function Exists(ctx As VelratoReportStudioContext, table As String,
                                  column As String) As Boolean
        ' A missing context or blank source returns False without touching the cache.
        If ctx Is Nothing OrElse String.IsNullOrWhiteSpace(ctx.Source) Then Return False
        ' Names must match these patterns before they reach the query. The column pattern needs at
        ' least two characters, so "x" returns False, and the table must be "dbo.Tbl" followed by
        ' at least one character.
        If Not System.Text.RegularExpressions.Regex.IsMatch(table, "^dbo\.Tbl[A-Za-z0-9_]+$") OrElse
           Not System.Text.RegularExpressions.Regex.IsMatch(column, "^[A-Za-z_][A-Za-z0-9_]+$") _
            Then Return False
        ' The key holds the full source string, so two different connection strings for the same
        ' database are cached separately.
        Dim key = ctx.Source & "|" & table & "|" & column
        ' The lock covers only the lookup. The query runs outside it, so concurrent callers may
        ' probe the same key at once, and the later write at the end overwrites the earlier one.
        SyncLock Found
            Dim cached As Boolean
            If Found.TryGetValue(key, cached) Then Return cached
        End SyncLock
        Dim resolved As Boolean
        Try
            Using connection As New SqlConnection(
                New SqlConnectionStringBuilder(ctx.Source).ConnectionString)
                connection.Open()
                ' COL_LENGTH returns NULL when the table or column is not found, so any non-null
                ' length means the column exists.
                resolved = Not IsDBNull(VelratoStoreRepository.Scalar(connection, Nothing,
                    "SELECT COL_LENGTH(@table,@column)",
                    "@table", table, "@column", column))
            End Using
        Catch
            ' Returning here skips the cache write, so the next call probes again.
            Return False
        End Try
        SyncLock Found
            Found(key) = resolved
        End SyncLock
        Return resolved
    End Function
End Class
