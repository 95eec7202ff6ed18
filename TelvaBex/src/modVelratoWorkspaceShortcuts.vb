' Holds workspace shortcut data and a session key that ties a shortcut set to one server,
' database, user and group. CaptureCurrent builds a key from the live SQL connection and the
' current user row. IsCurrent captures a fresh key and compares it with the stored one, so a
' loaded set can be checked against the session before it is reused. Load and operation results
' carry either their items or a trimmed error message, and load results also carry the key they
' were produced under.
Imports System
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Public NotInheritable Class VelratoWorkspaceShortcutCandidate
    Public Property Route As SilaWorkspaceRouteDescriptor
    Public Property Caption As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property SvgImage As SvgImage
    Public Property RasterImage As System.Drawing.Image
    Public Property Allowed As Boolean
    Public Property Enabled As Boolean
    Public Property IsPinned As Boolean
    Public Property Category As VelratoWorkspaceShortcutCandidateCategory = VelratoWorkspaceShortcutCandidateCategory.Screens
    Public Property ParentKey As String = String.Empty
    Public Property ParentCaption As String = String.Empty
    Public Property DisplayOrder As Integer

    ''' <summary>
    ''' The key is the route's TargetKey, so candidates without a route all share the empty key.
    ''' </summary>
    Public ReadOnly Property Key As String
        Get
            If Route IsNot Nothing Then Return Route.TargetKey
            Return String.Empty
        End Get
    End Property
End Class

Public NotInheritable Class VelratoWorkspaceShortcutSessionKey
    ''' <summary>
    ''' The initializer runs at construction, so every key, including one built by CaptureCurrent,
    ''' records the session generation current at that moment.
    ''' </summary>
    Public Property Generation As Long = VelratoSessionContext.Current.Generation
    Public Property ServerName As String = String.Empty
    Public Property DatabaseName As String = String.Empty
    ''' <summary>
    ''' Minus one marks "no user" and fails IsValid, which needs zero or more.
    ''' </summary>
    Public Property UserNo As Long = -1
    Public Property GroupNo As Long

    ''' <summary>
    ''' The connection string only feeds IsValid and is not part of Identity.
    ''' </summary>
    Friend Property ConnectionStringValue As String = String.Empty

    Public ReadOnly Property Identity As String
        Get
            ' Server and database are trimmed and lower-cased, and numbers use invariant digits: "
            ' SRV1 ", "Sales", user 7, group 2 gives "srv1|sales|7|2". Generation is left out here
            ' and checked separately in IsCurrent.
            Return String.Join("|", {
                Normalize(ServerName),
                Normalize(DatabaseName),
                UserNo.ToString(CultureInfo.InvariantCulture),
                GroupNo.ToString(CultureInfo.InvariantCulture)
            })
        End Get
    End Property

    Friend ReadOnly Property DatabaseIdentity As String
        Get
            Return Normalize(ServerName) & "|" & Normalize(DatabaseName)
        End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
        Get
            Return UserNo >= 0 AndAlso Not String.IsNullOrWhiteSpace(ConnectionStringValue)
        End Get
    End Property

    Public Function IsCurrent() As Boolean
        If Not IsValid Then Return False
        ' The fresh capture resolves the user through the authorization service, so a changed
        ' login, database or group makes a stored key stale.
        Dim current = CaptureCurrent()
        Return current IsNot Nothing AndAlso
               current.Generation = Generation AndAlso
               String.Equals(current.Identity, Identity, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function CaptureCurrent(Optional userNumber As Long = Long.MinValue) As VelratoWorkspaceShortcutSessionKey
        Dim connectionString As String = String.Empty
        ' Any failure reading the connection leaves the string empty, which makes the captured key
        ' invalid.
        Try
            If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
                connectionString = If(OBJ.SQLconn.ConnectionString, String.Empty).Trim()
            End If
        Catch
            connectionString = String.Empty
        End Try

        Dim serverName As String = String.Empty
        Dim databaseName As String = String.Empty
        If connectionString.Length > 0 Then
            Try
                Dim builder As New SqlConnectionStringBuilder(connectionString)
                serverName = builder.DataSource
                databaseName = builder.InitialCatalog
            Catch
                ' An unparsable string is used whole as the server name, so different connections
                ' still get different identities while the database stays empty.
                serverName = connectionString
            End Try
        End If

        ' Long.MinValue marks that no user was passed, so the authorization service supplies the
        ' current one.
        If userNumber = Long.MinValue Then userNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Return New VelratoWorkspaceShortcutSessionKey With {
            .ServerName = serverName,
            .DatabaseName = databaseName,
            .UserNo = userNumber,
            .GroupNo = CurrentGroupNumber(),
            .ConnectionStringValue = connectionString
        }
    End Function

    Private Shared Function CurrentGroupNumber() As Long
        Try
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing Then Return 0
            ' The column names are tried in this order and the first present, non-null value wins.
            ' A missing user row, no matching column or a failed conversion all give 0.
            For Each columnName In {"GroupNo", "GroupID", "GroupId"}
                If UserDr.Table.Columns.Contains(columnName) AndAlso UserDr(columnName) IsNot DBNull.Value Then
                    Return Convert.ToInt64(UserDr(columnName), CultureInfo.InvariantCulture)
                End If
            Next
        Catch
        End Try
        Return 0
    End Function

    Private Shared Function Normalize(value As String) As String
        Return If(value, String.Empty).Trim().ToLowerInvariant()
    End Function
End Class

Public NotInheritable Class VelratoWorkspaceShortcutLoadResult
    Public Property Items As List(Of SilaWorkspaceShortcutDefinition) = New List(Of SilaWorkspaceShortcutDefinition)()
    Public Property Success As Boolean
    Public Property ErrorMessage As String = String.Empty
    Public Property SessionKey As VelratoWorkspaceShortcutSessionKey

    Public Shared Function Succeeded(sessionKey As VelratoWorkspaceShortcutSessionKey, items As IEnumerable(Of SilaWorkspaceShortcutDefinition)) As VelratoWorkspaceShortcutLoadResult
        Return New VelratoWorkspaceShortcutLoadResult With {
            .Items = If(items, Enumerable.Empty(Of SilaWorkspaceShortcutDefinition)()).ToList(),
            .Success = True,
            .SessionKey = sessionKey
        }
    End Function

    Public Shared Function Failed(sessionKey As VelratoWorkspaceShortcutSessionKey, message As String) As VelratoWorkspaceShortcutLoadResult
        Return New VelratoWorkspaceShortcutLoadResult With {
            .Success = False,
            .ErrorMessage = If(message, String.Empty).Trim(),
            .SessionKey = sessionKey
        }
    End Function
End Class

Public NotInheritable Class VelratoWorkspaceShortcutOperationResult
    Public Property Success As Boolean
    Public Property Changed As Boolean
    Public Property ErrorMessage As String = String.Empty

    ''' <summary>
    ''' Changed reports whether a successful operation altered anything, and Failed always sets it
    ''' to False.
    ''' </summary>
    Public Shared Function Succeeded(Optional changed As Boolean = False) As VelratoWorkspaceShortcutOperationResult
        Return New VelratoWorkspaceShortcutOperationResult With {.Success = True, .Changed = changed}
    End Function

    Public Shared Function Failed(message As String) As VelratoWorkspaceShortcutOperationResult
        Return New VelratoWorkspaceShortcutOperationResult With {.Success = False, .Changed = False, .ErrorMessage = If(message, String.Empty).Trim()}
    End Function
End Class
