' Keeps the search grid's balance columns tied to the current work-branch scope. On load the form
' subscribes to the branch-change event and starts a timer that checks whether the cached balance
' and currency results are still locally current. Either trigger goes through
' SearchBalanceScopeChanged, which moves to the UI thread, closes any open balance popup and
' starts an asynchronous refresh of the grid's DataTable. On disposal the form unsubscribes and
' stops the timer.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmSearchTree
    Inherits XtraForm

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)

        If Not DesignMode Then
            ' A missing DWM library or entry point is swallowed, so the form still opens where the
            ' call is unsupported.
            Try
                Dim useImmersiveDarkMode As Integer = 2
                DwmSetWindowAttribute(Handle, 33, useImmersiveDarkMode, 4)
            Catch ex As DllNotFoundException
            Catch ex As EntryPointNotFoundException
            End Try
        End If
    End Sub

    Public Property DefaultSearchConditional As String

    Public Property TreeID As Long
    Public Property TreeParentID As Long
    Public Property TreeNum As Long
    ''' <summary>
    ''' Safe to call repeatedly: columns are added only when absent. Scoped values are reset to
    ''' DBNull so the grid shows a placeholder until a refresh fills them. For example, a row with
    ''' TreeID 57 and no balance account gets 57, while TreeID 0 or null leaves the account null.
    ''' </summary>
    Private Shared Sub PrepareSearchBalanceColumns(data As DataTable)
        If Not data.Columns.Contains(ScopedBalanceColumn) Then
            data.Columns.Add(ScopedBalanceColumn, GetType(Decimal))
        End If

        If Not data.Columns.Contains(ScopedBalanceTextColumn) Then
            data.Columns.Add(ScopedBalanceTextColumn, GetType(String))
        End If

        If Not data.Columns.Contains(BalanceAccountColumn) Then
            data.Columns.Add(BalanceAccountColumn, GetType(Long))
        End If

        If Not data.Columns.Contains(OtherBalancesColumn) Then
            data.Columns.Add(OtherBalancesColumn, GetType(String))
        End If

        For Each row As DataRow In data.Rows
            row(ScopedBalanceColumn) = DBNull.Value
            row(ScopedBalanceTextColumn) = DBNull.Value
            row(OtherBalancesColumn) = DBNull.Value
            If row.IsNull(BalanceAccountColumn) AndAlso Not row.IsNull("TreeID") AndAlso CLng(row("TreeID")) > 0 Then
                row(BalanceAccountColumn) = CLng(row("TreeID"))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Delegates to SilaScopedAccountBalance so this form formats currency lines the same way it
    ''' does.
    ''' </summary>
    Private Shared Function FormatCurrencyBalanceLines(lines As IReadOnlyList(Of SilaScopedAccountCurrencyLine),
                                               baseCurrencyId As Long) As String
        Return SilaScopedAccountBalance.FormatCurrencyBalanceLines(lines, baseCurrencyId)
    End Function

    Private Sub SearchBalanceDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles GridView1.CustomColumnDisplayText
        If e.Column Is colTreeMelsavel Then
            ' Only null balances are replaced. An ellipsis shows while a load version is pending,
            ' otherwise the unavailable label.
            If e.Value Is Nothing OrElse IsDBNull(e.Value) Then
                e.DisplayText = If(_searchBalanceLoadingVersion <> 0L, "…", "غير متاح")
            End If
        End If
    End Sub

    Private Sub AttachSearchBalanceScope(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler SilaBranchSession.WorkBranchChanged, AddressOf SearchBalanceScopeChanged
        _searchBalanceTimer = New Windows.Forms.Timer() With {
            .Interval = If(VelratoStartupPerformanceSwitches.AccountSearchScopeMemo, 20000, 1000)
        }
        AddHandler _searchBalanceTimer.Tick, AddressOf SearchBalanceIdentityTick
        _searchBalanceTimer.Start()
    End Sub

    Private Sub SearchBalanceIdentityTick(sender As Object, e As EventArgs)
        ' A null cached result is skipped, so nothing refreshes before the first load completes.
        If (_searchBalanceResult IsNot Nothing AndAlso Not SilaScopedAccountBalance.AreAccountsLocallyCurrent(_searchBalanceResult)) OrElse
           (_searchCurrencyResult IsNot Nothing AndAlso Not SilaScopedAccountBalance.AreAccountsCurrenciesLocallyCurrent(_searchCurrencyResult)) Then
            SearchBalanceScopeChanged(sender, e)
        End If
    End Sub

    Private Sub SearchBalanceScopeChanged(sender As Object, e As EventArgs)
        ' The branch event is static and can fire after the form closes, and BeginInvoke needs a
        ' live handle.
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then
            Return
        End If

        If InvokeRequired Then
            ' Re-enters on the UI thread because the event may be raised from another thread.
            BeginInvoke(New Action(Of Object, EventArgs)(AddressOf SearchBalanceScopeChanged), sender, e)
            Return
        End If

        ' The popup's figures belong to the old scope.
        If _searchBalancePopup IsNot Nothing AndAlso Not _searchBalancePopup.IsDisposed Then
            _searchBalancePopup.Close()
        End If
        ' TryCast yields Nothing when the data source is not a DataTable.
        RefreshSearchAccountBalancesAsync(TryCast(GridControl1.DataSource, DataTable), CancellationToken.None)
    End Sub

    Private Sub DisposeSearchBalanceScope(sender As Object, e As EventArgs) Handles Me.Disposed
        _searchBalanceVersion += 1
        ' The static event holds a reference to this form until the handler is removed.
        RemoveHandler SilaBranchSession.WorkBranchChanged, AddressOf SearchBalanceScopeChanged
        If _searchBalanceTimer IsNot Nothing Then
            _searchBalanceTimer.Dispose()
        End If
    End Sub

End Class
