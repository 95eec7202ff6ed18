Imports System.Data.SqlClient

''' <summary>Optional legacy link between a line's order-code column and the sales order
''' header. Visibility requires the per-company flag (TblProgs.LegacyOrderLinkUi=1); a
''' NULL company flag falls back to the global flag in TblProgSetting (ProgGroupNo=0),
''' cached per connection. The link never applies while the order workflow is enabled.</summary>
Public NotInheritable Class SilaLegacyOrderLink
    Public Const ColumnName As String = "LegacyOrderLinkUi"

    ''' <summary>
    ''' Single-entry cache: the global flag value and the connection string it was read for.
    ''' </summary>
    Private Shared _flagCached As Boolean
    Private Shared _flagConnection As String = String.Empty

    Private Sub New()
    End Sub

    ''' <summary>True only while the flag is on for the current company and the order
    ''' workflow is not enabled.</summary>
    Public Shared Function UiVisible() As Boolean
        ' Any exception while checking the flag or the workflow hides the link.
        Try
            If Not CompanyFlag() Then Return False
            Return Not VelratoOrderWorkflowSettings.IsEnabled(Nothing)
        Catch
            Return False
        End Try
    End Function

    Private Shared Function CompanyFlag() As Boolean
        ' A missing company row, table or column counts as off.
        If TelvaBexModule.ProgDr Is Nothing OrElse TelvaBexModule.ProgDr.Table Is Nothing OrElse
            Not TelvaBexModule.ProgDr.Table.Columns.Contains(ColumnName) Then Return False
        If Not IsDBNull(TelvaBexModule.ProgDr(ColumnName)) Then
            ' A non-NULL company value decides alone and overrides the global flag. Only exactly 1
            ' turns the link on, so 2 is off.
            Return Convert.ToInt32(TelvaBexModule.ProgDr(ColumnName), System.Globalization.CultureInfo.InvariantCulture) = 1
        End If
        ' A missing or NULL ProgGroupNo counts as group 0, which stays off.
        Dim progGroupNo As Integer = 0
        If TelvaBexModule.ProgDr.Table.Columns.Contains("ProgGroupNo") AndAlso
            Not IsDBNull(TelvaBexModule.ProgDr("ProgGroupNo")) Then
            progGroupNo = Convert.ToInt32(TelvaBexModule.ProgDr("ProgGroupNo"), System.Globalization.CultureInfo.InvariantCulture)
        End If
        ' Rows of group 0 with a NULL flag stay off; other groups follow the global flag
        ' (cached per connection).
        If progGroupNo = 0 Then Return False
        Return GlobalFlagCached()
    End Function

    Private Shared Function GlobalFlagCached() As Boolean
        Dim connectionString As String = String.Empty
        Try
            connectionString = If(SilaOrderWorkflowHost.CurrentConnectionString(), String.Empty).Trim()
        Catch
            connectionString = String.Empty
        End Try
        ' An empty or failing connection string is neither cached nor queried.
        If connectionString = String.Empty Then Return False
        ' The cached value never expires for the same connection string. A change to the global
        ' flag is seen only after the connection string changes.
        If _flagConnection = connectionString Then Return _flagCached
        _flagCached = ReadGlobalFlag(connectionString)
        _flagConnection = connectionString
        Return _flagCached
    End Function

    ''' <summary>Whether the legacy link rule applies on the given connection: the global
    ''' flag must be 1 and the order workflow must not be enabled.</summary>
    Friend Shared Function RuleApplies(connection As SqlConnection,
                                       transaction As SqlTransaction) As Boolean
        If connection Is Nothing Then Return False
        ' A missing settings table or flag column counts as "flag off".
        Using guardCommand As New SqlCommand(
            "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'LegacyOrderLinkUi') IS NULL " &
            "SELECT CONVERT(int,0) ELSE " &
            "EXEC sys.sp_executesql N'SELECT TOP(1) CONVERT(int,ISNULL(LegacyOrderLinkUi,0)) " &
            "FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber';",
            connection, transaction)
            ' The SELECT runs through sp_executesql so the batch still compiles when the column is
            ' missing. It reads the first group-0 row by IDNumber, and a NULL flag counts as 0.
            Dim flag = guardCommand.ExecuteScalar()
            ' An empty settings table returns no row, which counts as off.
            If flag Is Nothing OrElse IsDBNull(flag) OrElse
                Convert.ToInt32(flag, System.Globalization.CultureInfo.InvariantCulture) <> 1 Then Return False
        End Using
        ' The workflow check uses the caller's connection and transaction.
        Return Not VelratoOrderWorkflowSettings.IsEnabled(connection, transaction)
    End Function

    ''' <summary>
    ''' Opens its own connection, outside any caller transaction, and runs the same query as
    ''' RuleApplies.
    ''' </summary>
    Friend Shared Function ReadGlobalFlag(connectionString As String) As Boolean
        Try
            Using calculationConnection As New SqlConnection(connectionString)
                calculationConnection.Open()
                Using calculationCommand As New SqlCommand(
                    "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'LegacyOrderLinkUi') IS NULL " &
                    "SELECT CONVERT(int,0) ELSE " &
                    "EXEC sys.sp_executesql N'SELECT TOP(1) CONVERT(int,ISNULL(LegacyOrderLinkUi,0)) " &
                    "FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber';",
                    calculationConnection)
                    Dim flag = calculationCommand.ExecuteScalar()
                    If flag Is Nothing OrElse IsDBNull(flag) Then Return False
                    Return Convert.ToInt32(flag, System.Globalization.CultureInfo.InvariantCulture) = 1
                End Using
            End Using
        Catch
            ' Any access problem counts as "flag off".
            Return False
        End Try
    End Function

End Class
